Imports System.IO
Imports System.Text

Namespace DEX

    ''' <summary>
    ''' Common part of a DEX message (request or response) as it travels between KsDexClientSync
    ''' and KsDexServer. On the wire a message is
    ''' <code>
    ''' DEXREQ/1.0 &lt;HeaderCoding&gt;   (DEXRSP for a response)
    ''' Key: Value                        (one line per header field, coded as HeaderCoding says)
    ''' DataLen: &lt;n&gt;
    ''' (empty line)
    ''' &lt;n characters of Base64 data&gt;
    ''' </code>
    ''' With a "_Kompl" coding the whole header block stands Base64-coded on one line. The data
    ''' part is always Base64, so the message is plain ASCII except for values of a plain
    ''' (ISO_8859) header.
    ''' </summary>
    Public MustInherit Class KsDexMessageBase

        Private Const cVersion As String = "/1.0"
        Private Const cHdrEnd As String = vbCrLf & vbCrLf
        Private Shared ReadOnly _IsoEnc As Encoding = Encoding.GetEncoding(28591)
        Private Shared ReadOnly _UniEnc As Encoding = New UnicodeEncoding()

        Private _RequestID As String = String.Empty
        Private _RemoteEP As String = String.Empty
        Private _SenderType As String = String.Empty
        Private _SendDate As Date = Date.MinValue
        Private _DataType As String = String.Empty
        Private _DataCryption As String = String.Empty
        Private _DataEncoding As String = String.Empty
        Private _HashToValidate As String = String.Empty
        Private _HeaderCoding As KsDexHeaderEncoding = KsDexHeaderEncoding.ISO_8859_B64_Val
        Private _RawDataB64 As String = String.Empty

        ' Receive buffer and its state
        Private _RecBuffer As New StringBuilder
        Private _RecHeaderDone As Boolean = False
        Private _DataLen As Integer = 0

        ''' <summary>"DEXREQ" or "DEXRSP": tells requests and responses apart on the wire.</summary>
        Protected MustOverride ReadOnly Property MsgTag() As String

        ''' <summary>Header fields that only the derived message has.</summary>
        Protected MustOverride Sub AddOwnFields(ByVal Fields As List(Of KeyValuePair(Of String, String)))

        ''' <summary>Takes a header field of the derived message; False if the key is not its own.</summary>
        Protected MustOverride Function SetOwnField(ByVal Key As String, ByVal Value As String) As Boolean

#Region "Properties"

        Public Property RequestID() As String
            Get
                Return _RequestID
            End Get
            Set(ByVal value As String)
                _RequestID = String.Empty & value
            End Set
        End Property

        Public Property RemoteEP() As String
            Get
                Return _RemoteEP
            End Get
            Set(ByVal value As String)
                _RemoteEP = String.Empty & value
            End Set
        End Property

        Public Property SenderType() As String
            Get
                Return _SenderType
            End Get
            Set(ByVal value As String)
                _SenderType = String.Empty & value
            End Set
        End Property

        Public Property SendDate() As Date
            Get
                Return _SendDate
            End Get
            Set(ByVal value As Date)
                _SendDate = value
            End Set
        End Property

        Public Property DataType() As String
            Get
                Return _DataType
            End Get
            Set(ByVal value As String)
                _DataType = String.Empty & value
            End Set
        End Property

        Public Property DataCryption() As String
            Get
                Return _DataCryption
            End Get
            Set(ByVal value As String)
                _DataCryption = String.Empty & value
            End Set
        End Property

        ''' <summary>Which form the data was last set in: "ISO-8859-1", "UTF-8", "UTF-16" or "Binary".</summary>
        Public ReadOnly Property DataEncoding() As String
            Get
                Return _DataEncoding
            End Get
        End Property

        Public Property HashToValidate() As String
            Get
                Return _HashToValidate
            End Get
            Set(ByVal value As String)
                _HashToValidate = String.Empty & value
            End Set
        End Property

        Public Property HeaderCoding() As KsDexHeaderEncoding
            Get
                Return _HeaderCoding
            End Get
            Set(ByVal value As KsDexHeaderEncoding)
                _HeaderCoding = value
            End Set
        End Property

        ''' <summary>The data of the message as Base64.</summary>
        Public Property RawDataB64() As String
            Get
                Return _RawDataB64
            End Get
            Set(ByVal value As String)
                _RawDataB64 = (String.Empty & value).Trim
            End Set
        End Property

        Public Property DataBinary() As Byte()
            Get
                Return Convert.FromBase64String(_RawDataB64)
            End Get
            Set(ByVal value As Byte())
                If value Is Nothing Then value = New Byte() {}
                _RawDataB64 = Convert.ToBase64String(value)
                _DataEncoding = "Binary"
            End Set
        End Property

        Public Property DataIso8859() As String
            Get
                Return _IsoEnc.GetString(DataBinary)
            End Get
            Set(ByVal value As String)
                _RawDataB64 = Convert.ToBase64String(_IsoEnc.GetBytes(String.Empty & value))
                _DataEncoding = "ISO-8859-1"
            End Set
        End Property

        Public Property DataUnicode() As String
            Get
                Return _UniEnc.GetString(DataBinary)
            End Get
            Set(ByVal value As String)
                _RawDataB64 = Convert.ToBase64String(_UniEnc.GetBytes(String.Empty & value))
                _DataEncoding = "UTF-16"
            End Set
        End Property

        Public Property DataUTF8() As String
            Get
                Return Encoding.UTF8.GetString(DataBinary)
            End Get
            Set(ByVal value As String)
                _RawDataB64 = Convert.ToBase64String(Encoding.UTF8.GetBytes(String.Empty & value))
                _DataEncoding = "UTF-8"
            End Set
        End Property

        ''' <summary>Length of the data part (Base64 characters) as the received header announces it.</summary>
        Public ReadOnly Property DataLen() As Integer
            Get
                Return _DataLen
            End Get
        End Property

