' Sends synchronous HTTP requests over a single reusable TCP connection, with optional SSL, and
' keeps the last response for the caller. CheckServer or Connect opens the socket through the
' private Connect overload and records host, port and SSL mode. The first TcpSend or TcpReceive
' then opens the network stream, or the SSL stream over it, through OpenStreams. SendRqst builds a
' request, writes it and has GetResponse poll TcpReceive, feeding Base64 chunks into a
' KsHttpResponse until it reports complete, corrupt or stopped. The _IsSending and _IsReceiving
' flags drive IsIdle, and _StopWork or the external stop delegate ends every receive loop;
' Disconnect tears the connection down.
Imports ObleZa.Common.Server.Http


Namespace HTTPv2

''' <summary>
''' Callers must connect before SendRqst, because SendRqst refuses to run unless the connection is
''' up and idle.
''' </summary>
Public Class KsHttpClnt30
    Implements IDisposable


    '----------------------------------
    '  Variables / Konstanten
    '----------------------------------

    Private Const cMaxReqstSize As Integer = 104857600
    ''' <summary>
    ''' CheckServer appends the four-part application version to this User-Agent value, while
    ''' SendRqst sends it without a version.
    ''' </summary>
    Private Const cClntName As String = "OBLEZA HTTP-Client3 Vers.: "
    ''' <summary>
    ''' Default ping path, used again whenever PingLink is set to null, empty or blank.
    ''' </summary>
    Private Const cPingInit As String = "/PING"

    ''' <summary>
    ''' A new GUID per instance, used only to tag trace entries and log source names.
    ''' </summary>
    Private _instanceID As String = Guid.NewGuid().ToString()


    ''' <summary>
    ''' Can be set to True from outside through StopWork but only cleared by SendRqst. Every receive
    ''' loop reads it through ExternStop, and an Abort flag in either chunk event sets it.
    ''' </summary>
    Private _StopWork As Boolean = False
    Private _Logger As New KsTcpSvrCommLogWrapper()                                ' Wrapper

    ''' <summary>
    ''' Not referenced by any member here.
    ''' </summary>
    Private _MyThread As Threading.Thread                ' = Nothing

    Private _TrnfFile As System.IO.FileInfo                ' = Nothing
    ''' <summary>
    ''' Not referenced by any member here.
    ''' </summary>
    Private _RetCode As Integer                        ' = 0
    Private _RetMsg As String = String.Empty            ' = String.Empty

    Private _URL As String = String.Empty            ' = String.Empty
    Private _UserNme As String = String.Empty        ' = String.Empty
    Private _UserPwd As String = String.Empty        ' = String.Empty
    Private _KeepAlive As Boolean = True
    Private _Method As KsHttpMethods
    ''' <summary>
    ''' Not referenced by any member here; the live socket is _TcpConn.
    ''' </summary>
    Private _TcpHdle As KsTcpConn
    Private WithEvents mResp As KsHttpResponse
    Private _Rqst As KsHttpRequest

    Private _IsAvailURL As String = cPingInit
    Private _IsSending As Boolean                        ' = False
    Private _IsReceiving As Boolean                        ' = False
    ''' <summary>
    ''' Not referenced by any member here; response waits are bounded by the socket timeouts and the
    ''' 250 ms poll in TcpReceive.
    ''' </summary>
    Private _RespTimeOut As Integer = 10000                ' = 10000

    Private _Host As String = String.Empty            ' = String.Empty
    Private _Port As Integer = 0                        ' = 0

    ''' <summary>
    ''' Null whenever no connection exists. Disconnect sets it back to Nothing, and a failed connect
    ''' attempt leaves it Nothing.
    ''' </summary>
    Private _TcpConn As System.Net.Sockets.TcpClient = Nothing
    ''' <summary>
    ''' Disconnect clears this, so the next send or receive on a new connection reopens the streams.
    ''' </summary>
    Private _NwStream As System.Net.Sockets.NetworkStream = Nothing
    Private _SslStream As System.Net.Security.SslStream = Nothing
    ''' <summary>
    ''' Whichever stream the reads and writes go through: the SSL stream when SSL is on, otherwise
    ''' the plain network stream.
    ''' </summary>
    Private _WorkStream As System.IO.Stream = Nothing

    Private _UseSSL As Boolean                = False    ' Nur bei Client. bei Server ist diese Property R/O. und wird über Parameter festgelegt
    ''' <summary>
    ''' Milliseconds waited in Disconnect before Shutdown. Also passed to Socket.Close, rounded up to whole seconds.
    ''' </summary>
    Private _LingerTime As Integer = 1000
    Private _ReceiveTimeOut As Integer                = 3000    ' Timeout Lesen von Netzwerk-Stream
    Private _SendTimeOut As Integer                    = 3000    ' Timeout Schreiben auf Netzwerk-Stream
    ''' <summary>
    ''' The private Connect waits this long for BeginConnect. Both public connect paths set it to
    ''' 1000 for that call and restore the stored value afterwards.
    ''' </summary>
    Private _ConnTimeOut As Integer                    = 3000    ' Timeout Connect

    ''' <summary>
    ''' Byte counters that keep growing across connections; Disconnect does not reset them.
    ''' </summary>
    Private _TotalBytesSnd As Long                        ' = 0
    Private _TotalBytesRec As Long                        ' = 0
    ''' <summary>
    ''' Set from TcpClient.Connected after a connect attempt and cleared first in Disconnect.
    ''' IsConnected needs both this and the socket's own flag.
    ''' </summary>
    Private _IsConn As Boolean = False                    ' = False

    Private _DelegateCurrent As KsHttpCrntDataHandler
    Private _DelegateProgress As KsHttpCrntPrgrHandler

    ''' <summary>
    ''' Copied into each new KsHttpResponse in GetResponse, so a change takes effect from the next
    ''' request on.
    ''' </summary>
    Protected _FireChnkPrgrEvent As Boolean = False
    Protected _FireCrntChnkEvent As Boolean = False


    ''' <summary>
    ''' Passed on to each new response as DontSaveData when GetResponse creates it.
    ''' </summary>
    Private _DontSaveRespData As Boolean = False

    ''' <summary>
    ''' Optional caller-supplied stop check. ExternStop polls it on every receive iteration.
    ''' </summary>
    Private _ExtStp As KsHttpCltStopDlgte
    ''' <summary>
    ''' Holds the most recent caught exception. Several methods clear it first, and Disconnect keeps
    ''' only the last failure of its many steps.
    ''' </summary>
    Private _LastExcpt As Exception

    ''' <summary>
    ''' Both events are re-raised from the response's chunk events with this client as sender.
    ''' </summary>
    Event ChunkProgress As KsHttpChnkPrgsEventHandler
    Event ChunkCrntData As KsHttpChnkCnrtDataEventHandler

    '----------------------------------
    '  Konstruktor(en)
    '----------------------------------

    Public Sub New(ByVal ExtStp As KsHttpCltStopDlgte)
        ' ExtStp may be Nothing; ExternStop then relies on _StopWork alone.
        _ExtStp = ExtStp
    End Sub


    '----------------------------------
    '  Prozeduren / Funktionen
    '----------------------------------

    Public ReadOnly Property Host() As String
        Get
            Return _Host
        End Get
    End Property

    Public ReadOnly Property Port() As Integer
        Get
            Return _Port
        End Get
    End Property

    Public ReadOnly Property SSL() As Boolean
        Get
            Return _UseSSL
        End Get
    End Property

    Public WriteOnly Property DelegateCurrentData() As KsHttpCrntDataHandler
        Set(ByVal value As KsHttpCrntDataHandler)
            _DelegateCurrent = value
        End Set
    End Property

    Public WriteOnly Property DelegateProgressData() As KsHttpCrntPrgrHandler
        Set(ByVal value As KsHttpCrntPrgrHandler)
            _DelegateProgress = value
        End Set
    End Property

    Public Property FireChunkPrgrEvents() As Boolean
        Get
            Return _FireChnkPrgrEvent
        End Get
        Set(ByVal value As Boolean)
            _FireChnkPrgrEvent = value
        End Set
    End Property

    Public Property FireCrntChunkEvents() As Boolean
        Get
            Return _FireCrntChnkEvent
        End Get
        Set(ByVal value As Boolean)
            _FireCrntChnkEvent = value
        End Set
    End Property

    Public Property DontSaveRecData() As Boolean
        Get
            Return _DontSaveRespData
        End Get
        Set(ByVal value As Boolean)
            _DontSaveRespData = value
        End Set
    End Property

    Public Property StopWork() As Boolean
        Get
            Return _StopWork
        End Get
        Set(ByVal value As Boolean)
            ' One-way latch: assigning False does nothing, and only SendRqst resets the flag.
            If value = True Then _StopWork = True
        End Set
    End Property

    Public Property PingLink() As String
        Get
            Return _IsAvailURL
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into "", so a null value also falls
            ' back to "/PING" after trimming.
            _IsAvailURL = (String.Empty & value).Trim()
            If String.IsNullOrEmpty(_IsAvailURL) Then _IsAvailURL = cPingInit
        End Set
    End Property

    Public ReadOnly Property IsTransmitting() As Boolean
        Get
            Return (_IsSending Or _IsReceiving)
        End Get
    End Property

    Public ReadOnly Property IsIdle() As Boolean
        Get
            ' IsDisposing stays True once Dispose has started, so a client being disposed or
            ' disposed never counts as idle.
            Return (IsConnected And (Not (IsDisposed Or IsDisposing)) And (Not IsTransmitting))
        End Get
    End Property

    Public ReadOnly Property IsConnected() As Boolean
        Get
            If _TcpConn Is Nothing Then
                Return False
            Else
                ' Both must hold: the socket's own Connected flag and _IsConn, which Disconnect
                ' clears before it starts tearing down.
                Return (_TcpConn.Connected And _IsConn)
            End If
        End Get
    End Property

    Public ReadOnly Property HasResponse() As Boolean
        Get
            Return (mResp Is Nothing = False)
        End Get
    End Property

    Public ReadOnly Property Response() As KsHttpResponse
        Get
            Return mResp
        End Get
    End Property

    Public Function CheckServer() As Boolean
        ' Pings with the host, port and SSL mode recorded by the last successful connect.
        Return CheckServer(_Host, _Port, _UseSSL)
    End Function

    ''' <summary>
    ''' Reuses the open connection when host (compared case-insensitively), port and SSL mode match
    ''' and the socket is still connected. Otherwise it reconnects first. Returns True only for a
    ''' complete ping response with status 200, or when a transfer is already running.
    ''' </summary>
    Public Function CheckServer(ByVal Host As String, ByVal Port As Integer, ByVal UseSSL As Boolean) As Boolean

        Dim MySrc As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

        Dim OldReceTimeOut As Integer = _ReceiveTimeOut
        Dim OldSendTimeOut As Integer = _SendTimeOut

        Dim Rqst As KsHttpRequest
        Dim RqstStr As String
        Dim RespTimeOut As Integer
        Dim RecData() As Byte
        Dim Recd As Integer
        Dim RcvState As KsMsgReceiveState
        Dim Resp As KsHttpResponse = Nothing
        Dim Excpt As Exception

        Try
            ' Default result; every failure path below overwrites it with False.
            CheckServer = True

            '  Quick Exit if disposing
            If IsDisposed Or IsDisposing Then
                CheckServer = False
                Exit Function
            End If

            '  Quick Exit parameter are not plausible
            If String.IsNullOrEmpty(Host) Then
                CheckServer = False
                Exit Function
            End If

            '  Quick Exit if invalid port pumber
            If Port > 65535 Then
                CheckServer = False
                Exit Function
            End If

            '  set default port if invalid port pumber
            If Port < 1 Then
                ' A port of 0 or below becomes the scheme default, for example 0 with SSL becomes
                ' 443.
                If UseSSL Then
                    Port = 443
                Else
                    Port = 80
                End If
            End If

            '  Verbindung aufbauen
            If (Host.ToUpper() <> _Host.ToUpper()) Or (Port <> _Port) Or (_UseSSL <> UseSSL) Or (Not IsConnected) Then
                ' Drops any old connection before opening the new one. _UseSSL is set first so
                ' later stream opening uses the new mode.
                Disconnect()

                _UseSSL = UseSSL

                ' RespTimeOut only parks the configured connect timeout here while the attempt
                ' runs with 1000 ms.
                RespTimeOut = _ConnTimeOut
                _ConnTimeOut = 1000
                ' The private Connect returns Nothing when it times out or throws, so IsConnected
                ' below fails and the method returns False.
                _TcpConn = Connect(Host, Port)
                _ConnTimeOut = RespTimeOut

                If Not IsConnected Then
                    CheckServer = False
                    Exit Function
                End If

                ' Recorded only after success; OpenStreams later uses _Host as the name for SSL
                ' authentication.
                _Host = Host
                _Port = Port
                _UseSSL = UseSSL
            End If

            '  Quick Exit wenn zB. Rückgabe der Datei
            If IsTransmitting Then
                ' A running send or receive owns the stream, so no ping is written. An open, busy
                ' connection is reported as reachable.
                CheckServer = True
                Exit Function
            End If

            '  Die URL zB. GET /PING  HTTP/1.1\r\n
            '                HOST server:xxxx\r\n
            '                ....
            ' zusammenbauen und senden
            RqstStr = String.Empty

            If _UseSSL Then
                RqstStr = "HTTPS://" & Host & ":" & _Port.ToString & _IsAvailURL
            Else
                RqstStr = "HTTP://" & Host & ":" & _Port.ToString & _IsAvailURL
            End If

            Rqst = New KsHttpRequest()
            With Rqst
                .TotalRequestURL = RqstStr                    ' Die gesamte Anforderungs-URL (z.B: "http://server.example/home.html?name=abc&wert=xyz")
                .URI = .GetUriOfTotReqStr
                .Host = .GetServerOfTotReqStr()              ' zusätzlich: Hostname::Port Part extrahieren
                .Headers(KsHttpHeaderFields.UserAgent) = cClntName & My.Application.Info.Version.ToString(4)
                .Method = KsHttpMethods.Get
            End With

            '  Anforderung senden
            _TcpConn.ReceiveTimeout = 1000
            ' Short socket timeouts for the ping only. The Finally block puts back the stored
            ' timeouts.
            _TcpConn.SendTimeout = 1000

            ' The sending flag makes IsTransmitting and IsIdle reflect the ping while it is on the
            ' wire.
            _IsSending = True
            ' The first TcpSend on a fresh connection also opens the streams, including the SSL
            ' handshake.
            If TcpSend(Rqst.ToTransportData()) = True Then

                '  wenn die Anforderung gesendet wurde, sollten
                '  Response-Meldungen empfangen werden.
                _IsReceiving = True
                _IsSending = False
                ' A local response object, so the ping never replaces the response held in mResp.
                Resp = New KsHttpResponse()

                ' Reads at most 2048 bytes at a time. Each chunk goes to the response as Base64,
                ' for example 3 bytes become 4 characters.
                ReDim RecData(2047)
                Recd = 0
                ' Ends on a complete message, corrupt data or an external stop. After a stop the
                ' state is still incomplete, so the check below disconnects.
                Do
                    If TcpReceive(RecData, 0, Recd) = False Then
                        RcvState = KsMsgReceiveState.CorruptData
                    Else
                        ' Recd is set ByRef by TcpReceive to the byte count of this read.
                        RcvState = Resp.AddReceivedData(System.Convert.ToBase64String(RecData, 0, Recd))
                        ' Read returns 0 only after the peer has closed, so an incomplete ping answer stays incomplete.
                        If Recd = 0 And RcvState <> KsMsgReceiveState.Complete Then RcvState = KsMsgReceiveState.CorruptData
                    End If
                Loop While RcvState <> KsMsgReceiveState.Complete And RcvState <> KsMsgReceiveState.CorruptData And ExternStop() = False

                ' A half-read answer would leave bytes on the stream, so the connection is dropped
                ' rather than reused.
                If RcvState <> KsMsgReceiveState.Complete Then
                    Disconnect()
                    CheckServer = False
                    Exit Function
                End If

                '  Wenn die Verbindung nicht wieder verwendet werden soll...
                If Resp.KeepAlive = False Then Disconnect()

                '  Load-Balancer können auf Status-Code 200 prüfen.
                CheckServer = (Resp.StatusCode = 200)

            Else
                CheckServer = False
            End If

        Catch ex As Exception
            CheckServer = False
        Finally
            ' The saved stored timeouts are written back to the socket below, undoing the 1000 ms
            ' ping settings even after an exception.
            _ReceiveTimeOut = OldReceTimeOut
            _SendTimeOut = OldSendTimeOut

            If _TcpConn Is Nothing = False Then
                _TcpConn.ReceiveTimeout = _ReceiveTimeOut
                _TcpConn.SendTimeout = _SendTimeOut
            End If
            ' Only the local ping response is disposed; mResp keeps the last SendRqst result.
            If Resp Is Nothing = False Then Resp.Dispose()
            _IsSending = False
            _IsReceiving = False
        End Try
    End Function

    ''' <summary>
    ''' Opens or reuses a connection using the same checks and port defaults as CheckServer, but
    ''' sends nothing. Returns True when a matching connection is already open or the new one comes
    ''' up.
    ''' </summary>
    Public Function Connect(ByVal Host As String, ByVal Port As Integer, ByVal UseSSL As Boolean) As Boolean
        Dim oldConnTimeOut As Integer

        Try
            ' Default result; every failure path below overwrites it with False.
            Connect = True

            '  Quick Exit if disposing
            If IsDisposed Or IsDisposing Then
                Connect = False
                Exit Function
            End If

            '  Quick Exit parameter are not plausible
            If String.IsNullOrEmpty(Host) Then
                Connect = False
                Exit Function
            End If

            '  Quick Exit if invalid port pumber
            If Port > 65535 Then
                Connect = False
                Exit Function
            End If

            '  set default port if invalid port pumber
            If Port < 1 Then
                If UseSSL Then
                    Port = 443
                Else
                    Port = 80
                End If
            End If


            '  Verbindung aufbauen
            If (Host.ToUpper() <> _Host.ToUpper()) Or (Port <> _Port) Or (_UseSSL <> UseSSL) Or (Not IsConnected) Then

                ' An existing connection to a different endpoint, or a dead one, is closed before
                ' reconnecting.
                Disconnect()

                _UseSSL = UseSSL

                ' The connect attempt runs with a 1000 ms wait, and the configured value is put
                ' back afterwards.
                oldConnTimeOut = _ConnTimeOut
                _ConnTimeOut = 1000
                ' Calls the private two-argument overload, which returns a TcpClient or Nothing.
                _TcpConn = Connect(Host, Port)
                _ConnTimeOut = oldConnTimeOut

                If Not IsConnected Then
                    Connect = False
                    Exit Function
                End If

                ' Stored only after success, so a failed attempt keeps the previous values.
                ' Disconnect does not clear them.
                _Host = Host
                _Port = Port
                _UseSSL = UseSSL
            End If

        Catch ex As Exception
            Connect = False
        End Try
    End Function

    ''' <summary>
    ''' Sends one request on the open connection and waits for the whole response, which is stored
    ''' in mResp for Response and HasResponse. The result is True once the request was written, even
    ''' when receiving then fails; HasResponse then reports False.
    ''' </summary>
    Public Function SendRqst(ByVal URI As String, ByVal Content As String, ByVal ContentType As String) As Boolean

        Dim MyRqst As KsHttpRequest
        Dim TotalUrl As String

        Try
            SendRqst = True
            ' Clears any earlier stop request so this exchange can run. A stop set during it ends
            ' the receive loop in GetResponse.
            _StopWork = False

            If Not IsConnected Then
                SendRqst = False
                Exit Function
            End If

            ' Refuses while another send or receive is running or the client is disposing, since
            ' both would share one stream.
            If Not IsIdle Then
                SendRqst = False
                Exit Function
            End If

            TotalUrl = String.Empty

            If _UseSSL Then
                TotalUrl = "HTTPS://" & Host & ":" & _Port.ToString & URI
            Else
                TotalUrl = "HTTP://" & Host & ":" & _Port.ToString & URI
            End If

            MyRqst = New KsHttpRequest()
            With MyRqst
                .TotalRequestURL = TotalUrl                 ' Die gesamte Anforderungs-URL (z.B: "http://server.example/home.html?name=abc&wert=xyz")
                .URI = .GetUriOfTotReqStr
                .Host = .GetServerOfTotReqStr()              ' zusätzlich: Hostname::Port Part extrahieren
                .Headers(KsHttpHeaderFields.UserAgent) = cClntName

                ' An empty or null body gives a GET; any body gives a POST carrying the text as
                ' UTF-8 content.
                If String.IsNullOrEmpty(Content) Then
                    .Method = KsHttpMethods.Get
                Else
                    .Method = KsHttpMethods.Post
                    .ContentUTF8 = Content
                End If

                If String.IsNullOrEmpty(ContentType) = False Then
                    .ContentType = ContentType
                End If
            End With

            ' The sending flag keeps IsIdle False during the write.
            _IsSending = True
            '  evtl. vorherige Antwort verwerfen, neue Erfassung eröffnen
            If mResp Is Nothing = False Then
                mResp.Dispose()
            End If
            ' Clearing mResp first means that if the send fails, HasResponse reports False rather
            ' than an earlier answer.
            mResp = Nothing

            '  Aufbauen und Senden der Anforderungs-Meldung
            If TcpSend(MyRqst.ToTransportData()) = True Then

                '  Die Anforderung wurde gesendet,
                '  nun sollte die Antwort (Response-Meldung)
                '  auch empfangen werden (synchron: warten bis alles da ist)
                _IsReceiving = True
                ' The receiving flag now holds IsIdle False until GetResponse clears it in its
                ' Finally block.
                _IsSending = False

                '  Default-Aktionen resp. und response-Erfassung setzen
                If mResp Is Nothing = False Then mResp.Dispose()

                ' GetResponse creates and fills mResp itself; on failure the partial response is
                ' dropped here.
                If GetResponse() = False Then
                    mResp = Nothing
                End If

            Else
                SendRqst = False
                Exit Function
            End If

        Catch ex As Exception
            SendRqst = False
        Finally
            _IsSending = False
        End Try
    End Function

    ''' <summary>
    ''' Tears down the socket and all three streams. Every step has its own Try, so one failure does
    ''' not stop the rest, and the last error ends up in _LastExcpt. Reuse is handed to
    ''' Socket.Disconnect.
    ''' </summary>
    Public Sub Disconnect(ByVal Reuse As Boolean)

        Dim MyLastExcpt As Exception
        Dim StartTime As DateTime
        Dim ShutEndTime As DateTime
        Dim ShutDuration As TimeSpan

        ' _IsConn is cleared first so IsConnected reports False for the whole teardown.
        _LastExcpt = Nothing
        _IsConn = False
        ' Marks the client as transmitting so IsIdle stays False until the end of the method.
        _IsSending = True

        '  innere Streams des  Clnt-Streams schließen/freizugeben
        ' oder der Server sendet keine Antwort mehr und die
        ' Session bleibt hängen
        If _TcpConn Is Nothing = False Then

            '  Flush-Anforderungen
            If _SslStream Is Nothing = False Then
                ' Flushes are skipped during dispose, so pending data is written only on a normal
                ' disconnect.
                Try
                    If IsDisposed = False And IsDisposing = False Then
                        _SslStream.Flush()
                    End If
                Catch ex As Exception
                    MyLastExcpt = ex
                    _LastExcpt = MyLastExcpt
                End Try
            End If

            If _NwStream Is Nothing = False Then
                Try
                    If IsDisposed = False And IsDisposing = False Then
                        _NwStream.Flush()
                    End If
                Catch ex As Exception
                    MyLastExcpt = ex
                    _LastExcpt = MyLastExcpt
                End Try
            End If

            If _WorkStream Is Nothing = False Then
                Try
                    If IsDisposed = False And IsDisposing = False Then
                        _WorkStream.Flush()
                    End If
                Catch ex As Exception
                    MyLastExcpt = ex
                    _LastExcpt = MyLastExcpt
                End Try
            End If

            '  Shut-Down ist eine der wichtigsten Aktionen bei TCP
            '  Daher kann er nicht ignoriert werden, auch nicht in Dispose()!
            '  Wenn nötig, wird er lediglich verzögert.
            Try
                ' Outside dispose, waits in 10 ms steps until more than _LingerTime ms have
                ' passed, then shuts down. During dispose the shutdown happens without the wait.
                If _Disposing = False Then
                    StartTime = Now
                    Do
                        Threading.Thread.Sleep(10)
                        ShutEndTime = Now
                        ShutDuration = ShutEndTime.Subtract(StartTime)
                    Loop While ShutDuration.TotalMilliseconds <= _LingerTime
                    '  die Shutdown-Aktion selber verzögern
                End If

                ' Shutdown on both directions is attempted even during dispose.
                _TcpConn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)

            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try

            Try
                ' Reuse True asks the socket to allow reuse after disconnecting; the parameterless
                ' Disconnect passes False.
                _TcpConn.Client.Disconnect(Reuse)
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try

            Try
                If _Disposing = True Then
                    _TcpConn.Client.Close()
                Else
                    ' The linger time goes in as whole seconds, rounded up: 1000 ms gives 1 and
                    ' 1500 ms gives 2. A value of 0 gives 0.
                    _TcpConn.Client.Close(CInt(System.Math.Ceiling(_LingerTime / 1000.0)))
                End If
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try

            Try
                _TcpConn.Close()
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try

            ' Setting this to Nothing makes IsConnected False and forces Connect to build a new
            ' client next time.
            _TcpConn = Nothing
        End If

        ' The streams are closed even when no socket existed, so a stale stream is never reused.
        If Not _SslStream Is Nothing Then
            Try
                _SslStream.Close()
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try

            Try
                _SslStream.Dispose()
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try

            _SslStream = Nothing
        End If

        If _NwStream Is Nothing = False Then

            Try
                _NwStream.Close()
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try
            Try
                _NwStream.Dispose()
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try

            _NwStream = Nothing
        End If

        ' This stream is the same object as the SSL or network stream just closed. The extra Close
        ' and Dispose calls fall into their own Try blocks.
        If _WorkStream Is Nothing = False Then
            Try
                _WorkStream.Close()
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try
            Try
                _WorkStream.Dispose()
            Catch ex As Exception
                MyLastExcpt = ex
                _LastExcpt = MyLastExcpt
            End Try

            _WorkStream = Nothing
        End If
        ' Clearing both flags ends the teardown; IsIdle can become True again only after a new
        ' connect.
        _IsSending = False
        _IsReceiving = False
    End Sub

    Public Sub Disconnect()
        Disconnect(False)
    End Sub

    ''' <summary>
    ''' Starts an asynchronous connect and waits up to _ConnTimeOut ms. Returns the client when the
    ''' wait finishes, or Nothing after a timeout or exception, in which case the half-open client
    ''' is shut down and closed. Streams are not opened here.
    ''' </summary>
    Private Function Connect(ByVal HostName As String, ByVal Port As Integer) As System.Net.Sockets.TcpClient

        Dim cSrc As String = "KsHttpClnt30.Connect" & _instanceID

        '  kann laufend von einem ThreadPool-Thread angefordert werden!
        '  Keine Logging-Funktionen sind erlaubt!!!

        Dim tcpClnt As System.Net.Sockets.TcpClient = Nothing

        Try
            Dim IarTcp As IAsyncResult = Nothing

            '  Verbindung aufbauen, über Zeit-Threshold mit Timeout- Auslösung
            '  wenn nicht rechtzeitig verbunden oder Ausnahme-Ereignis

            _LastExcpt = Nothing
            ' NoDelay sends small request writes at once. Both socket timeouts come from the
            ' stored fields, which later bound each blocking Read and Write.
            tcpClnt = New System.Net.Sockets.TcpClient()
            With tcpClnt
                .NoDelay = True
                .ReceiveTimeout = _ReceiveTimeOut
                .SendTimeout = _SendTimeOut
                IarTcp = Nothing
                IarTcp = tcpClnt.Client.BeginConnect(HostName, Port, Nothing, Nothing)

                ' WaitOne returns False only on timeout. A refused connection still signals
                ' completion, leaves Connected False and yields a client that IsConnected rejects.
                If IarTcp.AsyncWaitHandle.WaitOne(_ConnTimeOut, False) = False Then
                    Throw New ApplicationException("Can not connect in time!")
                End If

                '  Sicherstellen, dass eine TCP-Verbindung aufgebaut wurde
                _IsConn = .Connected
            End With

        Catch ex As Exception
            _LastExcpt = ex

            ' Each cleanup step has its own empty Try, so a socket that never connected still
            ' reaches tcpClnt = Nothing.
            _IsConn = False
            Try
                If Not tcpClnt Is Nothing Then
                    Try
                        tcpClnt.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                    Catch e As Exception
                    End Try
                    Try
                        tcpClnt.Client.Disconnect(False)
                    Catch e As Exception
                    End Try
                    Try
                        tcpClnt.Client.Close()
                    Catch e As Exception
                    End Try
                    Try
                        tcpClnt.Close()
                    Catch e As Exception
                    End Try
                    tcpClnt = Nothing
                End If
            Catch e As Exception
            End Try
        Finally
            ' Runs in Finally, so callers get either the client or Nothing and never an exception.
            Connect = tcpClnt
        End Try

    End Function

    ''' <summary>
    ''' Opens the stream on the connected socket and, with SSL, wraps it and runs the client
    ''' handshake against _Host using ValidateSslServerCert. Returns False on any failure, including
    ''' a rejected certificate, with the exception kept in _LastExcpt.
    ''' </summary>
    Private Function OpenStreams() As Boolean

        '  innere streams zum TCP öffnen
        Try

            OpenStreams = True
            _LastExcpt = Nothing

            '  hier sollte unsere TCP- Hdle schon offen sein!!!
            _NwStream = _TcpConn.GetStream
            If _UseSSL Then
                _SslStream = New System.Net.Security.SslStream(_NwStream, False, New System.Net.Security.RemoteCertificateValidationCallback(AddressOf ValidateSslServerCert), Nothing)
                ' Uses the host recorded at connect, which is why the public connect paths store
                ' _Host before the first send.
                _SslStream.AuthenticateAsClient(_Host)
                _WorkStream = _SslStream
            Else
                _WorkStream = _NwStream
            End If

        Catch ex As Exception
            Dim MyLastExcpt As Exception = ex
            _LastExcpt = MyLastExcpt
            OpenStreams = False
        End Try
    End Function

    ''' <summary>
    ''' Sends the whole array.
    ''' </summary>
    Private Function TcpSend(ByVal Data() As Byte) As Boolean
        Return TcpSend(Data, 0, Data.Length)
    End Function

    Private Function TcpSend(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
        Try
            TcpSend = True
            ' Streams are opened lazily on the first send or receive after each connect, since
            ' Disconnect sets _NwStream back to Nothing.
            If _NwStream Is Nothing Then
                If OpenStreams() = False Then
                    TcpSend = False
                    Exit Function
                End If
            End If
            ' Flush after each write, so the request has left the client before the receive loop
            ' starts.
            _WorkStream.Write(Data, Offset, Count)
            _WorkStream.Flush()
            ' Counts the requested bytes after a write that did not throw.
            _TotalBytesSnd += Count

        Catch ex As Exception
            Dim MyLastExcpt As Exception = ex
            _LastExcpt = MyLastExcpt
            TcpSend = False
        End Try
    End Function

    ''' <summary>
    ''' Performs at most one successful read into Data and reports its length through Received. If
    ''' nothing is waiting, it retries every 10 ms for about 250 ms or until a stop is requested. A
    ''' read error or a timed-out blocking read returns False.
    ''' </summary>
    Private Function TcpReceive(ByRef Data() As Byte, ByVal Offset As Integer, ByRef Received As Integer) As Boolean

        Dim StrtRecv As Integer = 0                            ' Debugging

        Try
            TcpReceive = True
            _LastExcpt = Nothing

            If _NwStream Is Nothing Then
                If OpenStreams() = False Then
                    TcpReceive = False
                    Exit Function
                End If
            End If

            ' Reset first, so a caller sees 0 when no read completes.
            Received = 0
            ' Bytes already waiting in the socket buffer allow one read without any delay.
            If _TcpConn.Available > 0 Then
                '  Daten liegen bereit, Einlesen oder Ausnahmebehandlung
                StrtRecv = (1)
                ' The count passed is the full array length, so this is only safe with Offset 0,
                ' which every caller here uses.
                Received = _WorkStream.Read(Data, Offset, Data.Length)
                _TotalBytesRec += Received
            Else
                '  Es liegen keine Daten bereit, warten minimale Zeitdauer,
                '  daher entweder auf Daten Warten oder Zeit-Blockade (nur sehr kurz)
                '  oder Ausnahme
                Dim StrtTime As DateTime = DateTime.UtcNow
                ' Each Read here blocks up to the socket's ReceiveTimeout. A timeout raises an
                ' exception and makes the method return False rather than loop again.
                Do
                    StrtRecv = (2)
                    Threading.Thread.Sleep(10)
                    StrtRecv = (3)
                    ' A return of 0 means the peer closed. The loop then repeats until the 250 ms
                    ' limit, and callers treat 0 with an incomplete message as corrupt.
                    Received = _WorkStream.Read(Data, Offset, Data.Length)
                    StrtRecv = (4)
                    _TotalBytesRec += Received
                Loop While (Received <= 0 And DateTime.UtcNow.Subtract(StrtTime).TotalMilliseconds <= 250 And ExternStop() = False)        ' kein Lesen und noch nicht maxTimeOut und nicht vorzeitig beendet

            End If
        Catch ex As Exception
            Dim MyLastExcpt As Exception = ex
            _LastExcpt = MyLastExcpt
            TcpReceive = False
        End Try

    End Function

    ''' <summary>
    ''' Accepts the server certificate only when the policy errors are None. Any of the chain, name
    ''' mismatch or missing certificate flags rejects it, and the handshake in OpenStreams then
    ''' fails.
    ''' </summary>
    Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal Chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean

        Dim tmpErrMsg As String

        Try
            _LastExcpt = Nothing

            ' None is the only value that passes; the branches below each force False.
            If SslPolErr = Net.Security.SslPolicyErrors.None Then
                ValidateSslServerCert = True                          ' Alles OK
            Else
                tmpErrMsg = String.Empty
                ValidateSslServerCert = True
                ' The flags are tested bit by bit, so a certificate with several problems sets
                ' each matching part of the message.
                If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) = Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then
                    tmpErrMsg += "RemoteCertChainError | "
                    ValidateSslServerCert = False        ' Der Server-Cert-Aufbau ist ungültig
                End If
                If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) = Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch Then
                    tmpErrMsg += "RemoteCertNameMismatch | " & vbCrLf
                    ValidateSslServerCert = False        ' Der Server-Common-Name entspricht nicht der Server-Adresse!
                End If
                If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) = Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable Then
                    tmpErrMsg += "RemoteCertNotAvailable | " & vbCrLf
                    ValidateSslServerCert = False        ' Kein Server Cert
                End If

            End If
        Catch ex As Exception
            Dim MyLastExcpt As Exception = ex
            _LastExcpt = MyLastExcpt
            Return False                      ' Fehler, sollte eigentlich nicht auftreten
        End Try

    End Function

    ''' <summary>
    ''' Combines the external stop delegate with _StopWork. An exception thrown by the delegate
    ''' counts as a stop request.
    ''' </summary>
    Private Function ExternStop() As Boolean
        Try
            If _ExtStp Is Nothing = False Then
                ' Or evaluates both sides, so the delegate is called even when _StopWork is
                ' already True.
                Return (_ExtStp.Invoke() Or _StopWork)
            Else
                Return _StopWork
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Passes the event args ByRef so a handler can set Abort, which latches _StopWork and ends the
    ''' receive loop on its next check.
    ''' </summary>
    Private Sub mResp_ChunkDataCurrent(ByVal Sender As Object, ByRef e As KsHttpChnkCrntDataEventArgs) Handles mResp.ChunkDataCurrent
        RaiseEvent ChunkCrntData(Me, e)
        If e.Abort Then _StopWork = True                            'Stop Empfang infolge Ereignisanforderung
    End Sub

    ''' <summary>
    ''' Progress events follow the same Abort rule as the current-data event above.
    ''' </summary>
    Private Sub mResp_ChunkProgress(ByVal Sender As Object, ByRef e As KsHttpChnkPrgsEventArgs) Handles mResp.ChunkProgress
        RaiseEvent ChunkProgress(Me, e)                                ' Event absenden
        If e.Abort Then _StopWork = True                            ' Stop Empfang infolge Ereignisanforderung
    End Sub

    ''' <summary>
    ''' Creates a fresh mResp carrying the client's save, event and delegate settings, then feeds it
    ''' Base64 chunks from TcpReceive until it reports complete or corrupt, or a stop is requested.
    ''' Corrupt data or a stop drops the connection; a complete response without keep-alive also
    ''' drops it. Always clears _IsReceiving.
    ''' </summary>
    Private Function GetResponse() As Boolean

        Dim TotRecvBuffer() As Byte                    ' Puffer Response-Meldung
        Dim BytesRecvd As Integer
        Dim rcvState As KsMsgReceiveState

        Try
            GetResponse = True
            '  evtl. vorherige Antwort (gesamt) verwerfen, neue Erfassung eröffnen
            If mResp Is Nothing = False Then mResp.Dispose()
            ' Settings are copied at creation, so changing them during a transfer does not affect
            ' the running response.
            mResp = New KsHttpResponse                        ' Puffer Antwort-Meldung

            With mResp
                .DontSaveData = _DontSaveRespData
                .FireChunkPrgrEvents = _FireChnkPrgrEvent
                .FireCrntChunkEvents = _FireCrntChnkEvent

                .DelegateCurrentData = _DelegateCurrent
                .DelegateProgressData = _DelegateProgress
            End With

            ' 10240-byte read buffer, reused for every chunk of the message.
            ReDim TotRecvBuffer(10239)                    ' nur Notfall-Puffer
            BytesRecvd = 0

            Do
                ' BytesRecvd is set ByRef and holds the length of the latest read.
                If TcpReceive(TotRecvBuffer, 0, BytesRecvd) = False Then
                    ' After a failed read, bytes still reported as received are passed on.
                    ' Anything short of a complete message is then treated as corrupt.
                    If BytesRecvd > 0 Then
                        '  nur falls was eingelesen wurde, Achtung: tempData BASE64 codiert!!
                        rcvState = mResp.AddReceivedData(System.Convert.ToBase64String(TotRecvBuffer, 0, BytesRecvd))
                        If rcvState <> KsMsgReceiveState.Complete Then rcvState = KsMsgReceiveState.CorruptData
                    Else
                        rcvState = KsMsgReceiveState.CorruptData        ' nicht lesbare Daten
                    End If
                Else
                    '  Hier wurden anscheinend Daten gelesen. BytesRead tempData BASE64 codiert!!
                    rcvState = mResp.AddReceivedData(System.Convert.ToBase64String(TotRecvBuffer, 0, BytesRecvd))
                    ' Read returns 0 only after the peer has closed, so an incomplete message stays incomplete.
                    If BytesRecvd = 0 And rcvState <> KsMsgReceiveState.Complete Then rcvState = KsMsgReceiveState.CorruptData
                End If
            Loop While rcvState <> KsMsgReceiveState.CorruptData And rcvState <> KsMsgReceiveState.Complete And ExternStop() = False

            ' A stop arriving between the last loop check and here also counts as failure, even if
            ' the message was complete.
            If rcvState = KsMsgReceiveState.CorruptData Or ExternStop() = True Then
                ' Dropping the connection keeps leftover bytes of a broken or aborted response
                ' from being read as the start of the next one.
                Disconnect()
                GetResponse = False
                Exit Function
            End If

            '  Meldung ist fertig und vollständig
            '  dieses Objekt bleibt aber aktiv, bis es mit dem endgültigen Dispose wieder aufgeräumt wird
            If mResp.KeepAlive = False Then
                '  Die Quell-Session wird hier beendet!!!!!!
                Disconnect()
            End If

        Catch ex As Exception
            ' mResp may remain half filled here; SendRqst sets it to Nothing when this returns
            ' False.
            GetResponse = False
        Finally
            ' Runs on every path, letting IsIdle become True again once the connection is still
            ' open.
            _IsReceiving = False
        End Try

    End Function


    '  IDisposable
    Private _Isdisposed As Boolean = False       ' To detect redundant calls
    ''' <summary>
    ''' Set at the start of Dispose and never cleared. It makes Disconnect skip flushing and
    ''' lingering, and makes the public methods refuse to run.
    ''' </summary>
    Private _Disposing As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Set before the redundancy check, so even a repeated Dispose call leaves this True.
        _Disposing = True
        ' Only the first call logs, disconnects and disposes the response. Later calls just set
        ' the flags again.
        If Not Me._Isdisposed Then

            Dim MySrc As String = KsSvrHelpers.GetSourceName(_instanceID) & ": "

            _Logger.AddTraceEntry(MySrc & "Start dispose serviceworker """ & _instanceID & """")

            If disposing Then
            End If

            ' With _Disposing already True, this disconnect closes the socket at once without the
            ' linger wait or flushes.
            Disconnect()

            If mResp Is Nothing = False Then mResp.Dispose()
            _Logger.AddTraceEntry(MySrc & "HTTP-Client """ & _instanceID & """ is disposed")
        End If

        ' Set after the cleanup, so IsDisposed turns True only once teardown has finished.
        Me._Isdisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Me.Dispose(True)
        ' Tells the garbage collector not to finalize this object, since all cleanup has already
        ' run.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' True only after the first Dispose call has finished its cleanup.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return _Isdisposed
        End Get
    End Property

    ''' <summary>
    ''' True from the moment Dispose starts and never reset.
    ''' </summary>
    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return _Disposing
        End Get
    End Property
End Class

End Namespace
