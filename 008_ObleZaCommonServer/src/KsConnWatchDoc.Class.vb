' Watches one remote TCP endpoint from a background thread. Start clamps and stores the target,
' interval, timeout and test payload, then launches WatchDoc. WatchDoc wakes every 50 ms and calls
' CheckConn when the interval has passed since the last successful check, or when CheckImmediate
' has queued a request. CheckConn opens a fresh TcpClient and lets SendData send the payload (over
' SslStream if enabled) and wait for the identical text to come back; Disconnect then tears the
' socket down, and each stage is recorded in _WdState. An Error or IdleError result sets the break
' flag, which halts probing until Reset or the IsBreaked setter clears it.
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

Friend Class KsConnWatchDoc
    Implements IDisposable

#Region "Deklarations"
#Region "Constants"
    ''' <summary>
    ''' Probe life cycle as stored in _WdState; Start only accepts Initialized, which WorkState
    ''' restores once the thread is gone and Reset restores when no thread is held.
    ''' </summary>
    Friend Enum WatchDocState As Integer
        Initialized = 0
        IdleOK = 1
        IdleOkWrongData = 2
        IdleError = 3
        Connecting = 4
        Connected = 5
        Sending = 6
        Receiving = 7
        Disconnecting = 8
        Stopping = 9
        Stopped = 10
        Disposing = 11
        Disposed = 12
        [Error] = 99
    End Enum
#End Region
#Region "Mainvariables"
    Private _WdState As WatchDocState = WatchDocState.Initialized
    Private _Logger As New KsTcpSvrCommLogWrapper
    Private _MyThread As Thread
    ''' <summary>
    ''' Set by Stop and read by the worker loop and by SendData's send and receive loops, which all
    ''' end early once it is True.
    ''' </summary>
    Private _StopWork As Boolean = False
