' Models function parameters as nested ASCII TLVs. A DAPfParamter carries either a tag ID or a
' name, plus a target type and binary data; MakeValue and DecodeData convert between these fields
' and its payload. fParameterCollection keys the parameters by name or by decimal tag ID and
' converts a stream of parameter elements to and from entries. DAPfParameterList wraps that
' collection as one outer TLV and routes its Value, FromTLV and ToTLV through the collection's
' TLVValue.
Imports ObleZa.Common.DAP.TLV

Namespace Client
Public Class DAPfParamter : Inherits ObleZa.Common.DAP.TLV.DAPTLVAsciiText

    Private mClsPName As New DAPTLVAsciiUnicode
    Private mClsPTag As New DAPTLVAsciiInteger
    Private mClsTargetType As New DAPTLVAsciiUnicode
    Private mclsPData As New DAPTLVAsciiBinary

    Public Sub New()

        MyBase.TAGdec = 4369

        mClsPName.TAGdec = 4371
        mClsPTag.TAGdec = 4370
        mClsTargetType.TAGdec = 4372
        mclsPData.TAGdec = 4373

    End Sub

    ''' <summary>
    ''' Setting pTagID clears the name, so this overload yields a tag-identified parameter; the
    ''' FunctionName overload does the reverse.
    ''' </summary>
    Public Sub New(ByVal TagIDdec As Long, ByVal TargetType As String, ByVal Data As Byte())

        MyBase.TAGdec = 4369

        mClsPName.TAGdec = 4371
        mClsPTag.TAGdec = 4370
        mClsTargetType.TAGdec = 4372
        mclsPData.TAGdec = 4373

        pTagID = TagIDdec
        Me.TargetType = TargetType
        pData = Data

    End Sub

    Public Sub New(ByVal FunctionName As String, ByVal TargetType As String, ByVal Data As Byte())

        MyBase.TAGdec = 4369

        mClsPName.TAGdec = 4371
        mClsPTag.TAGdec = 4370
        mClsTargetType.TAGdec = 4372
        mclsPData.TAGdec = 4373

        pName = FunctionName
        Me.TargetType = TargetType
        pData = Data

    End Sub

    Public ReadOnly Property TAGdec As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public ReadOnly Property TAGhex As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property

    ''' <summary>
    ''' Each read rebuilds the payload from the fields; a write stores the text and decodes it into
    ''' the fields.
    ''' </summary>
    Public Overrides Property Value As String
        Get
            MyBase.Value = MakeValue()
            Return MyBase.Value
        End Get
        Set(ByVal value As String)

            MyBase.Value = value

            DecodeData(value)

        End Set
    End Property

    Public Overrides Function ToTLV() As String

        MyBase.Value = MakeValue()

        Return MyBase.ToTLV

    End Function

    Public Overrides Function FromTLV(ByVal Data As String) As Boolean

        FromTLV = MyBase.FromTLV(Data)

        DecodeData(MyBase.Value)

    End Function

    ''' <summary>
    ''' Name and tag ID exclude each other: setting a name clears the tag, and pTagID clears the
    ''' name, so MakeValue emits only one of them.
    ''' </summary>
    Public Property pName As String
        Get
            Return mClsPName.Value
        End Get
        Set(ByVal value As String)
            mClsPName.Value = value
            mClsPTag.Clear()
        End Set
    End Property

    Public ReadOnly Property pNameIsEmpty As Boolean
        Get
            Return mClsPName.IsEmpty
        End Get
    End Property

    Public Property pTagID As Long
        Get
            Return mClsPTag.Value
        End Get
        Set(ByVal value As Long)
            mClsPTag.Value = value
            mClsPName.Clear()
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string when no tag is set, otherwise hex without a prefix; for example, 255
    ''' gives "FF".
    ''' </summary>
    Public ReadOnly Property pTagIDhex As String
        Get
            If mClsPTag.IsEmpty Then Return ""
            Return Hex(mClsPTag.Value)
        End Get
    End Property

    Public ReadOnly Property pTagIDIsEmpty As Boolean
        Get
            Return mClsPTag.IsEmpty
        End Get
    End Property

    Public Property TargetType As String
        Get
            Return mClsTargetType.Value
        End Get
        Set(ByVal value As String)
            mClsTargetType.Value = value
        End Set
    End Property

    Public Property pData As Byte()
        Get
            Return mclsPData.Value
        End Get
        Set(ByVal value As Byte())
            mclsPData.Value = value
        End Set
    End Property

