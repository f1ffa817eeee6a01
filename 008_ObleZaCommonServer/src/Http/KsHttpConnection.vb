' Serves one accepted TCP client as an HTTP connection, optionally over TLS, inside the DoWork
' override of its thread-wrapper base. The constructors capture the socket, the parameters, the
' loggers and the connection dictionary shared with other connections. DoWork then adds this
' connection to that dictionary and loops: it reads one request into a KsHttpRequest, hands it
' either to an IKsHttpWorker or to outside code (through the WorkerRequest event or the
' _ExtReq/_ExtResp pair filled by ExternResponseGiveBack), and writes the KsHttpResponse back. The
' loop ends on a close request, a response without keep-alive, a timeout, a detected drop or the
' StopWork flag. TcpClose then shuts the socket down and the streams are disposed.
#Region " IMPORTS "

Imports System.IO
Imports System.Text
Imports System.Net.NetworkInformation
Imports System.Security.Cryptography.X509Certificates
Imports ObleZa.Common.Server.TCP

#End Region

Namespace Http

    ''' <summary>
    ''' Baseclass for handling TCP-HTTP-connections
    ''' </summary>
    ''' <remarks>
    ''' Only internal access. Will be wrapped by specified Server-classes
    ''' </remarks>
    Public Class KsHttpConnection : Inherits KsSvrThreadWrapperBase : Implements IDisposable

        ''' <summary>
        ''' Stop flag shared between callers and the working thread. StopWork and Stop set it;
        ''' DoWork and TcpReceive2 poll it. When it is set, the loops end and TcpClose receives
        ''' True, which skips the close delay.
        ''' </summary>
        Private _StopSend As Boolean = False
        Private _DataQueue As Queue = New Queue
        ''' <summary>
        ''' The accepted client. TcpClose sets it to Nothing, and from then on Connected and
        ''' IsConnected report the connection as gone.
        ''' </summary>
        Private _TcpClient As Net.Sockets.TcpClient
        Private _Enc As Encoding = Encoding.GetEncoding(1252)
        Private _LastExcpt As Exception
        ''' <summary>
        ''' Counts every byte written to the send stream, including response headers and blob
        ''' chunks. Over TLS these are the unencrypted bytes handed to the SslStream.
        ''' </summary>
        Private _BytesSent As Long
        ''' <summary>
        ''' Increased by TcpReceive2 after each successful read. Over TLS it counts decrypted bytes,
        ''' because reads go through the SslStream.
        ''' </summary>
        Private _BytesRec As Long
        Private _Worker As IKsHttpWorker
        ''' <summary>
        ''' Captured once in the constructor. It is the key in _ChannelDict and the prefix of log
        ''' lines, and TcpClose falls back to it when the socket can no longer report its endpoint.
        ''' </summary>
        Private _RemAdressEP As String = String.Empty
        ''' <summary>
        ''' Set to True on every exit path of DoWork, the normal close included. It therefore marks
        ''' a finished connection, not only a failed one.
        ''' </summary>
        Private _BrokenConn As Boolean
        ''' <summary>
        ''' Kept in UTC. Each read and each written chunk refreshes it, and DoWork compares it with
        ''' GenActionTimeOut to end idle connections. The property returns it in local time.
        ''' </summary>
        Private _LastActionTime As DateTime
        ''' <summary>
        ''' Default for the Server response header. It is written only when the response leaves that
        ''' header empty.
        ''' </summary>
        Private _ServerType As String = GblValues.ServerVersHTTP
        ''' <summary>
        ''' Local time at construction. It appears only in the max-duration log message; the
        ''' duration check itself uses _CnnStartUTC.
        ''' </summary>
        Private _InitializedAt As DateTime = Now
        ''' <summary>
        ''' Reset when the request loop starts, so the time spent on the TLS handshake and on
        ''' registration does not count toward GenMaxConnDuration.
        ''' </summary>
        Private _CnnStartUTC As DateTime = DateTime.UtcNow
        ''' <summary>
        ''' Stays at this sentinel until DoWork finishes, so a caller can tell a running connection
        ''' from a stopped one.
        ''' </summary>
        Private _StoppedAt As DateTime = #1/1/1900#
        Private _Logger As KsTcpSvrCommLogWrapper = New KsTcpSvrCommLogWrapper
        Private _LogMachine As IKsHttpLogger
        Private _Params As KsSvrConnParams
        ''' <summary>
        ''' Handshake with outside handlers. DoWork publishes the request here when events are off;
        ''' ExternResponseGiveBack fills _ExtResp; both are cleared after every request.
        ''' </summary>
        Private _ExtReq As KsHttpRequest = Nothing
        Private _ExtResp As KsHttpResponse = Nothing
        ''' <summary>
        ''' Dictionary shared by all connections, keyed by remote endpoint. DoWork locks it while
        ''' adding this instance.
        ''' </summary>
        Private _ChannelDict As Dictionary(Of String, KsHttpConnection)
        Private _IsConnMax As Boolean = False
        Private _UserData As Dictionary(Of String, IKsDexUser)
        ''' <summary>
        ''' The certificate and the SSL flag are read once at the start of DoWork. Changing them
        ''' afterwards has no effect on a connection that is already running.
        ''' </summary>
        Private _X509Cert As X509Certificate2 = Nothing
        Private _UseSSL As Boolean = False
        Private _TotalValues As KsTcpTotalValues
        ''' <summary>
        ''' Close delay in milliseconds, kept between 0 and 30000 by ConnCloseDelayTime. It drives
        ''' both the linger setting in DoWork and the waits in TcpClose.
        ''' </summary>
        Private _CloseDelayTime As Integer = 0
        ''' <summary>
        ''' Optional recorder of raw incoming and outgoing bytes. It exists only when a constructor
        ''' receives StreamerUse; DoWork opens it and closes it.
        ''' </summary>
        Private _ConnStreamer As KsStreamlogger = Nothing
        Private _BlobRecAutoUse As Boolean = False
        Private _BlobRecSwtLvl As Integer = 10485760
        ''' <summary>
        ''' Queries the TCP state of the client. DoWork uses it for CLOSE-WAIT detection only when
        ''' _UseSndChkConn is False.
        ''' </summary>
        Private _TcpWatch As KsTcpHelpers = New KsTcpHelpers
        ''' <summary>
        ''' Chooses how DoWork detects a dropped peer: zero-byte probe sends through IsConnected
        ''' when True, the TCP state query when False.
        ''' </summary>
        Private _UseSndChkConn As Boolean = False

#Region " EVENTS "

        ''' <summary>
        ''' Log-Event of working-Thread
        ''' </summary>
        ''' <remarks></remarks>
        Public Event TraceEvent As KsSvrConnEventHandler

        ''' <summary>
        ''' Alternativ to get the request to the outside to handle with
        ''' </summary>
        ''' <remarks>
        ''' If this function is enabled via <see cref="KsSvrConnParams.FireWorkerEvents"/> all data for handling are given to the outside-working as <see cref="KsHttpWorkerRequestEventArgs"/>
        ''' And normal <see cref="IKsHttpWorker"/>-implementation is ignored then
        ''' </remarks>
        Public Event WorkerRequest As HttpWorkerRequestEventHandler

#End Region

