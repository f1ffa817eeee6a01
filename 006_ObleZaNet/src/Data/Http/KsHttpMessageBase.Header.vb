Imports System.Text
Imports System.IO

Namespace Data.Http
''' <summary>
''' Second half of KsHttpMessageBase: the constructors that set up the header table and the
''' streams, and ParseHeader, which takes the received header apart once its blank line arrived.
''' </summary>
Partial Public Class KsHttpMessageBase

    ''' <summary>Payload above this size moves from memory to a temp file.</summary>
    Private Const cDefSwitchSize As Integer = 1024 * 1024

    Public Sub New()
        Me.New(String.Empty, False)
    End Sub

    Public Sub New(ByVal xTmpPath As String)
        Me.New(xTmpPath, False)
    End Sub

    ''' <summary>
    ''' xTmpPath is the directory for temp files of large payloads; empty means the system temp
    ''' directory. TraceRaw keeps the raw bytes of the message.
    ''' </summary>
    Public Sub New(ByVal xTmpPath As String, ByVal TraceRaw As Boolean)
        _AscEnc = New ASCIIEncoding
        _UtfEnc = New UTF8Encoding
        _Headers = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Me.InitHeaders()
        _HdrStream = New MemoryStream
        _DtaStream = New MemoryStream
        _ChunkStream = New MemoryStream
        _TmpFilePath = (String.Empty & xTmpPath).Trim
        If _TmpFilePath.Length > 0 AndAlso Not _TmpFilePath.EndsWith(Path.DirectorySeparatorChar) Then
            _TmpFilePath &= Path.DirectorySeparatorChar
        End If
        _SwitchSize = cDefSwitchSize
        _CtrlTraceRaw = TraceRaw
        _DictParams = New KsHttpParamDict
        _Method = KsHttpMethods.Unknown
        _StatusMsg = String.Empty
        _ReceivedProtocol = String.Empty
        _UsedProgramm = String.Empty
        _HandlingID = String.Empty
        _complURI = String.Empty
        _URI = String.Empty
        _UriParams = String.Empty
        _Server = String.Empty
        _EpLoc = String.Empty
        _EpRem = String.Empty
        _StartLine = String.Empty
        _trcInitDate = DateTime.UtcNow
    End Sub

    ''' <summary>
    ''' Called with every block while the header is incomplete. Nothing happens until the blank
    ''' line that ends the header is in _HdrStream. Then the start line and the known header
    ''' fields are taken over, and the bytes behind the blank line go on to the body. False (with
    ''' LastError) when the start line cannot be read; the header then stays incomplete.
    ''' </summary>
    Protected Function ParseHeader() As Boolean
        Try
            ParseHeader = True
            Dim bytes() As Byte = _HdrStream.ToArray
            Dim txt As String = _AscEnc.GetString(bytes)
            Dim hEnd As Integer = txt.IndexOf(vbCrLf & vbCrLf)
            If hEnd < 0 Then Return True

            ' Only the header itself stays in _HdrStream.
            Dim hLen As Integer = hEnd + 4
            _HdrStream.SetLength(hLen)
            _HdrStream.Position = hLen

            Dim lines() As String = txt.Substring(0, hEnd).Split(New String() {vbCrLf}, StringSplitOptions.None)
            _StartLine = lines(0)
            If Not Me.HandleStatusLine(_StartLine) Then Return False

            For intRun As Integer = 1 To lines.Length - 1
                Dim cpos As Integer = lines(intRun).IndexOf(":")
                If cpos > 0 Then
                    Dim hName As String = lines(intRun).Substring(0, cpos).Trim
                    ' Fields outside sHdrNames are not kept; the message writes only those.
                    If _Headers.ContainsKey(hName) Then _Headers(hName) = lines(intRun).Substring(cpos + 1).Trim
                End If
            Next

            _CtrlIsChunked = Me.HeaderHasChunked()
            For Each cur As String In Me.HeaderValue(KsHttpHeaderFields.KeepAlive).Split(","c)
                Dim kv() As String = cur.Split("="c)
                If kv.Length = 2 Then
                    Select Case kv(0).Trim.ToLower
                        Case "timeout" : Integer.TryParse(kv(1).Trim, _KeepAliveTimeout)
                        Case "max" : Integer.TryParse(kv(1).Trim, _KeepAliveMax)
                    End Select
                End If
            Next
            Dim retry As String = Me.HeaderValue(KsHttpHeaderFields.RetryAfter)
            If Not Integer.TryParse(retry, _RetryAfterSecs) Then
                DateTime.TryParse(retry, Globalization.CultureInfo.InvariantCulture,
                                  Globalization.DateTimeStyles.AdjustToUniversal, _RetryAfterDate)
            End If
            DateTime.TryParse(Me.HeaderValue(KsHttpHeaderFields.Date), Globalization.CultureInfo.InvariantCulture,
                              Globalization.DateTimeStyles.AdjustToUniversal, _DataDate)
            _HeaderComplete = True

            ' Body bytes that came in the same block as the end of the header.
            Dim rest As Integer = bytes.Length - hLen
            Dim body(Math.Max(rest, 0) - 1) As Byte
            If rest > 0 Then Array.Copy(bytes, hLen, body, 0, rest)
            If _CtrlIsChunked Then
                Dim SurPlus As Integer = 0
                _ChunkStream.Position = _ChunkStream.Length
                _ChunkStream.Write(body, 0, rest)
                Return Me.prctParseChunked(SurPlus)
            End If
            Dim contentLen As Long = Me.GetContentLen
            If rest > contentLen Then rest = CInt(contentLen)
            If rest > 0 AndAlso Not Me.AddToDataStream(body, rest) Then Return False
            _DataComplete = (_DtaStream.Length >= contentLen) Or (_Method = KsHttpMethods.Head) Or _CtrlReceiveOnlyHeader
        Catch ex As Exception
            _LastErr = New KsDataClassError(ex, "KsHttpMessageBase.ParseHeader")
            Return False
        End Try
    End Function

End Class
End Namespace