#Region "lokale Funktionen"
    ''' <summary>
    ''' The tag element is emitted only when the name is empty. For example, pName = "x" gives the
    ''' name, target-type and data elements in that order.
    ''' </summary>
    Private Function MakeValue() As String

        Dim strValue As String = ""

        If mClsPName.IsEmpty Then
            strValue = mClsPTag.ToTLV
        Else
            strValue = mClsPName.ToTLV
        End If

        strValue &= mClsTargetType.ToTLV & mclsPData.ToTLV

        Return strValue

    End Function

    ''' <summary>
    ''' Uses the same header-then-element walk as DAPfData, but any tag other than the four
    ''' parameter tags throws instead of being skipped. Fields are not cleared first, so one that is
    ''' absent from Data keeps its previous value.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)

        Dim clsInfo As DAPTlvInfo
        Dim intStart As Integer = 0, intNext As Integer = 0
        Dim booLesen As Boolean
        Dim intCount As Integer = 0

        clsInfo = New DAPTlvInfo

        Do While intNext >= 0
            ' Throws ArgumentOutOfRangeException when fewer than 18 characters remain at intStart.
            clsInfo.GetInfos(Data.Substring(intStart, 18))
            Select Case clsInfo.TAGdec

                Case 4370
                    mClsPTag = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)

                Case 4371
                    mClsPName = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)

                Case 4372
                    mClsTargetType = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)

                Case 4373
                    mclsPData = TLV_Factory.GetTLVofStream(Data, intStart, intNext, booLesen)

                Case Else
                    Throw New ObleZa.Common.DAP.GeneralExceptions.DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & clsInfo.TAGhex, "DAPfParameter.DecodeData")

            End Select

            If booLesen Then
                intStart = intNext
            Else
                Throw New ObleZa.Common.DAP.GeneralExceptions.DAPPackageDecodeException("A ""TLV_Factory.GetTLVofStream""-call returned a failure-value. (TAG: " & clsInfo.TAGhex & ")", "DAPfParameter.DecodeData")
            End If

        Loop

    End Sub
#End Region

End Class