#End Region

#Region "Fields"

        Private Function GetFields() As List(Of KeyValuePair(Of String, String))
            Dim Fields As New List(Of KeyValuePair(Of String, String))
            Fields.Add(New KeyValuePair(Of String, String)("RequestID", _RequestID))
            Fields.Add(New KeyValuePair(Of String, String)("RemoteEP", _RemoteEP))
            Fields.Add(New KeyValuePair(Of String, String)("SenderType", _SenderType))
            Fields.Add(New KeyValuePair(Of String, String)("SendDate", _SendDate.ToString("o", Globalization.CultureInfo.InvariantCulture)))
            Fields.Add(New KeyValuePair(Of String, String)("DataType", _DataType))
            Fields.Add(New KeyValuePair(Of String, String)("DataCryption", _DataCryption))
            Fields.Add(New KeyValuePair(Of String, String)("DataEncoding", _DataEncoding))
            Fields.Add(New KeyValuePair(Of String, String)("HashToValidate", _HashToValidate))
            AddOwnFields(Fields)
            Return Fields
        End Function

        Private Sub SetField(ByVal Key As String, ByVal Value As String)
            Select Case Key.ToLower
                Case "requestid" : _RequestID = Value
                Case "remoteep" : _RemoteEP = Value
                Case "sendertype" : _SenderType = Value
                Case "senddate"
                    Date.TryParse(Value, Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.RoundtripKind, _SendDate)
                Case "datatype" : _DataType = Value
                Case "datacryption" : _DataCryption = Value
                Case "dataencoding" : _DataEncoding = Value
                Case "hashtovalidate" : _HashToValidate = Value
                Case "rawdatab64" : _RawDataB64 = Value
                Case Else : SetOwnField(Key, Value)
            End Select
        End Sub

        ''' <summary>Reads "Key: Value" lines; the value after the first colon.</summary>
        Private Sub SetFieldLines(ByVal Lines As String, ByVal ValueCoding As Encoding)
            For Each Line As String In Lines.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim Pos As Integer = Line.IndexOf(":"c)
                If Pos > 0 Then
                    Dim Val As String = Line.Substring(Pos + 1).Trim
                    If Not ValueCoding Is Nothing Then Val = ValueCoding.GetString(Convert.FromBase64String(Val))
                    SetField(Line.Substring(0, Pos).Trim, Val)
                End If
            Next
        End Sub

#End Region

#Region "Transfer string (IKsDexCommDataInterf form)"

        ''' <summary>The whole message as Base64 of UTF-16 "Key: Value" lines, the data included.</summary>
        Public Function ToTransferString() As String
            Dim Sb As New StringBuilder
            For Each Fld As KeyValuePair(Of String, String) In GetFields()
                Sb.AppendLine(Fld.Key & ": " & Convert.ToBase64String(_UniEnc.GetBytes(Fld.Value)))
            Next
            Sb.AppendLine("RawDataB64: " & Convert.ToBase64String(_UniEnc.GetBytes(_RawDataB64)))
            Return Convert.ToBase64String(_UniEnc.GetBytes(Sb.ToString))
        End Function

        Public Function FromTransferString(ByVal Data As String) As Boolean
            Try
                SetFieldLines(_UniEnc.GetString(Convert.FromBase64String(Data)), _UniEnc)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region "Transport"

        ''' <summary>The message as bytes to write to the TCP stream.</summary>
        Public Function ToTransportData() As Byte()
            Dim ValueCoding As Encoding = Nothing
            Select Case _HeaderCoding
                Case KsDexHeaderEncoding.ISO_8859_B64_Val : ValueCoding = _IsoEnc
                Case KsDexHeaderEncoding.Unicode16_Val : ValueCoding = _UniEnc
            End Select
            Dim Hdr As New StringBuilder
            For Each Fld As KeyValuePair(Of String, String) In GetFields()
                Dim Val As String = Fld.Value.Replace(vbCr, " ").Replace(vbLf, " ")
                If Not ValueCoding Is Nothing Then Val = Convert.ToBase64String(ValueCoding.GetBytes(Fld.Value))
                Hdr.Append(Fld.Key & ": " & Val & vbCrLf)
            Next
            Hdr.Append("DataLen: " & _RawDataB64.Length.ToString & vbCrLf)
            Dim HdrText As String = Hdr.ToString
            Select Case _HeaderCoding
                Case KsDexHeaderEncoding.ISO_8859_B64_Kompl
                    HdrText = Convert.ToBase64String(_IsoEnc.GetBytes(HdrText)) & vbCrLf
                Case KsDexHeaderEncoding.Unicode16_Kompl, KsDexHeaderEncoding.BinaryHeaderCont
                    HdrText = Convert.ToBase64String(_UniEnc.GetBytes(HdrText)) & vbCrLf
            End Select
            Dim Msg As String = MsgTag & cVersion & " " & CInt(_HeaderCoding).ToString & vbCrLf & HdrText & vbCrLf & _RawDataB64
            Return _IsoEnc.GetBytes(Msg)
        End Function

        ''' <summary>
        ''' Adds received text (one read of the stream) to the message. NoData while nothing came,
        ''' Receiving while the header is incomplete, ReadyHeader once the header is read and data
        ''' is missing, Ready when the message is complete, ReadyPlus when more data came than the
        ''' header announced, Exception when the message cannot be read.
        ''' </summary>
        Public Function AddReceivedData(ByVal Data As String) As KsMsgReceiveState
            Try
                _RecBuffer.Append(Data)
                If _RecBuffer.Length = 0 Then Return KsMsgReceiveState.NoData
                Dim Buf As String = _RecBuffer.ToString
                Dim HdrEnd As Integer = Buf.IndexOf(cHdrEnd)
                If HdrEnd < 0 Then Return KsMsgReceiveState.Receiving

                If Not _RecHeaderDone Then
                    Dim FirstEnd As Integer = Buf.IndexOf(vbCrLf)
                    Dim First As String = Buf.Substring(0, FirstEnd)
                    If Not First.StartsWith(MsgTag & cVersion & " ") Then Return KsMsgReceiveState.Exception
                    _HeaderCoding = CType(Integer.Parse(First.Substring(MsgTag.Length + cVersion.Length + 1)), KsDexHeaderEncoding)
                    Dim HdrText As String = If(HdrEnd > FirstEnd, Buf.Substring(FirstEnd + 2, HdrEnd - FirstEnd - 2), String.Empty)
                    Dim ValueCoding As Encoding = Nothing
                    Select Case _HeaderCoding
                        Case KsDexHeaderEncoding.ISO_8859
                        Case KsDexHeaderEncoding.ISO_8859_B64_Val : ValueCoding = _IsoEnc
                        Case KsDexHeaderEncoding.Unicode16_Val : ValueCoding = _UniEnc
                        Case KsDexHeaderEncoding.ISO_8859_B64_Kompl
                            HdrText = _IsoEnc.GetString(Convert.FromBase64String(HdrText.Trim))
                        Case KsDexHeaderEncoding.Unicode16_Kompl, KsDexHeaderEncoding.BinaryHeaderCont
                            HdrText = _UniEnc.GetString(Convert.FromBase64String(HdrText.Trim))
                        Case Else
                            Return KsMsgReceiveState.Exception
                    End Select
                    Dim LenPos As Integer = HdrText.LastIndexOf("DataLen:")
                    If LenPos < 0 Then Return KsMsgReceiveState.Exception
                    _DataLen = Integer.Parse(HdrText.Substring(LenPos + 8).Trim)
                    SetFieldLines(HdrText.Substring(0, LenPos), ValueCoding)
                    _RecHeaderDone = True
                End If

                Dim DataPart As String = Buf.Substring(HdrEnd + cHdrEnd.Length)
                If DataPart.Length < _DataLen Then Return KsMsgReceiveState.ReadyHeader
                _RawDataB64 = DataPart.Substring(0, _DataLen)
                Convert.FromBase64String(_RawDataB64)
                If DataPart.Length > _DataLen Then Return KsMsgReceiveState.ReadyPlus
                Return KsMsgReceiveState.Ready
            Catch ex As Exception
                Return KsMsgReceiveState.Exception
            End Try
        End Function

        ''' <summary>Copies all fields and the data of this message into Target.</summary>
        Protected Sub CopyTo(ByVal Target As KsDexMessageBase)
            Target.FromTransferString(Me.ToTransferString)
            Target._HeaderCoding = _HeaderCoding
            Target._DataLen = _DataLen
        End Sub

