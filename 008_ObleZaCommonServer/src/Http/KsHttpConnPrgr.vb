' Serves one accepted TCP client as an HTTP endpoint for a task-progress protocol. DoWork
' registers the connection in the shared connection dictionary, then reads bytes into a
' KsHttpRequest until it reports completion, over plain TCP or over an SslStream when a
' certificate is set, and answers each complete request through HandlePrgReqst. HandlePrgReqst
' authenticates through CheckUser when user data is set, then either registers a new
' KsPrgrTaskHdlr keyed by the ETag header or returns a stored response package of an existing task
' from the main task handler. A connection whose first bytes are exactly the fixed keep-alive
' indicator gets it echoed back and is closed. _StopSend, _LastActionTime, the byte counters and
' the pending request and response fields are shared between the worker loop and callers on other
' threads, and TcpClose ends every run.
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports ObleZa.Common.Server.KsSvrHelpers
Imports ObleZa.Common.Server.Http.KsHttpHelpers


Namespace Http


   ''' <summary>
   ''' Class for HTTP-connection handling
   ''' </summary>
   ''' <remarks></remarks>
   Public Class KsHttpConnPrgr

      Inherits KsSvrThreadWrapperBase

      Implements IDisposable

#Region "CONSTRUCTOR"

      ''' <summary>
      ''' Initialize new instance and starts the connection-task if requested
      ''' </summary>
      ''' <param name="StartImmediade">If True, the connection handling starts immediade and runs in background</param>
      ''' <param name="ConnParams">Parameters to handle connection</param>
      ''' <param name="Client">Instance of accepted client</param>
      ''' <param name="Connections">List of all connections</param>
      ''' <param name="LogFiles">Collection to handle log files</param>
      ''' <param name="MainTaskHdl">Handler for the data-processing tasks</param>
      ''' <param name="ThreadLogFileName">Name of the watchdog log file</param>
      ''' <param name="IsConnMax">Internal flag to activate special limitiations for reaching maximum of client connections</param>
      ''' <param name="StreamerUse">If True, a stream logger will be started to capture incoming and outging data</param>
      ''' <param name="StreamerDir">Directory to store the streamlogger-output</param>
      ''' <param name="StreamerReopen">If True, the streamlogger-file logs will be kept open during working</param>
      ''' <remarks>
      ''' </remarks>
      Public Sub New(ByVal StartImmediade As Boolean, _
                     ByVal ConnParams As KsSvrConnParams, _
                     ByVal Client As TcpClient, _
                     ByVal Connections As Dictionary(Of String, KsHttpConnPrgr), _
                     ByVal LogFiles As IKsHttpLogger, _
                     ByVal MainTaskHdl As KsProgressHandler, _
                     ByVal ThreadLogFileName As String, _
                     ByVal IsConnMax As Boolean, _
                     ByVal StreamerUse As Boolean, _
                     ByVal StreamerDir As String, _
                     ByVal StreamerReopen As Boolean)

         ' VB runs the field initializers, including the New KsTcpSvrCommLogWrapper assigned to
         ' _Logger and _InitializedAt = Now, right after this base call, so the assignments below
         ' can already use _Logger. The thread name is "Http@" plus the remote endpoint, so the
         ' accepted client must still have a remote endpoint; reading it on a closed socket throws
         ' before anything is stored.
         MyBase.New(True, _
                    "Http@" & Client.Client.RemoteEndPoint.ToString, _
                    ThreadLogFileName)

         _Params = ConnParams
         _TcpClient = Client
         _MainTskHdl = MainTaskHdl
         ' The endpoint text is captured once here. RemAdressEP, the log prefixes and the
         ' dictionary key used in DoWork all reuse this cached value, so it stays available after
         ' the socket is closed.
         _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString()
         _ChannelDict = Connections
         _IsConnMax = IsConnMax
         ' _Logger is a per-instance wrapper; only its HTTP logger is replaced by the shared
         ' logger passed in.
         _Logger.LoggerHttp = LogFiles
         ' Starts the inactivity clock at construction; DoWork resets it again when it begins and
         ' after every read or send.
         _LastActionTime = DateTime.UtcNow


         ' The stream logger is created with an empty file name and is not opened here. DoWork
         ' names it after the remote endpoint and opens it before the first read, and closes and
         ' disposes it after the loop ends.
         If StreamerUse Then
            _ConnStreamer = New KsStreamlogger(StreamerDir,
                                               String.Empty,
                                               StreamerReopen)

         End If
         ' Start is called last so that every field above is assigned before the connection work
         ' can begin. With StartImmediade False the caller must start the instance itself.
         If StartImmediade Then
            MyBase.Start(True)
         End If
      End Sub

      ''' <summary>
      ''' Same as the first constructor but also sets _UserData, which makes HandlePrgReqst run
      ''' CheckUser for every request.
      ''' </summary>
      Public Sub New(ByVal StartImmediade As Boolean, _
                    ByVal ConnParams As KsSvrConnParams, _
                    ByVal Client As TcpClient, _
                    ByVal Connections As Dictionary(Of String, KsHttpConnPrgr), _
                    ByVal LogFiles As IKsHttpLogger, _
                    ByVal MainTskHdl As KsProgressHandler, _
                    ByVal ThreadLogFileName As String, _
                    ByVal IsConnMax As Boolean, _
                    ByVal UserData As KsHttpUserCtrl, _
                    ByVal StreamerUse As Boolean, _
                    ByVal StreamerDir As String, _
                    ByVal StreamerReopen As Boolean)

         MyBase.New(True, _
                    "Http@" & Client.Client.RemoteEndPoint.ToString, _
                    ThreadLogFileName)

         _Params = ConnParams
         _TcpClient = Client
         _MainTskHdl = MainTskHdl
         _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString()
         _ChannelDict = Connections
         _IsConnMax = IsConnMax
         _UserData = UserData
         _Logger.LoggerHttp = LogFiles
         _LastActionTime = DateTime.UtcNow
         If StreamerUse Then
            _ConnStreamer = New KsStreamlogger(StreamerDir,
                                               String.Empty,
                                               StreamerReopen)

         End If
         If StartImmediade Then
            MyBase.Start(True)
         End If
      End Sub

      ''' <summary>
      ''' Initialize new instance and starts the connection-task if requested
      ''' </summary>
      ''' <param name="StartImmediade">If True, the connection handling starts immediade and runs in background</param>
      ''' <param name="ConnParams">Parameters to handle connection</param>
      ''' <param name="Client">Instance of accepted client</param>
      ''' <param name="Connections">List of all connections</param>
      ''' <param name="LogFiles">Collection to handle log files</param>
      ''' <param name="MainTskHdl">Handler for the data-processing tasks</param>
      ''' <param name="ThreadLogFileName">Name of the watchdog log file</param>
      ''' <param name="IsConnMax">Internal flag to activate special limitiations for reaching maximum of client connections</param>
      ''' <param name="CloseDelayTime">Time in milliseconds to delay connection close</param>
      ''' <param name="StreamerUse">If True, a stream logger will be started to capture incoming and outging data</param>
      ''' <param name="StreamerDir">Directory to store the streamlogger-output</param>
      ''' <param name="StreamerReopen">If True, the streamlogger-file logs will be kept open during working</param>
      ''' <remarks>
      ''' </remarks>
      Public Sub New(ByVal StartImmediade As Boolean, _
                     ByVal ConnParams As KsSvrConnParams, _
                     ByVal Client As TcpClient, _
                     ByVal Connections As Dictionary(Of String, KsHttpConnPrgr), _
                     ByVal LogFiles As IKsHttpLogger, _
                     ByVal MainTskHdl As KsProgressHandler, _
                     ByVal ThreadLogFileName As String, _
                     ByVal IsConnMax As Boolean, _
                     ByVal CloseDelayTime As Integer, _
                     ByVal StreamerUse As Boolean, _
                     ByVal StreamerDir As String, _
                     ByVal StreamerReopen As Boolean)

         MyBase.New(True, _
                    "Http@" & Client.Client.RemoteEndPoint.ToString, _
                    ThreadLogFileName)

         _Params = ConnParams
         _TcpClient = Client
         _MainTskHdl = MainTskHdl
         _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString()
         _ChannelDict = Connections
         _IsConnMax = IsConnMax
         _Logger.LoggerHttp = LogFiles
         _LastActionTime = DateTime.UtcNow
         ' Goes through the ConnCloseDelayTime setter, so the value is clamped to 0..30000 ms
         ' before DoWork and TcpClose read _CloseDelayTime.
         ConnCloseDelayTime = CloseDelayTime
         If StreamerUse Then
            _ConnStreamer = New KsStreamlogger(StreamerDir,
                                               String.Empty,
                                               StreamerReopen)

         End If
         If StartImmediade Then
            MyBase.Start(True)
         End If
      End Sub

      ''' <summary>
      ''' Combines the UserData and CloseDelayTime variants; the assignments follow the same order
      ''' as in the other constructors, with Start last.
      ''' </summary>
      Public Sub New(ByVal StartImmediade As Boolean, _
                  ByVal ConnParams As KsSvrConnParams, _
                  ByVal Client As TcpClient, _
                  ByVal Connections As Dictionary(Of String, KsHttpConnPrgr), _
                  ByVal LogFiles As IKsHttpLogger, _
                  ByVal MainTskHdl As KsProgressHandler, _
                  ByVal ThreadLogFileName As String, _
                  ByVal IsConnMax As Boolean, _
                  ByVal UserData As KsHttpUserCtrl, _
                  ByVal CloseDelayTime As Integer, _
                  ByVal StreamerUse As Boolean, _
                  ByVal StreamerDir As String, _
                  ByVal StreamerReopen As Boolean)

         MyBase.New(True, _
                    "Http@" & Client.Client.RemoteEndPoint.ToString, _
                    ThreadLogFileName)

         _Params = ConnParams
         _TcpClient = Client
         _MainTskHdl = MainTskHdl
         _RemAdressEP = _TcpClient.Client.RemoteEndPoint.ToString()
         _ChannelDict = Connections
         _IsConnMax = IsConnMax
         _UserData = UserData
         _Logger.LoggerHttp = LogFiles
         _LastActionTime = DateTime.UtcNow
         ConnCloseDelayTime = CloseDelayTime
         If StreamerUse Then
            _ConnStreamer = New KsStreamlogger(StreamerDir,
                                               String.Empty,
                                               StreamerReopen)

         End If
         If StartImmediade Then
            MyBase.Start(True)
         End If
      End Sub

#End Region

#Region "PUBLIC INTERFACE"

#Region "Exception"

      ''' <summary>
      ''' Gives access to the last detected exception
      ''' </summary>
      ''' <remarks></remarks>
      Public ReadOnly Property LastException As Exception
         Get
            ' The lock is taken on the exception object itself, so the Nothing test must come
            ' first, because SyncLock on Nothing throws. The stored reference is returned, not a
            ' copy.
            If _LastExcpt Is Nothing Then
               Return Nothing
            End If
            SyncLock (_LastExcpt)
               Return _LastExcpt
            End SyncLock
         End Get
      End Property

      ''' <summary>
      ''' Tells if the exception is set
      ''' </summary>
      ''' <remarks></remarks>
      Public ReadOnly Property HasLastExcpt As Boolean
         Get
            ' Tested before the lock for the same reason as in LastException; SyncLock needs a
            ' non-Nothing object.
            If _LastExcpt Is Nothing Then
               Return False
            End If
            SyncLock (_LastExcpt)
               Return (_LastExcpt IsNot Nothing)
            End SyncLock
         End Get
      End Property

#End Region

#Region "Readonlies"

      ''' <summary>
      ''' The counters are updated by the worker loop without locking; callers on other threads read
      ''' whatever value is current.
      ''' </summary>
      Public ReadOnly Property BytesSent As Long
         Get
            Return _BytesSent
         End Get
      End Property

      Public ReadOnly Property BytesRec As Long
         Get
            Return _BytesRec
         End Get
      End Property

      ''' <summary>
      ''' Local time of construction, taken from the field initializer; DoWork compares it with Now
      ''' to enforce GenMaxConnDuration.
      ''' </summary>
      Public ReadOnly Property InitializedAt As DateTime
         Get
            Return _InitializedAt
         End Get
      End Property

      ''' <summary>
      ''' Keeps its initial value until DoWork has finished and set it to the local time of the end.
      ''' </summary>
      Public ReadOnly Property StoppedAt As DateTime
         Get
            Return _StoppedAt
         End Get
      End Property

      ''' <summary>
      ''' Returns a clone taken under a lock on _ExtReq, or Nothing when no request is pending;
      ''' DoWork resets _ExtReq to Nothing after every handled request.
      ''' </summary>
      Public ReadOnly Property CurrentRequest As KsHttpRequest
         Get
            If _ExtReq Is Nothing Then
               Return Nothing
            End If
            SyncLock (_ExtReq)
               Return _ExtReq.MyClone
            End SyncLock
         End Get
      End Property

      ''' <summary>
      ''' Stores a clone of an externally built response in _ExtResp, but only while no response is
      ''' pending. A second call before DoWork clears _ExtResp at the end of the request returns
      ''' False and drops the new response, and Nothing also yields False. The catch branch returns
      ''' the same constant as the path that stored the clone.
      ''' </summary>
      Public Function ExternResponseGiveBack(ByVal Resp As KsHttpResponse) As Boolean
         Try
            Const ReturnErr As Boolean = True
            If Resp Is Nothing Then
               Return False
            End If
            ' The lock is taken on the caller's response object while it is cloned, not on
            ' _ExtResp, so it only orders this call against other code locking that same response.
            SyncLock (Resp)
               If _ExtResp Is Nothing Then
                  _ExtResp = Resp.MyClone
               Else
                  Return False
               End If
            End SyncLock
            Return ReturnErr
         Catch ex As Exception
            Const ReturnErr As Boolean = True
            Return ReturnErr
         End Try
      End Function

      ''' <summary>
      ''' Gets or sets the handler for the main task
      ''' </summary>
      ''' <remarks></remarks>
      Public Property MainTaskHdlr As KsProgressHandler
         Get
            ' Read by HandlePrgReqst on every request; a replacement takes effect for the next
            ' request, and Nothing makes every request fail with 500 and close the connection.
            Return _MainTskHdl
         End Get
         Set(ByVal value As KsProgressHandler)
            _MainTskHdl = value
         End Set
      End Property

      ''' <summary>
      ''' Gets or sets the delay time to close the connection in milliseconds. Only works on closin, if the receiver is ready to work with realtime conditions.
      ''' </summary>
      ''' <remarks></remarks>
      Public Property ConnCloseDelayTime As Integer
         Get
            Return _CloseDelayTime
         End Get
         Set(ByVal value As Integer)
            ' Clamps to 0..30000 ms, so -5 becomes 0 and 45000 becomes 30000. DoWork turns a
            ' positive value into a socket linger time in whole seconds, and TcpClose only delays
            ' when the value exceeds 60 and the close is not immediate.
            If value < 0 Then
               _CloseDelayTime = 0
            ElseIf value > 30000 Then
               _CloseDelayTime = 30000
            Else
               _CloseDelayTime = value
            End If
         End Set
      End Property

      ''' <summary>
      ''' Gives access to the remote address as in format HOST:PORT (realtime from socket)
      ''' </summary>
      ''' <remarks></remarks>
      Public ReadOnly Property RemAdressEP As String
         Get
            ' Concatenating with String.Empty turns a Nothing field into an empty string. The
            ' value is the one cached at construction, not read from the socket on each call.
            Return String.Empty & _RemAdressEP
         End Get
      End Property

      ''' <summary>
      ''' Gives access to the last action-time of the connection in local time.
      ''' </summary>
      ''' <remarks></remarks>
      Public ReadOnly Property LastActionTime As DateTime
         Get
            ' The time is stored in UTC so that the timeout checks are not affected by local clock
            ' changes; only this getter converts it to local time.
            Return _LastActionTime.ToLocalTime
         End Get
      End Property

      ''' <summary>
      ''' Tells if the connection is broken (see last exception)
      ''' </summary>
      ''' <remarks></remarks>
      Public ReadOnly Property BrokenConn As Boolean
         Get
            ' Set by DoWork at the end of the normal disconnect path and in both exception
            ' handlers, so a connection that finished normally also reports True.
            Return _BrokenConn
         End Get
      End Property

      ''' <summary>
      ''' If set, thiss certifcate is used to establish a secured connection (ignored if not useSSL=True => use property setter)
      ''' </summary>
      ''' <remarks></remarks>
      Public WriteOnly Property X509Cert As X509Certificate2
         Set(ByVal value As X509Certificate2)
            ' DoWork chooses SSL only by whether this certificate is set; the choice is made when
            ' DoWork starts, and the handshake runs when the first data arrives.
            _X509Cert = value
         End Set
      End Property

      ''' <summary>
      ''' If setrs to True, a secured stream will be established (see X509Cert etter)
      ''' </summary>
      ''' <remarks></remarks>
      Public WriteOnly Property UseSSL As Boolean
         Set(ByVal value As Boolean)
            ' Only affects a trace entry: when it is True but no certificate is set, DoWork logs a
            ' problem and continues unencrypted.
            _UseSSL = value
         End Set
      End Property

      ''' <summary>
      ''' Sets the handler to count traffic and connectionbehaviour values
      ''' </summary>
      ''' <remarks>
      ''' See KsTcpTotalValues
      ''' </remarks>
      Public WriteOnly Property TotalValueHandler As KsTcpTotalValues
         Set(ByVal value As KsTcpTotalValues)
            ' Optional; every use in DoWork is guarded by a Nothing test. It receives the received
            ' and sent byte counts and the closing of the connection.
            _TotalValues = value
         End Set
      End Property


      ''' <summary>
      ''' Gets or sets the connected user (or Nothing)
      ''' </summary>
      ''' <remarks>
      ''' Setting is admitted only before or at the time of connection.
      ''' </remarks>
      Public Property UserData As KsHttpUserCtrl
         Get
            ' Read on every request by HandlePrgReqst; when not Nothing, each request must pass
            ' CheckUser before the task handler is consulted.
            Return _UserData
         End Get
         Set(ByVal value As KsHttpUserCtrl)
            _UserData = value
         End Set
      End Property

