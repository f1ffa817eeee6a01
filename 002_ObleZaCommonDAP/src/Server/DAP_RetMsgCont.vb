' Models one tag-240 container whose value is itself a TLV stream of inner records. The stream
' holds a return code and message that are always present, plus at most one of redirect IP,
' redirect URL or retry time when built through the setters. Every setter re-encodes the inner
' records into the base value through SetValues, and ToTLV and the value getter do the same before
' reading. FromTLV and the value setter go the other way through DecodeData. DecodeData rebuilds
' the optional members from the stream and throws on any unknown tag or failed record read.
Imports ObleZa.Common.DAP.TLV

Namespace Server

  'RCs
  Public Class DAP_RetMsgCont
    Inherits ObleZa.Common.DAP.TLV.DAP_BASE_TVL

#Region " CONSTANTS "

    '##########################
    '   INNER TAG INDICATORS  
    '##########################

    Private Const TLV_RETCODE As Integer = 1
    Private Const TLV_RETMSG As Integer = 2
    Private Const TLV_RETRYTIME As Integer = 16
    Private Const TLV_REDIRECTI As Integer = 17
    Private Const TLV_REDIRECTU As Integer = 18

    '################
    '   TAG VALUES  
    '################

    Private Const TLV_RETMGSCONT As Integer = 240 'DBADAC_RESULTSTRUCT

    '########
    '   OK  
    '########

    Private Const RETCODE_UPPER As Integer = 9999
    ''' <summary>
    ''' ReturnCode accepts 0 to 9999 inclusive. The RetryTime setter uses RETCODE_UPPER as its upper
    ''' bound too.
    ''' </summary>
    Private Const RETCODE_LOWER As Integer = 0

#End Region

#Region " MEMBER "

    ''' <summary>
    ''' Every constructor creates the code and message objects, and no code path sets them to
    ''' Nothing, so SetValues encodes them unconditionally. The three optional members stay Nothing
    ''' until a setter or DecodeData fills them.
    ''' </summary>
    Private mclsRetCode As DAPTLVAsciiInteger
    Private mclsRetMsg As DAPTLVBase64Unicode
    Private mclsRetryTme As DAPTLVAsciiInteger
    Private mclsRedirectIP As DAPTLVAsciiIP
    Private mclsRedirectURL As DAPTLVAsciiIPuc

#End Region

#Region " CONSTRUCTORS "

    ''' <summary>
    ''' The second argument 1 and the argument 2 equal TLV_RETCODE and TLV_RETMSG, the same position
    ''' where RetryTime passes TLV_RETRYTIME. Each overload repeats this setup before assigning
    ''' properties, so the property setters find both objects in place.
    ''' </summary>
    Public Sub New()
      MyBase.New()
      mclsRetCode = New DAPTLVAsciiInteger(0, 1)
      mclsRetMsg = New DAPTLVBase64Unicode(2)
      MyBase.DataType = DapTlvDataTypes.AsciiString
      MyBase.TAGdec = TLV_RETMGSCONT
    End Sub

    ''' <summary>
    ''' The assignments go through the checked setters, so a return code outside 0 to 9999 makes
    ''' this constructor throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub New(ByVal ReturnCode As Integer, ByVal ReturnMsg As String)
      MyBase.New()
      mclsRetCode = New DAPTLVAsciiInteger(0, 1)
      mclsRetMsg = New DAPTLVBase64Unicode(2)
      MyBase.DataType = DapTlvDataTypes.AsciiString
      MyBase.TAGdec = TLV_RETMGSCONT
      Me.ReturnCode = ReturnCode
      Me.ReturnMsg = ReturnMsg
    End Sub

    Public Sub New(ByVal ReturnCode As Integer, ByVal ReturnMsg As String, ByVal RetryTime As Integer)
      MyBase.New()
      mclsRetCode = New DAPTLVAsciiInteger(0, 1)
      mclsRetMsg = New DAPTLVBase64Unicode(2)
      MyBase.DataType = DapTlvDataTypes.AsciiString
      MyBase.TAGdec = TLV_RETMGSCONT
      Me.ReturnCode = ReturnCode
      Me.ReturnMsg = ReturnMsg
      Me.RetryTime = RetryTime
    End Sub

    Public Sub New(ByVal ReturnCode As Integer, ByVal ReturnMsg As String, ByVal RedirectIP As Byte())
      MyBase.New()
      mclsRetCode = New DAPTLVAsciiInteger(0, 1)
      mclsRetMsg = New DAPTLVBase64Unicode(2)
      MyBase.DataType = DapTlvDataTypes.AsciiString
      MyBase.TAGdec = TLV_RETMGSCONT
      Me.ReturnCode = ReturnCode
      Me.ReturnMsg = ReturnMsg
      Me.RedirectToIP = RedirectIP
    End Sub

    ''' <summary>
    ''' A String in third place is stored as a redirect URL. The same text passed first, as in the
    ''' next overload, becomes an IP string instead, so argument order alone chooses which optional
    ''' record is written.
    ''' </summary>
    Public Sub New(ByVal ReturnCode As Integer, ByVal ReturnMsg As String, ByVal RedirectURL As String)
      MyBase.New()
      mclsRetCode = New DAPTLVAsciiInteger(0, 1)
      mclsRetMsg = New DAPTLVBase64Unicode(2)
      MyBase.DataType = DapTlvDataTypes.AsciiString
      MyBase.TAGdec = TLV_RETMGSCONT
      Me.ReturnCode = ReturnCode
      Me.ReturnMsg = ReturnMsg
      Me.RedirectToURL = RedirectURL
    End Sub

    Public Sub New(ByVal RedirectIPstr As String, ByVal ReturnCode As Integer, ByVal ReturnMsg As String)
      MyBase.New()
      mclsRetCode = New DAPTLVAsciiInteger(0, 1)
      mclsRetMsg = New DAPTLVBase64Unicode(2)
      MyBase.DataType = DapTlvDataTypes.AsciiString
      MyBase.TAGdec = TLV_RETMGSCONT
      Me.ReturnCode = ReturnCode
      Me.ReturnMsg = ReturnMsg
      Me.RedirectToIPstr = RedirectIPstr
    End Sub

