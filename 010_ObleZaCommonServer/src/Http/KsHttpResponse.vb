' Represents an HTTP response that can be read back from received header text and written out as
' bytes for sending. ParseHeader splits incoming text into the status line and the remaining
' lines. The status line fills protocol, status code and message, and each other line is handed to
' the base class in turn. The ToTransportData overloads go the other way: they rebuild the status
' line and bring the length, transfer-encoding and keep-alive headers in line with the current
' state. They then emit the headers and, for the full form, the body from either the blob store or
' the in-memory content stream. Parsing and serializing share one fixed encoding.
Imports ObleZa.Common.Server.Http

Namespace Http
<System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1704")> _
<Serializable()> _
Public Class KsHttpResponse
    Inherits KsHttpMessageBase

    ''' <summary>
    ''' Code page passed to Encoding.GetEncoding for _Enc, so parsing and serializing use the same
    ''' character mapping.
    ''' </summary>
    Private Const CODEPAGE As Int32 = 1252

    Private _Protocol As String = "HTTP/1.1"
    ''' <summary>
    ''' With nothing set, these defaults give an "HTTP/1.1 200" response, and an empty _StatusMsg is
    ''' filled from KsHttpHelpers when the response is serialized.
    ''' </summary>
    Private _StatusCode As Int32 = 200
    Private _StatusMsg As String = String.Empty
    Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(CODEPAGE)
    Private _SetBlobData As Boolean

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal InternID As String)
        MyBase.New(InternID)
    End Sub
    Public Sub New(ByVal GenInternID As Boolean)
        MyBase.New(GenInternID)
    End Sub
    ''' <summary>
    ''' BlobAutoUseReceive and BlobSwitchLevel are assigned after the base constructor has run.
    ''' </summary>
    Public Sub New(ByVal AutoBlob As Boolean, ByVal BlobMinSize As Int32)
        MyBase.New()
        BlobAutoUseReceive = AutoBlob
        BlobSwitchLevel = BlobMinSize
    End Sub
    Public Sub New(ByVal AutoBlob As Boolean, ByVal BlobMinSize As Int32, ByVal InternID As String)
        MyBase.New(InternID)
        BlobAutoUseReceive = AutoBlob
        BlobSwitchLevel = BlobMinSize
    End Sub
    Public Sub New(ByVal AutoBlob As Boolean, ByVal BlobMinSize As Int32, ByVal GenInternID As Boolean)
        MyBase.New(GenInternID)
        BlobAutoUseReceive = AutoBlob
        BlobSwitchLevel = BlobMinSize
    End Sub

    ''' <summary>
    ''' Maps the enum to the base class's integer slot. Exceptions are swallowed: a failed read
    ''' yields an empty string and a failed write is dropped, so callers can test results with
    ''' Length. Written values are trimmed, and Nothing becomes an empty string.
    ''' </summary>
    Default Public Overloads Property Headers(ByVal Header As KsHttpHeaderFields) As String
        Get
            Dim Res As String
            Try
                Res = MyBase.HeaderValue(CType(Header, Int32))
            Catch ex As System.Exception
                Res = String.Empty
            End Try
            Return Res
        End Get
        Set(ByVal value As String)
            Try
                MyBase.HeaderValue(CType(Header, Int32)) = (String.Empty & value).Trim
            Catch ex As System.Exception
            End Try
        End Set
    End Property

    Public Property StatusCode As Int32
        Get
            Return _StatusCode
        End Get
        Set(ByVal value As Int32)
            ' Codes above 999 are stored as 0, while negative values pass through unchanged.
            ' ParseHeader writes _StatusCode directly and skips this check.
            Select Case value
                Case Is > 999
                    _StatusCode = 0
                Case Else
                    _StatusCode = value
            End Select
        End Set
    End Property

    Public Property StatusMsg As String
        Get
            Return _StatusMsg
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' the property never returns Nothing.
            _StatusMsg = (String.Empty & value).Trim
        End Set
    End Property

    Public Property Protocol As String
        Get
            Return _Protocol
        End Get
        Set(ByVal value As String)
            ' An empty protocol makes both ToTransportData overloads return an empty array.
            _Protocol = (String.Empty & value).Trim
        End Set
    End Property

    Protected Overrides Function ParseHeader(ByVal Data As String) As Boolean
        Dim Res As Boolean = True
        Dim Line As String = String.Empty
        Try
            ' Data is turned back into bytes with _Enc so that a StreamReader can split it on CR,
            ' LF or CRLF.
            Dim Ms As New System.IO.MemoryStream(_Enc.GetBytes(Data))
            Dim RdStm As New System.IO.StreamReader(Ms, _Enc)
            Dim LineNotRead As Boolean = False
            Dim HeaderLine As String = String.Empty
            Do
                ' The first non-blank line becomes the status line. Every other line goes to
                ' SetHeaderLine in order, including blank lines and the final Nothing, which
                ' arrives as an empty string.
                Line = RdStm.ReadLine
                If (String.Empty & Line).Trim.Length > 0 And Not LineNotRead Then
                    HeaderLine = (String.Empty & Line).Trim
                    LineNotRead = True
                Else
                    SetHeaderLine("" & Line)
                End If
            Loop Until Line Is Nothing
            Dim PozPart() As Int32 = New Int32() {0, 0}
            ' Example: "HTTP/1.1 404 Not Found" has spaces at 8 and 12, giving protocol
            ' "HTTP/1.1", code "404" and message "Not Found". A line with no second space, such as
            ' "HTTP/1.1 200", fails, and so does one with a leading space.
            PozPart(0) = HeaderLine.IndexOf(" ")
            If PozPart(0) > 0 Then
                PozPart(1) = HeaderLine.IndexOf(" ", PozPart(0) + 1)
                If PozPart(1) > 0 And PozPart(1) > PozPart(0) Then
                    _Protocol = HeaderLine.Substring(0, PozPart(0))
                    Dim StatusCodeStr As String = String.Empty & HeaderLine.Substring(PozPart(0) + 1, PozPart(1) - (PozPart(0) + 1))
                    ' If the code is not numeric, TryParse leaves _StatusCode at 0 and the method
                    ' returns False, even though the protocol has already been overwritten.
                    If Int32.TryParse(StatusCodeStr, _StatusCode) Then
                        _StatusMsg = HeaderLine.Substring(PozPart(1) + 1, HeaderLine.Length - (PozPart(1) + 1))
                    Else
                        Res = False
                    End If
                Else
                    Res = False
                End If
            Else
                Res = False
            End If
        Catch ex As System.Exception
            Res = False
        End Try
        Return Res
    End Function

    Public Overrides Function ToTransportData() As Byte()
        Try
            If Protocol.Length = 0 Then Return New Byte() {}

            Dim strBuilder As New System.Text.StringBuilder
            Dim StReq As String = StatusMsg
            If StReq.Length = 0 Then StReq = KsHttpHelpers.GetHttpStatusMsg(StatusCode)
            strBuilder.AppendLine(Protocol & " " & StatusCode.ToString & " " & StReq)

            Dim Line As String = String.Empty

            ' With a blob, Content-Length is taken from its size, and a negative size becomes 0.
            ' Without a blob, a chunked Transfer-Encoding clears Content-Length so the two are not
            ' sent together.
            Dim BlobSize As Int64 = GetBlobSize()
            If _BlobIsUsed Then
                If BlobSize < 0 Then BlobSize = 0
                ContentLength64 = BlobSize
            Else
                ContentLength64 = ContentLength64
                If Headers(KsHttpHeaderFields.GenTransferEncoding).ToLower.Contains("chunked") Then
                    Headers(KsHttpHeaderFields.EntContentLength) = String.Empty
                End If
            End If

            ' Must run before the header loop so that the Connection and Keep-Alive lines it
            ' writes are included.
            SetKeepAliveHeaders()

            ' Header slots 0 through 50 are emitted in index order and empty slots are skipped.
            ' The blank line after them ends the header block.
            For HL As Int32 = 0 To 50
                Line = GetHeaderLine(HL, False)
                If Line.Length > 0 Then strBuilder.AppendLine(Line)
            Next
            strBuilder.AppendLine("")
            Dim ms As New System.IO.MemoryStream
            Dim Dta() As Byte
            Dta = _Enc.GetBytes(strBuilder.ToString)
            ms.Write(Dta, 0, Dta.Length)
            Dim DwlChunkSize As Int32 = 1048572
            Dim Chunk() As Byte
            Dim ChunkSizeRead As Int32

            ' The body is copied in buffers of DwlChunkSize bytes. Each loop ends at the first
            ' short read, so a body that is an exact multiple of the buffer costs one extra empty
            ' read.
            Chunk = New Byte() {} : ReDim Chunk(DwlChunkSize - 1)
            ChunkSizeRead = 0
            ' Rewinding the content stream keeps earlier reads by other code from cutting off the
            ' body.
            _ContentData.Position = 0
            If _BlobIsUsed Then
                Dim ByteReaded As Int64 = 0
                Do
                    ' BlobReadData gets the running offset ByteReaded, so each call continues
                    ' where the previous one stopped.
                    ChunkSizeRead = BlobReadData(ByteReaded, Chunk, Chunk.Length)
                    ms.Write(Chunk, 0, ChunkSizeRead)
                    ByteReaded += ChunkSizeRead
                Loop Until ChunkSizeRead < Chunk.Length
            Else
                Do
                    ChunkSizeRead = _ContentData.Read(Chunk, 0, Chunk.Length)
                    ms.Write(Chunk, 0, ChunkSizeRead)
                Loop Until ChunkSizeRead < Chunk.Length
            End If

            Return ms.ToArray
        Catch ex As System.Exception
            ' Any failure yields an empty array rather than a partial message.
            Return New Byte() {}
        End Try
    End Function

    Public Overloads Function ToTransportData(ByVal OnlyHeader As Boolean) As Byte()
        Try
            If Protocol.Length = 0 Then Return New Byte() {}
            ' The full message, body included, is what ToTransportData() builds.
            If Not OnlyHeader Then Return ToTransportData()

            Dim strBuilder As New System.Text.StringBuilder
            Dim StReq As String = StatusMsg
            If StReq.Length = 0 Then StReq = KsHttpHelpers.GetHttpStatusMsg(StatusCode)
            strBuilder.AppendLine(Protocol & " " & StatusCode.ToString & " " & StReq)

            Dim Line As String = String.Empty

            ' This is the same header preparation as the full overload, so both build identical
            ' header blocks for the same state.
            Dim BlobSize As Int64 = GetBlobSize()
            If _BlobIsUsed Then
                If BlobSize < 0 Then BlobSize = 0
                ContentLength64 = BlobSize
            Else
                ContentLength64 = ContentLength64
                If Headers(KsHttpHeaderFields.GenTransferEncoding).ToLower.Contains("chunked") Then
                    Headers(KsHttpHeaderFields.EntContentLength) = String.Empty
                End If
            End If

            SetKeepAliveHeaders()

            For HL As Int32 = 0 To 50
                Line = GetHeaderLine(HL, False)
                If Line.Length > 0 Then strBuilder.AppendLine(Line)
            Next
            strBuilder.AppendLine("")
            Dim ms As New System.IO.MemoryStream
            Dim Dta() As Byte
            Dta = _Enc.GetBytes(strBuilder.ToString)
            ms.Write(Dta, 0, Dta.Length)
            ' The result holds just the status line and headers, with no body.
            Return ms.ToArray
        Catch ex As System.Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Brings the Connection and Keep-Alive headers in line with KeepAliveMaxRequests and
    ''' KeepAliveTimeout before the header lines are written. Both ToTransportData overloads use it.
    ''' </summary>
    Private Sub SetKeepAliveHeaders()
        If HaederContainsHasKeepAlive() Then
            If String.IsNullOrEmpty(Headers(KsHttpHeaderFields.GenKeepAlive)) Then
                ' Connection already names keep-alive but no Keep-Alive header is set. With both
                ' limits at 0 the keep-alive token is dropped; otherwise the header is built. An
                ' existing Keep-Alive header is left as it is.
                If KeepAliveMaxRequests = 0 And KeepAliveTimeout = 0 Then
                    RemoveKeepAliveFromConnection()
                Else
                    Dim KAStr As String = String.Empty
                    If KeepAliveMaxRequests > 0 Then KAStr = "max=" & KeepAliveMaxRequests.ToString
                    ' Example: max 5 with timeout 0 gives "max=5", while max 0 with timeout 15
                    ' gives ", timeout=15", which TrimStart reduces to "timeout=15".
                    If KeepAliveTimeout > 0 Then KAStr &= ", timeout=" & KeepAliveTimeout.ToString
                    KAStr = KAStr.TrimStart(", ".ToCharArray)
                    Headers(KsHttpHeaderFields.GenKeepAlive) = KAStr
                End If
            End If
        Else
            If KeepAliveMaxRequests > 0 Or KeepAliveTimeout > 0 Then
                ' Trimming covers an empty Connection value, so ", Keep-Alive" becomes
                ' "Keep-Alive".
                Dim Con As String = Headers(KsHttpHeaderFields.GenConnection) & ", Keep-Alive"
                Con = Con.Trim(", ".ToCharArray)
                Headers(KsHttpHeaderFields.GenConnection) = Con
                Dim KAStr As String = String.Empty
                If KeepAliveMaxRequests > 0 Then KAStr = "max=" & KeepAliveMaxRequests.ToString
                If KeepAliveTimeout > 0 Then KAStr &= ", timeout=" & KeepAliveTimeout.ToString
                KAStr = KAStr.TrimStart(", ".ToCharArray)
                Headers(KsHttpHeaderFields.GenKeepAlive) = KAStr
            Else
                ' No limits are set but a Keep-Alive header is present, so Connection gets the
                ' Keep-Alive token to match it.
                If Not String.IsNullOrEmpty(Headers(KsHttpHeaderFields.GenKeepAlive)) Then
                    Dim Con As String = Headers(KsHttpHeaderFields.GenConnection)
                    Con &= ", Keep-Alive"
                    Headers(KsHttpHeaderFields.GenConnection) = Con.Trim(", ".ToCharArray)
                End If
            End If
        End If
    End Sub

    Public Function MyClone() As KsHttpResponse
        Try
            ' A BinaryFormatter round trip gives a deep copy of every serializable field, which
            ' depends on the Serializable attribute on the class. Any failure returns Nothing.
            Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim stm As New System.IO.MemoryStream
            bf.Serialize(stm, Me)
            stm.Position = 0
            Return bf.Deserialize(stm)
        Catch ex As System.Exception
        End Try
        Return Nothing
    End Function

End Class
End Namespace