#End Region

#Region "EVENTS"

      ''' <summary>
      ''' Raised only when GenFireTraceEvents is above a threshold: level-1 messages need more than
      ''' 0, the level-2 message after the loop needs more than 1, and the level-3 per-request
      ''' message needs more than 2. Handlers run on the thread that executes DoWork.
      ''' </summary>
      Public Event TraceEvent As KsSvrConnEventHandler

      Public Event WorkerRequest As HttpWorkerRequestEventHandler

#End Region

#End Region

#Region "BASEWORK"

      ''' <summary>
      ''' Runs the whole life of the connection in one pass: setup (log prefix, linger, timeouts,
      ''' stream logger, dictionary registration), a polling loop that reads and answers requests,
      ''' and teardown. Socket errors and other exceptions end the run through the two catch
      ''' handlers, which close the socket, store the exception for LastException and mark the
      ''' connection broken. The stream logger, the stop time and the closed-connection count are
      ''' handled after the Try so they run on every path.
      ''' </summary>
      Protected Overrides Sub DoWork()

         Dim LSt As String = String.Empty
         Dim LDatState As KsMsgReceiveState
         Try
            ' The fixed indicator is compared as ASCII text against the first bytes read on the
            ' connection; it is never parsed.
            Const cKEEPALIVE_INDICATOR As String = "{3240C20D-8A1D-4302-902A-ED4EE79E5218}"
            ' Reads are done in blocks of at most this many bytes; a request is assembled from as
            ' many blocks as it needs.
            Const ConnBufferSize As Integer = 1024

            Dim LBuf(ConnBufferSize - 1) As Byte
            Dim LReaded As Integer = Nothing
            _LastActionTime = DateTime.UtcNow

            ' The log prefix records whether the connection runs plain or over SSL, and every
            ' trace entry of this run starts with it.
            If _X509Cert Is Nothing Then
               LSt = "[EPnrm-> " & _RemAdressEP & "] "
               If _UseSSL Then
                  _Logger.AddTraceEntryHTTP(LSt & "PROBLEM: No certificate even it's needed!")
               End If
            Else
               LSt = "[EPssl-> " & _RemAdressEP & "] "
            End If
            _Logger.AddTraceEntryHTTP(LSt & "Connection: Start work ")

            If _Params.GenFireTraceEvents > 0 Then
               RaiseEvent TraceEvent(Me,
                                     New KsSvrConnEventArgs(_RemAdressEP & " Connection: Start work",
                                                            1))
            End If

            'Nur übermitteln, wenn es Sinn macht und dann als Sekunden gerundet
            If _CloseDelayTime > 0 Then
               ' Integer division rounds the delay to whole seconds, half up: 1499 ms gives 1999 \
               ' 1000 = 1, 2500 ms gives 3, and 200 ms gives 0, which is raised to 1. Fix has no
               ' further effect on an Integer result.
               Dim Sec As Integer = Fix((_CloseDelayTime + 500) \ 1000)
               If Sec < 1 Then Sec = 1
               ' With linger enabled, closing the socket waits up to Sec seconds for unsent data
               ' to be delivered instead of dropping it.
               Dim LinOpt As New System.Net.Sockets.LingerOption(True, Sec)
               _TcpClient.LingerState = LinOpt
            End If

            ' GenActionTimeOut is in seconds and the socket timeouts are in milliseconds, so 30
            ' becomes 30000. A blocking Read or Write that exceeds it throws, which ends the run
            ' through the catch handlers.
            _TcpClient.Client.ReceiveTimeout = _Params.GenActionTimeOut * 1000
            _TcpClient.Client.SendTimeout = _Params.GenActionTimeOut * 1000

            ' The plain network stream is always obtained; when SSL is used, the SslStream wraps
            ' it and all further reads and writes go through the wrapper.
            Dim LTcpStrm As System.Net.Sockets.NetworkStream = _TcpClient.GetStream
            Dim LSSLStrm As System.Net.Security.SslStream = Nothing

            Dim LExtCom As KsHttpRequest = Nothing
            Dim LResp As KsHttpResponse = Nothing
            Dim LEndConn As Boolean = False
            Dim LMeasure As KsTcpSvrMessureClass = Nothing

            ' The capture file is named after the endpoint, with every '.' and ':' replaced by '_'
            ' so the text is usable as a file name.
            If Not _ConnStreamer Is Nothing Then
               Dim LEP As String = _TcpClient.Client.RemoteEndPoint.ToString()
               LEP = LEP.Replace(".", "_")
               LEP = LEP.Replace(":", "_")
               _ConnStreamer.FileName = LEP
               _ConnStreamer.Open()
            End If

            ' Registers this connection under its cached endpoint text. Dictionary.Add throws on a
            ' duplicate key, so the attempt is repeated up to 10 times with a short sleep in
            ' between. On success LCtr is set to -1; after 10 failures it reaches 0 and the run is
            ' aborted. The sleeps happen while the dictionary lock is held.
            SyncLock _ChannelDict
               Dim LCtr As Integer = 10
               Do
                  Try
                     _ChannelDict.Add(RemAdressEP,
                                      Me)
                     LCtr = -1
                  Catch ex As Exception
                     LCtr -= 1
                     ThreadSleep(3)
                  End Try
               Loop While LCtr > 0

               If LCtr = 0 Then
                  Throw New ApplicationException("Connection couldn't add to collection. Stop working")
               End If
            End SyncLock

            ' LKeepAliveCK and LBufStrmIb live for the whole connection: they collect the first
            ' bytes received until the text is at least as long as the indicator, and after that
            ' no further keep-alive check is made on this connection.
            Dim LKeepAliveCK As String = String.Empty
            Dim LBufStrmIb As New IO.MemoryStream
            Dim LASCIIDec As New ASCIIEncoding
            Dim LLastIsWDog As Boolean = False

            ' Each pass handles at most one request. It reads only when the socket reports waiting
            ' bytes, then checks the action timeout and the maximum duration, and sleeps
            ' GenSleepTime before the next pass.
            Do While Not (_StopSend OrElse LEndConn)

               ' Waiting bytes are also what triggers the SSL handshake on the first pass, so the
               ' handshake starts only after the client has sent its first bytes.
               If _TcpClient.Available > 0 Then
                  ' A new request object and a new timing measurement are created for each
                  ' request; the measurement collects the receive, process and send steps and is
                  ' logged at the end of the pass.
                  LMeasure = New KsTcpSvrMessureClass("KsHttpConnection.DoWork.HandleRequest",
                                                      True)
                  LExtCom = New KsHttpRequest
                  LExtCom.RemoteEP = _RemAdressEP

                  ' Without a certificate the plain stream is read directly. The inner loop keeps
                  ' reading blocks until the request object leaves its receiving states, a stop is
                  ' requested, the watchdog was answered, or nothing arrived for longer than the
                  ' action timeout.
                  If _X509Cert Is Nothing Then

                     Do

                        ' Read blocks until data arrives or ReceiveTimeout elapses. A result of 0
                        ' means the peer has closed its side; the loop then only sleeps until the
                        ' action-timeout test ends it.
                        LReaded = LTcpStrm.Read(LBuf,
                                                0,
                                                LBuf.Length)
                        ' The raw bytes go to the stream logger before any check, so the capture
                        ' also contains watchdog traffic.
                        If Not _ConnStreamer Is Nothing Then
                           _ConnStreamer.InpAppendData(LBuf,
                                                       LReaded)
                        End If

                        If LReaded > 0 Then
                           _BytesRec += LReaded
                           _LastActionTime = DateTime.UtcNow

                           ' Each block is appended to everything read so far, and the whole is
                           ' decoded as ASCII. Only an exact match sends the indicator back, flags
                           ' the watchdog and ends the connection. With an indicator of N
                           ' characters, a first read of N-2 matching characters does not match
                           ' yet, and a second read of the missing 2 does. Once the text reaches N
                           ' or more characters without a match, the check is skipped from then
                           ' on.
                           If LKeepAliveCK.Length < cKEEPALIVE_INDICATOR.Length Then
                              Try
                                 LBufStrmIb.Write(LBuf,
                                                  0,
                                                  LReaded)
                                 LKeepAliveCK = LASCIIDec.GetString(LBufStrmIb.ToArray)
                                 If LKeepAliveCK.Equals(cKEEPALIVE_INDICATOR) Then
                                    Dim LABAnsw As Byte() = LASCIIDec.GetBytes(cKEEPALIVE_INDICATOR)
                                    LTcpStrm.Write(LABAnsw,
                                                   0,
                                                   LABAnsw.Length)
                                    LTcpStrm.Flush()
                                    If Not _ConnStreamer Is Nothing Then
                                       _ConnStreamer.OutAppendData(LABAnsw,
                                                                   LABAnsw.Length)
                                    End If

                                    _Logger.AddTraceEntryHTTP(LSt & "ANSWERED Watchdog")
                                    LEndConn = True
                                    LLastIsWDog = True
                                 End If
                              Catch ex As Exception
                                 Const cEXCPTTXT As String = "KsHttpConnection.DoWork.Watchdog ""CHECK-Conn"": "
                                 Dim LSt22 As String = cEXCPTTXT _
                                    & "[" & ex.GetType.ToString & "] " _
                                    & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)
                                 If Not ex.InnerException Is Nothing Then
                                    LSt22 &= " // " & KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message)
                                 End If

                                 _Logger.AddTraceEntryHTTP(LSt & LSt22)
                                 ' Making the text twice as long as the indicator turns keep-alive
                                 ' checking off for the rest of the connection after any failure.
                                 LKeepAliveCK = cKEEPALIVE_INDICATOR & cKEEPALIVE_INDICATOR
                              End Try
                           End If

                           ' The request object receives each block as a Base64 string and returns
                           ' its receiving state, which drives both the exit test of the inner
                           ' loop and the Select Case below.
                           LDatState = LExtCom.AddReceivedData(Convert.ToBase64String(LBuf,
                                                                                      0,
                                                                                      LReaded))

                           If Not _TotalValues Is Nothing Then
                              _TotalValues.ReceivedBytes(LReaded)
                           End If

                        Else
                           ThreadSleep(1)
                        End If

                        ' The loop ends as soon as the state leaves cNoData, cHeaderReceiving and
                        ' cContentReceiving, that is, when the request is complete or in an error
                        ' state.
                        If _StopSend OrElse Not (LDatState = KsMsgReceiveState.cNoData _
                           OrElse LDatState = KsMsgReceiveState.cHeaderReceiving _
                           OrElse LDatState = KsMsgReceiveState.cContentReceiving) _
                           OrElse LLastIsWDog OrElse (DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut) Then

                           Exit Do
                        End If

                     Loop


                     ' After a watchdog answer no request is processed; leaving the outer loop
                     ' goes straight to the normal disconnect.
                     If LLastIsWDog Then
                        _Logger.AddTraceEntryHTTP(LSt & "WILL CLOSE after watchdog-answer")
                        LEndConn = True
                        Exit Do
                     End If
                  Else
                     ' If SSL is used but SSL-Auth is not initialized
                     If LSSLStrm Is Nothing Then
                        Try
                           ' The SslStream is created once per connection, on the first data, and
                           ' reused for all later requests. AuthenticateAsServer presents
                           ' _X509Cert, does not ask for a client certificate, allows TLS 1.0, 1.1
                           ' and 1.2, and checks certificate revocation.
                           LSSLStrm = New SslStream(LTcpStrm, _
                                                    False)
                           LSSLStrm.AuthenticateAsServer(_X509Cert, _
                                                         False, _
                                                         System.Security.Authentication.SslProtocols.Tls12 Or _
                                                         System.Security.Authentication.SslProtocols.Tls11 Or _
                                                         System.Security.Authentication.SslProtocols.Tls, _
                                                         True)
                           _Logger.AddTraceEntryHTTP(LSt & "SSL-Stream initalized")
                        Catch ex As Exception
                           ' A failed handshake ends the connection: LEndConn is set, and
                           ' cBrokenSim makes the Select Case below send an error response before
                           ' the loop exits.
                           LEndConn = True
                           Dim LSt22 As String = "KsHttpConnection.DoWork.SslException ""Init SSL-Conn"": " _
                              & "[" & ex.GetType.ToString & "] " _
                              & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)
                           If Not ex.InnerException Is Nothing Then
                              LSt22 &= " // " & KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message)
                           End If

                           _Logger.AddTraceEntryHTTP(LSt & LSt22)
                           LDatState = KsMsgReceiveState.cBrokenSim

                           ' Close and Dispose are wrapped separately so that a failure in one
                           ' still lets the other run; LSSLStrm is then set to Nothing so later
                           ' code treats the SSL stream as gone.
                           Try
                              LSSLStrm.Close()
                           Catch

                           End Try
                           Try
                              LSSLStrm.Dispose()
                           Catch

                           End Try
                           LSSLStrm = Nothing
                        End Try
                     End If

                     ' Mirrors the plain read loop above, but reads decrypted data through the
                     ' SslStream; any exception while reading marks the request as cBrokenSim and
                     ' drops the SSL stream.
                     If Not LSSLStrm Is Nothing Then
                        Try

                           Do

                              LReaded = LSSLStrm.Read(LBuf,
                                                      0,
                                                      LBuf.Length)
                              If Not _ConnStreamer Is Nothing Then
                                 _ConnStreamer.InpAppendData(LBuf,
                                                             LReaded)
                              End If

                              If LReaded > 0 Then
                                 _BytesRec += LReaded
                                 _LastActionTime = DateTime.UtcNow

                                 If LKeepAliveCK.Length < cKEEPALIVE_INDICATOR.Length Then
                                    Try
                                       LBufStrmIb.Write(LBuf,
                                                        0,
                                                        LReaded)
                                       LKeepAliveCK = LASCIIDec.GetString(LBufStrmIb.ToArray)
                                       If LKeepAliveCK.Equals(cKEEPALIVE_INDICATOR) Then

                                          Dim LABAnsw As Byte() = LASCIIDec.GetBytes(cKEEPALIVE_INDICATOR)
                                          LSSLStrm.Write(LABAnsw,
                                                         0,
                                                         LABAnsw.Length)
                                          LSSLStrm.Flush()
                                          If Not _ConnStreamer Is Nothing Then
                                             _ConnStreamer.OutAppendData(LABAnsw,
                                                                         LABAnsw.Length)
                                          End If

                                          _Logger.AddTraceEntryHTTP(LSt & "ANSWERED Watchdog SSL")
                                          LEndConn = True
                                          LLastIsWDog = True
                                       End If
                                    Catch ex As Exception

                                       Const cEXCPTTXT As String = "KsHttpConnection.DoWork.Watchdog ""SSL-CHECK-Conn"": "
                                       Dim LSt22 As String = cEXCPTTXT _
                                          & "[" & ex.GetType.ToString & "] " _
                                          & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)
                                       If Not ex.InnerException Is Nothing Then
                                          LSt22 &= " // " & KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message)
                                       End If

                                       _Logger.AddTraceEntryHTTP(LSt & LSt22)
                                       LKeepAliveCK = cKEEPALIVE_INDICATOR & cKEEPALIVE_INDICATOR
                                    End Try
                                 End If

                                 LDatState = LExtCom.AddReceivedData(Convert.ToBase64String(LBuf,
                                                                                            0,
                                                                                            LReaded))

                                 If Not _TotalValues Is Nothing Then
                                    _TotalValues.ReceivedBytes(LReaded)
                                 End If

                              Else
                                 ThreadSleep(1)
                              End If

                              If _StopSend OrElse Not (LDatState = KsMsgReceiveState.cNoData _
                                 OrElse LDatState = KsMsgReceiveState.cHeaderReceiving _
                                 OrElse LDatState = KsMsgReceiveState.cContentReceiving) _
                                 OrElse LLastIsWDog OrElse (DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut) Then

                                 Exit Do
                              End If

                           Loop

                           If LLastIsWDog Then
                              _Logger.AddTraceEntryHTTP(LSt & "WILL CLOSE after watchdog-answer [SSL]")
                              LEndConn = True
                              Exit Do
                           End If

                        Catch ex As Exception
                           ' The trace entry uses the full chain of exception types and messages
                           ' built by MakeExceptTree.
                           Dim LSt22 As String = "KsHttpConnection.DoWork.SslException - ""Data receive"": " _
                              & MakeExceptTree(ex)
                           If Not ex.InnerException Is Nothing Then
                              LSt22 &= " // " & KsSvrHelpers.ExceptMsgToLineFormat(ex.InnerException.Message)
                           End If

                           _Logger.AddTraceEntryHTTP(LSt & LSt22)
                           LDatState = KsMsgReceiveState.cBrokenSim

                           Try
                              LSSLStrm.Close()
                           Catch

                           End Try
                           Try
                              LSSLStrm.Dispose()
                           Catch

                           End Try
                           LSSLStrm = Nothing
                        End Try

                        If LLastIsWDog Then
                           _Logger.AddTraceEntryHTTP(LSt & "WILL CLOSE after watchdog-answer")
                           Exit Do
                        End If
                     End If
                  End If
                  ' Recorded after both read paths, so the receive step covers the handshake, the
                  ' reads and the watchdog check.
                  LMeasure.AddMessureStep("Receive data")

                  ' A stop requested during reading skips processing and sending; the pass still
                  ' records its timing and clears the pending request and response.
                  If Not _StopSend Then

                     'Daten prüfen, behandeln und zurück senden
                     Select Case LDatState

                        ' A complete request and one that hit the message length limit are both
                        ' handed to HandlePrgReqst. A request in any other state except cBrokenSim
                        ' gets no answer in this pass.
                        Case KsMsgReceiveState.cTransportCompleted, _
                             KsMsgReceiveState.cMsgLenLimitPreEx

                           Try

                              If _Params.LogDataIncoming Then
                                 _Logger.AddDataEntry(LExtCom)
                              End If
                              _Logger.AddTraficEntry(LExtCom)

                              _Logger.AddTraceEntryHTTP(LSt & "Start working")

                              If _Params.GenFireTraceEvents > 2 Then
                                 RaiseEvent TraceEvent(Me,
                                                       New KsSvrConnEventArgs(_RemAdressEP & " Start handle request",
                                                                              3))
                              End If

                              ' The request's keep-alive decides first whether the connection
                              ' closes after this answer; the response's KeepAlive can still close
                              ' it at the end of the pass.
                              LEndConn = Not LExtCom.KeepAlive

                              LResp = HandlePrgReqst(LExtCom)

                              ' A response without a Server header gets the server type from
                              ' GblValues, so every answer carries one.
                              If LResp.Headers(KsHttpHeaderFields.cServer).Length = 0 Then
                                 LResp.Headers(KsHttpHeaderFields.cServer) = _ServerType
                              End If

                           Catch ex As Exception

                              ' Any exception while handling becomes a 500 response with KeepAlive
                              ' False, so the client is still answered and the connection closes
                              ' after it.
                              _Logger.AddTraceEntryHTTP(LSt & "Connection: Exception at handling dataresponse: " & ex.Message)
                              If _Params.GenFireTraceEvents > 0 Then
                                 RaiseEvent TraceEvent(Me,
                                                       New KsSvrConnEventArgs(_RemAdressEP & " Connection: Exception at handling dataresponse: " & ex.Message,
                                                                              1))
                              End If

                              'Connectionabbruch was gemeldet werden muss: Eigene Responsenachricht erzeugen > Error und connection abbauen
                              LResp = New KsHttpResponse
                              With LResp
                                 .StatusCode = 500
                                 .StatusMsg = GetHttpStatusMsg(500)
                                 .KeepAlive = False
                              End With

                              If LResp.Headers(KsHttpHeaderFields.cServer).Length = 0 Then
                                 LResp.Headers(KsHttpHeaderFields.cServer) = _ServerType
                              End If

                           End Try

                           LMeasure.AddMessureStep("Process data")
                           ' The response is serialized in one piece and written with a single
                           ' Write; only the cBrokenSim branch below sends in blocks.
                           LResp.RemoteEP = _RemAdressEP

                           Dim LABResp() As Byte = LResp.ToTransportData

                           ' Without an SslStream the plain stream is used; the sent byte counts
                           ' are added only after the write and flush have succeeded.
                           If LSSLStrm Is Nothing Then
                              LTcpStrm.Write(LABResp,
                                             0,
                                             LABResp.Length)
                              LTcpStrm.Flush()
                              _BytesSent += LABResp.Length
                              If Not _TotalValues Is Nothing Then
                                 _TotalValues.SentBytes(LABResp.Length)
                              End If
                           Else
                              LSSLStrm.Write(LABResp,
                                             0,
                                             LABResp.Length)
                              LSSLStrm.Flush()
                              _BytesSent += LABResp.Length
                              If Not _TotalValues Is Nothing Then
                                 _TotalValues.SentBytes(LABResp.Length)
                              End If
                           End If
                           ' Sending counts as activity, so the action timeout starts again after
                           ' every answer.
                           _LastActionTime = DateTime.UtcNow

                           LMeasure.AddMessureStep("Send data")

                           If Not _ConnStreamer Is Nothing Then
                              _ConnStreamer.OutAppendData(LABResp,
                                                          LABResp.Length)
                           End If

                           _Logger.AddTraficEntry(LResp)
                           If _Params.LogDataOutgoing Then
                              _Logger.AddDataEntry(LResp)
                           End If

                        ' cBrokenSim covers decoding errors reported by the request object and
                        ' failures of the SSL handshake or of SSL reads; the client gets a 500
                        ' "Data-analyse-error" and the connection closes.
                        Case KsMsgReceiveState.cBrokenSim
                           If _Params.LogDataIncoming Then
                              _Logger.AddDataEntry(LExtCom)
                           End If

                           LEndConn = True
                           'Connectionabbruch was gemeldet werden muss: Eigene Responsenachricht erzeugen > Error und connection abbauem
                           LResp = New KsHttpResponse
                           With LResp
                              .KeepAlive = False
                              .RemoteEP = _RemAdressEP
                              .StatusCode = 500
                              .StatusMsg = "Data-analyse-error"
                           End With

                           If LResp.Headers(KsHttpHeaderFields.cServer).Length = 0 Then
                              LResp.Headers(KsHttpHeaderFields.cServer) = _ServerType
                           End If

                           _Logger.AddTraficEntry(LExtCom)
                           _Logger.AddTraficEntry(LResp)
                           _Logger.AddTraceEntryHTTP("Connection: Datadecoding detects exception")

                           If _Params.GenFireTraceEvents > 0 Then
                              RaiseEvent TraceEvent(Me,
                                                    New KsSvrConnEventArgs(_RemAdressEP & " Connection: Datadecoding detects exception",
                                                                           1))
                           End If

                           LMeasure.AddMessureStep("Process data")

                           'Um die Gesamtgröße ab größer als 128 kByte senden zu können muss nach jedem 128 kByte-Block geprüft werden, ob sie
                           'das gesamte Datenpaket komplett gesendet ist.
                           Dim LBufStrm As New IO.MemoryStream(LResp.ToTransportData)
                           ' If serialization produced no bytes, LResp is replaced by an "Error on
                           ' dataconversion" response, and that replacement is what the outgoing
                           ' data log and the keep-alive test at the end of the pass see.
                           If LBufStrm.Length < 1 Then
                              _Logger.AddTraceEntryHTTP("Connection: ""ToTransportData""-function failed. Returned datalength = 0!")
                              'Conversion was not successful => create an other response
                              LResp = New KsHttpResponse
                              With LResp
                                 .KeepAlive = False
                                 .RemoteEP = _RemAdressEP
                                 .StatusCode = 500
                                 .StatusMsg = "Error on dataconversion"
                              End With

                              If LResp.Headers(KsHttpHeaderFields.cServer).Length = 0 Then
                                 LResp.Headers(KsHttpHeaderFields.cServer) = _ServerType
                              End If
                           End If

                           Dim LTimeStamp As DateTime = Now

                           If LSSLStrm Is Nothing Then
                              ' The error response is sent in blocks of 131072 bytes, and each
                              ' block is retried every 20 ms for up to about one second before the
                              ' exception is rethrown. The outer loop continues while a read
                              ' filled the whole buffer. A 300000-byte response goes out as
                              ' 131072, 131072 and 37856 bytes. A response of exactly 131072 bytes
                              ' ends with a read of 0 bytes and an empty write.
                              Dim LBuffer(131071) As Byte
                              Dim LBytRd As Integer
                              ' When the stream cannot be written, nothing is sent and only a
                              ' trace entry is made; the connection still ends because LEndConn is
                              ' already set.
                              Dim LW As Boolean = LTcpStrm.CanWrite
                              If LW Then
                                 Do
                                    LBytRd = LBufStrm.Read(LBuffer,
                                                           0,
                                                           LBuffer.Length)
                                    Do
                                       LTimeStamp = Now
                                       Try
                                          LTcpStrm.Write(LBuffer,
                                                         0,
                                                         LBytRd)
                                          LTcpStrm.Flush()
                                          If Not _ConnStreamer Is Nothing Then
                                             _ConnStreamer.OutAppendData(LBuffer,
                                                                         LBytRd)
                                          End If
                                          Exit Do
                                       Catch ex As Exception
                                          If Now.Subtract(LTimeStamp).TotalMilliseconds > 1000 Then
                                             ' Rethrowing leaves the block loop and ends the run
                                             ' through the outer catch handlers.
                                             Throw ex
                                          Else
                                             ThreadSleep(20)
                                          End If
                                       End Try
                                    Loop While (Now.Subtract(LTimeStamp).TotalMilliseconds <= 1000)
                                 Loop While (LBytRd >= LBuffer.Length)

                                 LTcpStrm.Flush()
                                 ' The byte count adds the full buffered length once instead of
                                 ' summing the blocks.
                                 _BytesSent += LBufStrm.Length
                                 If Not _TotalValues Is Nothing Then
                                    _TotalValues.SentBytes(LBufStrm.Length)
                                 End If
                              Else
                                 Const LSt22 As String = "Connection: BROKEN! (Can Write = False)"
                                 _Logger.AddTraceEntryHTTP(LSt & LSt22)
                              End If
                           Else
                              ' Same block-wise sending as the plain branch, but through the
                              ' SslStream.
                              Dim LW As Boolean = LSSLStrm.CanWrite
                              If LW Then
                                 Dim LBuffer(131071) As Byte
                                 Dim LBytRd As Integer
                                 Do
                                    LBytRd = LBufStrm.Read(LBuffer,
                                                           0,
                                                           LBuffer.Length)
                                    Do
                                       LTimeStamp = Now
                                       Try
                                          LSSLStrm.Write(LBuffer,
                                                         0,
                                                         LBytRd)
                                          LSSLStrm.Flush()
                                          If Not _ConnStreamer Is Nothing Then
                                             _ConnStreamer.OutAppendData(LBuffer,
                                                                         LBytRd)
                                          End If
                                          Exit Do
                                       Catch ex As Exception
                                          If Now.Subtract(LTimeStamp).TotalMilliseconds > 1000 Then
                                             Throw ex
                                          Else
                                             ThreadSleep(20)
                                          End If
                                       End Try
                                    Loop While (Now.Subtract(LTimeStamp).TotalMilliseconds <= 1000)

                                 Loop While (LBytRd >= LBuffer.Length)

                                 LSSLStrm.Flush()
                                 _BytesSent += LBufStrm.Length
                                 If Not _TotalValues Is Nothing Then
                                    _TotalValues.SentBytes(LBufStrm.Length)
                                 End If
                              Else
                                 Const LSt22 As String = "Connection: SSL-CON. BROKEN! (Can Write = False)"
                                 _Logger.AddTraceEntryHTTP(LSt & LSt22)
                              End If
                           End If

                           LMeasure.AddMessureStep("Send data")

                           If _Params.LogDataOutgoing Then
                              _Logger.AddDataEntry(LResp)

                           End If
                           _LastActionTime = DateTime.UtcNow

                     End Select

                     ' A close already asked for by the request stands; otherwise a response with
                     ' KeepAlive False closes the connection after this pass.
                     If Not LResp Is Nothing Then
                        If Not LEndConn Then
                           LEndConn = Not LResp.KeepAlive
                        End If
                     End If

                  End If

                  ' Timing is logged for every pass that started reading, including failed and
                  ' stopped ones.
                  LMeasure.Stop()
                  _Logger.AddTimeEntry(LMeasure)

                  ' Clearing these makes CurrentRequest return Nothing until the next request and
                  ' lets ExternResponseGiveBack accept a new response.
                  _ExtReq = Nothing
                  _ExtResp = Nothing

               End If

               ' The inactivity limit is checked after every pass using UTC times; the same
               ' GenActionTimeOut seconds also bound the socket timeouts and the inner read loops.
               If DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut Then
                  Dim LSt22 As String = "Connection: Action-Timeout (" & CInt(DateTime.UtcNow.Subtract(_LastActionTime).TotalSeconds).ToString & " sec.)"
                  _Logger.AddTraceEntryHTTP(LSt & LSt22)
                  If _Params.GenFireTraceEvents > 0 Then
                     RaiseEvent TraceEvent(Me,
                                           New KsSvrConnEventArgs(_RemAdressEP & " " & LSt22,
                                                                  1))

                  End If
                  Exit Do

               ElseIf Now.Subtract(_InitializedAt).TotalSeconds > _Params.GenMaxConnDuration Then
                  ' The maximum duration is measured in local time from construction, not from the
                  ' start of DoWork, and ends the connection even while it is active.
                  Dim LSt22 As String = "Connection: Max. duration exceeded (" & CInt(Now.Subtract(_InitializedAt).TotalSeconds).ToString & " sec.)"
                  _Logger.AddTraceEntryHTTP(LSt & LSt22)
                  If _Params.GenFireTraceEvents > 0 Then
                     RaiseEvent TraceEvent(Me,
                                           New KsSvrConnEventArgs(_RemAdressEP & " " & LSt22,
                                                                  1))

                  End If
                  Exit Do
               End If

               ' GenSleepTime is passed unchanged to ThreadSleep between polling passes.
               ThreadSleep(_Params.GenSleepTime)
            Loop

            _Logger.AddTraceEntryHTTP(LSt & "Connection: Try disconnect normaly")

            If _Params.GenFireTraceEvents > 1 Then
               RaiseEvent TraceEvent(Me,
                                     New KsSvrConnEventArgs(_RemAdressEP & " Connection: Datadecoding detects exception",
                                                            2))

            End If

            ' When a stop was requested the socket is closed immediately; otherwise TcpClose may
            ' first wait for the configured close delay.
            TcpClose(_StopSend)
            ' Only one stream is disposed: the SslStream when one exists, otherwise the plain
            ' network stream.
            If LSSLStrm Is Nothing Then
               Try
                  LTcpStrm.Dispose()
               Finally
                  LTcpStrm = Nothing
               End Try
               _Logger.AddTraceEntryHTTP(LSt & "Connection: Stream closed normaly")
            Else
               Try
                  LSSLStrm.Dispose()
               Finally
                  LSSLStrm = Nothing
               End Try
               _Logger.AddTraceEntryHTTP(LSt & "Connection: SSL-Stream closed normaly")
            End If
            ' TcpClose has already cleared _TcpClient when a client existed; with no client left,
            ' Connected reports False.
            _TcpClient = Nothing
            _Logger.AddTraceEntryHTTP(LSt & "Connection: normaly DISCONNECTED")
            If _Params.GenFireTraceEvents > 0 Then
               RaiseEvent TraceEvent(Me,
                                     New KsSvrConnEventArgs(_RemAdressEP & " Connection: normaly DISCONNECTED",
                                                            1))

            End If
            ' A finished connection is reported as broken too, so callers checking BrokenConn or
            ' Connected treat it as gone.
            _BrokenConn = True
         Catch ex As System.Net.Sockets.SocketException
            ' Socket failures are caught before the general handler so that their trace text names
            ' the socket exception; both handlers close the socket by the same
            ' immediate-or-delayed rule and keep the exception for LastException.
            _Logger.AddTraceEntryHTTP(LSt & "Connection: broken connection by SOCKET-Exception: " & ExceptMsgToLineFormat(ex.Message))
            If _Params.GenFireTraceEvents > 0 Then
               RaiseEvent TraceEvent(Me,
                                     New KsSvrConnEventArgs(_RemAdressEP & " Connection: broken connection by SOCKET-Exception: " & ex.Message,
                                                            1))

            End If
            TcpClose(_StopSend)
            _LastExcpt = ex
            _BrokenConn = True
         Catch ex As Exception
            _Logger.AddTraceEntryHTTP(LSt & "Connection: broken connection by Exception: " & ExceptMsgToLineFormat(ex.Message))
            If _Params.GenFireTraceEvents > 0 Then
               RaiseEvent TraceEvent(Me,
                                     New KsSvrConnEventArgs(_RemAdressEP & " Connection: broken connection by Exception: " & ex.Message,
                                                            1))

            End If
            TcpClose(_StopSend)
            _LastExcpt = ex
            _BrokenConn = True
         End Try

         ' Runs after the Try on every path, so the capture file is closed even when the
         ' connection broke.
         If Not _ConnStreamer Is Nothing Then
            _ConnStreamer.Close()
            _ConnStreamer.Dispose()
            _ConnStreamer = Nothing
         End If

         ' The stop time and the closed-connection count are set in their own Try so that a
         ' failing counter handler cannot keep the final log entry from being written.
         Try
            _StoppedAt = Now
            If Not _TotalValues Is Nothing Then
               _TotalValues.ConnClosed()
            End If

         Catch cex As Exception
            'fall back, if caught exception on setting disconnect value
         End Try

         ' The final entry goes through AddTraceEntry rather than the HTTP trace and prints the
         ' local stop time with milliseconds.
         _Logger.AddTraceEntry(LSt & "Connection finished at: " & _StoppedAt.ToString("dd/MM/yy HH:mm:ss.fff"))

      End Sub

      ''' <summary>
      ''' Turns one complete request into a response and never returns Nothing: every Exit Function
      ''' and Return still passes through Finally, which supplies a 500 response if BackData is
      ''' unset and assigns BackData as the result. The ETag header carries the task id. A request
      ''' whose content type differs from KsPrgrRequest.ContentType creates a new task; one with
      ''' that content type queries or aborts an existing task.
      ''' </summary>
      Private Function HandlePrgReqst(ByVal Request As KsHttpRequest) As KsHttpResponse

         Dim BackData As KsHttpResponse
         HandlePrgReqst = Nothing
         Dim LUsrCrypt As Boolean
         Try
            Dim LUserObj As KsHttpUser = Nothing
            LUsrCrypt = False
            ' Authentication runs only when user data is configured; on failure the response built
            ' by CheckUser (401, 400, 403 or 500) is returned unchanged.
            If Not _UserData Is Nothing Then
               If Not CheckUser(Request,
                                BackData,
                                LUserObj,
                                LUsrCrypt) Then
                  Return BackData
               End If
            End If

            ' Without a task handler nothing can be served, so the response also closes the
            ' connection.
            If _MainTskHdl Is Nothing Then
               BackData = New KsHttpResponse
               With BackData
                  .StatusCode = 500
                  .StatusMsg = GetHttpStatusMsg(.StatusCode) & " -> No datahandler!"
                  .KeepAlive = False
               End With
               Exit Function
            End If

            ' A missing ETag is answered with 400 but keeps the connection open so the client can
            ' send a corrected request.
            Dim TaskNameId As String = Request.Headers(KsHttpHeaderFields.cETag)
            If String.IsNullOrEmpty(TaskNameId) Then
               BackData = New KsHttpResponse
               With BackData
                  .StatusCode = 400
                  .StatusMsg = "E-Tag-Header needed!"
                  .KeepAlive = True
               End With
               Exit Function
            End If

            Dim TaskCheck As String = Request.ContentType
            ' Content types are compared without regard to case. A task id that is already known
            ' is rejected with 400 instead of replacing the existing task.
            If Not TaskCheck.ToUpper.Equals(KsPrgrRequest.ContentType.ToUpper) Then
               If _MainTskHdl.ContainsTask(TaskNameId) Then
                  BackData = New KsHttpResponse
                  With BackData
                     .StatusCode = 400
                     .StatusMsg = "Task allready known"
                     .KeepAlive = True
                  End With
                  Exit Function
               End If

               ' When the credentials carried the encryption marker, the body is decrypted with
               ' the user's key before the task handler sees it. LUserObj is set whenever
               ' LUsrCrypt is True, because CheckUser returns True only after setting the user.
               If LUsrCrypt Then
                  Request.ContentBinary = LUserObj.DecryptDataA(Request.ContentBinary)
               End If

               ' The whole request is handed to a new KsPrgrTaskHdlr; if the task handler refuses
               ' it the answer is 500 and the connection closes, otherwise the answer is 200 and
               ' the connection stays open.
               If Not _MainTskHdl.AddTaskHandler(New KsPrgrTaskHdlr(Request)) Then
                  BackData = New KsHttpResponse
                  With BackData
                     .StatusCode = 500
                     .StatusMsg = GetHttpStatusMsg(.StatusCode)
                     .KeepAlive = False
                  End With
                  Exit Function
               End If

               BackData = New KsHttpResponse
               With BackData
                  .StatusCode = 200
                  .StatusMsg = GetHttpStatusMsg(.StatusCode)
                  .KeepAlive = True
               End With
               Exit Function

            End If

            ' Queries for task ids the handler does not know get 404 and keep the connection open.
            If Not _MainTskHdl.ContainsTask(TaskNameId) Then
               BackData = New KsHttpResponse
               With BackData
                  .StatusCode = 404
                  .StatusMsg = GetHttpStatusMsg(.StatusCode)
                  .KeepAlive = True
               End With
               Exit Function
            End If

            ' ContainsTask and GetTask are separate calls, so GetTask can still yield Nothing; the
            ' Else branch answers that with 500 and closes.
            Dim LTask As KsPrgrTaskHdlr = _MainTskHdl.GetTask(TaskNameId)
            If Not LTask Is Nothing Then

               Dim LTaskReq As KsPrgrRequest
               ' Decoding, the abort flag and the response lookup run under a lock on the task
               ' object, so they do not interleave with other code locking the same task.
               SyncLock LTask
                  LTaskReq = New KsPrgrRequest

                  If LUsrCrypt Then
                     Request.ContentBinary = LUserObj.DecryptDataA(Request.ContentBinary)
                  End If

                  ' The body, decrypted when needed, is decoded into a progress request; a failure
                  ' answers 400 but keeps the connection.
                  If Not LTaskReq.DecodeFromRequest(Request) Then
                     BackData = New KsHttpResponse
                     With BackData
                        .StatusCode = 400
                        .StatusMsg = GetHttpStatusMsg(.StatusCode) & " -> Decoding error"
                        .KeepAlive = True
                     End With
                     Exit Function
                  End If

                  Dim LPckgNr As Integer = LTaskReq.DataPackageNr
                  ' The abort flag is copied from every query, so a later query without the abort
                  ' mark sets it back to False.
                  LTask.Abort = LTaskReq.AbortTask

                  If LTask.Abort Then
                     BackData = New KsHttpResponse
                     With BackData
                        .StatusCode = 200
                        .StatusMsg = "OK - Will abort task"
                        .KeepAlive = True
                     End With
                     Exit Function
                  End If

                  ' The client names the package it already holds: if package PckgNr+1 exists it
                  ' is sent, otherwise package PckgNr is sent again. A query with DataPackageNr 3
                  ' gets package 4 when the task has it and package 3 otherwise.
                  If LTask.ContainsEntry(LPckgNr + 1) Then
                     If Not LTask.GetResponse(LPckgNr + 1,
                                              BackData) Then
                        BackData = New KsHttpResponse
                        With BackData
                           .StatusCode = 500
                           .StatusMsg = GetHttpStatusMsg(.StatusCode)
                           .KeepAlive = True
                        End With
                        Exit Function
                     End If

                     ' Only the content is encrypted for the user; the status and headers stay
                     ' readable.
                     If LUsrCrypt Then
                        BackData.ContentBinary = LUserObj.EncryptDataA(BackData.ContentBinary)
                     End If
                     BackData.KeepAlive = True
                     Exit Function
                  End If

                  If Not LTask.GetResponse(LPckgNr,
                                           BackData) Then
                     BackData = New KsHttpResponse
                     With BackData
                        .StatusCode = 500
                        .StatusMsg = GetHttpStatusMsg(.StatusCode)
                        .KeepAlive = True
                     End With
                     Exit Function
                  End If

                  BackData.KeepAlive = True
                  If LUsrCrypt Then
                     BackData.ContentBinary = LUserObj.EncryptDataA(BackData.ContentBinary)
                  End If

               End SyncLock

            Else

               BackData = New KsHttpResponse
               With BackData
                  .StatusCode = 500
                  .StatusMsg = GetHttpStatusMsg(.StatusCode)
                  .KeepAlive = False
               End With

            End If

         Catch ex As Exception

            ' The trace entry carries the whole exception chain; the client only sees a 500 and
            ' the connection closes.
            _Logger.AddTraceEntryHTTP("KsHttpConnPrgr.HandlePrgRequst: ERROR on handling request: " & MakeExceptTree(ex))

            BackData = New KsHttpResponse
            With BackData
               .StatusCode = 500
               .StatusMsg = GetHttpStatusMsg(.StatusCode)
               .KeepAlive = False
            End With
         Finally
            ' Ensures that any path out of the Try that did not build a response still leaves a
            ' 500 response behind.
            Try
               If BackData Is Nothing Then
                  BackData = New KsHttpResponse
                  With BackData
                     .StatusCode = 500
                     .StatusMsg = GetHttpStatusMsg(.StatusCode)
                     .KeepAlive = False
                  End With

               End If
            Catch

            End Try

            ' Assigning the function name here is what returns BackData on every path, including
            ' Exit Function and Return inside the Try.
            HandlePrgReqst = BackData
         End Try

      End Function

      ''' <summary>
      ''' Validates the Authorization header and returns True only for a known, valid user whose
      ''' CheckAuth accepts the check value. The header must read "KsHttpAuth" in any case, followed
      ''' by Base64 of UTF-16 text and optionally by "&amp;&amp;CHK=" and a check value. Resp always
      ''' receives a response describing the outcome; User is set only on success, and Crypt only
      ''' once the credentials have been decoded.
      ''' </summary>
      Private Function CheckUser(ByVal Reqst As KsHttpRequest,
                                 ByRef Resp As KsHttpResponse,
                                 ByRef User As KsHttpUser,
                                 ByRef Crypt As Boolean) As Boolean

         Try
            CheckUser = True
            Resp = New KsHttpResponse
            User = Nothing
            Dim LDatBuf As String = Reqst.Headers(KsHttpHeaderFields.cAuthorization)
            If String.IsNullOrEmpty(LDatBuf) Then
               CheckUser = False
               With Resp
                  .StatusCode = 401
                  .StatusMsg = "Authentication required"
               End With
            ElseIf Not LDatBuf.Trim.ToLower.StartsWith("KsHttpAuth".ToLower) Then
               CheckUser = False
               With Resp
                  .StatusCode = 400
                  .StatusMsg = "Bad request - wrong authentication-mode"
               End With
            Else
               ' Everything after the scheme name, trimmed, is the credential part; for
               ' "KsHttpAuth abc==&&CHK=xyz" it is "abc==&&CHK=xyz".
               Dim LCreds As String = LDatBuf.Trim.Substring("KsHttpAuth".Length).Trim
               If String.IsNullOrEmpty(LCreds) Then
                  CheckUser = False
                  With Resp
                     .StatusCode = 400
                     .StatusMsg = "Bad request - no auth-credentials"
                  End With
               Else
                  Dim LChk As String = String.Empty
                  ' The check value is split off at the first "&&CHK=": the example above gives
                  ' the credential part "abc==" and the check value "xyz". Without the marker the
                  ' check value stays empty.
                  Dim LPos As Integer = LCreds.IndexOf("&&CHK=")
                  If LPos > -1 Then
                     LChk = LCreds.Substring(LPos + "&&CHK=".Length)
                     LCreds = LCreds.Substring(0, LPos)
                  End If

                  ' The Base64 part is decoded as UTF-16 little-endian text; invalid Base64 throws
                  ' and ends in the 500 response of the catch branch.
                  LCreds = New UnicodeEncoding().GetString(Convert.FromBase64String(LCreds))
                  ' A leading "$$%1" marks the body as encrypted. The first four characters are
                  ' removed whether or not the marker is present, so the user name always follows
                  ' a four-character prefix; decoded text shorter than four characters throws and
                  ' yields 500.
                  Crypt = LCreds.StartsWith("$$%1")
                  LCreds = LCreds.Substring("$$%1".Length)

                  ' An unknown user and a user that is not valid both get 403 "Forbidden"; only a
                  ' valid user whose check fails gets "Forbidden - check failed".
                  If Not _UserData.ContainsUser(LCreds) Then
                     CheckUser = False
                     With Resp
                        .StatusCode = 403
                        .StatusMsg = "Forbidden"
                     End With
                  Else
                     Dim LUsr As KsHttpUser = _UserData.GetUser(LCreds)
                     If LUsr.UserIsValid Then

                        ' CheckAuth receives the check value and the request's ETag, which is also
                        ' the task id used later in HandlePrgReqst.
                        If LUsr.CheckAuth(LChk,
                                          Reqst.Headers(KsHttpHeaderFields.cETag)) Then
                           User = LUsr
                           With Resp
                              .StatusCode = 200
                              .StatusMsg = "OK"
                           End With
                        Else
                           CheckUser = False
                           With Resp
                              .StatusCode = 403
                              .StatusMsg = "Forbidden - check failed"
                           End With

                        End If

                     Else
                        CheckUser = False
                        With Resp
                           .StatusCode = 403
                           .StatusMsg = "Forbidden"
                        End With
                     End If
                  End If

               End If
            End If

         Catch ex As Exception
            ' Any exception, including Base64 and substring errors, replaces the response with a
            ' 500 "Internal error!" and rejects the request.
            Resp = New KsHttpResponse
            With Resp
               .StatusCode = 500
               .StatusMsg = "Internal error!"
            End With
            CheckUser = False
         End Try

      End Function

#Region "CONTROL"

      ''' <summary>
      ''' The worker loop tests this flag between reads and between passes; setting it does not
      ''' interrupt a Read that is already blocking.
      ''' </summary>
      Public Property StopWork() As Boolean
         Get
            Return _StopSend
         End Get
         Set(ByVal Value As Boolean)
            _StopSend = Value
         End Set
      End Property

      ''' <summary>
      ''' Sets StopWork and then polls every 5 ms for at most about 50 ms. It returns afterwards
      ''' whether or not the worker has finished, so a read blocked until the socket timeout can
      ''' outlast this call.
      ''' </summary>
      Public Overrides Sub [Stop]()
         Dim LStart As DateTime = Now
         If Not IsCompleted Then
            StopWork = True
            Do
               System.Threading.Thread.Sleep(5)
            Loop While Not (Now.Subtract(LStart).TotalMilliseconds > 50 Or IsCompleted)
         End If
      End Sub

      ''' <summary>
      ''' False once the client is cleared, the connection was marked broken, or the work has
      ''' completed; any exception also reads as False.
      ''' </summary>
      Friend ReadOnly Property Connected As Boolean
         Get
            Try

               If _TcpClient Is Nothing Then
                  Return False
               Else
                  Return Not (BrokenConn Or IsCompleted)
               End If
            Catch ex As Exception
               Return False
            End Try
         End Get
      End Property