#End Region

#Region " PROPERTIES "

    '################
    '   OVERRIDDEN  
    '################

    'DataType
    Public ReadOnly Property DataType() As DapTlvDataTypes
      Get
        ' Exposes the base DataType without a setter on this type.
        Return MyBase.DataType
      End Get
    End Property

    ''' <summary>
    ''' The base FromTLV splits the outer record and stores its value bytes, which are read as ASCII
    ''' and passed to DecodeData. The Boolean is the base result, but DecodeData can still throw
    ''' afterwards on a bad inner stream.
    ''' </summary>
    Public Overrides Function FromTLV(ByVal Data As String) As Boolean
      'Decode Data
      FromTLV = MyBase.FromTLV(Data)
      DecodeData(New System.Text.ASCIIEncoding().GetString(MyBase.Value))
    End Function

    ''' <summary>
    ''' SetValues runs first so the outer record carries the current members, even if the value
    ''' setter stored raw bytes since the last change.
    ''' </summary>
    Public Overrides Function ToTLV() As String
      SetValues()
      Return MyBase.ToTLV
    End Function

    'Value
    Public Overloads Property value() As String
      Get
        ' Re-encoding before reading means a stored stream comes back in SetValues order: code,
        ' message, IP, URL, retry time. For example, a stream with the message before the code is
        ' returned with the code first.
        SetValues()
        Return (New System.Text.ASCIIEncoding().GetString(MyBase.Value))
      End Get
      Set(ByVal value As String)
        'Check valueString
        If value Is Nothing Then
          ' Nothing or empty text clears only the stored bytes. The members keep their values, and
          ' the next getter or ToTLV call re-encodes them.
          MyBase.Value = Nothing
        ElseIf value.Length > 0 Then
          ' Decoding comes first, so an invalid stream throws before its bytes are stored.
          DecodeData(value)
          MyBase.Value = New System.Text.ASCIIEncoding().GetBytes(value)
        Else
          MyBase.Value = Nothing
        End If
      End Set
    End Property

    '###############
    '   INTERNAL  
    '###############

    'ReturnCode
    Public Property ReturnCode() As Integer
      Get
        Return mclsRetCode.Value
      End Get
      Set(ByVal Value As Integer)
        ' Example: 9999 is stored, while 10000 or -1 throws and leaves the previous code in place.
        Select Case Value
          Case Is < 0
            Throw New ArgumentOutOfRangeException("DAP_RetMsgCont.ReturnCode", "Value less than " & RETCODE_LOWER.ToString() & "!")
          Case Is > RETCODE_UPPER
            Throw New ArgumentOutOfRangeException("DAP_RetMsgCont.ReturnCode", "Value greater than " & RETCODE_UPPER.ToString() & "!")
        End Select
        'RETCODE_LOWER <= Value <= RETCODE_UPPER
        mclsRetCode.Value = Value
        SetValues()
      End Set
    End Property

    'ReturnMsg
    Public Property ReturnMsg() As String
      Get
        If mclsRetMsg.IsEmpty Then Return ""
        Return mclsRetMsg.Value
      End Get
      Set(ByVal Value As String)
        ' Nothing clears the inner object instead of being stored, and the getter then reports "".
        If Value Is Nothing Then
          mclsRetMsg.Clear()
        Else
          mclsRetMsg.Value = Value
        End If
        SetValues()
      End Set
    End Property

    'RetryTime
    Public Property RetryTime() As Long
      Get
        ' -1 stands for no retry time. It is returned when the member was never set, when a
        ' redirect setter dropped it, or when it is present but empty.
        If mclsRetryTme Is Nothing Then Return -1
        If mclsRetryTme.IsEmpty Then Return -1
        Return mclsRetryTme.Value
      End Get
      Set(ByVal Value As Long)
        ' The accepted range is 0 to RETCODE_UPPER. For example, 120 is stored, and 10000 throws
        ' before any member changes.
        Select Case Value
          Case Is < 0
            Throw New ArgumentOutOfRangeException("DAP_RetMsgCont.RetryTime", "Value less than 0!")
          Case Is > RETCODE_UPPER
            Throw New ArgumentOutOfRangeException("DAP_RetMsgCont.RetryTime", "Value greater than 1.300.000 sec.!")
        End Select
        'RETCODE_LOWER <= Value <= 1.300.000 sec.
        mclsRedirectIP = Nothing
        mclsRedirectURL = Nothing
        ' Both redirects were just dropped because a retry time excludes them. The retry object is
        ' created on first use with tag TLV_RETRYTIME and reused afterwards.
        If mclsRetryTme Is Nothing Then mclsRetryTme = New DAPTLVAsciiInteger(0, TLV_RETRYTIME)
        mclsRetryTme.Value = Value
        SetValues()
      End Set
    End Property

    'RedirectToIP
    Public Property RedirectToIP() As Byte()
      Get
        If mclsRedirectIP Is Nothing Then Return Nothing
        If mclsRedirectIP.IsEmpty Then Return Nothing
        Return mclsRedirectIP.Value
      End Get
      Set(ByVal Value As Byte())
        ' Nothing removes only the IP record. A non-null array creates the record on first use and
        ' drops the URL and retry time, which keeps the three optional records exclusive.
        If Value Is Nothing Then
          mclsRedirectIP = Nothing
        Else
          If mclsRedirectIP Is Nothing Then
            mclsRedirectIP = New DAPTLVAsciiIP
            mclsRedirectIP.TAGdec = TLV_REDIRECTI
          End If
          mclsRedirectIP.Value = Value
          mclsRedirectURL = Nothing
          mclsRetryTme = Nothing
        End If
        SetValues()
      End Set
    End Property

    'RedirectToIPstr
    Public Property RedirectToIPstr() As String
      Get
        If mclsRedirectIP Is Nothing Then Return ""
        If mclsRedirectIP.IsEmpty Then Return ""
        Return mclsRedirectIP.IPStr
      End Get
      Set(ByVal Value As String)
        ' Nothing or whitespace-only text removes the IP record; any other text is trimmed and
        ' stored as an IP in text form. This property shares its member with RedirectToIP, so each
        ' one overwrites the other.
        If Value Is Nothing Then
          mclsRedirectIP = Nothing
        ElseIf Value.Trim().Length = 0 Then
          mclsRedirectIP = Nothing
        Else
          If mclsRedirectIP Is Nothing Then
            mclsRedirectIP = New DAPTLVAsciiIP
            mclsRedirectIP.TAGdec = TLV_REDIRECTI
          End If
          mclsRedirectIP.IPStr = Value.Trim()
          mclsRedirectURL = Nothing
          mclsRetryTme = Nothing
        End If
        SetValues()
      End Set
    End Property

    'RedirectToURL
    Public Property RedirectToURL() As String
      Get
        If mclsRedirectURL Is Nothing Then Return ""
        If mclsRedirectURL.IsEmpty Then Return ""
        Return mclsRedirectURL.Value
      End Get
      Set(ByVal Value As String)
        ' Same rules as RedirectToIPstr: blank text removes the URL, other text is trimmed, and
        ' storing a URL drops the IP and the retry time.
        If Value Is Nothing Then
          mclsRedirectURL = Nothing
        ElseIf Value.Trim().Length = 0 Then
          mclsRedirectURL = Nothing
        Else
          If mclsRedirectURL Is Nothing Then
            mclsRedirectURL = New DAPTLVAsciiIPuc
            mclsRedirectURL.TAGdec = TLV_REDIRECTU
          End If
          mclsRedirectURL.Value = Value.Trim()
          mclsRedirectIP = Nothing
          mclsRetryTme = Nothing
        End If
        SetValues()
      End Set
    End Property

#End Region

#Region " METHODS "

#Region " DAP_RetMsgCont "

    '###############
    '   PRIVATE  
    '###############

    Private Sub SetValues()
      'Encode Value
      Dim dataString As String

      ' Code and message are always written first, followed by the present optional records in a
      ' fixed order. The result is stored as ASCII bytes in the base value, which ToTLV then wraps
      ' in the tag-240 record.
      dataString = mclsRetCode.ToTLV() & _
         mclsRetMsg.ToTLV()
      If Not mclsRedirectIP Is Nothing Then dataString &= mclsRedirectIP.ToTLV()
      If Not mclsRedirectURL Is Nothing Then dataString &= mclsRedirectURL.ToTLV()
      If Not mclsRetryTme Is Nothing Then dataString &= mclsRetryTme.ToTLV()

      MyBase.Value = New System.Text.ASCIIEncoding().GetBytes(dataString)

    End Sub

    ''' <summary>
    ''' Resets the three optional members before parsing, so records missing from the stream stay
    ''' absent. The code and message objects are reused, so a stream without them keeps their
    ''' previous values.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)

      Dim i As Integer
      Dim ReadPos As Integer
      Dim TLVoK As Boolean
      Dim tmpTlv As DAPTlvInfo

      ' The loop continues while i is not negative. It ends only when GetDATAofStream leaves i
      ' negative or an exception is thrown. Each header is read from up to 18 characters at
      ' ReadPos, fewer near the end of the stream.
      ReadPos = 0
      i = 0
      tmpTlv = New DAPTlvInfo
      mclsRedirectIP = Nothing
      mclsRedirectURL = Nothing
      mclsRetryTme = Nothing

      'Decode Datenstream
      While i >= 0
        'Infos dazu aus dem Paket holen
        tmpTlv.GetInfos(Data.Substring(ReadPos, Math.Min(TLV_REDIRECTU, Data.Length - ReadPos)))

        ' Each case lets GetDATAofStream extract the record starting at ReadPos, write the next
        ' offset to i and report success in TLVoK. A repeated tag overwrites the earlier value.
        Select Case tmpTlv.TAGdec

          Case TLV_RETCODE
            mclsRetCode.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case TLV_RETMSG
            mclsRetMsg.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case TLV_RETRYTIME
            mclsRetryTme = New DAPTLVAsciiInteger
            mclsRetryTme.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case TLV_REDIRECTI
            mclsRedirectIP = New DAPTLVAsciiIP
            mclsRedirectIP.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          Case TLV_REDIRECTU
            mclsRedirectURL = New DAPTLVAsciiIPuc
            mclsRedirectURL.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))

          ' Unknown tags and failed reads both throw instead of returning. Callers of FromTLV or
          ' the value setter therefore see the exception, and no later records are decoded.
          Case Else
            Throw New GeneralExceptions.DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & tmpTlv.TAGhex, _
                  "DAP_RetMsgCont.DecodeData")
        End Select

        'Check result of GetTLVofStream
        If TLVoK = True Then
          'Increase "NullStellen" for next iteration
          ReadPos = i
        Else
          'Exit loop -> error; Throw exception
          Throw New GeneralExceptions.DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value." & _
              " (TAG: " & tmpTlv.TAGhex & ")", "DAP_RetMsgCont.DecodeData")
        End If
      End While

    End Sub

#End Region

#End Region

  End Class

End Namespace