#End Region
#Region "Statistic"
    ''' <summary>
    ''' Time of the last probe that CheckConn reported as successful; the interval is measured from
    ''' here, so it counts from construction or from the last Reset.
    ''' </summary>
    Private _LastCheck As DateTime = Now()
    ''' <summary>
    ''' Pending one-shot request, set by CheckImmediate and cleared by WatchDoc when it runs that
    ''' probe.
    ''' </summary>
    Private _CheckImm As Boolean = False
    Private _RemoteIp As String = String.Empty
    Private _RemotePort As Integer = 0
    ''' <summary>
    ''' Both timeouts are copied to TcpClient.SendTimeout and ReceiveTimeout, which count
    ''' milliseconds; a value of 0 or less leaves the client defaults in place.
    ''' </summary>
    Private _SendTimeOut As Integer = 5
    Private _RecTimeOut As Integer = 5
    ''' <summary>
    ''' Seconds between regular probes; Start clamps it to 10..86400.
    ''' </summary>
    Private _TestInterv As Integer = 600
    Private _UseSSL As Boolean = False
    Private _TestData As String = String.Empty
    ''' <summary>
    ''' Set after any probe ending in Error or IdleError; while it is True the worker loop keeps
    ''' running but skips every probe.
    ''' </summary>
    Private _Breaked As Boolean = False
    ''' <summary>
    ''' Second suppress flag, set only from outside through IsOverLoadBreak; it blocks probes the
    ''' same way as _Breaked.
    ''' </summary>
    Private _OverLoadBreak As Boolean = False
#End Region
#End Region

#Region "Public-Helpers"
    Friend Sub New()

    End Sub

    ''' <summary>
    ''' A Nothing logger keeps the default wrapper created by the field initializer.
    ''' </summary>
    Friend Sub New(ByVal Logger As KsTcpSvrCommLogWrapper)
        If Not Logger Is Nothing Then _Logger = Logger
    End Sub

    Friend ReadOnly Property WdState As WatchDocState
        Get
            Return _WdState
        End Get
    End Property

    Friend ReadOnly Property LastCheck As DateTime
        Get
            LastCheck = _LastCheck
        End Get
    End Property

    Friend Property IsBreaked As Boolean
        Get
            IsBreaked = _Breaked
        End Get
        Set(value As Boolean)
            _Breaked = value
        End Set
    End Property

    Friend Property IsOverLoadBreak As Boolean
        Get
            IsOverLoadBreak = _OverLoadBreak
        End Get
        Set(value As Boolean)
            _OverLoadBreak = value
        End Set
    End Property

    ''' <summary>
    ''' Signals the worker through _StopWork and polls every 10 ms for about 2 s. If the thread has
    ''' not ended by then, it falls back to Thread.Abort. On every path that doesn't throw and
    ''' ends the thread, _MyThread is Nothing afterwards.
    ''' </summary>
    Friend Sub [Stop]()
        Try
            _StopWork = True
            If Not _MyThread Is Nothing Then
                Try
                    Dim StartStop As DateTime = Now()
                    Dim NowStop As DateTime
                    Dim TSpanStop As TimeSpan
                    Do
                        Thread.Sleep(10)
                        NowStop = Now()
                        TSpanStop = NowStop.Subtract(StartStop)
                    Loop While Not TSpanStop.TotalMilliseconds > 2000 And Not (_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped
                    If (_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Then
                        _MyThread = Nothing
                        _Logger.AddTraceEntry("KsConnWatchDoc.Stop: Thread is stopped normally")
                    Else
                        _Logger.AddTraceEntry("KsConnWatchDoc.Stop: Can't stop thread, try to abort")
                        _MyThread.Abort()
                        ' After Abort, waits up to another 1000 ms; _MyThread is only cleared if
                        ' the thread reports Stopped, so otherwise the reference stays and Start
                        ' keeps refusing until WorkState drops it.
                        StartStop = Now()
                        Do
                            Thread.Sleep(10)
                            NowStop = Now()
                            TSpanStop = NowStop.Subtract(StartStop)
                        Loop While Not TSpanStop.TotalMilliseconds > 1000 And Not (_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped And Not (_MyThread.ThreadState And ThreadState.Aborted) = ThreadState.Aborted
                        If Not (_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Or (_MyThread.ThreadState And ThreadState.Aborted) = ThreadState.Aborted Then _Logger.AddTraceEntry("KsConnWatchDoc.Stop: FAILURE at stop thread! Threadstate: """ & _MyThread.ThreadState.ToString() & """")
                        If (_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Then _MyThread = Nothing
                    End If
                Catch ex As Exception
                    _Logger.AddTraceEntry("KsConnWatchDoc.Stop: Exception on threadstop -> [" & ex.GetType().ToString() & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                End Try
            End If
        Catch myEx As Exception
            _Logger.AddTraceEntry("KsConnWatchDoc.Stop: Exception on stop watchdoc -> [" & myEx.GetType().ToString() & "] " & KsSvrHelpers.ExceptMsgToLineFormat(myEx.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Returns False without side effects when the object isn't Initialized or a started thread is
    ''' still referenced; otherwise it stores sanitised parameters and starts a background thread,
    ''' which won't keep the process alive.
    ''' </summary>
    Friend Function Start(ByVal RemoteIP As String, ByVal RemotePoint As Integer, ByVal UseSSL As Boolean, ByVal TestInterv As Integer, ByVal TimeOut As Integer, ByVal TestData As String) As Boolean
        Dim Result As Boolean = True
        Try
            If Not _WdState = WatchDocState.Initialized Then
                _Logger.AddTraceEntry("KsConnWatchDoc.Start: Can't start watchdoc. State is """ & _WdState.ToString() & """")
                Result = False : Exit Function
            End If
            ' A held thread that isn't Unstarted blocks a restart, including one that Stop could
            ' not end.
            If Not _MyThread Is Nothing Then
                If Not (_MyThread.ThreadState And ThreadState.Unstarted) = ThreadState.Unstarted Then
                    _Logger.AddTraceEntry("KsConnWatchDoc.Start: Can't start watchdoc. ThreadState is """ & _MyThread.ThreadState.ToString() & """")
                    Result = False : Exit Function
                End If
            End If
            _Logger.AddTraceEntry("KsConnWatchDoc.Start: Will set parameters ")
            ' Concatenation turns a Nothing argument into an empty string before Trim; TestData is
            ' handled the same way below.
            _RemoteIp = (String.Empty & RemoteIP).Trim()
            ' Port clamp: -5 becomes 0 and 70000 becomes 65535.
            Select Case RemotePoint
                Case Is < 1
                    _RemotePort = 0
                Case Is > 65535
                    _RemotePort = 65535
                Case Else
                    _RemotePort = RemotePoint
            End Select
            _UseSSL = UseSSL
            ' Interval clamp in seconds: 5 becomes 10 and 100000 becomes 86400.
            Select Case TestInterv
                Case Is < 10
                    _TestInterv = 10
                Case Is > 86400
                    _TestInterv = 86400
                Case Else
                    _TestInterv = TestInterv
            End Select
            _TestData = (String.Empty & TestData).Trim()
            ' TimeOut is taken unclamped for both directions.
            _SendTimeOut = TimeOut : _RecTimeOut = TimeOut
            _Logger.AddTraceEntry("KsConnWatchDoc.Start: Set parameters, will start thread")
            ' Cleared before the new thread starts, so a flag left by an earlier Stop doesn't end
            ' the fresh loop at once.
            _StopWork = False
            _MyThread = New Thread(New Threading.ThreadStart(AddressOf WatchDoc))
            _MyThread.IsBackground = True : _MyThread.Start()
            _Logger.AddTraceEntry("KsConnWatchDoc.Start: Thread started")
        Catch myEx As Exception
            Result = False
            _Logger.AddTraceEntry("KsConnWatchDoc.Start: Exception on start listener watchdoc -> [" & myEx.GetType().ToString() & "] " & KsSvrHelpers.ExceptMsgToLineFormat(myEx.Message))
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Also reaps a finished thread: if there is no thread or it has Stopped, the reference is
    ''' dropped and the state goes back to Initialized so Start may run again, while Stopped is
    ''' reported to the caller.
    ''' </summary>
    Friend Function WorkState() As WatchDocState
        Try
            If _MyThread Is Nothing Then
                _WdState = WatchDocState.Initialized
                Return WatchDocState.Stopped : Exit Function
            End If
            If (_MyThread.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Then
                _MyThread = Nothing : _WdState = WatchDocState.Initialized
                Return WatchDocState.Stopped : Exit Function
            End If
            Return _WdState
        Catch myEx As Exception
            _Logger.AddTraceEntry("KsConnWatchDoc.WorkState: EXCEPTION -> [" & myEx.GetType().ToString() & "] " & KsSvrHelpers.ExceptMsgToLineFormat(myEx.Message))
        End Try
        ' Only reached when the checks above throw.
        Return WatchDocState.Error
    End Function

    ''' <summary>
    ''' Returns True only for the call that queues a request; while one is still pending, for
    ''' example because a break flag blocks it, further calls return False.
    ''' </summary>
    Friend Function CheckImmediate() As Boolean
        If _CheckImm Then Return False
        _CheckImm = True : Return True
    End Function

    ''' <summary>
    ''' Restarts the interval from now and clears both break flags; the state returns to Initialized
    ''' if no thread is held, otherwise to IdleOK.
    ''' </summary>
    Friend Function Reset(ByVal WithRestart As Boolean) As Boolean
        Try
            _LastCheck = Now()
            If _MyThread Is Nothing Then _WdState = WatchDocState.Initialized _
                                    Else _WdState = WatchDocState.IdleOK
            _Breaked = False : _OverLoadBreak = False
            Return True
        Catch myEx As Exception
            Return False
        End Try
    End Function
#End Region

#Region "Le watchdoc"
    ''' <summary>
    ''' Runs until _StopWork is set; an exception ends the thread with state Error, and WorkState
    ''' later sees the stopped thread.
    ''' </summary>
    Private Sub WatchDoc()
        Try
            Do
                ' An immediate request is handled before the interval test, and a successful one
                ' also restarts the interval.
                If _CheckImm And Not _Breaked And Not _OverLoadBreak Then
                    _CheckImm = False
                    If CheckConn() Then _LastCheck = Now()
                    ' Reads the state CheckConn left behind: a refused connection gives IdleError
                    ' and breaks, while IdleOK or IdleOkWrongData keep probing.
                    _Breaked = WdState = WatchDocState.Error Or WdState = WatchDocState.IdleError
                End If
                Dim CurNow As DateTime = Now()
                Dim TS As TimeSpan = CurNow.Subtract(_LastCheck)
                ' With the default 600 s, a probe runs on the first pass more than 600 s after
                ' _LastCheck; because _LastCheck only moves when CheckConn returns True, the
                ' interval counts from the last success.
                If TS.TotalSeconds > _TestInterv And Not _Breaked And Not _OverLoadBreak Then
                    If CheckConn() Then _LastCheck = Now()
                    _Breaked = WdState = WatchDocState.Error Or WdState = WatchDocState.IdleError
                End If
                ' This 50 ms poll also bounds how quickly Stop and CheckImmediate take effect,
                ' apart from time spent inside a probe.
                Thread.Sleep(50)
            Loop While Not _StopWork
        Catch myEx As Exception
            _Logger.AddTraceEntry("KsConnWatchDoc.WatchDoc: Exception on watchdoc-work -> [" & myEx.GetType().ToString() & "] " & KsSvrHelpers.ExceptMsgToLineFormat(myEx.Message))
            _WdState = WatchDocState.Error
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when SendData reports False or an unexpected exception occurs; other
    ''' failures still return True and show only through _WdState.
    ''' </summary>
    Private Function CheckConn() As Boolean
        Dim CmpLog As String = "KsConnWatchDoc.CheckConn [pvt]: "
        Try
            Dim Result As Boolean = True
            _Logger.AddTraceEntry(CmpLog & "Start connecting")
            _WdState = WatchDocState.Connecting
            Dim Clt As New TcpClient()
            ' A new client per probe, so no connection is kept between checks.
            With Clt : .NoDelay = True
                If _RecTimeOut > 0 Then .ReceiveTimeout = _RecTimeOut
                If _SendTimeOut > 0 Then .SendTimeout = _SendTimeOut
                If _RecTimeOut > 0 Or _SendTimeOut > 0 _
                Then _Logger.AddTraceEntry(CmpLog & "Timeouts set (R: " & _RecTimeOut.ToString("#,##0") & " ms, S: " & _SendTimeOut.ToString("#,##0") & " ms)")
                Try
                    ' Connect blocks; a refused or unreachable endpoint throws into the inner
                    ' Catch, which sets IdleError and closes the client while Result stays True.
                    .Connect(_RemoteIp, _RemotePort)
                    If .Connected Then
                        ' The local endpoint text, shaped like "[SSL: <local endpoint>] -> ",
                        ' prefixes every following log entry and is passed on to SendData and
                        ' Disconnect.
                        Dim LocEp As String = .Client.LocalEndPoint.ToString() & "] -> "
                        If _UseSSL Then LocEp = "[SSL: " & LocEp _
                                   Else LocEp = "[" & LocEp
                        CmpLog &= LocEp
                        _Logger.AddTraceEntry(CmpLog & "Connection established")
                        _WdState = WatchDocState.Connected
                        ' SendData also returns True after send or receive errors, so the state is
                        ' checked again to tell a handled problem from success.
                        If SendData(Clt, LocEp, _TestData) Then
                            If WdState = WatchDocState.IdleError Or WdState = WatchDocState.Error _
                            Then _Logger.AddTraceEntry(CmpLog & """SendData"" handles an internal problem") _
                            Else _Logger.AddTraceEntry(CmpLog & "Sending checkdata is >>OK<<")
                        Else
                            _Logger.AddTraceEntry(CmpLog & """SendData"" detects an internal problem")
                            Result = False
                        End If
                        ' Disconnect runs whatever SendData returned, as long as Connect
                        ' succeeded.
                        Call Disconnect(Clt, LocEp)
                    Else
                        _Logger.AddTraceEntry(CmpLog & "Connection NOT(!) established")
                        _WdState = WatchDocState.IdleError
                    End If
                Catch ex As Exception
                    _WdState = WatchDocState.IdleError
                    .Close()
                End Try
            End With
            Return Result
        Catch myEx As Exception
            _Logger.AddTraceEntry(CmpLog & "Exception on watchdoc-work -> [" & myEx.GetType().ToString() & "] " & KsSvrHelpers.ExceptMsgToLineFormat(myEx.Message))
            _WdState = WatchDocState.IdleError
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends Data as ASCII and waits for the peer to echo exactly the same text; the outcome goes
    ''' to _WdState, and False is returned only on stop or on an exception outside the inner
    ''' handlers.
    ''' </summary>
    Private Function SendData(ByVal TcpConn As TcpClient, ByVal LocEP As String, ByVal Data As String) As Boolean

        Dim CmpLog As String = "KsConnWatchDoc.SendData [pvt]: "
        Dim Result As Boolean = True
        Try
            Dim Start As DateTime
            Dim Enc As ASCIIEncoding
            Dim Count As Integer
            Dim BytesSend As Long
            Dim MsgStream As IO.MemoryStream
            Dim NwStream As NetworkStream
            Dim RecTimeOut As Integer
            Dim RecBuff() As Byte
            Dim SSLStr As SslStream = Nothing
            Dim BlnR As Integer
            Dim StrR As String
            Dim BMsgStream As IO.MemoryStream
            Dim BenStart As DateTime
            Dim Answ As String = String.Empty
            If String.IsNullOrEmpty(LocEP) Then CmpLog = CmpLog & CmpLog & "[NO CONNECTION!] -> " _
              Else CmpLog &= LocEP
            If TcpConn Is Nothing Then
                _Logger.AddTraceEntry(CmpLog & "No Socket!")
                _WdState = WatchDocState.IdleError : Return False
            End If
            If Not TcpConn.Connected Then
                _Logger.AddTraceEntry(CmpLog & "Socket seems not connected!")
                _WdState = WatchDocState.IdleError : Return False
            End If
            ' Empty test data makes the check connect-only: an established connection alone counts
            ' as IdleOK.
            If String.IsNullOrEmpty(Data) Then
                _Logger.AddTraceEntry(CmpLog & "No data to check transmission...")
                _WdState = WatchDocState.IdleOK : Return True
            End If

            _WdState = WatchDocState.Sending
            NwStream = TcpConn.GetStream()
            MsgStream = New IO.MemoryStream(New ASCIIEncoding().GetBytes(Data))
            ' Data is pushed in 1024-byte chunks, and the loop ends on the first short read; for
            ' example 2500 bytes go out as 1024, 1024 and 452, and exactly 1024 bytes are followed
            ' by one zero-length write.
            Dim Read() As Byte = New Byte(1024 - 1) {}
            Count = 0 : BytesSend = 0
            Try
                If Not _UseSSL Then
                    Do
                        Count = MsgStream.Read(Read, 0, Read.Length)
                        NwStream.Write(Read, 0, Count)
                        BytesSend += Count
                    Loop While Not (Count < Read.Length Or _StopWork)
                    MsgStream.Close() : MsgStream.Dispose()
                    NwStream.Flush()
                    If _StopWork Then Return False
                Else
                    ' AuthenticateAsClient uses the IP string as the target host; a rejected
                    ' certificate makes it throw into the Catch below.
                    SSLStr = New SslStream(NwStream, False, AddressOf ValidateSslServerCert, Nothing)
                    SSLStr.AuthenticateAsClient(_RemoteIp)
                    Do
                        Count = MsgStream.Read(Read, 0, Read.Length)
                        SSLStr.Write(Read, 0, Count)
                        BytesSend += Count
                    Loop While Not (Count < Read.Length Or _StopWork)
                    MsgStream.Close() : MsgStream.Dispose()
                    If _StopWork Then Return False
                End If
            Catch ex As Exception
                ' Any send or handshake error ends the check with IdleError but returns True.
                _Logger.AddTraceEntry(CmpLog & "SEND-ERROR: " & MakeExceptTree(ex))
                _WdState = WatchDocState.IdleError : Return True
            End Try

            _WdState = WatchDocState.Receiving
            RecBuff = New Byte(1024 - 1) {}
            BlnR = 0 : StrR = String.Empty : BMsgStream = New IO.MemoryStream()
            BenStart = Now() : Start = Now() : RecTimeOut = 0
            Enc = New System.Text.ASCIIEncoding() : Answ = String.Empty

            Dim TRec As TimeSpan
            ' Receive window in ms; 0 falls back to 2000.
            If _RecTimeOut = 0 Then RecTimeOut = 2000 Else RecTimeOut = _RecTimeOut
            ' Accumulates all received bytes and decodes the whole buffer again each round,
            ' leaving once the text equals Data, the window is exceeded or Stop is requested; a
            ' read that hits ReceiveTimeout throws and ends the check as IdleError.
            Do
                Try
                    If Not _UseSSL Then BlnR = NwStream.Read(RecBuff, 0, RecBuff.Length) _
                                  Else BlnR = SSLStr.Read(RecBuff, 0, RecBuff.Length)
                Catch ex As Exception
                    _WdState = WatchDocState.IdleError : Return True
                End Try
                ' A zero-byte read means the peer closed its side; the loop then only idles until
                ' the window ends.
                If BlnR > 0 Then BMsgStream.Write(RecBuff, 0, BlnR) : Answ = Enc.GetString(BMsgStream.ToArray()) _
                        Else Thread.Sleep(1)
                Start = Now()
                TRec = Start.Subtract(BenStart)
            Loop While Not (TRec.TotalMilliseconds > RecTimeOut) And Not _StopWork And Not Answ.Equals(Data)
            If _StopWork Then
                _WdState = WatchDocState.Stopping
                Return False
            End If

            ' Equals is an exact, case-sensitive comparison of the whole received text with Data,
            ' so extra or different bytes never match.
            If Answ.Equals(Data) Then
                _Logger.AddTraceEntry(CmpLog & "Watchdog-result >>OK<<")
                _WdState = WatchDocState.IdleOK
            Else
                TRec = Start.Subtract(BenStart)
                If TRec.TotalMilliseconds > RecTimeOut Then
                    _Logger.AddTraceEntry(CmpLog & "Watchdog-result >>IDLE-ERROR<<")
                    _WdState = WatchDocState.IdleError
                Else
                    _Logger.AddTraceEntry(CmpLog & "Watchdog-result >>WRONG DATA<<")
                    _WdState = WatchDocState.IdleOkWrongData
                End If
            End If
        Catch ex As Exception
            _Logger.AddTraceEntry(CmpLog & "EXCEPTION on watchdoc-send: " & MakeExceptTree(ex))
            _WdState = WatchDocState.IdleError : Return False
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Tears the socket down in four steps nested in Finally blocks, so each later step still runs
    ''' when an earlier one throws; any exception leaving that chain is swallowed by the empty Catch
    ''' below.
    ''' </summary>
    Private Function Disconnect(ByVal TcpConn As TcpClient, ByVal LocEP As String) As Boolean
        Dim CmpLog As String = "KsConnWatchDoc.Disconnect [pvt]: "
        Dim Result As Boolean = True
        Try
            If String.IsNullOrEmpty(LocEP) Then CmpLog = CmpLog & CmpLog & "[NO CONNECTION!] -> " _
              Else CmpLog &= LocEP
            If Not TcpConn Is Nothing Then
                Try
                    Try
                        TcpConn.Client.Shutdown(SocketShutdown.Both)
                        _Logger.AddTraceEntry(CmpLog & "Disconnect: Socket shutdown")
                    Finally
                        Try
                            TcpConn.Client.Close()
                            _Logger.AddTraceEntry(CmpLog & "Disconnect: Close Socket")
                        Finally
                            Try
                                TcpConn.Client.Disconnect(False)
                            Finally
                                Try
                                    TcpConn.Close()
                                Finally
                                    TcpConn = Nothing
                                End Try
                            End Try
                        End Try
                    End Try
                Catch ex As Exception
                End Try
                TcpConn = Nothing
            End If
        Catch myEx As Exception
            _Logger.AddTraceEntry(CmpLog & "DISCONNECT-ERROR:" & MakeExceptTree(myEx))
            Result = False
            _WdState = WatchDocState.IdleError
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Accepts the server certificate only when no policy error is flagged; a chain, name or
    ''' availability error, or an exception here, makes the handshake fail.
    ''' </summary>
    Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As X509Certificate, ByVal Chain As X509Chain, ByVal SslPolErr As SslPolicyErrors) As Boolean
        Try
            If SslPolErr = SslPolicyErrors.None Then Return True
            Dim Msg As String = String.Empty : Dim Res As Boolean = True
            If SslPolErr And SslPolicyErrors.RemoteCertificateChainErrors _
            Then Msg &= "RemoteCertChainError" & vbCrLf : Res = False
            If SslPolErr And SslPolicyErrors.RemoteCertificateNameMismatch _
            Then Msg &= "RemoteCertNameMismatch" & vbCrLf : Res = False
            If SslPolErr And SslPolicyErrors.RemoteCertificateNotAvailable _
            Then Msg &= "RemoteCertNotAvailable" & vbCrLf : Res = False
            Return Res
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds one line from the exception and its inner chain, outermost first, such as
    ''' "[System.IO.IOException]-&gt;msg // [System.Net.Sockets.SocketException]-&gt;msg"; it
    ''' returns an empty string if building fails.
    ''' </summary>
    Private Function MakeExceptTree(ByVal Excpt As Exception) As String
        Try
            Dim ExMsg As String = "[" & Excpt.GetType().ToString() & "]->" & KsSvrHelpers.ExceptMsgToLineFormat(Excpt.Message)
            If Not Excpt.InnerException Is Nothing Then ExMsg &= " // " & MakeExceptTree(Excpt.InnerException)
            Return ExMsg
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

#End Region

#Region "Pro-Forma Dispose"
    Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Stop runs only on the first explicit Dispose; later calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Me.Stop()
            End If
        End If
        Me.disposedValue = True
    End Sub
#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