#End Region

#Region "CLOSECONNECTION"

      ''' <summary>
      ''' Closes the socket and clears _TcpClient. With a close delay above 60 ms and ImmediateClose
      ''' False it waits the delay, sets a linger time of the delay in whole seconds plus one, shuts
      ''' down both directions, waits the delay again and then closes; otherwise it shuts down and
      ''' closes at once. For 2500 ms this means about 2.5 s before and 2.5 s after the shutdown and
      ''' a linger time of 3 s.
      ''' </summary>
      Private Sub TcpClose(ByVal ImmediateClose As Boolean)

         If Not _TcpClient Is Nothing Then

            Dim LEP As String
            Try
               ' Reading RemoteEndPoint can throw once the socket is closed, so the cached
               ' endpoint text is used in the log prefix instead.
               LEP = "[" & _TcpClient.Client.RemoteEndPoint.ToString() & "]: "
            Catch ex As Exception
               LEP = "[not available form socket, set to """ & _RemAdressEP & """]: "
            End Try

            Try

               Dim LSecs As Integer = 0
               If _CloseDelayTime > 60 And (Not ImmediateClose) Then
                  Dim LAtTime As DateTime = Now

                  Do
                     ' The wait runs in 20 ms steps, so it can exceed the delay by up to one step.
                     System.Threading.Thread.Sleep(20)
                  Loop While Not Now.Subtract(LAtTime).TotalMilliseconds > _CloseDelayTime

                  ' Integer division plus one: 2500 gives 3 seconds and 999 gives 1.
                  LSecs = _CloseDelayTime \ 1000 + 1
                  If LSecs = 0 Then LSecs = 1
                  _TcpClient.Client.LingerState = New LingerOption(True, LSecs)
                  _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & LEP & "Delayed closing with " & LSecs.ToString & " seconds")
               Else
                  _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & LEP & "Immediate closing")
               End If

               Try

                  ' Shutting down both directions is attempted before Close; a failure here is
                  ' only logged and closing continues.
                  _TcpClient.Client.Shutdown(Net.Sockets.SocketShutdown.Both)
                  _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & LEP & "Connection shutdown successful")
                  If _CloseDelayTime > 60 And (Not ImmediateClose) Then
                     Dim LAtTime As DateTime = Now
                     Do
                        System.Threading.Thread.Sleep(20)
                     Loop While Not Now.Subtract(LAtTime).TotalMilliseconds > _CloseDelayTime
                  End If

               Catch ex As Exception
                  _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & LEP & "Shutdown failed: [" & ex.GetType.Name & "] -> " & ExceptMsgToLineFormat(ex.Message))
               End Try

               _TcpClient.Client.Close()
               _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & LEP & "Connection close successful")

            Catch

            Finally
               ' The nested Finally blocks make Disconnect, TcpClient.Close and clearing the field
               ' run even when an earlier step failed; their own exceptions are swallowed.
               Try
                  _TcpClient.Client.Disconnect(False)
               Catch

               Finally
                  Try
                     _TcpClient.Close()
                  Catch

                  Finally
                     _TcpClient = Nothing
                     _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & LEP & "Disconnected and closed (ok)")
                  End Try
               End Try
            End Try

            ' Clears the field again and logs the exit; this is reached on every path where a
            ' client existed.
            Try
               _TcpClient = Nothing
               _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: " & LEP & "leave (1) (ok)")

            Catch

            End Try
         Else
            ' A call after the client was already cleared, as from Dispose after DoWork has
            ' finished, only writes this trace entry.
            _Logger.AddTraceEntryHTTP("KsHttpConnection.TcpClose: [no connection] leave (2) (ok)")
         End If

      End Sub


      ''' <summary>
      ''' Builds one line from the exception and all its inner exceptions, each as
      ''' "[type]-&gt;message" joined by " // ", for example "[System.IO.IOException]-&gt;read
      ''' failed // [System.Net.Sockets.SocketException]-&gt;reset". Any failure while building
      ''' returns an empty string instead of throwing.
      ''' </summary>
      Private Function MakeExceptTree(ByVal Excpt As Exception) As String
         Try

            Dim LBuf As String = "[" & Excpt.GetType.ToString & "]->" & ExceptMsgToLineFormat(Excpt.Message)
            If Not Excpt.InnerException Is Nothing Then
               LBuf &= " // " & MakeExceptTree(Excpt.InnerException)
            End If

            Return LBuf

         Catch ex As Exception
            Return String.Empty
         End Try
      End Function

#End Region



#End Region

#Region "DISPOSE"


      Private disposedValue As Boolean = False ' Dient zur Erkennung redundanter Aufrufe.

      ' IDisposable
      Protected Overridable Sub Dispose(ByVal disposing As Boolean)
         ' A second Dispose call does nothing. On explicit disposal the worker is stopped if still
         ' running and the socket is closed at once without the close delay. MyBase.Stop calls the
         ' base implementation directly, not the Stop override above, so it does not set StopWork.
         If Not Me.disposedValue Then
            If disposing Then
               If Not MyBase.IsCompleted Then MyBase.Stop()
               TcpClose(True)
            End If

            If Not MyBase.IsCompleted Then MyBase.Stop()
         End If
         Me.disposedValue = True
      End Sub

#Region "IDisposable Support"
      ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
      Public Sub Dispose() Implements IDisposable.Dispose
         ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(disposing As Boolean) Bereinigungscode ein.
         Me.Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub
#End Region

#End Region

#Region "PRIVATE PART"

      ''' <summary>
      ''' Written through StopWork and read by DoWork between reads and passes; DoWork also passes
      ''' it to TcpClose, so a stopped connection closes without delay.
      ''' </summary>
      Private _StopSend As Boolean = False

      ''' <summary>
      ''' _LastActionTime is kept in UTC, while _InitializedAt and _StoppedAt hold local times.
      ''' _ExtReq and _ExtResp hold at most one pending request and response and are cleared after
      ''' each handled request. _ChannelDict is shared with other connections and is locked while
      ''' this class adds to it. _CloseDelayTime is written only through ConnCloseDelayTime, which
      ''' clamps it, and _ServerType supplies the Server header for every response that lacks one.
      ''' </summary>
      Private _DataQueue As New Queue, _
              _TcpClient As TcpClient, _
              _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252), _
              _LastExcpt As Exception, _
              _BytesSent As Long, _
              _BytesRec As Long, _
              _MainTskHdl As KsProgressHandler, _
              _RemAdressEP As String = String.Empty, _
              _BrokenConn As Boolean, _
              _LastActionTime As DateTime, _
              _ServerType As String = GblValues.ServerVersHTTP, _
              _InitializedAt As DateTime = Now, _
              _StoppedAt As DateTime = New DateTime(1900, 1, 1), _
              _Logger As New KsTcpSvrCommLogWrapper, _
              _LogMachine As IKsHttpLogger, _
              _Params As KsSvrConnParams, _
              _ExtReq As KsHttpRequest = Nothing, _
              _ExtResp As KsHttpResponse = Nothing, _
              _ChannelDict As Dictionary(Of String, KsHttpConnPrgr), _
              _IsConnMax As Boolean = False, _
              _UserData As KsHttpUserCtrl, _
              _X509Cert As X509Certificate2 = Nothing, _
              _UseSSL As Boolean = Nothing, _
              _TotalValues As KsTcpTotalValues, _
              _CloseDelayTime As Integer = 0, _
              _ConnStreamer As KsStreamlogger = Nothing

#End Region

   End Class

End Namespace
