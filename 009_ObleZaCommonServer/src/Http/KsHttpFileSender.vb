' Uploads a file to an HTTP server with PUT, sends a caller-built HTTP request, or probes a server
' with a short POST, all over one KsTcpConn. The connection is kept between calls and reused while
' host, port and SSL still match. Each public entry point first refuses to start while IsWorking
' is true. It then builds a KsHttpRequest, connects or reconnects, and either runs a worker method
' on a background thread or calls it directly. Each worker stores its outcome in _RetCode, _RetMsg
' and _Resp, clears _MyThread as its last step and resets _StopWork, and IsReady polls for that.
' StopSend and Dispose end a running transfer by setting _StopWork, which the send and receive
' loops check between blocks.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports System.Threading

Imports ObleZa.Common.Server.HTTPv2
Imports ObleZa.Common.Server.Http.KsHttpMethods
Imports ObleZa.Common.Server.Http.KsHttpHeaderFields

Namespace Http

    ''' <summary>
    ''' Class to send files to a HTTP-Server with username and password
    ''' </summary>

    Public Class KsHttpFileSender
        Implements IDisposable

        ''' <summary>
        ''' Max file size before multipart request (on in one transmit)
        ''' </summary>

        Private Const cMaxReqstSize As Integer = 104857600

        ''' <summary>
        ''' Client name sent as user agent
        ''' </summary>

        Private Const cClntName As String = "OBLEZA Dateisender Vers.: "

        ''' <summary>
        ''' Chooses how SendFile transfers the file: AutoMode picks by file length against
        ''' cMaxReqstSize, OneTransmit always runs DoWorkSmal, and MultiPartRequest always runs
        ''' DoWorkBig.
        ''' </summary>
        Public Enum KsHttpSendFileModes

            ''' <summary>
            ''' Uses DoWorkBig when the open file stream is at least cMaxReqstSize bytes long, so a
            ''' file of exactly that length already goes the multipart way because the test is
            ''' &gt;=.
            ''' </summary>
            AutoMode
            ''' <summary>
            ''' Sends the whole file as one PUT whose body is chunk-encoded in 10240-byte blocks.
            ''' </summary>
            OneTransmit
            ''' <summary>
            ''' Sends the file as several PUT requests of at most 20971520 bytes each, each carrying
            ''' a Content-Range header.
            ''' </summary>
            MultiPartRequest

        End Enum

        ''' <summary>
        ''' Passed to KsSvrHelpers.GetSourceName to build the prefix of every log entry, and also
        ''' written into the dispose trace entries.
        ''' </summary>
        Private _instanceID As String = Guid.NewGuid.ToString
        ''' <summary>
        ''' Cooperative stop flag that StopSend and Dispose set. The send and receive loops check it
        ''' between blocks, and each worker resets it to False only after clearing _MyThread.
        ''' </summary>
        Private _StopWork As Boolean = False
        ''' <summary>
        ''' A default wrapper is always present, so the logger-typed constructors only plug a logger
        ''' into it and never leave _Logger as Nothing.
        ''' </summary>
        Private _Logger As New KsTcpSvrCommLogWrapper
        ''' <summary>
        ''' Is not Nothing while a worker thread runs. Workers set it to Nothing as their
        ''' last-but-one step, and IsWorking, IsReady, StopSend and Dispose all poll this field.
        ''' </summary>
        Private _MyThread As Thread

        ''' <summary>
        ''' Declared but not read or written by any code in this class.
        ''' </summary>
        Private _TrnfFile As FileInfo

        ''' <summary>
        ''' Result of the last operation: an HTTP status code, or -1 internal error, -2 stopped, -3
        ''' timeout, -4 incomplete response, -5 send failed or -6 receive failed. The negative codes
        ''' are only ones the workers set.
        ''' </summary>
        Private _RetCode As Integer
        Private _RetMsg As String = String.Empty

        ''' <summary>
        ''' Declared here, but every method works on its URL parameter or on the request object
        ''' instead of this field.
        ''' </summary>
        Private _URL As String = String.Empty

        ''' <summary>
        ''' Trimmed copies of the SendFile credentials. The Authorization header is added only when
        ''' neither of them is empty.
        ''' </summary>
        Private _UserNme As String = String.Empty
        Private _UserPwd As String = String.Empty

        ''' <summary>
        ''' Set to True by the public SendRequest, False by ServerAvailable and the caller's choice
        ''' by SendFile. GetResponse and DoWorkSmal disconnect after the reply when it is False.
        ''' </summary>
        Private _KeepAlive As Boolean = True

        ''' <summary>
        ''' Only DoWorkSmal and DoWorkBig branch on it, and SendFile always sets PUT before starting
        ''' them.
        ''' </summary>
        Private _Method As KsHttpMethods

        ''' <summary>
        ''' Connection kept between operations. Its timeouts are set only when it is created, so a
        ''' reused connection keeps the timeouts of whichever method created it (3000 ms for
        ''' requests and probes, 5000/11000 ms for file sends).
        ''' </summary>
        Private _TcpHdle As KsTcpConn

        ''' <summary>
        ''' Holds either the uploaded file opened by SendFile or a MemoryStream over a request body
        ''' in DoSendHttpReq. The worker that used it closes it and sets it to Nothing.
        ''' </summary>
        Private _DataStrm As Stream

        ''' <summary>
        ''' Last response received. GetResponse replaces it, and the private SendRequest disposes it
        ''' before each send, so callers must read it through IsReady or the public SendRequest
        ''' before starting the next operation.
        ''' </summary>
        Private _Resp As KsHttpResponse
        Private _Rqst As KsHttpRequest

        ''' <summary>
        ''' Callback for the public SendRequest. When it is set, the request runs on a background
        ''' thread and the callback receives _Resp when the request finishes.
        ''' </summary>
        Private _AsyncDel As KsHttpFSsendCompl

        ''' <summary>
        ''' Path that ServerAvailable puts after the scheme, host and port of the probed server.
        ''' </summary>
        Private ReadOnly _IsAvailURL As String = "/IsAvail"

        Private _IsSending As Boolean
        Private _IsReceiving As Boolean
        ''' <summary>
        ''' Idle time in milliseconds that DoWorkSmal waits for more response bytes. GetResponse
        ''' uses its own fixed 60000 ms instead.
        ''' </summary>
        Private _RespTimeOut As Integer = 10000
        Private _Isdisposed As Boolean = False
        ''' <summary>
        ''' Set at the start of Dispose, before any cleanup, so IsWorking already refuses new work
        ''' while disposal is still waiting for the worker thread.
        ''' </summary>
        Private _Disposing As Boolean = False

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Replaces the default log wrapper with the given one. A Nothing argument keeps the
        ''' default.
        ''' </summary>
        Public Sub New(ByVal Logger As KsTcpSvrCommLogWrapper)

            If Logger IsNot Nothing Then

                _Logger = Logger

            End If

        End Sub

        ''' <summary>
        ''' Attaches the logger to the default wrapper rather than replacing the wrapper, as the
        ''' next three overloads also do for their logger kinds.
        ''' </summary>
        Public Sub New(ByVal Logger As KsTcpSvrCommonLogger)

            _Logger.Logger = Logger

        End Sub

        Public Sub New(ByVal Logger As IKsDexLogger)

            _Logger.LoggerDex = Logger

        End Sub

        Public Sub New(ByVal Logger As IKsDx2Logger)

            _Logger.LoggerDx2 = Logger

        End Sub

        Public Sub New(ByVal Logger As IKsHttpLogger)

            _Logger.LoggerHttp = Logger

        End Sub

        ''' <summary>
        ''' True while a worker thread exists, a stop is pending, or the instance is disposing or
        ''' disposed. Every public start method refuses to run while it is true, so at most one
        ''' operation runs per instance, and a disposed instance refuses all work.
        ''' </summary>
        Public Function IsWorking() As Boolean

            Return _MyThread IsNot Nothing Or _StopWork Or _Disposing Or _Isdisposed

        End Function

        Public Function ServerAvailable(ByVal Server As String, ByVal Port As Integer,
                                        ByVal SSL As Boolean, ByRef Data As String) As Boolean

            Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

            Try

                ServerAvailable = True

                Dim tUrl As String = String.Empty

                If SSL Then

                    If Port < 1 Or Port > 65535 Then
                        Port = 443
                    End If

                    tUrl = "HTTPS://" + Server + ":" + Port.ToString + _IsAvailURL

                Else

                    If Port < 1 Or Port > 65535 Then
                        Port = 80
                    End If

                    tUrl = "HTTP://" + Server + ":" + Port.ToString + _IsAvailURL

                End If

                ' The URL overload removes the path again and appends _IsAvailURL itself, so the
                ' path added here is replaced rather than doubled.
                ServerAvailable = ServerAvailable(tUrl, Data)

            Catch ex As Exception

                _Logger.AddErrorEntry(tHdr, ex)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Probes a server synchronously on the caller's thread. It sends a bodiless POST to
        ''' _IsAvailURL without keep-alive and returns True only for status 200, in which case Data
        ''' receives the UTF-8 response body. Any other status, a failed connect or send, or an
        ''' exception returns False and leaves Data unchanged.
        ''' </summary>
        Public Function ServerAvailable(ByVal URL As String, ByRef Data As String) As Boolean

            Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

            Try

                ServerAvailable = True

                ' Checked before any shared field is changed, so a refused call leaves a running
                ' transfer untouched.
                If IsWorking() Then

                    _Logger.AddErrorEntry(tHdr, New ApplicationException("Instance is already working"))
                    Return False

                End If

                ' Calculation KeepAlive flag

                _KeepAlive = False

                ' Calculation method

                _Method = POST

                ' Calculation host and port

                URL = String.Concat(String.Empty, URL).Trim

                ' This temporary request object is only used to split the URL into host, port and
                ' URI, and is disposed straight away.
                Dim tRqst As New KsHttpRequest

                Dim tHost As String = String.Empty
                Dim tPort As Integer = 0

                Dim tSSL As Boolean = URL.ToUpper.Trim.StartsWith("HTTPS://")

                Dim tURI As String = String.Empty

                With tRqst

                    .TotalRequestURL = URL
                    tHost = .GetServerOfTotReqStr
                    tPort = .GetPortOfTotReqStr
                    ' Drops as many trailing characters as the URI part reported by
                    ' GetUriOfTotReqStr, keeping only the scheme, host and port, so whatever path
                    ' the caller gave is replaced by _IsAvailURL.
                    tURI = URL.Substring(0, URL.Length - .GetUriOfTotReqStr.Length)

                    .Dispose()

                End With

                tRqst = Nothing

                tURI = tURI + _IsAvailURL

                ' Calculation request

                _Rqst = New KsHttpRequest

                With _Rqst

                    .TotalRequestURL = tURI

                    .Method = _Method

                    .Headers(KsHttpHeaderFields.Receiver_UserAgent) =
                        cClntName + My.Application.Info.Version.ToString(4)

                    .Host = .GetServerOfTotReqStr
                    .URI = .GetUriOfTotReqStr

                    .KeepAlive = _KeepAlive

                End With

                ' Build connection to mentioned server

                If _TcpHdle Is Nothing Then

                    _TcpHdle = New KsTcpConn

                    ' These short timeouts apply only when this call creates the connection. An
                    ' existing connection to the same host keeps its earlier timeouts.
                    _TcpHdle.ReceiveTimeOut = 3000
                    _TcpHdle.SendTimeOut = 3000

                    If Not _TcpHdle.Connect(tHost, tPort, tSSL) Then

                        _Logger.AddErrorEntry(tHdr, New ApplicationException("Connect with host """ +
                            tHost + """ at port """ + tPort.ToString + """ failed"))
                        Return False

                    End If

                Else

                    With _TcpHdle

                        ' The connection is reused only if host, port and SSL all match and it is
                        ' still connected. Otherwise the same object is disconnected and connected
                        ' to the new target.
                        If Not (.Host = tHost) Or Not (.Port = tPort) Or
                            Not (.SSL = tSSL) Or Not .IsConnected Then

                            ' Old host data are different -> reconnect
                            .Disconnect()

                            If Not _TcpHdle.Connect(tHost, tPort, tSSL) Then

                                _Logger.AddErrorEntry(tHdr, New ApplicationException("Reconnect with host """ +
                                    tHost + """ at port """ + tPort.ToString + """ failed"))
                                Return False

                            End If

                        End If

                    End With

                End If

                ' Send data

                If SendRequest(Nothing, _Rqst.ToTransportData(True), False) Then

                    ' tRetCode and tRetMsg are filled only by GetResponse and the branches below.
                    ' Only Data and the return value reach the caller.
                    Dim tRetCode As Integer = 0
                    Dim tRetMsg As String = String.Empty
                    Dim tResp As New KsHttpResponse

                    With tResp

                        .StatusCode = 0

                    End With

                    ' GetResponse returns True even after a timeout (code -3) or an incomplete
                    ' reply (code -4), so the status check below is what decides the result.
                    If GetResponse(tResp, tRetCode, tRetMsg) Then

                        ' Only exactly 200 counts as available. Other 2xx codes return False.
                        If tRetCode = 200 Then

                            If tResp IsNot Nothing Then
                                tRetMsg = tResp.ContentUTF8
                                Data = tRetMsg
                                Return True
                            End If

                        Else

                            If tResp IsNot Nothing Then
                                tRetCode = tResp.StatusCode
                                tRetMsg = tResp.ContentUTF8
                            End If

                            Return False

                        End If

                    Else

                        Return False

                    End If

                Else

                    Return False

                End If

            Catch ex As Exception

                _Logger.AddErrorEntry(tHdr, ex)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Sends a caller-built request. With AsyncDel set, a background thread runs DoSendHttpReq,
        ''' the call returns True at once, and Response is left unchanged because the result goes to
        ''' the callback. Without it, the request runs on the caller's thread and Response receives
        ''' _Resp. A failed connect yields StatusCode -99 and an exception yields -1. Request must
        ''' not be Nothing; a Nothing Request raises an exception and ends in the -1 response.
        ''' </summary>
        Public Function SendRequest(ByVal Request As KsHttpRequest, ByRef Response As KsHttpResponse,
                                    ByVal AsyncDel As KsHttpFSsendCompl) As Boolean

            Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

            Try

                SendRequest = True

                ' A refused call returns False without assigning Response, so a caller must not
                ' read Response in that case.
                If IsWorking() Then

                    _Logger.AddErrorEntry(tHdr, New ApplicationException("Instance is already working"))
                    Return False

                End If

                ' Stored before the connection is attempted. DoSendHttpReq later decides by this
                ' field alone whether to invoke a callback.
                _AsyncDel = AsyncDel

                ' Calculation KeepAlive flag

                _KeepAlive = True

                ' Calculation quest data

                Dim tHost As String = String.Empty
                Dim tPort As Integer = 0
                Dim tSSL As Boolean = Request.TotalRequestURL.ToUpper.Trim.StartsWith("HTTPS://")

                With Request

                    tHost = .GetServerOfTotReqStr
                    tPort = .GetPortOfTotReqStr

                End With

                ' Save request

                _Rqst = Request

                ' Build connection to mentioned server

                If _TcpHdle Is Nothing Then

                    _TcpHdle = New KsTcpConn

                    _TcpHdle.ReceiveTimeOut = 3000
                    _TcpHdle.SendTimeOut = 3000

                    If Not _TcpHdle.Connect(tHost, tPort, tSSL) Then

                        _Logger.AddErrorEntry(tHdr, New ApplicationException("Connect with host """ +
                            tHost + """ at port """ + tPort.ToString + """ failed"))

                        ' Connection failures are reported through the response object, unlike
                        ' SendFile and ServerAvailable, which only log the failure and return
                        ' False.
                        Response = New KsHttpResponse

                        With Response

                            .StatusCode = -99
                            .StatusMsg = "Connection not established!"

                        End With

                        Return False

                    End If

                Else

                    With _TcpHdle

                        If Not (.Host = tHost) Or Not (.Port = tPort) Or
                            Not (.SSL = tSSL) Or Not .IsConnected Then

                            ' Old host data are different -> reconnect
                            .Disconnect()

                            If Not _TcpHdle.Connect(tHost, tPort, tSSL) Then

                                _Logger.AddErrorEntry(tHdr, New ApplicationException("Reconnect with host """ +
                                    tHost + """ at port """ + tPort.ToString + """ failed"))

                                Response = New KsHttpResponse

                                With Response

                                    .StatusCode = -99
                                    .StatusMsg = "Connection not established!"

                                End With

                                Return False

                            End If

                        End If

                    End With

                End If

                ' Start thread

                If _AsyncDel IsNot Nothing Then

                    ' The thread is a background thread, so it does not keep the process alive.
                    ' The caller learns of completion through AsyncDel or IsReady.
                    _MyThread = New Thread(AddressOf DoSendHttpReq)
                    _MyThread.IsBackground = True
                    _MyThread.Start()

                Else

                    ' Runs on the caller's thread with _MyThread still Nothing, so IsWorking stays
                    ' False while it runs. After it ends, _Resp already holds the response or a
                    ' synthetic -5/-6 response.
                    DoSendHttpReq()

                    Response = _Resp

                End If

            Catch ex As Exception

                _Logger.AddErrorEntry(tHdr, ex)

                ' The error is reported both in Response (-1) and in the False return value.
                Response = New KsHttpResponse

                With Response

                    .StatusCode = -1
                    .StatusMsg = "Internal error!"

                End With

                Return False

            End Try

        End Function

        ''' <summary>
        ''' Starts an asynchronous PUT upload and returns True once the worker thread has started.
        ''' The upload result is fetched later with IsReady. A missing source file, a failed connect
        ''' or any exception returns False, and no thread is started in those cases.
        ''' </summary>
        Public Function SendFile(ByVal File As FileInfo, ByVal URL As String, ByVal UserName As String,
                                 ByVal UserPwd As String, ByVal KeepAlive As Boolean,
                                 ByVal SendMode As KsHttpSendFileModes) As Boolean

            Dim tHdr As String = String.Concat(KsSvrHelpers.GetSourceName(_instanceID), ": ")

            Try

                SendFile = True

                If IsWorking() Then

                    _Logger.AddErrorEntry(tHdr, New ApplicationException("Instance is already working"))
                    Return False

                End If

                ' Checked before any shared field is changed, so a missing file leaves the
                ' previous settings intact.
                If Not File.Exists Then

                    _Logger.AddErrorEntry(tHdr, New ApplicationException("Sourcefile not exists (""" + File.FullName + """)"))
                    Return False

                End If

                ' Calculation user data

                _UserNme = String.Concat(String.Empty, UserName).Trim
                ' Whitespace around the credentials is trimmed, so a password of only spaces
                ' counts as empty and no Authorization header is sent.
                _UserPwd = String.Concat(String.Empty, UserPwd).Trim

                ' Calculation KeepAlive flag

                _KeepAlive = KeepAlive

                ' Calculation method

                _Method = PUT

                ' Calculation host and port

                URL = String.Concat(String.Empty, URL).Trim

                ' This temporary request object only extracts host and port from the URL and is
                ' disposed at once; _Rqst is built separately below.
                Dim tRqst As New KsHttpRequest

                Dim tHost As String = String.Empty
                Dim tPort As Integer = 0

                Dim tSSL As Boolean = URL.ToUpper.Trim.StartsWith("HTTPS://")

                With tRqst

                    .TotalRequestURL = URL
                    tHost = .GetServerOfTotReqStr
                    tPort = .GetPortOfTotReqStr

                    .Dispose()

                End With

                tRqst = Nothing

                ' (Re-)open data stream

                If Not _DataStrm Is Nothing Then

                    _Logger.AddTraceEntry(tHdr + "Old datastream found!")

                    Try

                        _DataStrm.Close()

                    Catch ex As Exception

                    End Try

                    Try

                        _DataStrm.Dispose()

                    Catch ex As Exception

                    End Try

                    _DataStrm = Nothing

                End If

                ' FileShare.ReadWrite lets other processes keep reading and writing the file
                ' during the upload. The stream length is read again in DoWorkBig, so a growing
                ' file changes where the range loop stops.
                _DataStrm = File.Open(FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

                ' Calculation request

                _Rqst = New KsHttpRequest

                With _Rqst

                    .TotalRequestURL = URL

                    .Method = _Method

                    .Headers(KsHttpHeaderFields.Receiver_UserAgent) =
                        cClntName + My.Application.Info.Version.ToString(4)

                    .Host = .GetServerOfTotReqStr
                    .URI = .GetUriOfTotReqStr

                    .KeepAlive = _KeepAlive
                    .ContentType = "xapplication/binary"

                    ' The header is added only when both credentials are non-empty. Its value is
                    ' "Basic " followed by the Base64 form of the UTF-8 bytes of "name:password";
                    ' for example name "a" and password "b" give "Basic YTpi".
                    If Not (String.IsNullOrEmpty(_UserNme) Or String.IsNullOrEmpty(_UserPwd)) Then

                        .Headers(KsHttpHeaderFields.General_Authorization) =
                            "Basic " + Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(String.Concat(_UserNme, ":", _UserPwd)))

                    End If

                    ' Chunked transfer encoding is required here because both worker methods write
                    ' the body as hex-length-prefixed chunks rather than with a Content-Length.
                    If _Method = PUT Then

                        .Headers(KsHttpHeaderFields.Entity_TransferEncoding) = "chunked"

                    End If

                End With

                ' Build connection to mentioned server

                If _TcpHdle Is Nothing Then

                    _TcpHdle = New KsTcpConn

                    ' File transfers get longer timeouts than requests, but only when this call
                    ' creates the connection. StopSend waits up to the larger of the two values.
                    _TcpHdle.ReceiveTimeOut = 5000
                    _TcpHdle.SendTimeOut = 11000

                    If Not _TcpHdle.Connect(tHost, tPort, tSSL) Then

                        _Logger.AddErrorEntry(tHdr, New ApplicationException("Connect with host """ +
                            tHost + """ at port """ + tPort.ToString + """ failed"))
                        Return False

                    End If

                Else

                    With _TcpHdle

                        If Not (.Host = tHost) Or Not (.Port = tPort) Or
                            Not (.SSL = tSSL) Or Not .IsConnected Then

                            ' Old host data are different -> reconnect
                            .Disconnect()

                            If Not _TcpHdle.Connect(tHost, tPort, tSSL) Then

                                _Logger.AddErrorEntry(tHdr, New ApplicationException("Reconnect with host """ +
                                    tHost + """ at port """ + tPort.ToString + """ failed"))
                                Return False

                            End If

                        End If

                    End With

                End If

                ' Make decision

                Select Case SendMode

                    Case KsHttpSendFileModes.AutoMode

                        ' The length is measured on the stream just opened, so the choice reflects
                        ' the file size at this moment.
                        If _DataStrm.Length >= cMaxReqstSize Then

                            _MyThread = New Thread(AddressOf DoWorkBig)

                        Else

                            _MyThread = New Thread(AddressOf DoWorkSmal)

                        End If

                    Case KsHttpSendFileModes.MultiPartRequest

                        _MyThread = New Thread(AddressOf DoWorkBig)

                    Case KsHttpSendFileModes.OneTransmit

                        _MyThread = New Thread(AddressOf DoWorkSmal)

                End Select

                ' Background thread, so a running upload does not keep the process alive. The
                ' method returns True right after Start, before any byte is sent.
                _MyThread.IsBackground = True
                _MyThread.Start()

            Catch ex As Exception

                _Logger.AddErrorEntry(tHdr, ex)
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Returns True once no worker thread remains and hands out the stored result codes. While
        ''' a worker still runs it returns False and leaves RetCode and RetMsg unchanged.
        ''' </summary>
        Public Function IsReady(ByRef RetCode As Integer, ByRef RetMsg As String) As Boolean

            Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

            Try

                If _MyThread Is Nothing Then

                    RetCode = _RetCode
                    RetMsg = _RetMsg

                    Return True

                Else

                    ' Assigning the function name instead of returning keeps False as the result
                    ' without touching the ByRef arguments.
                    IsReady = False

                End If

            Catch ex As Exception

                ' An unexpected error counts as ready with code -99, so a polling loop on IsReady
                ' ends in that case too.
                RetCode = -99
                Return True

            End Try

        End Function

        ''' <summary>
        ''' Same as the two-argument form but also returns _Resp. Between workers this may be
        ''' Nothing or the response of an earlier operation, because the result codes and the
        ''' response are stored separately.
        ''' </summary>
        Public Function IsReady(ByRef RetCode As Integer, ByRef RetMsg As String,
                                ByRef Response As KsHttpResponse) As Boolean

            Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

            Try

                If _MyThread Is Nothing Then

                    RetCode = _RetCode
                    RetMsg = _RetMsg
                    Response = _Resp

                    Return True

                Else

                    IsReady = False

                End If

            Catch ex As Exception

                RetCode = -99
                Return True

            End Try

        End Function

        ''' <summary>
        ''' Asks the running operation to stop and waits for it. It returns True when nothing is
        ''' running, when a stop or dispose is already in progress, or when the worker ends within
        ''' the wait time. It returns False if the worker is still running when the wait time
        ''' expires.
        ''' </summary>
        Public Function StopSend() As Boolean

            Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

            Try

                StopSend = True

                If Not IsWorking() Then

                    Return True

                End If

                ' A second StopSend while one is pending returns True at once without waiting, so
                ' only the first caller blocks.
                If IsDisposed Or IsDisposing Or _StopWork Then

                    Return True

                End If

                _StopWork = True

                ' Covers the worker finishing between the IsWorking check and here. No worker
                ' remains to reset the flag, and IsWorking would otherwise stay True.
                If _MyThread Is Nothing Then
                    _StopWork = False
                End If

                Dim tStartedAt As Date = Date.UtcNow
                Dim tNowTime As Date
                Dim tDuration As TimeSpan
                Dim tTimeout As Boolean

                ' Calculate wait time

                Dim tWaitTime As Integer = 1000

                ' The wait time is the larger of the connection's two timeouts, for example 11000
                ' ms after SendFile created the connection. Without a connection it is 1000 ms.
                If Not _TcpHdle Is Nothing Then

                    tWaitTime = _TcpHdle.ReceiveTimeOut

                    If _TcpHdle.SendTimeOut > tWaitTime Then

                        tWaitTime = _TcpHdle.SendTimeOut

                    End If

                End If

                ' Wait for server travel process (if any)

                Do

                    tNowTime = Date.UtcNow
                    tDuration = tNowTime.Subtract(tStartedAt)
                    tTimeout = tDuration.TotalMilliseconds > tWaitTime

                    Thread.Sleep(10)

                Loop Until Not IsWorking() Or tTimeout

                ' A worker that ends in the same poll step as the timeout still counts as stopped
                ' only if IsWorking is already False.
                StopSend = Not (tTimeout Or IsWorking())

            Catch ex As Exception

                _Logger.AddErrorEntry(tHdr, ex)

                Return False

            End Try

        End Function

        ''' <summary>
        ''' False as soon as disposal starts, even if a worker is still in its send loop.
        ''' </summary>
        Public ReadOnly Property IsSending() As Boolean
            Get
                Return (_IsSending And Not (IsDisposed Or IsDisposing))
            End Get
        End Property

        Public ReadOnly Property IsReceiving() As Boolean
            Get
                Return (_IsReceiving And Not (IsDisposed Or IsDisposing))
            End Get
        End Property

        ''' <summary>
        ''' Uploads the whole file in one PUT request. It sends the headers, then the file in
        ''' 10240-byte chunks each prefixed with its hex length, then the terminating bytes. It then
        ''' collects the reply and stores the code in _RetCode and _RetMsg. It runs on the thread
        ''' started by SendFile and always ends by closing the file stream and clearing _MyThread
        ''' and then _StopWork in that order.
        ''' </summary>
        Private Sub DoWorkSmal()

            Dim tHdr As String = String.Concat(KsSvrHelpers.GetSourceName(_instanceID), ": ")

            Try

                ' Build chunk ending for chunked data transfer

                Dim tBuffer(10239) As Byte
                ' Only this array's last two bytes are sent after each chunk, and the whole array
                ' is sent once after the last chunk to end the chunked body.
                Dim tChunkHdr() As Byte = New Byte() {48, 13, 10, 13, 10}

                ' Dispose old data

                If Not _Resp Is Nothing Then

                    _Resp.Dispose()
                    _Resp = Nothing

                End If

                ' Send request data

                _IsSending = True

                If _Method = PUT Then

                    ' Send data in chunks

                    _Rqst.Headers(KsHttpHeaderFields.Entity_TransferEncoding) = "chunked"

                    ' The chunked header is sent on its own first; the loop below writes the body
                    ' afterwards.
                    Dim tRqstData() As Byte = _Rqst.ToTransportData(True)

                    If Not _StopWork Then

                        If Not _TcpHdle.SendData(tRqstData) Then

                            If _TcpHdle.HasException Then

                                Throw _TcpHdle.LastException

                            Else

                                Throw New ApplicationException("Sending of haederdata (chunked) failed")

                            End If

                        End If

                        ' Send data

                        ' Read data and convert data to ASCII string

                        Dim tReadBytes As Integer = 0

                        ' Starts at position 0 whatever the stream position was, so the whole file
                        ' is always sent.
                        _DataStrm.Position = 0

                        Dim tDtSize As Long = _DataStrm.Length
                        Dim tDtPrcd As Long = -1

                        Dim tChnkdata As MemoryStream = Nothing

                        Dim tTextConv As New System.Text.ASCIIEncoding
                        Dim tLenStr As String = String.Empty

                        Do

                            ' The start position of each chunk is kept only for the error messages
                            ' below.
                            tDtPrcd = _DataStrm.Position
                            tReadBytes = _DataStrm.Read(tBuffer, 0, tBuffer.Length)

                            tChnkdata = New MemoryStream

                            ' The chunk length is written in hex, for example 10240 bytes become
                            ' "2800" and 4520 bytes become "11A8".
                            tLenStr = tReadBytes.ToString("X") + vbCrLf

                            tChnkdata.Write(tTextConv.GetBytes(tLenStr), 0, tTextConv.GetByteCount(tLenStr))
                            tChnkdata.Write(tBuffer, 0, tReadBytes)
                            ' The chunk is assembled into one MemoryStream so that length line,
                            ' data and trailer go out in a single SendData call.
                            tChnkdata.Write(tChunkHdr, 3, 2)

                            ' A zero-byte read builds no chunk to send. This happens when the file
                            ' length is an exact multiple of 10240, for example 20480 bytes gives
                            ' reads of 10240, 10240 and then 0.
                            If tReadBytes > 0 Then

                                If Not _TcpHdle.SendData(tChnkdata.ToArray, 0, CInt(tChnkdata.Length)) Then

                                    If _TcpHdle.HasException Then

                                        _Logger.AddErrorEntry(tHdr, New ApplicationException("Sending of chunked data failed (pos.: " _
                                                                                                 & tDtPrcd.ToString("#,##0") _
                                                                                                 & " of " _
                                                                                                 & tDtSize.ToString("#,##0") + ") - see next exception too!"))

                                        Throw _TcpHdle.LastException

                                    Else

                                        Throw New ApplicationException("Sending of chunked data failed (pos.: " _
                                                                           & tDtPrcd.ToString("#,##0") _
                                                                           & " of " _
                                                                           & tDtSize.ToString("#,##0") + ")")

                                    End If

                                End If

                            End If

                            tChnkdata.Dispose()

                        Loop Until tReadBytes < tBuffer.Length Or _StopWork

                        ' The closing terminator is skipped after a stop, so the server never
                        ' receives a complete body in that case.
                        If Not _StopWork Then

                            ' A 25000-byte file goes out as chunks of 10240, 10240 and 4520 bytes;
                            ' the 4520-byte read ends the loop and this terminator follows.
                            If Not _TcpHdle.SendData(tChunkHdr, 0, 5) Then

                                If _TcpHdle.HasException Then

                                    _Logger.AddErrorEntry(tHdr, New ApplicationException("Sending of chunked data failed (pos.: " _
                                                                                             & tDtPrcd.ToString("#,##0") _
                                                                                             & " of " _
                                                                                             & tDtSize.ToString("#,##0") + ") - see next exception too!"))

                                    Throw _TcpHdle.LastException

                                Else

                                    Throw New ApplicationException("Sending of chunked data failed (pos.: " _
                                                                       & tDtPrcd.ToString("#,##0") _
                                                                       & " of " _
                                                                       & tDtSize.ToString("#,##0") + ")")

                                End If

                            End If

                        End If

                    End If

                    ' End data in chunks

                Else

                    ' Send data at once

                    Dim tRqstData() As Byte = _Rqst.ToTransportData

                    ' This branch sends the request in one piece with the plain ToTransportData
                    ' form. SendFile always sets PUT, so its uploads take the chunked branch
                    ' above.
                    If Not _StopWork Then

                        If Not _TcpHdle.SendData(tRqstData) Then

                            If _TcpHdle.HasException Then

                                Throw _TcpHdle.LastException

                            Else

                                Throw New ApplicationException("Sending of data failed")

                            End If

                        End If

                    End If

                    ' End data at once

                End If

                _IsSending = False

                ' Receive answer

                _IsReceiving = True

                Dim tTotSndBytes As Long = _TcpHdle.TotalBytesSent
                Dim tResp As New KsHttpResponse

                Dim tStartedAt As Date = Date.UtcNow
                Dim tNowTime As Date
                Dim tDuration As TimeSpan

                Dim tReadByte As Integer = 0
                Dim tCRState As KsMsgReceiveState
                Dim tTimeout As Boolean

                Do

                    ' ReceiveData reports read bytes through tReadByte. A False return means a
                    ' connection error and ends the worker through the Catch with code -1.
                    If Not _TcpHdle.ReceiveData(tBuffer, 0, tReadByte) Then

                        If _TcpHdle.HasException Then

                            Throw _TcpHdle.LastException

                        Else

                            Throw New ApplicationException("Receiving of data failed")

                        End If

                    End If

                    If tReadByte > 0 Then

                        ' Each batch of received bytes restarts the timer, so _RespTimeOut limits
                        ' the idle gap between batches rather than the total reply time.
                        tStartedAt = Date.UtcNow

                        ' The response parser receives only the bytes read in this pass, as a
                        ' Base64 string, for example 3 bytes become 4 characters.
                        tCRState = tResp.AddReceivedData(Convert.ToBase64String(tBuffer, 0, tReadByte))

                    Else

                        ' Read nothing -> test on timeout

                        tNowTime = Date.UtcNow
                        tDuration = tNowTime.Subtract(tStartedAt)

                        ' With the default of 10000, the loop gives up after more than 10 seconds
                        ' without a single received byte.
                        tTimeout = tDuration.TotalMilliseconds > _RespTimeOut

                        Thread.Sleep(10)

                    End If

                Loop Until _StopWork Or tCRState = KsMsgReceiveState.ContentCorrect Or tCRState = KsMsgReceiveState.ContentTooLong Or tTimeout

                ' Handle result

                If tTimeout Then

                    tNowTime = Date.UtcNow
                    tDuration = tNowTime.Subtract(tStartedAt)

                    Dim tMsg As String = tDuration.ToString

                    ' On timeout the partial response is discarded and _Resp keeps Nothing,
                    ' because it was cleared before sending.
                    _RetCode = -3
                    _RetMsg = "Timeout"

                ElseIf tCRState = KsMsgReceiveState.ContentCorrect Or tCRState = KsMsgReceiveState.ContentTooLong Then

                    ' ContentTooLong is treated like a complete reply, so the status code parsed
                    ' so far becomes the result.
                    _RetCode = tResp.StatusCode
                    _RetMsg = tResp.StatusMsg

                    _Resp = tResp

                ElseIf Not _StopWork Then

                    ' Reached only when the loop ended for none of the listed reasons and no stop
                    ' was requested; a stop leaves the codes for the -2 step after the Try.
                    _RetCode = -4
                    _RetMsg = String.Empty

                End If

                ' Close connection

                If Not tResp.KeepAlive Or Not _KeepAlive Or _StopWork Or tTimeout Then

                    ' The connection stays open for the next call only if the server, the caller
                    ' and the outcome all allow keep-alive.
                    _TcpHdle.Disconnect()

                End If

                ' _Rqst was built by SendFile, so it is owned by this instance and disposed here.
                If Not _Rqst Is Nothing Then

                    _Rqst.Dispose()

                End If

            Catch ex As Exception

                _Logger.AddErrorEntry(tHdr, ex)

                _RetCode = -1
                _RetMsg = "Internal error"

                ' After any failure the connection is discarded entirely, so the next operation
                ' creates a new KsTcpConn with fresh timeouts.
                If Not _TcpHdle Is Nothing Then

                    Try

                        _TcpHdle.Dispose()

                    Catch ex2 As Exception

                        _Logger.AddErrorEntry(tHdr, ex2)

                    End Try

                    _TcpHdle = Nothing

                End If

            End Try

            ' A pending stop overrides any earlier result, including a successful status, with -2
            ' and discards the connection.
            If _StopWork Then

                _RetCode = -2

                If Not _TcpHdle Is Nothing Then

                    If Not _TcpHdle.IsDisposed Then

                        Try

                            _TcpHdle.Dispose()

                        Catch ex2 As Exception

                        End Try

                        _TcpHdle = Nothing

                    End If

                End If

            End If

            ' The file stream is closed on every path, success, failure or stop, so the file is
            ' not held open after the worker ends.
            If Not _DataStrm Is Nothing Then

                Try

                    _DataStrm.Close()

                Catch ex1 As Exception

                End Try

                Try

                    _DataStrm.Dispose()

                Catch ex2 As Exception

                End Try

                _DataStrm = Nothing

            End If

            _IsSending = False
            _IsReceiving = False

            ' Must come after every result field is written, because IsReady returns the stored
            ' codes as soon as this is Nothing.
            _MyThread = Nothing
            ' Reset only after _MyThread is cleared, so IsWorking stays True without a gap until
            ' the instance is really idle.
            _StopWork = False

        End Sub

        ''' <summary>
        ''' Uploads the file as a series of PUT requests, one per range of 20971520 bytes. Each
        ''' range is buffered in memory, sent chunk-encoded with a Content-Range header, and
        ''' answered before the next range starts. It stops after the last range, on a stop request,
        ''' or on any result outside 200..299. The last result goes to _RetCode and _RetMsg with the
        ''' same cleanup order as DoWorkSmal.
        ''' </summary>
        Private Sub DoWorkBig()

            Dim tHdr As String = String.Concat(KsSvrHelpers.GetSourceName(_instanceID), ": ")
            Dim tMemChnk As MemoryStream = Nothing

            Try

                ' Read buffer of 1048576 bytes. 20 full reads make up exactly one 20971520-byte
                ' range.
                Dim tBuffer(1048575) As Byte
                Dim tByteCount As Integer = 0
                Dim tPos As Long = 0
                Dim tEndPos As Long = 0
                Dim tChunkHdr() As Byte = New Byte() {48, 13, 10, 13, 10}

                If Not _Resp Is Nothing Then

                    _Resp.Dispose()
                    _Resp = Nothing

                End If

                ' Every range request is chunk-encoded; the header is set once and stays on _Rqst
                ' for all ranges.
                _Rqst.Headers(KsHttpHeaderFields.Entity_TransferEncoding) = "chunked"

                Dim tRange As String = String.Empty
                Dim tRqstData() As Byte

                Dim tRetCde As Integer
                Dim tRetMsg As String = String.Empty

                If _Method = PUT Then

                    Do

                        ' For a 50000000-byte file the ranges are bytes=0-20971519,
                        ' bytes=20971520-41943039 and bytes=41943040-49999999, the last one taken
                        ' from this Else branch.
                        If tPos + 20971520 < _DataStrm.Length Then

                            tEndPos = tPos + 20971520 - 1

                            tRange = "bytes=" + tPos.ToString + "-" + (tPos + 20971520 - 1).ToString

                        Else

                            tEndPos = _DataStrm.Length - 1

                            tRange = "bytes=" + tPos.ToString + "-" + tEndPos.ToString

                        End If

                        ' The same request object is reused, so only the range header changes
                        ' between requests and the transport data is rebuilt each time.
                        _Rqst.Headers(KsHttpHeaderFields.Entity_ContentRange) = tRange
                        tRqstData = _Rqst.ToTransportData(True)

                        ' Each range is fully buffered in memory before sending, so at most about
                        ' one range of file data is held at a time.
                        tMemChnk = New MemoryStream

                        Do

                            ' Read data

                            tByteCount = _DataStrm.Read(tBuffer, 0, 1048576)

                            ' Write data

                            tMemChnk.Write(tBuffer, 0, tByteCount)

                        Loop Until _StopWork Or _DataStrm.Position >= tEndPos + 1

                        ' The next range starts where reading actually stopped, not at tEndPos +
                        ' 1.
                        tPos = _DataStrm.Position

                        ' Send Data

                        If Not _StopWork Then

                            ' The private SendRequest rewinds the memory stream to 0 and resends
                            ' it in 10240-byte chunks after the header.
                            If SendRequest(tMemChnk, tRqstData, True) Then

                                ' GetResponse stores the reply directly in _Resp via ByRef, so
                                ' after the loop _Resp holds only the last range's response.
                                If GetResponse(_Resp, tRetCde, tRetMsg) Then

                                    'Message transfered

                                Else

                                    ' -6 and -5 are outside 200..299, so a failed range ends the
                                    ' loop.
                                    tRetCde = -6
                                    tRetMsg = "SendReqst. failed!"

                                End If

                            Else

                                tRetCde = -5
                                tRetMsg = "SendReqst. failed!"

                            End If

                        End If

                        tMemChnk.Close()
                        tMemChnk.Dispose()

                    Loop Until tEndPos >= _DataStrm.Length - 1 Or _StopWork Or tRetCde < 200 Or tRetCde > 299

                Else

                    ' This branch sends the request's own transport data unchunked instead of the
                    ' file; SendFile always sets PUT, so uploads do not reach it.
                    tMemChnk = New MemoryStream(_Rqst.ToTransportData)

                    If SendRequest(tMemChnk, Nothing, False) Then

                        If GetResponse(_Resp, tRetCde, tRetMsg) Then

                            If tRetCde < 200 Or tRetCde > 299 Then

                                'Server returns error

                            End If

                        End If

                    End If

                End If

                ' Only the last range's result is kept; earlier successes are not recorded
                ' separately.
                _RetCode = tRetCde
                _RetMsg = tRetMsg

                ' A negative code, a caller without keep-alive or a stop closes the connection;
                ' otherwise the server's keep-alive answer decides.
                If _RetCode < 0 Or Not _KeepAlive Or _StopWork Then

                    _TcpHdle.Disconnect()

                ElseIf Not _Resp Is Nothing Then

                    If Not _Resp.KeepAlive Then

                        _TcpHdle.Disconnect()

                    End If

                End If

                If Not _Rqst Is Nothing Then

                    _Rqst.Dispose()

                End If

            Catch ex As Exception

                ' An exception while reading the file or sending also ends here with -1, and the
                ' connection is discarded.
                _Logger.AddErrorEntry(tHdr, ex)

                _RetCode = -1
                _RetMsg = "Internal error"

                If Not _TcpHdle Is Nothing Then

                    Try

                        _TcpHdle.Dispose()

                    Catch ex2 As Exception

                        _Logger.AddErrorEntry(tHdr, ex)

                    End Try

                    _TcpHdle = Nothing

                End If

            End Try

            ' As in DoWorkSmal, a stop replaces any result with -2 and discards the connection.
            If _StopWork Then

                _RetCode = -2

                If Not _TcpHdle Is Nothing Then

                    If Not _TcpHdle.IsDisposed Then

                        Try

                            _TcpHdle.Dispose()

                        Catch ex2 As Exception

                        End Try

                        _TcpHdle = Nothing

                    End If

                End If

            End If

            If Not _DataStrm Is Nothing Then

                Try

                    _DataStrm.Close()

                Catch ex1 As Exception

                End Try

                Try

                    _DataStrm.Dispose()

                Catch ex2 As Exception

                End Try

                _DataStrm = Nothing

            End If

            ' Covers the case where an exception left a range buffer open. On the normal path the
            ' buffer was already closed in the loop.
            If Not tMemChnk Is Nothing Then

                Try

                    tMemChnk.Close()

                Catch ex1 As Exception

                End Try

                Try

                    tMemChnk.Dispose()

                Catch ex2 As Exception

                End Try

            End If

            ' Cleared last, after the file stream and buffer are closed, so IsReady sees all
            ' results at once.
            _MyThread = Nothing
            _StopWork = False

        End Sub

        ''' <summary>
        ''' Sends the request stored by the public SendRequest and reads its reply. Afterwards _Resp
        ''' always holds a response object, real or synthetic with -5/-6. It then invokes the
        ''' callback if one was given and clears the thread state. It runs either on a background
        ''' thread or directly on the caller's thread.
        ''' </summary>
        Private Sub DoSendHttpReq()

            Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

            Dim tMsg As String = String.Empty

            Try

                ' Send request data

                Dim tRData() As Byte = _Rqst.ToTransportData(True)

                ' A request with a body has it sent unchunked from a MemoryStream after the
                ' header. A request without one sends only the header.
                If _Rqst.ContentLength > 0 Then

                    _DataStrm = New MemoryStream(_Rqst.ContentBinary)
                    _DataStrm.Position = 0

                Else

                    _DataStrm = Nothing

                End If

                Dim tRetCde As Integer

                ' This calls the private overload, which takes a stream; the public overload has a
                ' different parameter list.
                If SendRequest(_DataStrm, tRData, False) Then

                    If GetResponse(_Resp, tRetCde, tMsg) Then

                        ' GetResponse returns True on timeout and incomplete reply too, so a -3 or
                        ' -4 code is copied into _Resp here, for example a timeout gives
                        ' StatusCode -3 with StatusMsg "Timeout".
                        If tRetCde < 200 Or tRetCde > 299 Then

                            _Resp.StatusCode = tRetCde
                            _Resp.StatusMsg = tMsg

                        End If

                    Else

                        ' A failed receive gets a synthetic response with KeepAlive False, so the
                        ' callback and the caller always get an object to inspect.
                        tRetCde = -6
                        tMsg = "SendReqst. failed!"

                        _Resp = New KsHttpResponse

                        _Resp.StatusCode = tRetCde
                        _Resp.StatusMsg = tMsg
                        _Resp.KeepAlive = False

                    End If

                Else

                    tRetCde = -5
                    tMsg = "SendReqst. failed!"

                    _Resp = New KsHttpResponse

                    _Resp.StatusCode = tRetCde
                    _Resp.StatusMsg = tMsg
                    _Resp.KeepAlive = False

                End If

                _RetCode = tRetCde
                _RetMsg = tMsg

                ' Decides by the request's own KeepAlive rather than _KeepAlive, which the public
                ' SendRequest always sets True.
                If _RetCode < 0 Or Not _Rqst.KeepAlive Or _StopWork Then

                    _TcpHdle.Disconnect()

                ElseIf Not _Resp Is Nothing Then

                    If Not _Resp.KeepAlive Then

                        _TcpHdle.Disconnect()

                    End If

                End If

                ' The caller's request object is disposed here, so it must not be reused after
                ' SendRequest has been called with it.
                If Not _Rqst Is Nothing Then

                    _Rqst.Dispose()

                End If

            Catch ex As Exception

                _Logger.AddErrorEntry(tHdr, ex)

                _RetCode = -1
                _RetMsg = "Internal error"

                If Not _TcpHdle Is Nothing Then

                    Try

                        _TcpHdle.Dispose()

                    Catch ex2 As Exception

                        _Logger.AddErrorEntry(tHdr, ex)

                    End Try

                    _TcpHdle = Nothing

                End If

            Finally

                Try

                    If Not _DataStrm Is Nothing Then

                        Try

                            _DataStrm.Close()

                        Catch ex As Exception

                        End Try

                        Try

                            _DataStrm.Dispose()

                        Catch ex As Exception

                        End Try

                    End If

                Catch ex As Exception

                End Try

            End Try

            ' The callback runs on the worker thread before _MyThread is cleared, so IsWorking is
            ' still True inside it and a new operation started from the callback is refused.
            If Not _AsyncDel Is Nothing Then

                _AsyncDel.Invoke(_Resp)

            End If

            ' A stop requested during the callback also marks the result as -2 and discards the
            ' connection.
            If _StopWork Then

                _RetCode = -2

                If Not _TcpHdle Is Nothing Then

                    If Not _TcpHdle.IsDisposed Then

                        Try

                            _TcpHdle.Dispose()

                        Catch ex2 As Exception

                        End Try

                        _TcpHdle = Nothing

                    End If

                End If

            End If

            _MyThread = Nothing
            _StopWork = False

        End Sub

        ''' <summary>
        ''' Writes Hdr and then SndData to the connection. With AsChunked the body goes out in
        ''' 10240-byte chunks with hex length lines and the terminator; otherwise it goes out raw
        ''' after the header. It returns False after any send error, and then _TcpHdle is already
        ''' disposed and set to Nothing. SndData may be Nothing only when AsChunked is False.
        ''' </summary>
        Private Function SendRequest(ByVal SndData As Stream, ByVal Hdr() As Byte, ByVal AsChunked As Boolean) As Boolean

            Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "
            Dim tTotalSndBytes As Long = 0

            Try

                Try

                    SendRequest = True

                    ' _IsSending is reset in the outer Finally, so it is False again on every exit
                    ' path.
                    _IsSending = True

                    ' Build chunk ending for chunked data transfer

                    Dim tBuffer(10239) As Byte
                    Dim tReadBytes As Integer = 0
                    Dim tChunkHdr() As Byte = New Byte() {48, 13, 10, 13, 10}

                    ' Dispose old data

                    If Not _Resp Is Nothing Then

                        ' The previous response is dropped before sending, so no stale reply can
                        ' be taken for the answer to this request.
                        _Resp.Dispose()
                        _Resp = Nothing

                    End If

                    If Not SndData Is Nothing Then

                        ' Rewinding here lets DoWorkBig and DoSendHttpReq pass streams at any
                        ' position and still send them from the start.
                        SndData.Position = 0

                    End If

                    ' In chunked mode a pending stop skips the whole send, including the header,
                    ' and the method still returns True.
                    If AsChunked Then

                        If Not _StopWork Then

                            Dim tTextConv As New System.Text.ASCIIEncoding

                            If Not _TcpHdle.SendData(Hdr) Then

                                If _TcpHdle.HasException Then

                                    Throw _TcpHdle.LastException

                                Else

                                    Throw New ApplicationException("Sending of haederdata (chunked) failed")

                                End If

                            Else

                                Do

                                    ' A zero-byte read sends no chunk and ends the loop, so an
                                    ' exact multiple of 10240 bytes needs no special case.
                                    tReadBytes = SndData.Read(tBuffer, 0, tBuffer.Length)

                                    If tReadBytes > 0 Then

                                        If Not _StopWork Then

                                            ' The hex length line goes out as a separate write
                                            ' before the data, for example "2800" for a full
                                            ' 10240-byte block.
                                            If Not _TcpHdle.SendData(tTextConv.GetBytes(tReadBytes.ToString("X") + vbCrLf)) Then

                                                If _TcpHdle.HasException Then

                                                    Throw _TcpHdle.LastException

                                                Else

                                                    Throw New ApplicationException("Sending of haederdata (chunked) failed")

                                                End If

                                            End If

                                        End If

                                        If Not _StopWork Then

                                            If Not _TcpHdle.SendData(tBuffer, 0, tReadBytes) Then

                                                If _TcpHdle.HasException Then

                                                    Throw _TcpHdle.LastException

                                                Else

                                                    Throw New ApplicationException("Sending of haederdata (chunked) failed")

                                                End If

                                            End If

                                        End If

                                        If Not _StopWork Then

                                            ' Only the last two bytes of tChunkHdr are sent, which
                                            ' close each chunk.
                                            If Not _TcpHdle.SendData(tChunkHdr, 3, 2) Then

                                                If _TcpHdle.HasException Then

                                                    Throw _TcpHdle.LastException

                                                Else

                                                    Throw New ApplicationException("Sending of haederdata (chunked) failed")

                                                End If

                                            End If

                                        End If

                                    End If

                                Loop Until tReadBytes < tBuffer.Length Or _StopWork

                                ' The full five-byte array ends the chunked body.
                                If Not _TcpHdle.SendData(tChunkHdr, 0, 5) Then

                                    If _TcpHdle.HasException Then

                                        Throw _TcpHdle.LastException

                                    Else

                                        Throw New ApplicationException("Sending of haederdata (chunked) failed")

                                    End If

                                End If

                            End If

                        End If

                    Else

                        ' Unchunked mode sends whatever the caller placed in Hdr and then streams
                        ' the raw body after it.
                        If Not _TcpHdle.SendData(Hdr) Then

                            If _TcpHdle.HasException Then

                                Throw _TcpHdle.LastException

                            Else

                                Throw New ApplicationException("Sending of data failed")

                            End If

                        End If

                        ' With SndData Nothing, as in ServerAvailable, only Hdr is sent.
                        If Not SndData Is Nothing Then

                            Do

                                tReadBytes = SndData.Read(tBuffer, 0, tBuffer.Length)

                                If Not _TcpHdle.SendData(tBuffer, 0, tReadBytes) Then

                                    If _TcpHdle.HasException Then

                                        Throw _TcpHdle.LastException

                                    Else

                                        Throw New ApplicationException("Sending of data failed")

                                    End If

                                End If

                            Loop Until tReadBytes < tBuffer.Length Or _StopWork

                        End If

                    End If

                Catch ex As Exception

                    _Logger.AddErrorEntry(tHdr, ex)

                    ' The result is set to False here, but the exception itself is only logged,
                    ' not passed on.
                    SendRequest = False

                    If Not _TcpHdle Is Nothing Then

                        Try

                            _TcpHdle.Dispose()

                        Catch ex2 As Exception

                            _Logger.AddErrorEntry(tHdr, ex)

                        End Try

                        ' Clearing the field makes the next operation create a fresh connection
                        ' instead of reusing a disposed one.
                        _TcpHdle = Nothing

                    End If

                End Try

            Finally

                ' Runs whether the send succeeded, failed or was stopped.
                _IsSending = False

            End Try

        End Function

        ''' <summary>
        ''' Reads one HTTP response from the connection into a new KsHttpResponse and reports its
        ''' code. It returns True for a complete reply, a timeout (-3) or an incomplete reply (-4).
        ''' It returns False only on a receive error, with code -1, and then the connection is
        ''' disposed. The response object is assigned to Resp in every case; only on a complete
        ''' reply does it also become _Resp.
        ''' </summary>
        Private Function GetResponse(ByRef Resp As KsHttpResponse, ByRef RCode As Integer, ByRef RMsg As String) As Boolean

            Dim tHdr As String = String.Concat(KsSvrHelpers.GetSourceName(_instanceID), ": ")

            Try

                Try

                    GetResponse = True

                    _IsReceiving = True

                    ' Build chunk ending for chunked data transfer

                    Dim tBuffer(10239) As Byte
                    Dim tChunkHdr() As Byte = New Byte() {48, 13, 10, 13, 10}

                    ' Dispose old data

                    If Not Resp Is Nothing Then

                        ' The response passed in is disposed and replaced, so callers passing
                        ' _Resp lose the previous reply object.
                        Resp.Dispose()

                    End If

                    ' Build new data

                    Resp = New KsHttpResponse

                    ' Now receive answer

                    Dim tStartedAt As Date = Date.UtcNow
                    ' The loop below ends as soon as the parser reports the content complete or
                    ' too long, so bytes after the response stay unread on the connection.
                    Dim tNowTime As Date
                    Dim tDuration As TimeSpan

                    Dim tReadByte As Integer = 0
                    Dim tCRState As KsMsgReceiveState
                    Dim tTimeout As Boolean

                    Do

                        If Not _TcpHdle.ReceiveData(tBuffer, 0, tReadByte) Then

                            If _TcpHdle.HasException Then

                                Throw _TcpHdle.LastException

                            Else

                                Throw New ApplicationException("Receiving of data failed")

                            End If

                        End If

                        ' Only a non-empty read counts as activity and restarts the idle timer.
                        If tReadByte > 0 Then

                            tStartedAt = Date.UtcNow

                            tCRState = Resp.AddReceivedData(Convert.ToBase64String(tBuffer, 0, tReadByte))

                        Else

                            ' Read nothing -> test on timeout

                            tNowTime = Date.UtcNow
                            tDuration = tNowTime.Subtract(tStartedAt)

                            ' Gives up after more than 60000 ms without data, which is longer than
                            ' the 10000 ms DoWorkSmal allows.
                            tTimeout = tDuration.TotalMilliseconds > 60000

                            Thread.Sleep(10)

                        End If

                    Loop Until _StopWork Or tCRState = KsMsgReceiveState.ContentCorrect Or tCRState = KsMsgReceiveState.ContentTooLong Or tTimeout

                    ' Handle result

                    If tTimeout Then

                        RCode = -3
                        RMsg = "Timeout"

                    ElseIf tCRState = KsMsgReceiveState.ContentCorrect Or tCRState = KsMsgReceiveState.ContentTooLong Then

                        ' ContentTooLong also counts as a finished reply, with the status parsed
                        ' so far.
                        RCode = Resp.StatusCode
                        RMsg = Resp.StatusMsg

                        ' Needed when the caller passes a local variable rather than _Resp, so a
                        ' complete reply is always available through IsReady.
                        _Resp = Resp

                    ElseIf Not _StopWork Then

                        ' RMsg is left as it was; on a stop neither code nor message is changed
                        ' here.
                        RCode = -4

                    End If

                    ' Close connection

                    If Not Resp.KeepAlive Or Not _KeepAlive Or _StopWork Or tTimeout Then

                        ' Decided by _KeepAlive, so a ServerAvailable probe, which sets it False,
                        ' always closes the connection after the reply.
                        _TcpHdle.Disconnect()

                    End If

                Catch ex As Exception

                    _Logger.AddErrorEntry(tHdr, ex)

                    ' Only this receive-error path returns False; a timeout and an incomplete
                    ' reply both return True.
                    GetResponse = False

                    RCode = -1
                    RMsg = "Internal error"

                    If Not _TcpHdle Is Nothing Then

                        Try

                            _TcpHdle.Dispose()

                        Catch ex2 As Exception

                            _Logger.AddErrorEntry(tHdr, ex)

                        End Try

                        _TcpHdle = Nothing

                    End If

                End Try

            Finally

                ' _IsReceiving is reset on every exit path, including exceptions.
                _IsReceiving = False

            End Try

        End Function

        ''' <summary>
        ''' Stops a running worker, first by the stop flag with a one-second wait and then by
        ''' Thread.Abort with another one-second wait. It then closes the data stream and the
        ''' connection. Repeated calls do nothing beyond setting the flags again, and the disposing
        ''' argument changes nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            ' Set before anything else so that IsWorking already refuses new operations while this
            ' method waits for the worker.
            _Disposing = True

            If Not _Isdisposed Then

                Dim tHdr As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

                _Logger.AddTraceEntry(tHdr + "Start dispose serviceworker """ + _instanceID + """")

                If disposing Then

                End If

                ' Only a background worker is waited for. A synchronous DoSendHttpReq on the
                ' caller's thread never sets _MyThread.
                If Not _MyThread Is Nothing Then

                    Try

                        _StopWork = True

                        Dim tStartAt As Date = Date.UtcNow
                        Dim tNowAt As Date
                        Dim tDura As TimeSpan

                        ' Polls every 10 ms. A worker ends early only where its loops check
                        ' _StopWork, so a blocking send or receive can outlast this second.
                        Do

                            Thread.Sleep(10)

                            tNowAt = Date.UtcNow
                            tDura = tNowAt.Subtract(tStartAt)

                        Loop Until _MyThread Is Nothing Or tDura.TotalMilliseconds > 1000

                        ' _MyThread is cleared by the worker itself, so an empty field here means
                        ' the worker ran its own cleanup.
                        If Not _MyThread Is Nothing Then

                            _Logger.AddTraceEntry(tHdr + "Can't stop thread after 1 second! Try to abort!")

                            Try

                                ' If the runtime does not support Abort, the exception it throws
                                ' is logged by the Catch below and disposal goes on.
                                _MyThread.Abort()

                                tStartAt = Date.UtcNow

                                Do

                                    Thread.Sleep(10)

                                    tNowAt = Date.UtcNow
                                    tDura = tNowAt.Subtract(tStartAt)

                                Loop Until _MyThread Is Nothing Or tDura.TotalMilliseconds > 1000

                                If _MyThread Is Nothing Then

                                    _Logger.AddTraceEntry(tHdr + "Thread stopped (aborted!) at second try!")

                                Else

                                    _Logger.AddTraceEntry(tHdr + "Not able to stop thread at second try (abort!)!")

                                End If

                            Catch ex As Exception

                                _Logger.AddErrorEntry(tHdr, ex)

                            End Try

                        Else

                            _Logger.AddTraceEntry(tHdr + "Thread stopped")

                        End If

                    Catch ex As Exception

                        _Logger.AddErrorEntry(tHdr, ex)

                    End Try

                End If

                ' Closed here as well in case no worker ran or the worker did not reach its own
                ' cleanup.
                If Not _DataStrm Is Nothing Then

                    Try

                        _DataStrm.Close()

                    Catch ex1 As Exception

                    End Try

                    Try

                        _DataStrm.Dispose()

                    Catch ex2 As Exception

                    End Try

                    _DataStrm = Nothing

                End If

                ' Disposed after the thread wait, so a worker that is still blocked may see the
                ' connection closed under it.
                If Not _TcpHdle Is Nothing Then

                    _TcpHdle.Dispose()
                    _TcpHdle = Nothing

                End If

                _Logger.AddTraceEntry(tHdr + "Filesender """ + _instanceID + """ is disposed")

            End If

            ' Set unconditionally, so IsDisposed reports True after the first call even if cleanup
            ' logged errors.
            _Isdisposed = True

        End Sub

#Region " IDisposable Support "

        ''' <summary>
        ''' Runs the full dispose, including the wait of up to about two seconds for a running
        ''' worker, on the caller's thread.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            Dispose(True)
            System.GC.SuppressFinalize(Me)

        End Sub

        ''' <summary>
        ''' True only after Dispose has finished; IsDisposing already reports True during the wait
        ''' for the worker.
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _Isdisposed
            End Get
        End Property

        ''' <summary>
        ''' Stays True after disposal ends, so IsSending and IsReceiving report False from the start
        ''' of disposal onwards.
        ''' </summary>
        Public ReadOnly Property IsDisposing() As Boolean
            Get
                Return _Disposing
            End Get
        End Property

#End Region

    End Class

End Namespace