#Region "  BASE METHODS "

        ''' <summary>
        ''' Four overloads differ only in whether they take UserData and CloseDelayTime. Each one
        ''' reads Client.Client.RemoteEndPoint at once, so the client's socket must still be
        ''' connected when the constructor runs, or the call throws before any field is set.
        ''' </summary>
        Public Sub New(ByVal StartImmediade As Boolean, ByVal ConnParams As KsSvrConnParams, ByVal Client As Net.Sockets.TcpClient, _
                       ByVal Connections As Dictionary(Of String, KsHttpConnection), ByVal LogFiles As IKsHttpLogger, _
                       ByVal Worker As IKsHttpWorker, ByVal ThreadLogFileName As String, ByVal IsConnMax As Boolean, _
                       ByVal StreamerUse As Boolean, ByVal StreamerDir As String, ByVal StreamerReopen As Boolean)

            ' The base wrapper is named "Http@" followed by the endpoint, so the thread log for
            ' this connection names the peer.
            MyBase.New(True, "Http@" + Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)

            _Params = ConnParams
            _TcpClient = Client
            _Worker = Worker
            ' The worker receives the logger only when both are supplied. Without LogFiles, the
            ' logger a worker already holds is left unchanged.
            If LogFiles IsNot Nothing Then
                If _Worker IsNot Nothing Then _Worker.Logger = LogFiles
                _LogMachine = LogFiles
            End If
            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax
            _Logger.LoggerHttp = LogFiles
            _LastActionTime = DateTime.UtcNow
            ' The recorder is created with an empty file name. DoWork sets the name from the
            ' endpoint before opening it.
            If StreamerUse Then _ConnStreamer = New KsStreamlogger(StreamerDir, "", StreamerReopen)

            ' Kept last, so that every field is assigned before work can begin.
            If StartImmediade Then Start(True)

        End Sub

        ''' <summary>
        ''' Same as the first overload, and it also stores the UserData dictionary.
        ''' </summary>
        Public Sub New(ByVal StartImmediade As Boolean, ByVal ConnParams As KsSvrConnParams, ByVal Client As Net.Sockets.TcpClient, _
                       ByVal Connections As Dictionary(Of String, KsHttpConnection), ByVal LogFiles As IKsHttpLogger, _
                       ByVal Worker As IKsHttpWorker, ByVal ThreadLogFileName As String, ByVal IsConnMax As Boolean, _
                       ByVal UserData As Dictionary(Of String, IKsDexUser), _
                       ByVal StreamerUse As Boolean, ByVal StreamerDir As String, ByVal StreamerReopen As Boolean)

            MyBase.New(True, "Http@" + Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)

            _Params = ConnParams
            _TcpClient = Client
            _Worker = Worker
            If LogFiles IsNot Nothing Then
                If _Worker IsNot Nothing Then _Worker.Logger = LogFiles
                _LogMachine = LogFiles
            End If
            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax
            _UserData = UserData
            _Logger.LoggerHttp = LogFiles
            _LastActionTime = DateTime.UtcNow
            If StreamerUse Then _ConnStreamer = New KsStreamlogger(StreamerDir, "", StreamerReopen)

            If StartImmediade Then Start(True)

        End Sub

        ''' <summary>
        ''' Same as the first overload, plus a close delay.
        ''' </summary>
        Public Sub New(ByVal StartImmediade As Boolean, ByVal ConnParams As KsSvrConnParams, ByVal Client As Net.Sockets.TcpClient, _
                      ByVal Connections As Dictionary(Of String, KsHttpConnection), ByVal LogFiles As IKsHttpLogger, _
                      ByVal Worker As IKsHttpWorker, ByVal ThreadLogFileName As String, ByVal IsConnMax As Boolean, _
                      ByVal CloseDelayTime As Integer, _
                       ByVal StreamerUse As Boolean, ByVal StreamerDir As String, ByVal StreamerReopen As Boolean)

            MyBase.New(True, "Http@" + Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)

            _Params = ConnParams
            _TcpClient = Client
            _Worker = Worker
            If LogFiles IsNot Nothing Then
                If _Worker IsNot Nothing Then _Worker.Logger = LogFiles
                _LogMachine = LogFiles
            End If
            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax
            _Logger.LoggerHttp = LogFiles
            _LastActionTime = DateTime.UtcNow
            ' Assigned through the property, so a value outside 0 to 30000 is clamped. For
            ' example, 45000 becomes 30000.
            ConnCloseDelayTime = CloseDelayTime
            If StreamerUse Then _ConnStreamer = New KsStreamlogger(StreamerDir, "", StreamerReopen)

            If StartImmediade Then Start(True)

        End Sub

        ''' <summary>
        ''' Combines the UserData and CloseDelayTime overloads. The initialisation order is the
        ''' same, and Start comes last.
        ''' </summary>
        Public Sub New(ByVal StartImmediade As Boolean, ByVal ConnParams As KsSvrConnParams, ByVal Client As Net.Sockets.TcpClient, _
                      ByVal Connections As Dictionary(Of String, KsHttpConnection), ByVal LogFiles As IKsHttpLogger, _
                      ByVal Worker As IKsHttpWorker, ByVal ThreadLogFileName As String, ByVal IsConnMax As Boolean, _
                      ByVal UserData As Dictionary(Of String, IKsDexUser), ByVal CloseDelayTime As Integer, _
                       ByVal StreamerUse As Boolean, ByVal StreamerDir As String, ByVal StreamerReopen As Boolean)

            MyBase.New(True, "Http@" + Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)

            _Params = ConnParams
            _TcpClient = Client
            _Worker = Worker
            If LogFiles IsNot Nothing Then
                If _Worker IsNot Nothing Then _Worker.Logger = LogFiles
                _LogMachine = LogFiles
            End If
            _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString
            _ChannelDict = Connections
            _IsConnMax = IsConnMax
            _UserData = UserData
            _Logger.LoggerHttp = LogFiles
            _LastActionTime = DateTime.UtcNow
            ConnCloseDelayTime = CloseDelayTime
            If StreamerUse Then _ConnStreamer = New KsStreamlogger(StreamerDir, "", StreamerReopen)

            If StartImmediade Then Start(True)

        End Sub

        ''' <summary>
        ''' Holds the exception that ended DoWork. It stays Nothing after a normal close.
        ''' </summary>
        Public ReadOnly Property LastException() As Exception
            Get
                If _LastExcpt Is Nothing Then Return Nothing
                ' The lock is taken on the exception object itself, because a Nothing field cannot
                ' be locked; the check above returns early for that case.
                SyncLock _LastExcpt
                    Return _LastExcpt
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' True once DoWork has ended through one of its exception handlers.
        ''' </summary>
        Public ReadOnly Property HasLastExcpt() As Boolean
            Get
                If _LastExcpt Is Nothing Then Return False
                SyncLock _LastExcpt
                    Return _LastExcpt IsNot Nothing
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property BytesSent() As Long
            Get
                Return _BytesSent
            End Get
        End Property

        Public ReadOnly Property BytesRec() As Long
            Get
                Return _BytesRec
            End Get
        End Property

        Public ReadOnly Property InitializedAt() As DateTime
            Get
                Return _InitializedAt
            End Get
        End Property

        ''' <summary>
        ''' Still returns the 1900 sentinel while the connection is running.
        ''' </summary>
        Public ReadOnly Property StoppedAt() As DateTime
            Get
                Return _StoppedAt
            End Get
        End Property

        ''' <summary>
        ''' Gets a copy of the current processed request
        ''' </summary>
        ''' <value>Request or Nothing depends request is finished completed and thread is idle</value>
        ''' <returns>Current processed request else Nothing</returns>
        ''' <remarks></remarks>
        Public ReadOnly Property CurrentRequest() As KsHttpRequest
            Get
                ' The field is copied to a local first, because DoWork sets _ExtReq to Nothing
                ' after each request and could do so between the check and the clone.
                Dim req As KsHttpRequest = _ExtReq
                If req Is Nothing Then Return Nothing

                SyncLock req
                    ' Returns a clone, so the caller cannot change the request that the connection
                    ' is processing.
                    Return req.MyClone
                End SyncLock

            End Get
        End Property

        ''' <summary>
        ''' Giveback the worker task of the exterior
        ''' </summary>
        ''' <param name="Resp"></param>
        ''' <returns>True: Giveback response accepted else FALSE</returns>
        ''' <remarks></remarks>
        Public Function ExternResponseGiveBack(ByVal Resp As KsHttpResponse) As Boolean

            ' Returns True only when a response was stored. It returns False for a Nothing
            ' argument or when a response is already pending for the current request.
            Try
                ExternResponseGiveBack = True
                If Resp Is Nothing Then Return False

                SyncLock Resp
                    ' Only the first response per request is accepted. DoWork clears _ExtResp
                    ' after sending, which opens the slot again for the next request.
                    If _ExtResp Is Nothing Then
                        ' A clone is stored, so the caller may keep changing its own object
                        ' without affecting what is sent.
                        _ExtResp = Resp.MyClone
                    Else
                        Return False
                    End If
                End SyncLock

            Catch ex As Exception : Return True
            End Try

        End Function

        ''' <summary>
        ''' The worker handles requests in DoWork. Setting it passes the current logger on to the
        ''' new worker.
        ''' </summary>
        Public Property MyWorker() As IKsHttpWorker
            Get
                Return _Worker
            End Get
            Set(ByVal value As IKsHttpWorker)
                _Worker = value
                If _LogMachine IsNot Nothing Then
                    ' The error is swallowed, so assigning Nothing while a logger is set does not
                    ' throw.
                    Try : _Worker.Logger = _LogMachine : Catch ex As Exception : End Try
                End If
            End Set
        End Property

        ''' <summary>
        ''' Gets or sets the time to wait an returning an positive answer to client for closing the conn.
        ''' </summary>
        ''' <value>Time for delay in millisec. Has be between 0 and 30000. Otherwise it will set to margin</value>
        ''' <returns>Actually set value</returns>
        ''' <remarks></remarks>
        Public Property ConnCloseDelayTime() As Integer
            Get
                Return _CloseDelayTime
            End Get
            Set(ByVal value As Integer)

                If value < 0 Then
                    _CloseDelayTime = 0
                ElseIf value > 30000 Then
                    _CloseDelayTime = 30000
                Else
                    _CloseDelayTime = value
                End If

            End Set
        End Property

        Public ReadOnly Property RemAdressEP() As String
            Get
                ' Concatenating with an empty string makes a Nothing field come back as an empty
                ' string.
                Return String.Empty + _RemAdressEP
            End Get
        End Property

        Public ReadOnly Property LastActionTime() As DateTime
            Get
                ' Stored in UTC and converted to local time only here, for callers.
                Return _LastActionTime.ToLocalTime
            End Get
        End Property

        ''' <summary>
        ''' True once DoWork has ended, whatever the reason.
        ''' </summary>
        Public ReadOnly Property BrokenConn() As Boolean
            Get
                Return _BrokenConn
            End Get
        End Property

        Public WriteOnly Property X509Cert() As X509Certificate2
            Set(ByVal value As X509Certificate2)
                _X509Cert = value
            End Set
        End Property

        Public WriteOnly Property UseSSL() As Boolean
            Set(ByVal value As Boolean)
                _UseSSL = value
            End Set
        End Property

        Public WriteOnly Property TotalValueHandler() As KsTcpTotalValues
            Set(ByVal value As KsTcpTotalValues)
                _TotalValues = value
            End Set
        End Property

        ''' <summary>
        ''' True: Uses a new version fo checking if conn is still alive before sending data
        ''' </summary>
        ''' <value>True: Uses a new version fo checking if conn is still alive before sending data</value>
        ''' <returns>Actual value if used</returns>
        ''' <remarks></remarks>
        Public Property UseNewConnCheck() As Boolean
            Get
                Return _UseSndChkConn
            End Get
            Set(ByVal value As Boolean)
                _UseSndChkConn = value
            End Set
        End Property

#End Region

#Region " WORKER "

        ''' <summary>
        ''' Runs the whole life of the connection. It sets up timeouts and TLS, registers in
        ''' _ChannelDict, then loops once per request (receive, dispatch, send), checks keep-alive,
        ''' the timeouts and liveness, and finally tears everything down. Every exit path sets
        ''' _BrokenConn and _StoppedAt and notifies _TotalValues.
        ''' </summary>
        Protected Overrides Sub DoWork()

            ' Declared outside the Try, so the exception handlers at the end can still prefix
            ' their log lines with it.
            Dim ConnLogPre As String = String.Empty
            Dim rAction As TcpState = System.Net.NetworkInformation.TcpState.Unknown
            Dim rAdr As String = String.Empty
            Dim Tid As Long = 0

            Try

#Region " INIT VARS "

                Dim asc As ASCIIEncoding
                Dim nLengthRead As Integer
                ' Receive buffer of 10240 bytes. A single read returns at most this many bytes,
                ' and larger requests arrive over several loop passes.
                Dim dataRec() As Byte = New Byte(10239) {}
                Dim lenr As Integer = 0
                Dim lenTot As Integer
                Dim chkC As Boolean
                Dim ConnClose As Boolean
                Dim forceClose As Boolean
                Dim firstL As Boolean
                Dim teststring As String
                Dim dataMem As MemoryStream
                ' Time of the last liveness check. The check runs at most once every 500 ms
                ' between requests.
                Dim lastSnd As DateTime = DateTime.UtcNow
                Dim retTime As DateTime
                Dim rAR As KsMsgReceiveState

#End Region

#Region " STREAMS """

                Dim nwStream As Net.Sockets.NetworkStream
                Dim sendStream As Stream

#End Region
                Dim recReq As KsHttpRequest
                Dim respReq As KsHttpResponse

                Dim sslStream As System.Net.Security.SslStream

                Dim procTime As KsTcpSvrMessureClass

                ' The log prefix depends only on whether a certificate is present, not on _UseSSL.
                ' The mismatch of SSL without a certificate is logged here and rejected below.
                If _X509Cert Is Nothing Then
                    ConnLogPre = "[EPnrm-> " + _RemAdressEP + "] "
                    If _UseSSL Then _Logger.AddTraceEntryHTTP(ConnLogPre + "PROBLEM: No certificate even it's needed!")
                Else
                    ConnLogPre = "[EPssl-> " + _RemAdressEP + "] "
                End If

                _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: Start work ")

                ' GenFireTraceEvents works as a level. Events raised under "> 0" fire at level 1
                ' or more, and those under "> 2" fire only at 3 or more.
                If _Params.GenFireTraceEvents > 0 Then
                    RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Connection: Start work", 1))
                End If

                If _UseSndChkConn Then _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: Use new connect-detection!")

                ' Enables lingering with the delay rounded to whole seconds and at least 1. For
                ' example, 1600 ms gives (2100)\1000 = 2 s, and 200 ms gives 0, which is raised to
                ' 1 s.
                If _CloseDelayTime > 0 Then
                    Dim ldelay As Integer = Fix((_CloseDelayTime + 500) \ 1000)
                    If ldelay < 1 Then ldelay = 1
                    _TcpClient.LingerState = New Net.Sockets.LingerOption(True, ldelay)
                End If
                ' GenActionTimeOut is in seconds and converted to milliseconds. For example, 30
                ' gives 30000 ms. A value of 0 leaves socket reads and writes without a timeout.
                _TcpClient.Client.ReceiveTimeout = _Params.GenActionTimeOut * 1000
                _TcpClient.Client.SendTimeout = _Params.GenActionTimeOut * 1000

                nwStream = _TcpClient.GetStream
                sslStream = Nothing : sendStream = Nothing
                If _UseSSL Then
                    ' The thrown exception is caught by the general handler at the end, which
                    ' closes the socket and records it as LastException.
                    If _X509Cert Is Nothing Then
                        _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: SSL but no certificate!")
                        Throw New ApplicationException("SSL is used but no certificate is available!")
                    End If

                    _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: Start open SSL!")
                    sslStream = New Net.Security.SslStream(nwStream, False)
                    ' Server-side handshake with no client certificate requested, TLS 1.0 to 1.2
                    ' allowed, and certificate revocation checking on. It blocks until the
                    ' handshake ends or fails.
                    sslStream.AuthenticateAsServer(_X509Cert, False, System.Security.Authentication.SslProtocols.Tls12 Or System.Security.Authentication.SslProtocols.Tls11 Or System.Security.Authentication.SslProtocols.Tls, True)
                    sendStream = sslStream

                    _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: SSL opened!")

                Else
                    sendStream = nwStream
                End If

                recReq = Nothing : respReq = Nothing
                ConnClose = False : procTime = Nothing

                ' The recorder's file name comes from the endpoint with dots and colons replaced.
                ' For example, a.b.c.d:port becomes a_b_c_d_port.
                If _ConnStreamer IsNot Nothing Then
                    teststring = _TcpClient.Client.RemoteEndPoint.ToString
                    teststring = teststring.Replace(".", "_")
                    teststring = teststring.Replace(":", "_")

                    _ConnStreamer.FileName = teststring
                    _ConnStreamer.Open()
                End If

                ' Dictionary.Add throws on a duplicate key, so the add is retried up to ten times
                ' with a short sleep. The lock stays held during the retries, so other connections
                ' wait for it. Success sets loopc to -1 to leave the loop.
                SyncLock _ChannelDict
                    Dim loopc As Integer = 10
                    Do
                        Try
                            _ChannelDict.Add(RemAdressEP, Me)
                            loopc = -1
                        Catch ex As Exception
                            loopc -= 1
                            ThreadSleep(3)
                        End Try
                    Loop While loopc > 0
                    ' Only after ten failed attempts does loopc reach 0. The thrown exception ends
                    ' the connection through the general handler.
                    If loopc = 0 Then Throw New ApplicationException("Connection couldn't add to collection. Stop working")
                End SyncLock

                _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: Added to list (selfadded) ")

                ' teststring is reset only here, not per request. Once the collected text reaches
                ' the marker length, the watchdog test is skipped for every later request on this
                ' connection.
                teststring = String.Empty : dataMem = Nothing
                asc = New System.Text.ASCIIEncoding
                forceClose = False : chkC = True : lenr = 0

                retTime = DateTime.UtcNow : _CnnStartUTC = DateTime.UtcNow

                ' One pass per HTTP request. It repeats while keep-alive holds and no stop is
                ' requested.
                Do While (Not _StopSend And Not ConnClose)

                    ' A fresh buffer per request keeps bytes of the previous request out of the
                    ' watchdog test.
                    If dataMem IsNot Nothing Then : dataMem.Close() : dataMem.Dispose() : End If

                    dataMem = New MemoryStream

                    ' Each request starts with chkC True, so the first read only polls available
                    ' data, which lets the timeout and stop checks keep running while the client
                    ' is idle.
                    chkC = True : recReq = New KsHttpRequest(_Params.BlobAutoUseRec, _Params.BlobSwitchLevelRec)
                    recReq.RemoteEP = _RemAdressEP
                    procTime = New KsTcpSvrMessureClass("KsHttpConnection.DoWork.HandleRequest", True)

                    ' Before waiting for a new request, the connection is probed, at most once
                    ' every 250 ms, when the new detection is on.
                    If (_UseSndChkConn AndAlso _
                            DateTime.UtcNow.Subtract(retTime).TotalMilliseconds > 250.0) Then

                        If Not IsConnected(Nothing) Then
                            _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection closed (detected by new version) - dtct 1")
                            ConnClose = True : GoTo CLOSING_CONN
                        End If

                        retTime = DateTime.UtcNow

                    End If
                    ' Resets the idle clock, so the receive loop's timeout counts from the start
                    ' of this request.
                    _LastActionTime = DateTime.UtcNow

                    ' Reads chunks until the request reports a state other than receiving, the
                    ' stop flag is set, a watchdog answer forces a close, or GenActionTimeOut
                    ' seconds pass without activity.
                    Do

                        rAR = KsMsgReceiveState.NextToReceive

                        ' A False result means a read error, a zero-length read or a stop. The
                        ' connection is then closed without a response.
                        If TcpReceive2(sendStream, chkC, dataRec, 0, lenr) Then

                            If lenr > 0 Then

                                ' After the first chunk, reads block until data arrives or
                                ' ReceiveTimeout elapses, instead of polling.
                                chkC = False

                                If _ConnStreamer IsNot Nothing Then : _ConnStreamer.InpAppendData(dataRec, lenr) : End If

                                ' While fewer bytes than the marker's length have been collected,
                                ' they are decoded as ASCII and compared with the fixed watchdog
                                ' marker.
                                If teststring.Length < "{3240C20D-8A1D-4302-902A-ED4EE79E5218}".Length Then
                                    Try
                                        dataMem.Write(dataRec, 0, lenr)
                                        teststring = asc.GetString(dataMem.ToArray)

                                        ' Only an exact match counts. If the marker arrives
                                        ' together with more bytes, the data is processed as an
                                        ' ordinary request.
                                        If teststring.Equals("{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
                                            Dim byteWatchDog() As Byte = asc.GetBytes("{3240C20D-8A1D-4302-902A-ED4EE79E5218}")
                                            ' The marker is echoed back unchanged, and the
                                            ' connection is closed afterwards without any HTTP
                                            ' processing.
                                            sendStream.Write(byteWatchDog, 0, byteWatchDog.Length)
                                            sendStream.Flush()
                                            If _ConnStreamer IsNot Nothing Then : _ConnStreamer.OutAppendData(byteWatchDog, byteWatchDog.Length) : End If
                                            _Logger.AddTraceEntryHTTP(ConnLogPre + "ANSWERED Watchdog")
                                            ConnClose = True : forceClose = True
                                        End If

                                    Catch ex As Exception

                                        Dim boxExcp As String = "KsHttpConnection.DoWork.Watchdog ""CHECK-Conn"": [" + ex.GetType.ToString + "] " + KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)

                                        If ex.InnerException IsNot Nothing Then boxExcp += " // " + KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message)

                                        _Logger.AddTraceEntryHTTP(ConnLogPre + boxExcp)

                                        ' Making teststring longer than the marker stops any
                                        ' further watchdog test on this connection after a
                                        ' failure.
                                        teststring = "{3240C20D-8A1D-4302-902A-ED4EE79E5218}" + "{3240C20D-8A1D-4302-902A-ED4EE79E5218}"

                                    End Try
                                End If

                                ' Each chunk goes to the request as Base64. The returned state
                                ' decides whether the receive loop continues.
                                If Not forceClose Then rAR = recReq.AddReceivedData(Convert.ToBase64String(dataRec, 0, lenr))
                                If _TotalValues IsNot Nothing Then _TotalValues.ReceivedBytes(lenr)
                            Else
                                ' Nothing was available in polling mode, so the loop waits 5 ms
                                ' before polling again.
                                ThreadSleep(5)
                            End If
                        Else
                            ConnClose = True : forceClose = True
                            Exit Do
                        End If

                    Loop Until (_StopSend Or Not (rAR = KsMsgReceiveState.Recieving Or rAR = KsMsgReceiveState.NextToReceive Or rAR = KsMsgReceiveState.LastRecPacket) Or forceClose Or (DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut))

                    procTime.AddMessureStep("Receive data")

                    ' forceClose is set after a watchdog answer or a failed read. Both skip
                    ' dispatch and go straight to teardown.
                    If forceClose Then
                        _Logger.AddTraceEntryHTTP(ConnLogPre + "WILL CLOSE after watchdog-answer")
                        ConnClose = True : GoTo CLOSING_CONN
                    End If

                    If Not _StopSend Then
                        ' Only a complete request or a decoding failure produces a response. For
                        ' any other state (for example after an idle timeout), nothing is sent in
                        ' this pass.
                        Select Case rAR

                            Case KsMsgReceiveState.DataComplete, KsMsgReceiveState.DataCompleteHasUnReqData

                                Try

                                    If _Params.LogDataIncoming Then _Logger.AddDataEntry(recReq)
                                    _Logger.AddTraficEntry(recReq)
                                    _Logger.AddTraceEntryHTTP(ConnLogPre + "Start working")
                                    If _Params.GenFireTraceEvents > 2 Then
                                        RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Start working", 3))
                                    End If

                                    If recReq.HasConnCloseHeader Then
                                        _Logger.AddTraceEntryHTTP(ConnLogPre + "CLOSE CONN requested by client!")
                                    Else
                                        _Logger.AddTraceEntryHTTP(ConnLogPre + "Request has NO Close-Conn-Header - will keep open!")
                                    End If

                                    ' With an internal worker, a Connection: close header from the
                                    ' client presets ConnClose. On the external path, that header
                                    ' does not set it.
                                    If _Worker IsNot Nothing Then

                                        ConnClose = recReq.HasConnCloseHeader

                                        If ConnClose Then
                                            _Logger.AddTraceEntryHTTP(ConnLogPre + "CLOSE CONN IS SET BY INTERNAL WORKER (requested by client)!")
                                        Else
                                            _Logger.AddTraceEntryHTTP(ConnLogPre + "Request has NO Close-Conn-Header - will keep open (2)!")
                                        End If

                                        Try
                                            ' The worker builds the response. A keep-alive
                                            ' response gets its timeout set to GenActionTimeOut,
                                            ' so the advertised timeout matches the idle limit
                                            ' this loop enforces.
                                            respReq = _Worker.HandleRequest(recReq)
                                            If respReq.KeepAlive Then
                                                If _Params.GenActionTimeOut > 0 Then respReq.KeepAliveTimeout = _Params.GenActionTimeOut
                                                _Logger.AddTraceEntryHTTP(ConnLogPre + "CONNECTION ALIVE by Response (internal)!")
                                            Else
                                                _Logger.AddTraceEntryHTTP(ConnLogPre + "CLOSE CONNECTION by Response (internal)!")
                                            End If
                                        Catch ex As Exception
                                            ' A throwing worker becomes a 500 response without
                                            ' keep-alive, so the connection closes after sending
                                            ' it.
                                            respReq = New KsHttpResponse
                                            With respReq
                                                .StatusCode = 500
                                                .StatusMsg = KsHttpHelpers.GetHttpStatusMsg(.StatusCode)
                                                .KeepAlive = False
                                            End With
                                            _Logger.AddTraceEntryHTTP(ConnLogPre + "Worker died with an exception")
                                            If _Params.GenFireTraceEvents > 0 Then
                                                RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Worker died with an exception", 1))
                                            End If
                                        End Try

                                    Else

                                        ' Without a worker, the request goes outside: it is either
                                        ' raised through WorkerRequest or published in _ExtReq for
                                        ' polling through CurrentRequest. In both cases the
                                        ' response is expected through ExternResponseGiveBack.
                                        Dim reqEvtArgs As KsHttpWorkerRequestEventArgs = New KsHttpWorkerRequestEventArgs(recReq)

                                        If _Params.FireWorkerEvents Then
                                            RaiseEvent WorkerRequest(Me, reqEvtArgs)
                                        Else
                                            _ExtReq = recReq
                                        End If

                                        ' ReturnCode -1 closes the connection after the response,
                                        ' and 1 answers with 500 at once. Any other value waits
                                        ' for an external response.
                                        If reqEvtArgs.ReturnCode = -1 Then ConnClose = True

                                        If reqEvtArgs.ReturnCode = 1 Then

                                            respReq = New KsHttpResponse
                                            With respReq
                                                .StatusCode = 500
                                                .StatusMsg = KsHttpHelpers.GetHttpStatusMsg(500)
                                                .KeepAlive = False
                                            End With

                                            _Logger.AddTraceEntryHTTP(ConnLogPre + "External error by ""Worker-Request-Event""-Argument")
                                            If _Params.GenFireTraceEvents > 1 Then
                                                RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " External error by ""Worker-Request-Event""-Argument", 2))
                                            End If

                                        Else
                                            Dim eStartT As DateTime = Now
                                            ' Polls every 10 ms for up to GenExternWorkerTimeOut
                                            ' seconds. For example, 5 s allows about 500 polls. If
                                            ' a handler already called ExternResponseGiveBack
                                            ' during the event, the loop ends at once.
                                            Do While _ExtResp Is Nothing And ((Now.Subtract(eStartT).TotalSeconds < _Params.GenExternWorkerTimeOut))
                                                ThreadSleep(10)
                                            Loop

                                            If _ExtResp Is Nothing Then

                                                _Logger.AddTraceEntryHTTP(ConnLogPre + "Worker-Timeout")
                                                If _Params.GenFireTraceEvents > 2 Then
                                                    RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Worker-Timeout", 3))
                                                End If
                                                respReq = New KsHttpResponse
                                                With respReq
                                                    .StatusCode = 500
                                                    .StatusMsg = "Timeout of worker-task"
                                                    .KeepAlive = False
                                                End With
                                            Else
                                                ' The stored clone is sent, and its keep-alive flag
                                                ' decides below whether the connection stays open.
                                                respReq = _ExtResp

                                                If respReq.KeepAlive Then
                                                    If _Params.GenActionTimeOut > 0 Then respReq.KeepAliveTimeout = _Params.GenActionTimeOut
                                                    _Logger.AddTraceEntryHTTP(ConnLogPre + "CONNECTION ALIVE by Response (external)!")
                                                Else
                                                    _Logger.AddTraceEntryHTTP(ConnLogPre + "CLOSE CONNECTION by Response (external)!")
                                                End If

                                            End If

                                        End If

                                    End If

                                    ' The Server header is filled only when the response left it
                                    ' empty, so workers may set their own.
                                    If respReq.Headers(KsHttpHeaderFields.headerServer).Length = 0 Then respReq.Headers(KsHttpHeaderFields.headerServer) = _ServerType

                                Catch ex As Exception

                                    ' Any failure while building the response, including a worker
                                    ' returning Nothing, ends in a 500 response without
                                    ' keep-alive.
                                    _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: Exception at handling dataresponse: " + ex.Message)
                                    If _Params.GenFireTraceEvents > 0 Then
                                        RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Connection: Exception at handling dataresponse: " + ex.Message, 1))
                                    End If

                                    respReq = New KsHttpResponse
                                    With respReq
                                        .StatusCode = 500
                                        .StatusMsg = KsHttpHelpers.GetHttpStatusMsg(500)
                                        .KeepAlive = False
                                    End With

                                    If respReq.Headers(KsHttpHeaderFields.headerServer).Length = 0 Then respReq.Headers(KsHttpHeaderFields.headerServer) = _ServerType

                                End Try

                                procTime.AddMessureStep("Process data")

                                ' The endpoint is stamped on the response so the traffic and data
                                ' log entries can name the peer.
                                respReq.RemoteEP = _RemAdressEP

                                ' Small responses are written in one piece. Blob responses write
                                ' the header part first and then stream the body.
                                If Not respReq.BlobInUse Then

                                    Dim bytesSend As Byte() = respReq.ToTransportData

                                    sendStream.Write(bytesSend, 0, bytesSend.Length)
                                    sendStream.Flush()
                                    _BytesSent += bytesSend.Length
                                    If _TotalValues IsNot Nothing Then _TotalValues.SentBytes(bytesSend.Length)

                                    _LastActionTime = DateTime.UtcNow
                                    procTime.AddMessureStep("Send data")

                                    If _ConnStreamer IsNot Nothing Then : _ConnStreamer.OutAppendData(bytesSend, bytesSend.Length) : End If
                                Else
                                    ' ToTransportData(True) returns the part before the blob body.
                                    ' The body follows in 1 MiB reads starting at readedPos 0.
                                    Dim bytesSend As Byte() = respReq.ToTransportData(True), readedPos As Long = 0

                                    lenr = bytesSend.Length

                                    sendStream.Write(bytesSend, 0, lenr)
                                    sendStream.Flush()

                                    If _ConnStreamer IsNot Nothing Then : _ConnStreamer.OutAppendData(bytesSend, lenr) : End If

                                    If _TotalValues IsNot Nothing Then _TotalValues.SentBytes(lenr)
                                    _BytesSent += lenr

                                    lenr = 0
                                    _LastActionTime = DateTime.UtcNow

                                    Dim byteData() As Byte = New Byte(1024 * 1024 - 1) {}

                                    ' Stops at the first short read. For example, a blob of 2.5
                                    ' MiB is read as 1048576, 1048576 and 524288 bytes, and stops
                                    ' on the third. An exact multiple ends with a read of 0 bytes.
                                    ' The loop also stops after GenActionTimeOut seconds.
                                    Do
                                        _LastActionTime = DateTime.UtcNow
                                        lenr = respReq.BlobReadData(readedPos, byteData, 1024 * 1024)
                                        readedPos += lenr

                                        sendStream.Write(byteData, 0, lenr)
                                        sendStream.Flush()

                                        If _ConnStreamer IsNot Nothing Then : _ConnStreamer.OutAppendData(byteData, lenr) : End If

                                        If _TotalValues IsNot Nothing Then _TotalValues.SentBytes(lenr)
                                        _BytesSent += lenr

                                    Loop Until (lenr < 1024 * 1024 Or DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut)


                                End If

                                _Logger.AddTraficEntry(respReq)
                                If _Params.LogDataOutgoing Then _Logger.AddDataEntry(respReq)

                            ' A request that could not be decoded gets a 500 response, and the
                            ' connection closes after it, whatever its headers said.
                            Case KsMsgReceiveState.ExceptionByReceive

                                If _Params.LogDataIncoming Then _Logger.AddDataEntry(recReq)

                                _Logger.AddTraceEntryHTTP(ConnLogPre + "CLOSE CONN by Receive-State = Exception!")
                                ConnClose = True
                                respReq = New KsHttpResponse
                                With respReq
                                    .KeepAlive = False
                                    .RemoteEP = _RemAdressEP
                                    .StatusCode = 500
                                    .StatusMsg = "Data-analyse-error"
                                End With
                                If respReq.Headers(KsHttpHeaderFields.headerServer).Length = 0 Then _
                                    respReq.Headers(KsHttpHeaderFields.headerServer) = _ServerType

                                _Logger.AddTraficEntry(recReq)
                                _Logger.AddTraficEntry(respReq)

                                _Logger.AddTraceEntryHTTP("Connection: Datadecoding detects exception")
                                If _Params.GenFireTraceEvents > 0 Then
                                    RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Connection: Datadecoding detects exception", 1))
                                End If

                                procTime.AddMessureStep("Process data")

                                ' The send steps below repeat the blob and non-blob writing of the
                                ' DataComplete case for the error response.
                                Dim readedPos As Long = 0

                                If Not respReq.BlobInUse Then

                                    Dim bytesSend As Byte() = Nothing
                                    bytesSend = respReq.ToTransportData
                                    lenr = bytesSend.Length

                                    sendStream.Write(bytesSend, 0, lenr)
                                    sendStream.Flush()
                                    If _ConnStreamer IsNot Nothing Then : _ConnStreamer.OutAppendData(bytesSend, lenr) : End If

                                    If _TotalValues IsNot Nothing Then _TotalValues.SentBytes(lenr)
                                    _BytesSent += lenr

                                    _LastActionTime = DateTime.UtcNow
                                Else
                                    Dim bytesSend As Byte() = respReq.ToTransportData(True)

                                    lenr = bytesSend.Length

                                    sendStream.Write(bytesSend, 0, lenr)
                                    sendStream.Flush()
                                    If _ConnStreamer IsNot Nothing Then : _ConnStreamer.OutAppendData(bytesSend, lenr) : End If

                                    If _TotalValues IsNot Nothing Then _TotalValues.SentBytes(lenr)
                                    _BytesSent += lenr

                                    lenr = 0
                                    _LastActionTime = DateTime.UtcNow

                                    Dim byteData() As Byte = New Byte(1024 * 1024 - 1) {}

                                    Do
                                        _LastActionTime = DateTime.UtcNow
                                        lenr = respReq.BlobReadData(readedPos, byteData, 1024 * 1024)
                                        readedPos += lenr

                                        sendStream.Write(byteData, 0, lenr)
                                        sendStream.Flush()

                                        If _ConnStreamer IsNot Nothing Then : _ConnStreamer.OutAppendData(byteData, lenr) : End If

                                        If _TotalValues IsNot Nothing Then _TotalValues.SentBytes(lenr)
                                        _BytesSent += lenr

                                    Loop Until (lenr < 1024 * 1024 Or DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut)

                                End If

                                procTime.AddMessureStep("Send data")

                                If _Params.LogDataOutgoing Then _Logger.AddDataEntry(respReq)
                                _LastActionTime = DateTime.UtcNow

                        End Select

                        ' A connection not already marked for closing stays open only when the
                        ' final response has keep-alive.
                        If Not respReq Is Nothing Then
                            If Not ConnClose Then
                                If Not respReq.KeepAlive Then _
                                    _Logger.AddTraceEntryHTTP(ConnLogPre + "CLOSE CONNECTION by final response!")
                                ConnClose = Not respReq.KeepAlive
                            End If
                        End If
                    End If

                    procTime.Stop()
                    _Logger.AddTimeEntry(procTime)
                    ' Clearing both after every request lets ExternResponseGiveBack accept the
                    ' next response and makes CurrentRequest return Nothing while idle.
                    _ExtReq = Nothing : _ExtResp = Nothing

                    If ConnClose Then
                        _Logger.AddTraceEntryHTTP(ConnLogPre + "CLOSE-CONNECTION IS SET!")
                        GoTo CLOSING_CONN
                    End If

                    ' Probes the connection again after the response, so a peer that left is
                    ' noticed before the next idle wait.
                    If (_UseSndChkConn AndAlso _
                        DateTime.UtcNow.Subtract(retTime).TotalMilliseconds > 250.0) Then

                        If Not IsConnected(Nothing) Then
                            _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection closed (detected by new version) - dtct 2")
                            ConnClose = True : forceClose = True : GoTo CLOSING_CONN
                        End If

                        retTime = DateTime.UtcNow

                    End If

                    ' Ends the connection when nothing was read or written for GenActionTimeOut
                    ' seconds. ConnClose is not needed here, because the jump goes straight to
                    ' teardown.
                    If DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut Then
                        _Logger.AddTraceEntryHTTP(ConnLogPre + " DEBUG: LastActionTime (13 !!!): " + _LastActionTime.ToString("dd/MM HH:mm:ss.fff") + " // Timeoutval: " + _Params.GenActionTimeOut.ToString)
                        Dim tMsg As String = "Connection: Action-Timeout (" + CInt(DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds).ToString + " sec.)"
                        _Logger.AddTraceEntryHTTP(ConnLogPre + tMsg)
                        If _Params.GenFireTraceEvents > 0 Then
                            RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " " + tMsg, 1))
                        End If
                        GoTo CLOSING_CONN
                    End If

                    ' Ends the connection after GenMaxConnDuration seconds counted from the start
                    ' of the loop, even while requests keep arriving.
                    If DateTime.UtcNow.Subtract(_CnnStartUTC).TotalSeconds >= _Params.GenMaxConnDuration Then
                        Dim tMsg As String = "Connection: Max. duration exceeded (" + CInt(Now.Subtract(_InitializedAt).TotalSeconds).ToString + " sec.)"
                        _Logger.AddTraceEntryHTTP(ConnLogPre + tMsg)
                        If _Params.GenFireTraceEvents > 0 Then
                            RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " " + tMsg, 1))
                        End If
                        GoTo CLOSING_CONN
                    End If

                    'Check Con Status
                    If (DateTime.UtcNow.Subtract(lastSnd)).TotalMilliseconds > 500 Then

                        ' Runs at most every 500 ms. It uses either the zero-byte probe or the TCP
                        ' state, and a CLOSE-WAIT state means the peer has already closed its
                        ' side.
                        If _UseSndChkConn Then

                            If Not IsConnected(Nothing) Then
                                _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection closed detected (function ""IsConnected"") - dtct 3")
                                forceClose = True : ConnClose = True : GoTo CLOSING_CONN
                            End If

                        Else

                            If _TcpWatch.GetMyTcpState(_TcpClient, rAction) Then

                                Select Case rAction
                                    Case System.Net.NetworkInformation.TcpState.CloseWait
                                        _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: TCP-CLOSE-WAIT detected. Will end connection now.")
                                        forceClose = True : ConnClose = True
                                        GoTo CLOSING_CONN
                                End Select

                            End If

                        End If

                        lastSnd = DateTime.UtcNow

                    End If

                    ' Pause between requests. GenSleepTime is passed through to ThreadSleep
                    ' unchanged.
                    ThreadSleep(_Params.GenSleepTime)

                Loop

' Every loop exit reaches this label, except exceptions, which go to the handlers below and close
' the socket there.
CLOSING_CONN:

                _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: Try disconnect normaly")
                If _Params.GenFireTraceEvents > 1 Then
                    RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Connection: Datadecoding detects exception", 2))
                End If

                ' A stop request closes immediately. A normal end honours the close delay in
                ' TcpClose.
                TcpClose(_StopSend)
                _TcpClient = Nothing

                ' chkC is reused here as a per-step error flag, so that the "closed normaly" lines
                ' are logged only when the step before did not fail.
                chkC = False
                ' The SslStream is closed before the NetworkStream beneath it, matching the order
                ' in which they were layered.
                If sslStream IsNot Nothing Then

                    Try
                        sslStream.Close()
                    Catch ex As Exception
                        chkC = True
                        _Logger.AddTraceEntryHTTP(ConnLogPre + "Error on closing SSL-Stream [" + ex.GetType.Name + " - " + ex.Message + "]")
                    End Try
                    If Not chkC Then _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: SSL-Stream closed normaly")

                    chkC = False
                    Try
                        sslStream.Dispose()
                    Catch ex As Exception
                        chkC = True
                        _Logger.AddTraceEntryHTTP(ConnLogPre + "Error on disposing SSL-Stream [" + ex.GetType.Name + " - " + ex.Message + "]")
                    End Try
                    If Not chkC Then _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: SSL-Stream disposed normaly")

                    sslStream = Nothing

                End If

                Try
                    nwStream.Close()
                Catch ex As Exception
                    chkC = True
                    _Logger.AddTraceEntryHTTP(ConnLogPre + "Error on closing NW-Stream [" + ex.GetType.Name + " - " + ex.Message + "]")
                End Try
                If Not chkC Then _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: NW-Stream closed normaly")

                chkC = False
                Try
                    nwStream.Dispose()
                Catch ex As Exception
                    chkC = True
                    _Logger.AddTraceEntryHTTP(ConnLogPre + "Error on disposing NW-Stream [" + ex.GetType.Name + " - " + ex.Message + "]")
                End Try
                If Not chkC Then _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: NW-Stream disposed normaly")

                nwStream = Nothing

                _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: normaly DISCONNECTED")
                If _Params.GenFireTraceEvents > 0 Then
                    RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Connection: normaly DISCONNECTED", 1))
                End If
                ' Set on normal teardown too, so BrokenConn and Connected treat a finished
                ' connection like a failed one.
                _BrokenConn = True

            Catch ex As Net.Sockets.SocketException

                ' Socket errors, including send timeouts, end here. The socket is closed honouring
                ' the stop flag, and the exception is kept for LastException.
                _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: broken connection by SOCKET-Exception: " + KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                If _Params.GenFireTraceEvents > 0 Then
                    RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Connection: broken connection by SOCKET-Exception: " + ex.Message, 1))
                End If
                TcpClose(_StopSend)
                _LastExcpt = ex
                _BrokenConn = True

            Catch ex As Exception

                ' Any other failure (TLS handshake, failed registration, stream errors) is handled
                ' the same way as a socket error.
                _Logger.AddTraceEntryHTTP(ConnLogPre + "Connection: broken connection by Exception: " + KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                If _Params.GenFireTraceEvents > 0 Then
                    RaiseEvent TraceEvent(Me, New KsSvrConnEventArgs(_RemAdressEP + " Connection: broken connection by Exception: " + ex.Message, 1))
                End If
                TcpClose(_StopSend)
                _LastExcpt = ex
                _BrokenConn = True

            End Try

            ' The recorder is closed after every path, since both the normal and the exception
            ' paths end the Try before this point.
            If _ConnStreamer IsNot Nothing Then
                _ConnStreamer.Close() : _ConnStreamer.Dispose() : _ConnStreamer = Nothing
            End If

            ' Errors in the totals callback are swallowed, so the final log line is still written.
            Try
                _StoppedAt = Now
                If _TotalValues IsNot Nothing Then _TotalValues.ConnClosed()
            Catch ex As Exception
            End Try

            _Logger.AddTraceEntry(ConnLogPre + "Connection finished at: " + _StoppedAt.ToString("dd/MM/yy HH:mm:ss.fff"))

        End Sub

        ''' <summary>
        ''' Reads one chunk into Data and reports its length through Received. It returns False to
        ''' end the connection after a read exception, a zero-length read or a stop request, and
        ''' True otherwise, even when Received is 0.
        ''' </summary>
        Private Function TcpReceive2(ByRef WorkStream As Stream, ByVal Check As Boolean, ByRef Data As Byte(), ByVal offset As Integer, ByRef Received As Integer) As Boolean

            Dim ebase As String = "KsHttpConnection.TcpReceive2: " : Dim errPhase As Short = 0

            Try

                Try

                    TcpReceive2 = True

                    If Check Then

                        ' Polling mode reads only when the socket reports buffered bytes, so it
                        ' never blocks. With nothing buffered it returns True with Received = 0.
                        If _TcpClient.Available > 0 Then
                            errPhase = 1
                            Received = WorkStream.Read(Data, offset, Data.Length)
                            _LastActionTime = DateTime.UtcNow
                            _BytesRec += Received
                        Else
                            Received = 0
                        End If

                    Else

                        ' Read blocks until data arrives; 0 means the peer has closed.
                        System.Threading.Thread.Sleep(10)
                        If Not _StopSend Then
                            errPhase = 2
                            Received = WorkStream.Read(Data, offset, Data.Length)
                            ' A zero-length read is treated as the peer closing the connection.
                            If Received = 0 Then Return False
                            _LastActionTime = DateTime.UtcNow
                            _BytesRec += Received
                        End If

                        ' Checked after the read as well, so a stop requested while the read was
                        ' blocked still ends the connection.
                        If _StopSend Then Return False

                    End If

                Catch ex As Exception
                    ' A receive timeout or a TLS error is logged here, and the call returns False,
                    ' which the caller treats as a forced close.
                    _Logger.AddErrorEntry(ebase, ex)
                    Return False
                End Try

            Finally

            End Try

        End Function

        ''' <summary>
        ''' Setting it to True asks DoWork to finish after its current step. It does not interrupt a
        ''' blocking read by itself.
        ''' </summary>
        Public Property StopWork() As Boolean
            Get
                Return _StopSend
            End Get
            Set(ByVal value As Boolean)
                _StopSend = value
            End Set
        End Property

        ''' <summary>
        ''' Sets the stop flag and waits at most about 50 ms for completion. It returns even when
        ''' the thread is still running, for example inside a blocking read.
        ''' </summary>
        Public Overrides Sub [Stop]()

            Dim tstart As DateTime = Now

            If Not IsCompleted Then
                StopWork = True
                Do
                    System.Threading.Thread.Sleep(5)
                Loop Until Now.Subtract(tstart).TotalMilliseconds > 50 Or IsCompleted
            End If

        End Sub

        ''' <summary>
        ''' False once the client was released, DoWork ended, or the thread completed.
        ''' </summary>
        Friend ReadOnly Property Connected() As Boolean
            Get

                Try
                    If _TcpClient Is Nothing Then Return False
                    Return Not (BrokenConn Or IsCompleted)
                Catch ex As Exception
                    Return False
                End Try

            End Get
        End Property

        ''' <summary>
        ''' Closes the socket, optionally after the close delay, and then disposes the worker. With
        ''' ImmediateClose False and a delay above 60 ms, it waits once before shutdown and once
        ''' after. Every step swallows its own errors, so it ends with _TcpClient set to Nothing.
        ''' </summary>
        Private Sub TcpClose(ByVal ImmediateClose As Boolean)

            If Not _TcpClient Is Nothing Then

                Dim tRem As String

                Try
                    ' The endpoint is read from the socket when possible. Otherwise the stored
                    ' value is used for the log prefix.
                    tRem = "[" + _TcpClient.Client.RemoteEndPoint.ToString + "]: "
                Catch ex As Exception
                    tRem = "[not available form socket, set to """ + _RemAdressEP + """]: "
                End Try

                Try

                    Dim tempSeconds As Integer = 0

                    ' For example, 2500 ms: wait 2.5 s, set linger to (2500\1000)+1 = 3 s, shut
                    ' down both directions, wait another 2.5 s, then close.
                    If _CloseDelayTime > 60 And Not ImmediateClose Then

                        Dim sTime As DateTime = Now

                        Do

                            Threading.Thread.Sleep(20)

                        Loop Until Now.Subtract(sTime).TotalMilliseconds > _CloseDelayTime

                        ' Integer division plus one rounds up and gives at least 1 s. For example,
                        ' 999 ms gives 1 s.
                        tempSeconds = (_CloseDelayTime \ 1000) + 1
                        If tempSeconds = 0 Then tempSeconds = 1

                        _TcpClient.Client.LingerState = New Net.Sockets.LingerOption(True, tempSeconds)

                        _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " + tRem + "Delayed closing with " + tempSeconds.ToString + " seconds")

                    Else

                        _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " + tRem + "Immediate closing")

                    End If

                    Try

                        ' Shutting down both directions before Close lets already buffered
                        ' response bytes be sent first. A failure here is logged, and closing
                        ' continues.
                        _TcpClient.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                        _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " + tRem + "Connection shutdown successful")

                        If _CloseDelayTime > 60 And Not ImmediateClose Then

                            Dim sTime As DateTime = Now

                            Do

                                Threading.Thread.Sleep(20)

                            Loop Until Now.Subtract(sTime).TotalMilliseconds > _CloseDelayTime

                        End If


                    Catch ex As Exception
                        _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " + tRem + "Shutdown failed: [" + ex.GetType.Name + "] -> " + KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                    End Try

                    ' Also reached when the shutdown failed, because that exception is caught just
                    ' above.
                    _TcpClient.Client.Close()
                    _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " + tRem + "Connection close successful")

                Catch ex As Exception

                Finally

                    Try
                        ' The Finally runs even when Close threw, so Disconnect, TcpClient.Close
                        ' and the release of _TcpClient happen on every path.
                        _TcpClient.Client.Disconnect(False)
                    Catch ex As Exception
                    Finally
                        Try
                            _TcpClient.Close()
                        Catch ex As Exception
                        Finally
                            _TcpClient = Nothing
                            _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " + tRem + "Disconnected and closed (ok)")
                        End Try
                    End Try
                End Try
                Try
                    _TcpClient = Nothing
                    _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " + tRem + "leave (1) (ok)")
                Catch ex As Exception
                End Try
            Else
                _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: [no connection] leave (2) (ok)")
            End If

            ' A worker implementing IDisposable is disposed with the connection. A worker instance
            ' passed in therefore ends its life here.
            If Not _Worker Is Nothing Then
                Try
                    If TypeOf _Worker Is IDisposable Then
                        CType(_Worker, IDisposable).Dispose()
                        _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: Worker disposed")
                    End If

                Catch ex As Exception
                    _Logger.AddTraceEntryHTTP(KsSvrHelpers.GetErrMsgToLine(ex, "KsHttpConnection.TcpClose: [DISPOSE WORKER] -> "))
                End Try
            End If

        End Sub


        ''' <summary>
        ''' Builds "[Type]-&gt;message" for the exception and appends each inner exception after "
        ''' // ", recursively. Any error while building gives an empty string.
        ''' </summary>
        Private Function MakeExceptTree(ByVal Excpt As Exception) As String

            Try

                MakeExceptTree = "[" + Excpt.GetType.ToString + "]->" + KsSvrHelpers.ExceptMsgToLineFormat(Excpt.Message)
                If Not Excpt.InnerException Is Nothing Then MakeExceptTree += " // " + MakeExceptTree(Excpt.InnerException)

            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

        ''' <summary>
        ''' Probes the peer with a zero-byte non-blocking send. It returns True when the send
        ''' succeeds or fails with native error code 10035, and also sets SendLock in that second
        ''' case. Callers here pass Nothing, so SendLock is discarded.
        ''' </summary>
        Private Function IsConnected(ByRef SendLock As Boolean) As Boolean

            Dim ebase As String = "KsHttpConnection.IsConnected: "

            Try

                IsConnected = False
                SendLock = False

                If _TcpClient Is Nothing Then Return False
                ' TcpClient.Connected reflects the last socket operation, so the probe below is
                ' still needed to notice a peer that left since then.
                If Not _TcpClient.Connected Then Return False

                ' The original blocking mode is saved and restored in Finally, because the stream
                ' reads in DoWork rely on it.
                Dim orgBlocking As Boolean = _TcpClient.Client.Blocking

                Try

                    Dim box(0) As Byte

                    ' Non-blocking mode makes the probe return at once instead of waiting for
                    ' SendTimeout.
                    _TcpClient.Client.Blocking = False
                    _TcpClient.Client.Send(box, 0, Net.Sockets.SocketFlags.None)

                    SendLock = False
                    Return True

                Catch e As System.Net.Sockets.SocketException

                    ' Only this native code counts as still connected. Every other socket error
                    ' returns False and is logged with its exception tree.
                    If e.NativeErrorCode.Equals(10035) Then
                        _Logger.AddErrorEntry(ebase + "Native-Errorcode: " + e.NativeErrorCode.ToString)
                        IsConnected = True : SendLock = True
                    Else
                        IsConnected = False
                        _Logger.AddErrorEntry(ebase, e) : _Logger.AddErrorEntry(ebase + KsSvrHelpers.MakeExceptTree(e))
                        _Logger.AddErrorEntry(ebase + "Native-Errorcode: " + e.NativeErrorCode.ToString)

                    End If

                Finally
                    _TcpClient.Client.Blocking = orgBlocking
                End Try

            Catch ex As Exception
                _Logger.AddErrorEntry(ebase, ex)
                Return False
            End Try

        End Function

#End Region

#Region " IDisposable Support "

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Private disposedValue As Boolean = False        ' Ermitteln redundanter Aufrufe

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Disposing stops the thread and closes the socket at once, without the close delay.
            ' TcpClose also disposes the worker.
            If Not Me.disposedValue Then
                If disposing Then
                    ' Stopping comes first, so the working thread is asked to finish before the
                    ' socket is closed beneath it.
                    If Not IsCompleted Then MyBase.Stop()
                    TcpClose(True)
                End If

                If Not IsCompleted Then MyBase.Stop()
            End If
            ' Set after cleanup, so a repeated Dispose call does nothing.
            Me.disposedValue = True
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            ' No finalizer runs afterwards, because cleanup has already happened.
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