''' <summary>
''' Stores each DAPfParamter in the Hashtable behind DictionaryBase, keyed by its name, or by its
''' tag ID as decimal text when a tag is set.
''' </summary>
Friend Class fParameterCollection : Inherits DictionaryBase

    ''' <summary>
    ''' Returns False instead of throwing when the entry cannot be added, such as for a duplicate or
    ''' null key. For example, two parameters with pTagID 7 both map to "7", so the second call
    ''' returns False.
    ''' </summary>
    Public Function Add(ByVal Parameter As DAPfParamter) As Boolean

        Try

            If Parameter.pTagIDIsEmpty Then
                Me.Dictionary.Add(Parameter.pName, Parameter)
            Else
                Me.Dictionary.Add(Parameter.pTagID.ToString, Parameter)
            End If

            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function

    ''' <summary>
    ''' A missing key yields Nothing, and an exception, such as one from a null key, also becomes
    ''' Nothing.
    ''' </summary>
    Default Public ReadOnly Property Parameter(ByVal TagName As String) As DAPfParamter
        Get
            Try

                Return CType(Me.Dictionary.Item(TagName), DAPfParamter)

            Catch ex As Exception

                Return Nothing

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Concatenates each parameter's ToTLV in the Hashtable's key enumeration order, which need not
    ''' match insertion order. An empty collection gives an empty string.
    ''' </summary>
    Friend Property TLVValue As String
        Get
            Dim strData As String = ""
            Dim strName As String
            Dim cloList As System.Collections.ICollection = Me.Dictionary.Keys
            For Each strName In cloList
                strData &= Me.Parameter(strName).ToTLV
            Next
            Return strData
        End Get
        Set(ByVal value As String)
            DecodeData(value)
        End Set
    End Property

    Friend ReadOnly Property GetKeyList As System.Collections.ICollection
        Get
            Return Me.Dictionary.Keys
        End Get
    End Property

#Region "Lokale Funktionen"

    ''' <summary>
    ''' Clears the collection, builds a DAPfParamter for each 4369 element and skips other tags. A
    ''' parameter whose key already exists is not added, so the first one with that key is kept.
    ''' </summary>
    Private Sub DecodeData(ByVal Data As String)

        Dim clsInfo As DAPTlvInfo
        Dim intStart As Integer = 0, intNext As Integer = 0
        Dim booLesen As Boolean
        Dim intCount As Integer = 0
        Dim NewParam As DAPfParamter

        clsInfo = New DAPTlvInfo

        Me.Clear()

        Do While intNext >= 0
            clsInfo.GetInfos(Data.Substring(intStart, 18))

            Select Case clsInfo.TAGdec
                Case 4369
                    NewParam = New DAPfParamter()
                    ' The text GetDATAofStream returns goes through FromTLV, so the new parameter
                    ' decodes its own children before Add reads its key.
                    NewParam.FromTLV(TLV_Factory.GetDATAofStream(Data, intStart, intNext, booLesen))
                    Me.Add(NewParam)
                Case Else
                    TLV_Factory.GetDATAofStream(Data, intStart, intNext, booLesen)
            End Select

            If booLesen Then
                intStart = intNext
            Else
                Throw New ObleZa.Common.DAP.GeneralExceptions.DAPPackageDecodeException("A ""TLV_Factory.GetDATAofStream""-call returned a failure-value. (TAG: " & clsInfo.TAGhex & ")", "fParameterCollection.DecodeData")
            End If
        Loop

    End Sub

#End Region

End Class

''' <summary>
''' One outer TLV whose payload is the collection's TLVValue.
''' </summary>
Public Class DAPfParameterList : Inherits ObleZa.Common.DAP.TLV.DAPTLVAsciiText

    Private mClsParamDic As New fParameterCollection

    Public Sub New()

        MyBase.TAGdec = 4368

    End Sub

    Public ReadOnly Property TAGdec As Integer
        Get
            Return MyBase.TAGdec
        End Get
    End Property
    Public ReadOnly Property TAGhex As String
        Get
            Return MyBase.TAGhex
        End Get
    End Property

    Public Overrides Property Value As String
        Get

            MyBase.Value = mClsParamDic.TLVValue
            Return MyBase.Value

        End Get
        Set(ByVal value As String)

            ' Stored in the base first, then parsed into the collection, which drops its previous
            ' entries.
            MyBase.Value = value

            mClsParamDic.TLVValue = MyBase.Value

        End Set
    End Property

    ''' <summary>
    ''' False means the parameter was not added, for example because of a duplicate key.
    ''' </summary>
    Public Function AddParameter(ByVal Param As DAPfParamter) As Boolean
        Return mClsParamDic.Add(Param)
    End Function

    Public Function Parameter(ByVal TagIdName As String) As DAPfParamter
        Return mClsParamDic.Parameter(TagIdName)
    End Function

    Public ReadOnly Property GetNameTagList As System.Collections.ICollection
        Get
            Return mClsParamDic.GetKeyList()
        End Get
    End Property

    ''' <summary>
    ''' Empties both the base value and the parameters; base Clear alone would leave entries that
    ''' the next Value read writes back.
    ''' </summary>
    Public Overloads Sub Clear()

        MyBase.Clear()
        mClsParamDic.Clear()

    End Sub

    Public Overrides Function FromTLV(ByVal Data As String) As Boolean

        FromTLV = MyBase.FromTLV(Data)
        mClsParamDic.TLVValue = MyBase.Value

    End Function

    Public Overrides Function ToTLV() As String

        ' Refreshes the base value from the collection so the wrapped TLV includes parameters
        ' added since the last read.
        MyBase.Value = mClsParamDic.TLVValue

        Return MyBase.ToTLV

    End Function

End Class
End Namespace