#End Region

    End Class

    ''' <summary>A DEX request: a command of a user on a connection.</summary>
    Public Class KsDexRequest : Inherits KsDexMessageBase

        Private _Command As String = String.Empty
        Private _UserID As String = String.Empty
        Private _ConnID As String = String.Empty

        Protected Overrides ReadOnly Property MsgTag() As String
            Get
                Return "DEXREQ"
            End Get
        End Property

        Public Property Command() As String
            Get
                Return _Command
            End Get
            Set(ByVal value As String)
                _Command = String.Empty & value
            End Set
        End Property

        Public Property UserID() As String
            Get
                Return _UserID
            End Get
            Set(ByVal value As String)
                _UserID = String.Empty & value
            End Set
        End Property

        Public Property ConnID() As String
            Get
                Return _ConnID
            End Get
            Set(ByVal value As String)
                _ConnID = String.Empty & value
            End Set
        End Property

        Protected Overrides Sub AddOwnFields(ByVal Fields As List(Of KeyValuePair(Of String, String)))
            Fields.Add(New KeyValuePair(Of String, String)("Command", _Command))
            Fields.Add(New KeyValuePair(Of String, String)("UserID", _UserID))
            Fields.Add(New KeyValuePair(Of String, String)("ConnID", _ConnID))
        End Sub

        Protected Overrides Function SetOwnField(ByVal Key As String, ByVal Value As String) As Boolean
            Select Case Key.ToLower
                Case "command" : _Command = Value
                Case "userid" : _UserID = Value
                Case "connid" : _ConnID = Value
                Case Else : Return False
            End Select
            Return True
        End Function

        Public Function MyClone() As KsDexRequest
            Dim Copy As New KsDexRequest
            CopyTo(Copy)
            Return Copy
        End Function

    End Class

    ''' <summary>A DEX response: return code and message for a request, with its data.</summary>
    Public Class KsDexResponse : Inherits KsDexMessageBase

        Private _ReturnCode As Integer = 0
        Private _ReturnMessage As String = String.Empty
        ' Part of a longer result that this response carries; -1 where the server sends no range.
        Private _RangeFrom As Long = -1
        Private _RangeTo As Long = -1
        Private _RangeTotal As Long = -1

        Protected Overrides ReadOnly Property MsgTag() As String
            Get
                Return "DEXRSP"
            End Get
        End Property

        Public Property ReturnCode() As Integer
            Get
                Return _ReturnCode
            End Get
            Set(ByVal value As Integer)
                _ReturnCode = value
            End Set
        End Property

        Public Property ReturnMessage() As String
            Get
                Return _ReturnMessage
            End Get
            Set(ByVal value As String)
                _ReturnMessage = String.Empty & value
            End Set
        End Property

        Public Property RangeFrom() As Long
            Get
                Return _RangeFrom
            End Get
            Set(ByVal value As Long)
                _RangeFrom = value
            End Set
        End Property

        Public Property RangeTo() As Long
            Get
                Return _RangeTo
            End Get
            Set(ByVal value As Long)
                _RangeTo = value
            End Set
        End Property

        Public Property RangeTotal() As Long
            Get
                Return _RangeTotal
            End Get
            Set(ByVal value As Long)
                _RangeTotal = value
            End Set
        End Property

        Protected Overrides Sub AddOwnFields(ByVal Fields As List(Of KeyValuePair(Of String, String)))
            Fields.Add(New KeyValuePair(Of String, String)("ReturnCode", _ReturnCode.ToString))
            Fields.Add(New KeyValuePair(Of String, String)("ReturnMessage", _ReturnMessage))
            Fields.Add(New KeyValuePair(Of String, String)("RangeFrom", _RangeFrom.ToString))
            Fields.Add(New KeyValuePair(Of String, String)("RangeTo", _RangeTo.ToString))
            Fields.Add(New KeyValuePair(Of String, String)("RangeTotal", _RangeTotal.ToString))
        End Sub

        Protected Overrides Function SetOwnField(ByVal Key As String, ByVal Value As String) As Boolean
            Select Case Key.ToLower
                Case "returncode" : Integer.TryParse(Value, _ReturnCode)
                Case "returnmessage" : _ReturnMessage = Value
                Case "rangefrom" : Long.TryParse(Value, _RangeFrom)
                Case "rangeto" : Long.TryParse(Value, _RangeTo)
                Case "rangetotal" : Long.TryParse(Value, _RangeTotal)
                Case Else : Return False
            End Select
            Return True
        End Function

        Public Function MyClone() As KsDexResponse
            Dim Copy As New KsDexResponse
            CopyTo(Copy)
            Return Copy
        End Function

    End Class

End Namespace
