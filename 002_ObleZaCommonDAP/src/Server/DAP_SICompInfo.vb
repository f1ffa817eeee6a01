' Models one tag-301 record whose text value is a TLV stream of inner records: a name field that
' always exists and seven optional fields. SetValue joins the present inner records into the base
' value, and ToTLV and the Value getter run it first. FromTLV and the Value setter pass the base
' value to DecodeData, which rebuilds the optional fields and throws on an unknown tag or failed
' record read. Getters turn absent fields into empty results.
Imports ObleZa.Common.DAP.TLV

Namespace Server

  'SICs
  Public Class DAP_SICompInfo
    Inherits DAPTLVAsciiText

    ''' <summary>
    ''' Inner tags 288 to 295 identify the fields. 301 is the outer tag, which
    ''' DAPSICompInfoCollection also accepts.
    ''' </summary>
    Private Const SIC_COMPNAME As Integer = 288
    Private Const SIC_FILENAME As Integer = 289
    Private Const SIC_VERSION As Integer = 290
    Private Const SIC_STAND As Integer = 291
    Private Const SIC_MANUFACT As Integer = 292
    Private Const SIC_COPYRIGHT As Integer = 293
    Private Const SIC_TRADEMARK As Integer = 294
    Private Const SIC_DESCRIPTION As Integer = 295
    Private Const SIC_CONTAINER As Integer = 301

    ''' <summary>
    ''' Only mClsCompName is created in the constructor. Every other field stays Nothing until its
    ''' setter receives a value or DecodeData meets its tag, and SetValue skips fields that are
    ''' Nothing.
    ''' </summary>
    Private mClsCompName As DAPTLVBase64Unicode
    Private mClsFileName As DAPTLVBase64Unicode
    Private mClsCompVers As DAPTLVAsciiVersionLong
    Private mClsStand As DAPTLVAsciiDate
    Private mClsManufact As DAPTLVBase64Unicode
    Private mClsCopyRight As DAPTLVBase64Unicode
    Private mClsTradeMark As DAPTLVBase64Unicode
    Private mClsDesc As DAPTLVBase64Unicode

    Public Sub New()
      MyBase.New(SIC_CONTAINER)
      Me.mClsCompName = New DAPTLVBase64Unicode(SIC_COMPNAME)
    End Sub

#Region " PROPERTIES "

    '################
    '   OVERRIDDEN  
    '################

    Friend Overloads Property Value() As String
      Get
        ' Re-encoding before reading means a stream stored by the setter comes back in SetValue
        ' order. For example, a stream with the file name before the component name is returned
        ' with the name first.
        SetValue()
        Return MyBase.Value
      End Get
      Set(ByVal Value As String)
        ' The text is stored before decoding, so if DecodeData throws, the base value still holds
        ' the new text until the next SetValue.
        MyBase.Value = Value
        DecodeData(Value)
      End Set
    End Property

#End Region

#Region " METHODS "

    '################
    '   OVERRIDDEN  
    '################

    Public Overrides Function ToTLV() As String
      SetValue()
      Return MyBase.ToTLV()
    End Function

    ''' <summary>
    ''' The base FromTLV unwraps the outer record. Its value is already text here, so it goes to
    ''' DecodeData without ASCII conversion, and DecodeData may throw after the base result is set.
    ''' </summary>
    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
      FromTLV = MyBase.FromTLV(Data)
      DecodeData(MyBase.Value)
    End Function

    ''' <summary>
    ''' The DateTime setter has no way to remove the date, so this is the only call that drops it
    ''' from the encoding.
    ''' </summary>
    Public Sub ClearDate()
      mClsStand = Nothing
    End Sub

    '##############
    '   PUBLIC  
    '##############

    Public Property CompName() As String
      Get
        Try
          Return Me.mClsCompName.Value
        Catch ex As Exception
          Return ""
        End Try
      End Get
      Set(ByVal Value As String)
        ' Concatenating with "" turns Nothing into empty text. The name therefore can never be
        ' removed and is always encoded.
        Me.mClsCompName.Value = ("" & Value).Trim()
      End Set
    End Property

    Public Property CompFileName() As String
      Get
        ' Getters catch the exception raised by a Nothing field and return empty text, or a
        ' default DateTime for the date. Absent fields thus read as empty instead of failing.
        Try
          Return Me.mClsFileName.Value
        Catch ex As Exception
          Return ""
        End Try
      End Get
      Set(ByVal Value As String)
        ' Nothing removes the field from the encoding. Other text is trimmed and stored in an
        ' object created on first use with tag SIC_FILENAME. The following string setters follow
        ' the same pattern.
        If Value Is Nothing Then
          Me.mClsFileName = Nothing
        Else
          If Me.mClsFileName Is Nothing Then
            Me.mClsFileName = New DAPTLVBase64Unicode(SIC_FILENAME)
          End If
          Me.mClsFileName.Value = Value.Trim()
        End If

      End Set
    End Property

    Public Property CompVersString() As String
      Get
        Try
          Return Me.mClsCompVers.VersionString
        Catch ex As Exception
          Return ""
        End Try
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then
          Me.mClsCompVers = Nothing
        Else
          If Me.mClsCompVers Is Nothing Then
            Me.mClsCompVers = New DAPTLVAsciiVersionLong(SIC_VERSION)
          End If
          ' The trimmed text is parsed by DAPTLVAsciiVersionLong itself, so which strings are
          ' accepted is decided there.
          Me.mClsCompVers.VersionString = Value.Trim()
        End If

      End Set
    End Property

    Public Property CompVersStand() As DateTime
      Get
        Try
          Return Me.mClsStand.Value
        Catch ex As Exception
          Return New DateTime
        End Try
      End Get
      Set(ByVal Value As DateTime)
        ' Any DateTime, including the default value, creates the date field; use ClearDate to
        ' remove it.
        If Me.mClsStand Is Nothing Then
          Me.mClsStand = New DAPTLVAsciiDate(SIC_STAND)
        End If
        Me.mClsStand.Value = Value
      End Set
    End Property

    Public Property CompManufactorer() As String
      Get
        Try
          Return Me.mClsManufact.Value
        Catch ex As Exception
          Return ""
        End Try
      End Get
      Set(ByVal Value As String)

        If Value Is Nothing Then
          Me.mClsManufact = Nothing
        Else
          If Me.mClsManufact Is Nothing Then
            Me.mClsManufact = New DAPTLVBase64Unicode(SIC_MANUFACT)
          End If
          Me.mClsManufact.Value = Value.Trim()
        End If

      End Set
    End Property

    Public Property CompCopyRight() As String
      Get
        Try
          Return Me.mClsCopyRight.Value
        Catch ex As Exception
          Return ""
        End Try
      End Get
      Set(ByVal Value As String)

        If Value Is Nothing Then
          Me.mClsCopyRight = Nothing
        Else
          If Me.mClsCopyRight Is Nothing Then
            Me.mClsCopyRight = New DAPTLVBase64Unicode(SIC_COPYRIGHT)
          End If
          Me.mClsCopyRight.Value = Value.Trim()
        End If

      End Set
    End Property

    Public Property CompTradeMark() As String
      Get
        Try
          Return Me.mClsTradeMark.Value
        Catch ex As Exception
          Return ""
        End Try
      End Get
      Set(ByVal Value As String)

        If Value Is Nothing Then
          Me.mClsTradeMark = Nothing
        Else
          If Me.mClsTradeMark Is Nothing Then
            Me.mClsTradeMark = New DAPTLVBase64Unicode(SIC_TRADEMARK)
          End If
          Me.mClsTradeMark.Value = Value.Trim()
        End If

      End Set
    End Property

    Public Property CompDescription() As String
      Get
        Try
          Return Me.mClsDesc.Value
        Catch ex As Exception
          Return ""
        End Try
      End Get
      Set(ByVal Value As String)
        If Value Is Nothing Then
          Me.mClsDesc = Nothing
        Else
          If Me.mClsDesc Is Nothing Then
            Me.mClsDesc = New DAPTLVBase64Unicode(SIC_DESCRIPTION)
          End If
          Me.mClsDesc.Value = Value.Trim()
        End If
      End Set
    End Property

#End Region

#Region " PRIVATE "

    Private Sub SetValue()

      'actually encode data
      Dim myValue As String

      ' The name comes first, then the present optional fields in a fixed order. Fields that are
      ' Nothing add nothing.
      myValue = Me.mClsCompName.ToTLV()
      If Not Me.mClsFileName Is Nothing Then myValue &= Me.mClsFileName.ToTLV()
      If Not Me.mClsCompVers Is Nothing Then myValue &= Me.mClsCompVers.ToTLV()
      If Not Me.mClsStand Is Nothing Then myValue &= Me.mClsStand.ToTLV()
      If Not Me.mClsManufact Is Nothing Then myValue &= Me.mClsManufact.ToTLV()
      If Not Me.mClsCopyRight Is Nothing Then myValue &= Me.mClsCopyRight.ToTLV()
      If Not Me.mClsTradeMark Is Nothing Then myValue &= Me.mClsTradeMark.ToTLV()
      If Not Me.mClsDesc Is Nothing Then myValue &= Me.mClsDesc.ToTLV()

      MyBase.Value = myValue

    End Sub

    ''' <summary>
    ''' Resets all optional fields first, so fields missing from the stream become absent. The name
    ''' object is reused, so a stream without a name keeps the previous name.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)

      'Local Variables
      Dim i As Integer
      Dim ReadPos As Integer
      Dim TLVoK As Boolean
      Dim tmpTlv As DAPTlvInfo

      'Reset i, curect null-pos etc.
      ReadPos = 0
      ' Each pass reads an 18-character header at ReadPos, so at least 18 characters must remain
      ' at every record start or Substring throws ArgumentOutOfRangeException. The loop ends only
      ' when GetDATAofStream leaves i negative or an exception is raised.
      i = 0
      tmpTlv = New DAPTlvInfo

      'Clear old datas
      Me.mClsCompVers = Nothing
      Me.mClsCopyRight = Nothing
      Me.mClsDesc = Nothing
      Me.mClsFileName = Nothing
      Me.mClsManufact = Nothing
      Me.mClsStand = Nothing
      Me.mClsTradeMark = Nothing

      'Decode Datenstream
      While i >= 0
        'Infos dazu aus dem Paket holen
        tmpTlv.GetInfos(Data.Substring(ReadPos, 18))

        ' GetDATAofStream extracts the record at ReadPos, writes the next offset to i and reports
        ' success in TLVoK. A repeated tag replaces the earlier field.
        Select Case tmpTlv.TAGdec
            'DBA_DAP_AP_SI_COMPNAME = 0x0120
          Case SIC_COMPNAME
            Me.mClsCompName.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case SIC_COPYRIGHT
            Me.mClsCopyRight = New DAPTLVBase64Unicode(SIC_COPYRIGHT)
            Me.mClsCopyRight.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case SIC_DESCRIPTION
            Me.mClsDesc = New DAPTLVBase64Unicode(SIC_DESCRIPTION)
            Me.mClsDesc.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case SIC_FILENAME
            Me.mClsFileName = New DAPTLVBase64Unicode(SIC_FILENAME)
            Me.mClsFileName.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case SIC_MANUFACT
            Me.mClsManufact = New DAPTLVBase64Unicode(SIC_MANUFACT)
            Me.mClsManufact.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case SIC_STAND
            Me.mClsStand = New DAPTLVAsciiDate()
            Me.mClsStand.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case SIC_TRADEMARK
            Me.mClsTradeMark = New DAPTLVBase64Unicode(SIC_TRADEMARK)
            Me.mClsTradeMark.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case SIC_VERSION
            Me.mClsCompVers = New DAPTLVAsciiVersionLong()
            Me.mClsCompVers.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          ' Unknown tags and failed reads throw, which aborts FromTLV or the Value setter.
          ' DAPSICompInfoCollection.DecodeData does not catch these exceptions, so they reach its
          ' caller.
          Case Else
            Throw New GeneralExceptions.DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & tmpTlv.TAGhex, "DAP_SICompInfo.DecodeData")
        End Select

        'Check result of GetTLVofStream
        If TLVoK = True Then
          'Increase "NullStellen" for next iteration
          ReadPos = i
        Else
          'Exit loop -> error
          Throw New GeneralExceptions.DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value." & _
              " (TAG: " & tmpTlv.TAGhex & ")", "DAP_SICompInfo.DecodeData")
        End If
      End While

    End Sub

#End Region

  End Class

End Namespace
