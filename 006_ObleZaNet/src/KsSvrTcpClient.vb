' Runs one outgoing TCP connection, plain or wrapped in SSL, on a background worker thread that
' moves bytes between the socket and two pluggable objects: a sender that hands out outgoing
' chunks and a receiver that takes incoming ones. Start checks its inputs and launches DoWork or
' DoWorkSSL. The worker opens the socket through Connect, then loops: it sends what the sender
' offers, then reads until the receiver reports completion, and repeats until a stop is requested
' or a transfer error occurs. Worker errors are never thrown to the caller; they are turned into
' ReturnCode and ReturnMessage. Stop and Dispose share the _StopWork flag with the worker and wait
' for it to clear _MyThread, and Disconnect then tears down the streams and the socket.
Imports ObleZa.Common20.Diagnostics
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.Logging.Server

''' <summary>
''' An instance runs at most one worker at a time. IsWorking stays True while _MyThread is set, and
''' the worker sets that field to Nothing itself as its very last step, which is the signal Stop and
''' Dispose poll for.
''' </summary>
Public Class KsSvrTcpClient : Implements IDisposable

#Region "Global vars"
    ''' <summary>
    ''' The constructor that takes a logger engine stores it in this wrapper. Protocol sets ConnProt
    ''' on it, and Connect and Disconnect set AddrLoc and AddrRem, so later log entries carry the
    ''' connection's context.
    ''' </summary>
    Private _Logger As New ObleZa.Common20.Logging.Server.KsSvrLogWrapper
    ''' <summary>
    ''' Written by Stop and Dispose on the caller's thread and read by the worker in every loop
    ''' condition, so setting it ends the worker at its next check. Start refuses to run while it is
    ''' True.
    ''' </summary>
    Private _StopWork As Boolean = False
    ''' <summary>
    ''' Non-null only while a worker exists. Start assigns it, and the worker clears it on exit.
    ''' IsWorking, Stop and Dispose all depend on that clearing.
    ''' </summary>
    Private _MyThread As Threading.Thread
    ''' <summary>
    ''' Written only by the Protocol setter, which also uses it to choose the logger's ConnProt
    ''' label.
    ''' </summary>
    Private _Protocol As String = String.Empty
    ''' <summary>
    ''' Created by Connect on the worker thread. Disconnect closes it and sets it to Nothing, and
    ''' ConnectionClosed treats Nothing as closed.
    ''' </summary>
    Private _TcpConn As System.Net.Sockets.TcpClient = Nothing
    ''' <summary>
    ''' Taken from _TcpConn.GetStream. In the SSL path it is the inner stream under _SslStream, and
    ''' all reads and writes go through _SslStream instead.
    ''' </summary>
    Private _NwStream As System.Net.Sockets.NetworkStream = Nothing
    ''' <summary>
    ''' Only DoWorkSSL creates this stream. Disconnect closes and disposes it separately from
    ''' _NwStream.
    ''' </summary>
    Private _SslStream As System.Net.Security.SslStream = Nothing
    Private _Host As String = String.Empty
    Private _Port As Integer = 0
    Private _UseSSL As Boolean = False

    ''' <summary>
    ''' The bracketed GUID is appended to every method name passed to the logger, so entries from
    ''' several instances running at once can be told apart.
    ''' </summary>
    Private _instanceID As String = "[" & Guid.NewGuid.ToString & "]"

    '#Config vars
    Private _LingerTime As Integer = 1000
    ''' <summary>
    ''' Milliseconds applied to the socket before every worker pass. A blocking Read that waits
    ''' longer than this fails with an exception, and that exception ends the worker through its
    ''' catch blocks.
    ''' </summary>
    Private _ReceiveTimeOut As Integer = 3000
    ''' <summary>
    ''' Soft limit in milliseconds, checked inside the receive loop against the time of the last
    ''' received chunk or the start of the request. A value of 0 turns the check off.
    ''' </summary>
    Private _ReceiveDataTimeOut As Integer = 120000
    ''' <summary>
    ''' Milliseconds applied to the socket's SendTimeout in Connect and again before each worker
    ''' pass.
    ''' </summary>
    Private _SendTimeOut As Integer = 3000
    ''' <summary>
    ''' Used by Connect as the WaitOne limit on the asynchronous connect. For example, 3000 makes an
    ''' unreachable host fail after about 3 seconds instead of the operating system's own connect
    ''' timeout.
    ''' </summary>
    Private _ConnTimeOut As Integer = 3000

    ''' <summary>
    ''' Sentinel values. Connect sets the start time to now and the end time back to the 2100
    ''' default. Disconnect sets the end time to now. Both are passed in every ConnectionChanged
    ''' event.
    ''' </summary>
    Private _ConnStartUTC As DateTime = #1/1/1900#
    Private _ConnEndUTC As DateTime = #1/1/2100#

    ''' <summary>
    ''' Guards every RaiseEvent in this class. Dispose forces it to False before tearing anything
    ''' down.
    ''' </summary>
    Private _FireEvents As Boolean = False
    ''' <summary>
    ''' Holds the "host:port" of the last successful connection. Both workers compare it with the
    ''' current target to decide whether stale streams must be cleared first.
    ''' </summary>
    Private _LastEndPoint As String = String.Empty
    Private _DataSender As IKsTcpTrnsmSender
    Private _DataReceiver As IKsTcpTrnsmReceiver
    ''' <summary>
    ''' Starts as 0. The DataReceiver setter resets it to Accepted, and the worker's catch blocks
    ''' overwrite it with an error code.
    ''' </summary>
    Private _ReturnCode As Integer
    Private _ReturnMsg As String = String.Empty
    ''' <summary>
    ''' True only while Disconnect runs, so ConnectionClosed reports the connection as closed during
    ''' teardown and a worker on the other thread stops reading and writing.
    ''' </summary>
    Private _ClosingConn As Boolean = False
    ''' <summary>
    ''' Clock base for the receiver's TotalRecRate. It is reset when a receiver is attached, when a
    ''' worker connects, and each time a new request starts.
    ''' </summary>
    Private _ActTransStart As DateTime


    '#Statistics
    Private _TotalBytesSnd As Long
    ''' <summary>
    ''' These counters add up over the whole life of the instance. Nothing in this class resets them
    ''' between Starts.
    ''' </summary>
    Private _TotalBytesRec As Long
    Private _TotalRequests As Long


#End Region
#Region "Events"
    ''' <summary>
    ''' Raised from Connect on the worker thread, for both success and failure, and from Disconnect
    ''' on whichever thread calls it, so handlers may run on either thread. It is only raised while
    ''' FireEvents is True, and Disconnect does not raise it during disposal.
    ''' </summary>
    Public Event ConnectionChanged As KsTcpClientConnectEvent

#End Region
#Region "Construktors"
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Passes the engine to the logging wrapper. The parameterless constructor leaves the wrapper's
    ''' Logger as the wrapper's own default.
    ''' </summary>
    Public Sub New(ByVal LogEng As ObleZa.Common20.Logging.Server.KsSvrLoggerBase)
        MyBase.New()
        _Logger.Logger = LogEng
    End Sub

#End Region
#Region "Properties"
    Public ReadOnly Property InstanceID() As String
        Get
            Return _instanceID
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds Disconnect sleeps before shutting the socket down. It is also used, rounded up
    ''' to whole seconds, as the socket Close timeout.
    ''' </summary>
    Public Property LingerTime() As Integer
        Get
            Return _LingerTime
        End Get
        Set(value As Integer)
            ' Clamps the value to 0 through 60000. For example, -5 becomes 0 and 90000 becomes
            ' 60000.
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 60000 'Max: 1 minut
                    value = 60000

            End Select
            _LingerTime = value
        End Set
    End Property
    ''' <summary>
    ''' Clamped to 0 through 300000 milliseconds. A socket ReceiveTimeout of 0 means no limit, so a
    ''' value of 0 lets a Read block until data arrives or the peer closes.
    ''' </summary>
    Public Property ReceiveTimeOut() As Integer
        Get
            Return _ReceiveTimeOut
        End Get
        Set(value As Integer)
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 300000 'Max: 5 minute
                    value = 300000

            End Select
            _ReceiveTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Clamped to 0 through 120000 milliseconds. The default already sits at the upper bound, and 0
    ''' turns the soft receive timeout in the worker off.
    ''' </summary>
    Public Property ReceiveDataTimeOut() As Integer
        Get
            Return _ReceiveDataTimeOut
        End Get
        Set(value As Integer)
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 120000 'Max: 2 minutes
                    value = 120000

            End Select
            _ReceiveDataTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Clamped to 0 through 300000 milliseconds, the same range as ReceiveTimeOut. A socket
    ''' SendTimeout of 0 means no limit.
    ''' </summary>
    Public Property SendTimeOut() As Integer
        Get
            Return _SendTimeOut
        End Get
        Set(value As Integer)
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 300000 'Max: 5 minutes
                    value = 300000

            End Select
            _SendTimeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Clamped to 0 through 60000 milliseconds. With 0, WaitOne in Connect only checks the state
    ''' and returns at once, so the connect succeeds only if it had already completed.
    ''' </summary>
    Public Property ConnectingTimeOut() As Integer
        Get
            Return _ConnTimeOut
        End Get
        Set(value As Integer)
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 60000 ' Max: 1 minute
                    value = 60000

            End Select
            _ConnTimeOut = value
        End Set
    End Property


    ''' <summary>
    ''' When False, neither Connect nor Disconnect raises ConnectionChanged. Dispose sets it to
    ''' False.
    ''' </summary>
    Public Property FireEvents() As Boolean
        Get
            Return _FireEvents
        End Get
        Set(value As Boolean)
            _FireEvents = value
        End Set
    End Property

    ''' <summary>
    ''' This value is final only after the worker has ended (IsWorking is False). While the worker
    ''' runs it may still hold Accepted or an earlier error.
    ''' </summary>
    Public ReadOnly Property ReturnCode() As Integer
        Get
            Return _ReturnCode
        End Get
    End Property
    ''' <summary>
    ''' For a ProtocolError WebException the HTTP status description is appended to the exception
    ''' message.
    ''' </summary>
    Public ReadOnly Property ReturnMessage() As String
        Get
            Return _ReturnMsg
        End Get
    End Property

    ''' <summary>
    ''' Becomes True in Start before the thread begins. It turns False only when the worker clears
    ''' _MyThread as its last step, not when the connection drops.
    ''' </summary>
    Public ReadOnly Property IsWorking() As Boolean
        Get
            Return (Not _MyThread Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The worker reads the field on every pass, so a sender swapped in while it runs is used from
    ''' the next pass on.
    ''' </summary>
    Public Property DataSender() As IKsTcpTrnsmSender
        Get
            Return _DataSender
        End Get
        Set(value As IKsTcpTrnsmSender)
            _DataSender = value
        End Set
    End Property

    ''' <summary>
    ''' Attaching a non-null receiver begins a new transfer result: the rate clock restarts,
    ''' ReturnCode becomes Accepted and the message is cleared. Setting Nothing leaves the previous
    ''' result as it was.
    ''' </summary>
    Public Property DataReceiver() As IKsTcpTrnsmReceiver
        Get
            Return _DataReceiver
        End Get
        Set(value As IKsTcpTrnsmReceiver)
            _DataReceiver = value
            If _DataReceiver IsNot Nothing Then
                _ActTransStart = DateTime.UtcNow
                _ReturnCode = KsTcpReturnCodes.Accepted
                _ReturnMsg = String.Empty
            End If

        End Set
    End Property

    ''' <summary>
    ''' Concatenating with String.Empty turns Nothing into an empty string, so Trim cannot fail. A
    ''' blank or whitespace value labels the log with "???".
    ''' </summary>
    Public WriteOnly Property Protocol() As String
        Set(value As String)
            _Protocol = (String.Empty & value).Trim
            If Not String.IsNullOrEmpty(_Protocol) Then
                _Logger.ConnProt = _Protocol
            Else
                _Logger.ConnProt = "???"
            End If

        End Set

    End Property

    ''' <summary>
    ''' VB's Or evaluates every operand, so whenever _TcpConn exists KsTcpStdHelper.TcpIsConnected
    ''' is called even when one of the flags already decides the result. disposedValue and
    ''' _Disposing come from the IDisposable region.
    ''' </summary>
    Public ReadOnly Property ConnectionClosed() As Boolean
        Get
            If _TcpConn Is Nothing Then Return True
            Return (disposedValue Or _StopWork Or _Disposing Or _ClosingConn Or Not KsTcpStdHelper.TcpIsConnected(_TcpConn))
        End Get
    End Property

    Public ReadOnly Property TotalBytesSent() As Long
        Get
            Return _TotalBytesSnd
        End Get
    End Property

    Public ReadOnly Property TotalBytesReceived() As Long
        Get
            Return _TotalBytesRec
        End Get

    End Property

    ''' <summary>
    ''' Counted by the worker each time the receiver's RecCompl changes from True to False, that is,
    ''' once per new incoming request.
    ''' </summary>
    Public ReadOnly Property TotalRequests() As Long
        Get
            Return _TotalRequests
        End Get

    End Property


#End Region
#Region "PublicMethods"

    ''' <summary>
    ''' Returns True as soon as the worker thread is launched, not when a connection exists. The
    ''' connect happens later on the worker, and its outcome shows up in ReturnCode, IsConnected and
    ''' the ConnectionChanged event.
    ''' </summary>
    Public Function Start(ByVal Host As String, ByVal Port As Integer, ByVal UseSSL As Boolean) As Boolean
        Dim MyMethodName As String = "KsSvrTcpClient.Start" & _instanceID
        Try
            ' Start defaults to True. Each guard below sets it to False before leaving, and the
            ' catch block does the same.
            Start = True
            If IsDisposed Or _Disposing Then
                _Logger.AddEntryWarn("Can't start client. Instance is disposed", MyMethodName)
                Start = False
                Exit Function
            End If

            ' _StopWork still being True means an earlier Stop could not see its worker end, so a
            ' new worker would see the stop flag and quit at once.
            If _StopWork Then
                _Logger.AddEntryWarn("Can't start client. Stop is requested!", MyMethodName)
                Start = False
                Exit Function
            End If

            If IsWorking Then
                _Logger.AddEntryWarn("Can't start client. Instance is allready working!", MyMethodName)
                Start = False
                Exit Function
            End If

            ' Rejects ports outside 1 through 65535 before any state changes. For example, port 0
            ' and port 70000 are both rejected, and _Port keeps its old value.
            If Port < 1 Or Port > 65535 Then
                _Logger.AddEntryTrace("Can't start client! Portnbr. not valid (port: " & Port.ToString & ")")
                Start = False
                Exit Function
            End If

            _Port = Port

            ' Turns Nothing into an empty string so the emptiness check covers both cases. A host
            ' made only of spaces passes here and fails later in Connect.
            Host = String.Empty & Host
            If String.IsNullOrEmpty(Host) Then
                _Logger.AddEntryTrace("Can't start client! No host given!")
                Start = False
                Exit Function
            End If

            _Host = Host
            ' The worker is chosen here, once per Start. The choice of plain or SSL is not stored
            ' anywhere else.
            If UseSSL Then
                _MyThread = New Threading.Thread(AddressOf DoWorkSSL)
            Else
                _MyThread = New Threading.Thread(AddressOf DoWork)
            End If

            ' A background thread does not keep the process alive if the application exits while a
            ' transfer is pending.
            _MyThread.IsBackground = True
            _MyThread.Start()

        Catch ex As Exception
            _Logger.AddEntryErr(ex, MyMethodName)
            Start = False
        End Try
    End Function

    ''' <summary>
    ''' Sets the stop flag, then polls every 10 ms for up to one second for the worker to clear
    ''' _MyThread. If the worker is still there, it aborts the thread and waits one more second. It
    ''' then calls Disconnect in every case. Returns False if the worker could not be seen to end or
    ''' an exception occurred.
    ''' </summary>
    Public Function [Stop]() As Boolean
        Dim MyMethodName As String = "KsSvrTcpClient.Stop" & _instanceID
        [Stop] = True
        If Not _MyThread Is Nothing Then
            Dim TempLastTime As DateTime
            Try
                ' _StopWork stays True until the worker has ended, then Stop clears it for the next Start.
                _StopWork = True
                TempLastTime = DateTime.UtcNow
                Do
                    Threading.Thread.Sleep(10)
                    ' A worker blocked in Read or Write only sees _StopWork after that call
                    ' returns or times out. With the 3000 ms default ReceiveTimeOut, the
                    ' one-second wait can run out first, and the code then falls through to Abort.
                    If _MyThread Is Nothing Or DateTime.UtcNow.Subtract(TempLastTime).TotalMilliseconds > 1000 Then
                        Exit Do
                    End If
                Loop

                If Not _MyThread Is Nothing Then
                    _Logger.AddEntryWarn("Can't stop thread after 1 second! Try to abort!", MyMethodName)
                    Try
                        ' Abort raises a ThreadAbortException inside the worker. The second
                        ' one-second poll again waits only for _MyThread to become Nothing.
                        _MyThread.Abort()
                        TempLastTime = DateTime.UtcNow
                        Do
                            Threading.Thread.Sleep(10)
                            If _MyThread Is Nothing Or DateTime.UtcNow.Subtract(TempLastTime).TotalMilliseconds > 1000 Then
                                Exit Do
                            End If
                        Loop

                        If _MyThread Is Nothing Then
                            _Logger.AddEntryTrace("Client stopped at second try!", MyMethodName)
                        Else
                            _Logger.AddEntryWarn("Not able to stop Client at second try (abort!)!", MyMethodName)
                            [Stop] = False
                        End If

                    Catch ex As Exception
                        _Logger.AddEntryErr(ex, MyMethodName & ".StopThread2")
                        [Stop] = False
                    End Try

                Else
                    _Logger.AddEntryTrace("Client stopped!", MyMethodName)
                End If
            Catch ex As Exception
                _Logger.AddEntryErr(ex, MyMethodName & ".StopThread")
                [Stop] = False
            End Try
        End If
        'Make sure connection is closed
        Disconnect()
        ' If the worker is still alive, _StopWork stays True, so any later Start is refused with
        ' "Stop is requested!".
        If _MyThread Is Nothing Then _StopWork = False

    End Function

    ''' <summary>
    ''' Tears the connection down in a fixed order: flush the SSL stream, flush the network stream,
    ''' linger, shut the socket down, disconnect it, close it, close the TcpClient, then close and
    ''' dispose both streams. Each step has its own Try, so one failure is logged and the remaining
    ''' steps still run. It may be called on the caller's thread while the worker is still running.
    ''' </summary>
    Public Overloads Sub Disconnect(ByVal Reuse As Boolean)
        Dim MyMethodName As String = "KsSvrTcpClient.Disconnect" & _instanceID
        Dim TempLastTime As DateTime
        ' Makes ConnectionClosed report True for the whole teardown, so the worker's loop
        ' conditions stop touching the streams that are being closed.
        _ClosingConn = True
        If Not _TcpConn Is Nothing Then
            ' The SSL stream is flushed first because its output is written into the network
            ' stream below it, which is flushed next.
            If Not _SslStream Is Nothing Then
                Try
                    _SslStream.Flush()
                Catch ex As Exception
                    _Logger.AddEntryErr(ex, 0, MyMethodName & ".SSLflush", True)

                End Try
            End If

            If Not _NwStream Is Nothing Then
                Try
                    _NwStream.Flush()

                Catch ex As Exception
                    _Logger.AddEntryErr(ex, 0, MyMethodName & ".NWSflush", True)
                End Try
            End If
            '#Sleep a little (gives the stream a chance to flush)
            Try
                ' The linger wait is skipped during disposal to keep Dispose short. It uses local
                ' time, so with LingerTime 1000 the loop sleeps about 100 times 10 ms.
                If Not _Disposing Then
                    TempLastTime = Now
                    Do
                        Threading.Thread.Sleep(10)
                        If Now.Subtract(TempLastTime).TotalMilliseconds > _LingerTime Then
                            Exit Do
                        End If
                    Loop
                End If
                ' Shutting down both directions ends sending and receiving before the socket is
                ' disconnected and closed.
                _TcpConn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, 0, MyMethodName & ".TcpShutdown", True)
            End Try

            Try
                ' Reuse is passed straight to Socket.Disconnect. The parameterless overload passes
                ' False.
                _TcpConn.Client.Disconnect(Reuse)
            Catch ex As Exception
                _Logger.AddEntryErr(ex, 0, MyMethodName & ".TcpDisconnect", True)
            End Try

            Try
                ' Outside disposal the Close timeout is given in seconds, rounded up. For example,
                ' LingerTime 1500 gives Ceiling(1.5) = 2 seconds and 1000 gives 1 second. During
                ' disposal the plain Close is used.
                If _Disposing Then
                    _TcpConn.Client.Close()
                Else
                    _TcpConn.Client.Close(CInt(System.Math.Ceiling(_LingerTime / 1000.0)))
                End If
            Catch ex As Exception
                _Logger.AddEntryErr(ex, 0, MyMethodName & ".TcpSocketClose", True)
            End Try
            Try
                _TcpConn.Close()
            Catch ex As Exception
                _Logger.AddEntryErr(ex, 0, MyMethodName & ".TcpClose", True)
            End Try
            ' Clearing the field makes ConnectionClosed and IsConnected report closed from now on.
            ' It also makes the next worker skip its "existing connection" branch.
            _TcpConn = Nothing
            _Logger.AddEntryTrace("TcpConn closed!", MyMethodName)
        End If
        ' The stream cleanup does not depend on _TcpConn, so streams left behind are released even
        ' when the socket reference is already gone.
        If Not _SslStream Is Nothing Then
            Try
                _SslStream.Close()
            Catch ex As Exception
                _Logger.AddEntryErr(ex, 0, MyMethodName & ".SSLclose", True)

            End Try

            Try
                _SslStream.Dispose()
            Catch ex As Exception
                _Logger.AddEntryErr(ex, 0, MyMethodName & ".SSLdispose", True)
            End Try
            _SslStream = Nothing
            _Logger.AddEntryTrace("SSL-Networkstream closed!", MyMethodName)
        End If

        If Not _NwStream Is Nothing Then
            Try
                _NwStream.Close()

            Catch ex As Exception
                _Logger.AddEntryErr(ex, 0, MyMethodName & ".NWSclose", True)
            End Try

            Try
                _NwStream.Dispose()
            Catch ex As Exception
                _Logger.AddEntryErr(ex, 0, MyMethodName & ".NWSdispose", True)
            End Try
            _NwStream = Nothing
            _Logger.AddEntryTrace("Networkstream closed!", MyMethodName)
        End If
        ' Stamped on every call, even when nothing was open. The ConnectionChanged event below
        ' also fires in that case.
        _ConnEndUTC = DateTime.UtcNow

        _ClosingConn = False
        ' Resets the logger's address fields that Connect filled in, so later entries do not show
        ' a stale endpoint.
        _Logger.AddrLoc = "Unknown"
        _Logger.AddrRem = "Unknown"
        _Logger.AddEntryTrace("TCP-Disconnect finished", MyMethodName)
        ' Reports the connection as not connected, with the start and end times of the session
        ' that just closed. Nothing is raised during disposal.
        If _FireEvents And Not _Disposing Then
            RaiseEvent ConnectionChanged(Me, New KsTcpConnectEventArgs(False, _ConnStartUTC, _ConnEndUTC))
        End If

    End Sub
    Public Overloads Sub Disconnect()
        Disconnect(False)
    End Sub
    ''' <summary>
    ''' Returns False, without touching the socket, once the instance is disposing or disposed or a
    ''' stop is pending. Otherwise it probes the live socket through the private TcpIsConnected, and
    ''' any exception counts as not connected.
    ''' </summary>
    Public Function IsConnected() As Boolean
        Dim MyMethodName As String = "KsSvrTcpClient.IsConnected" & _instanceID
        Try
            If IsDisposed Or IsDisposing Or _StopWork Then
                IsConnected = False
                Exit Function
            End If

            If _TcpConn Is Nothing Then
                IsConnected = False
                Exit Function
            End If

            IsConnected = TcpIsConnected()

        Catch ex As Exception
            _Logger.AddEntryErr(ex, MyMethodName)
            IsConnected = False
        End Try
    End Function

#End Region
#Region "PrivateMethods"
    ''' <summary>
    ''' Body of the plain-TCP worker thread. It clears any earlier connection, connects, takes the
    ''' stream, then alternates a send phase and a receive phase until a stop or a transfer error.
    ''' Every exception is caught and mapped to ReturnCode. Afterwards the connection is closed only
    ''' on a stop or a TransError, and _MyThread is cleared last.
    ''' </summary>
    Private Sub DoWork()
        Dim MyMethodName As String = "KsSvrTcpClient.DoWork." & _instanceID
        ' Records the stage the worker reached, and that number is appended to the method name in
        ' error logs. For example, a failure while reading logs
        ' "KsSvrTcpClient.DoWork.[guid].21)", because the code appends "." and the counter and
        ' ")".
        Dim ErrCounter As Integer = 0
        Dim TransError As Boolean = False
        Dim Buffer As Byte()
        Dim BytesToSend As Integer
        ' Grows by the read buffer's length with every chunk received. It is the denominator of
        ' the receiver's buffer-level percentage.
        Dim MaxBuffer As Decimal
        Dim TempLastEP As String
        Dim LastReceiveTime As DateTime
        Dim LastReceiveTimeSpan As Integer
        Dim LastTransferRate As Decimal
        ' Holds the receiver's RecCompl value from the previous pass, so the code can detect the
        ' moment a new request begins.
        Dim LastReceiveFinished As Boolean = True
        Try
            ' Endpoint key. For example, host H and port 5000 give "H:5000".
            TempLastEP = _Host & ":" & _Port.ToString
            ' An existing connection is always closed first. With no connection but a different
            ' target, Disconnect still runs to release leftover streams. Both calls raise
            ' ConnectionChanged when events are enabled.
            If Not _TcpConn Is Nothing Then
                Disconnect()
            Else
                If _LastEndPoint <> TempLastEP Then
                    Disconnect()
                    _LastEndPoint = String.Empty
                End If
            End If
            ErrCounter = 1
            ' Connect returns Nothing on failure after logging and setting ReturnCode -99. The
            ' throw below then reaches the general catch, which sets -99 again and sets the
            ' message to "Connection not established!".
            _TcpConn = Connect(_Host, _Port)
            ErrCounter = 2
            If _TcpConn Is Nothing Then
                _Logger.AddEntryConn("Connection not established!", MyMethodName)
                Throw New ApplicationException("Connection not established!")
            End If
            _LastEndPoint = TempLastEP
            ErrCounter = 3
            _NwStream = _TcpConn.GetStream

            ' 10240-byte send buffer. The sender fills up to Buffer.Length bytes and reports the
            ' count in BytesToSend.
            Buffer = New Byte(10239) {}
            LastReceiveTime = DateTime.UtcNow
            ' _ActTransStart is normally in the past here, so whenever a receiver is attached the
            ' rate clock restarts at connection time.
            If _ActTransStart < DateTime.UtcNow And Not _DataReceiver Is Nothing Then
                _ActTransStart = DateTime.UtcNow
            End If
            Do
                ErrCounter = 4
                ' The timeouts are applied again on every pass, so property changes made while the
                ' worker runs take effect on the next pass.
                _TcpConn.ReceiveTimeout = _ReceiveTimeOut
                _TcpConn.SendTimeout = _SendTimeOut

                If Not _DataSender Is Nothing And Not _StopWork And Not TransError Then
                    '#Set ConnectionClosedFlag
                    _DataSender.ConnectionClosed = Me.ConnectionClosed

                    With _DataSender
                        ' After each chunk the loop exits unless WaitForCompelte is True and
                        ' DataCompl is still False. With WaitForCompelte False, exactly one chunk
                        ' is sent per pass before the receive phase runs. With True, chunks are
                        ' sent until the data is complete or HasData turns False.
                        Do While Not _StopWork And .HasData And Not TransError And Not Me.ConnectionClosed
                            ErrCounter = 5
                            ' When GetNextData fails, nothing is written and only a log entry is
                            ' made. The loop may ask again if the sender still waits for
                            ' completion.
                            If .GetNextData(Buffer, Buffer.Length, BytesToSend) Then
                                ErrCounter = 6
                                _NwStream.Write(Buffer, 0, BytesToSend)
                                _TotalBytesSnd += BytesToSend
                            Else
                                _Logger.AddEntryConn("Can't read send-data from sender!", MyMethodName)
                            End If

                            If Not (.WaitForCompelte And Not .DataCompl) Then
                                Exit Do
                            End If
                            ' A CloseConnection request from the sender becomes a TransError. That
                            ' ends the outer loop and leads to the Disconnect after the Try block.
                            TransError = TransError Or .CloseConnection
                        Loop
                        ' The flush is skipped once the connection counts as closed, so it is not
                        ' done on a stream that is being torn down.
                        If Not Me.ConnectionClosed Then _NwStream.Flush()
                        TransError = TransError Or .CloseConnection
                    End With

                End If

                ' The receive phase runs after the send phase on every pass, so request and
                ' response alternate within a single loop pass.
                If Not _DataReceiver Is Nothing And Not _StopWork And Not TransError Then
                    With _DataReceiver
                        '#Set ConnectionClosedFlag
                        _DataReceiver.ConnectionClosed = Me.ConnectionClosed
                        ErrCounter = 20
                        ' Acts only when RecCompl differs from the last pass. A change from True
                        ' to False marks a new request: the rate clock and the last-receive time
                        ' restart and TotalRequests goes up. For example, the values True, True,
                        ' False, False count one request, at the third pass.
                        If Not .RecCompl = LastReceiveFinished Then
                            If Not .RecCompl Then
                                _ActTransStart = DateTime.UtcNow
                                LastReceiveTime = _ActTransStart
                                _TotalRequests += 1
                            End If
                            LastReceiveFinished = .RecCompl
                        End If

                        ' The receiver decides when reading may begin. If ReadyToRead is False, no
                        ' Read is issued and the outer loop runs another pass.
                        If .ReadyToRead Then
                            Dim ByteRec As Integer = 0
                            ' A fresh buffer for this pass. The same array is handed to
                            ' SetNextData with every chunk and then overwritten by the next Read,
                            ' so the receiver must copy the bytes it keeps.
                            Dim NwBuffer As Byte() = New Byte(10239) {}
                            Do While Not _StopWork And Not TransError And Not .RecCompl And Not Me.ConnectionClosed
                                ErrCounter = 21
                                ' Blocks until data arrives, returns 0 when the peer has closed,
                                ' or throws once ReceiveTimeout has passed.
                                ByteRec = _NwStream.Read(NwBuffer, 0, NwBuffer.Length)
                                If ByteRec > 0 Then
                                    ErrCounter = 22
                                    ' Milliseconds since the previous chunk, or since the request
                                    ' or connection started for the first chunk.
                                    LastReceiveTimeSpan = CInt(DateTime.UtcNow.Subtract(LastReceiveTime).TotalMilliseconds)
                                    LastReceiveTime = DateTime.UtcNow
                                    _TotalBytesRec += ByteRec

                                    '#update receiver-object
                                    .RecLastTimeUTC = LastReceiveTime
                                    .LastReceivingSpan = LastReceiveTimeSpan

                                    ' Bytes per second for this chunk. For example, 4096 bytes
                                    ' after 200 ms gives 4096 × 1000 / 200 = 20480. A span of 0 is
                                    ' replaced by 0.001 ms so the division cannot fail.
                                    LastTransferRate = LastReceiveTimeSpan
                                    If LastTransferRate = 0 Then LastTransferRate = 0.001D

                                    .LastRecRate = (ByteRec * 1000) / LastTransferRate
                                    .LastRecBytes = ByteRec
                                    .TotalRecBytes += ByteRec

                                    ' The total rate divides all bytes received so far by the
                                    ' milliseconds since _ActTransStart. For example, 51200 bytes
                                    ' after 2000 ms gives 25600 bytes per second.
                                    LastTransferRate = CDec(DateTime.UtcNow.Subtract(_ActTransStart).TotalMilliseconds)
                                    If LastTransferRate = 0 Then LastTransferRate = 0.001D

                                    .TotalRecRate = (.TotalRecBytes * 1000) / LastTransferRate

                                    'Set BufferLevel

                                    MaxBuffer += NwBuffer.Length
                                    ' Percentage of the offered buffer capacity that was actually
                                    ' filled. For example, three reads give MaxBuffer 30720, and
                                    ' 15360 bytes in total give 50.
                                    .RecBufferLevel = (.TotalRecBytes * 100) / MaxBuffer

                                    '#store received Bytes and exit on error
                                    If Not .SetNextData(NwBuffer, ByteRec) Then
                                        ' A receiver that refuses data aborts the whole worker.
                                        ' The exception reaches the general catch, which sets
                                        ' ReturnCode -99.
                                        _Logger.AddEntryConn("Can't write data to receiver-object!", MyMethodName)
                                        Throw New ApplicationException("Can't write data to receiver-object!")
                                    End If

                                Else
                                    ' A Read that returns 0 bytes means the peer closed its side.
                                    ' This ends both loops, and the connection is closed after the
                                    ' Try block.
                                    TransError = True
                                End If
                                ' The same exit rule as the send loop: with WaitForCompelte False,
                                ' at most one Read is done per pass.
                                If Not (.WaitForCompelte And Not .RecCompl) Then Exit Do

                                TransError = TransError Or .CloseConnection
                                ' Measured from LastReceiveTime. The exception reaches the general
                                ' catch, which sets ReturnCode -99.
                                If _ReceiveDataTimeOut > 0 And CInt(DateTime.UtcNow.Subtract(LastReceiveTime).TotalMilliseconds) > _ReceiveDataTimeOut Then
                                    Throw New ApplicationException("Soft datatimeout (receive)")
                                End If
                            Loop
                        End If
                        ' A CloseConnection request from the receiver ends the outer loop after
                        ' this pass.
                        TransError = TransError Or .CloseConnection
                    End With
                End If

            Loop While Not _StopWork And Not TransError

        Catch ex As System.Net.Sockets.SocketException
            ' Uses the socket error code as the result. If that code happens to equal Accepted it
            ' becomes -1, so a failure never shows up as the success value. If the socket still
            ' reports connected, TransError stays False, the Disconnect after the Try block is
            ' skipped, and the next worker closes the socket before it reconnects.
            _ReturnCode = ex.ErrorCode
            If _ReturnCode = KsTcpReturnCodes.Accepted Then _ReturnCode = -1
            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected
        Catch ex As System.Net.ProtocolViolationException
            ' -2 marks a protocol violation. As in the other catch blocks, the connection stays
            ' open if the socket still reports connected.
            _ReturnCode = -2
            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected
        Catch ex As NotSupportedException
            ' -3 marks an unsupported operation.
            _ReturnCode = -3
            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected
        Catch ex As System.Net.WebException
            'Exception fängt sämtliche HTTP-Fehler ab!
            _ReturnMsg = ex.Message

            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected

            'Konvertiere Exception in Fehlercode!
            Select Case ex.Status
                ' Each listed WebException status maps to its own negative code from -10 to -26.
                ' Success and any unlisted status leave ReturnCode as it was, and the check below
                ' then turns a leftover Accepted into -4.
                Case System.Net.WebExceptionStatus.CacheEntryNotFound
                    _ReturnCode = -10
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.ConnectFailure
                    _ReturnCode = -11
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.ConnectionClosed
                    _ReturnCode = -12
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.KeepAliveFailure
                    _ReturnCode = -13
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.MessageLengthLimitExceeded
                    _ReturnCode = -14
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.NameResolutionFailure
                    _ReturnCode = -15
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.Pending
                    _ReturnCode = -16
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.ProtocolError
                    Try
                        ' Takes the HTTP status code as ReturnCode. If Response is not an
                        ' HttpWebResponse, or is Nothing, the cast or the property access throws,
                        ' the empty catch swallows it, and ReturnCode keeps its earlier value.
                        Dim TempResponse As System.Net.HttpWebResponse = CType(ex.Response, System.Net.HttpWebResponse)
                        _ReturnCode = CInt(TempResponse.StatusCode)
                        _ReturnMsg += TempResponse.StatusDescription
                        TempResponse = Nothing
                    Catch ex2 As Exception
                    End Try
                Case System.Net.WebExceptionStatus.ProxyNameResolutionFailure
                    _ReturnCode = -17
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.ReceiveFailure
                    _ReturnCode = -18
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.RequestCanceled
                    _ReturnCode = -19
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.RequestProhibitedByCachePolicy
                    _ReturnCode = -20
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.RequestProhibitedByProxy
                    _ReturnCode = -21
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.SecureChannelFailure
                    _ReturnCode = -22
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.SendFailure
                    _ReturnCode = -23
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.Success
                Case System.Net.WebExceptionStatus.Timeout
                    _ReturnCode = -24
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.TrustFailure
                    _ReturnCode = -25
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.UnknownError
                    _ReturnCode = -26
                    _ReturnMsg = ex.Message
                Case Else

                    Exit Select
            End Select

            'Falls ein HTTP-Returncode festgestellt wurde, diesen dem Fehler vorziehen!
            If _ReturnCode = KsTcpReturnCodes.Accepted Then _ReturnCode = -4

            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
        Catch ex As InvalidOperationException
            ' -5 marks an invalid operation. For example, TcpClient.GetStream throws this
            ' exception when the client is not connected.
            _ReturnCode = -5
            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected

        Catch ex As Exception
            ' Catches everything else, including the ApplicationExceptions thrown above for a
            ' failed connect, a refused write to the receiver and the soft timeout. These all get
            ' -99.
            _Logger.AddEntryErr(ex, 0, MyMethodName, True)
            _ReturnCode = -99
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected
        End Try
        ' A clean end (stop requested) and a transfer error both close the connection here. Other
        ' exceptions close it only if they also set TransError.
        If _StopWork Or TransError Then
            Disconnect()
        End If
        ' This must stay the last statement. Stop, Dispose and IsWorking all treat _MyThread being
        ' Nothing as "worker finished".
        _MyThread = Nothing

    End Sub

    ''' <summary>
    ''' The SSL twin of DoWork, with the same stages, counters, exit rules and error mapping. It
    ''' adds a TLS handshake after connecting and sends every read, write and flush through
    ''' _SslStream instead of _NwStream.
    ''' </summary>
    Private Sub DoWorkSSL()
        Dim MyMethodName As String = "KsSvrTcpClient.DoWorkSSL." & _instanceID
        Dim ErrCounter As Integer = 0
        Dim TransError As Boolean
        Dim Buffer As Byte()
        Dim BytesToSend As Integer
        Dim MaxBuffer As Decimal
        Dim TempLastEP As String
        Dim LastReceiveTime As DateTime
        Dim LastReceiveTimeSpan As Integer
        Dim LastTransferRate As Decimal
        Dim LastReceiveFinished As Boolean = True
        Try
            TempLastEP = _Host & ":" & _Port.ToString
            If Not _TcpConn Is Nothing Then
                Disconnect()
            Else
                If _LastEndPoint <> TempLastEP Then
                    Disconnect()
                    _LastEndPoint = String.Empty
                End If
            End If
            ErrCounter = 1
            _TcpConn = Connect(_Host, _Port)
            ErrCounter = 2
            If _TcpConn Is Nothing Then
                _Logger.AddEntryConn("Connection not established!", MyMethodName)
                Throw New ApplicationException("Connection not established!")
            End If
            _LastEndPoint = TempLastEP

            ErrCounter = 3

            _NwStream = _TcpConn.GetStream

            ' With leaveInnerStreamOpen set to False, closing the SSL stream also closes the
            ' network stream under it. Server certificates are checked by ValidateSslServerCert.
            _SslStream = New System.Net.Security.SslStream(_NwStream, False, AddressOf ValidateSslServerCert, Nothing)
            ' The host name given to Start is the name the server certificate must match. A failed
            ' handshake, including one rejected by the validation callback, throws, and the
            ' general catch sets -99.
            _SslStream.AuthenticateAsClient(_Host)

            Buffer = New Byte(10239) {}
            LastReceiveTime = DateTime.UtcNow
            If _ActTransStart < DateTime.UtcNow And Not _DataReceiver Is Nothing Then
                _ActTransStart = DateTime.UtcNow
            End If
            Do

                ErrCounter = 4
                _TcpConn.ReceiveTimeout = _ReceiveTimeOut
                _TcpConn.SendTimeout = _SendTimeOut

                If Not _DataSender Is Nothing And Not _StopWork And Not TransError Then
                    '#Set ConnectionClosedFlag
                    _DataSender.ConnectionClosed = Me.ConnectionClosed

                    With _DataSender
                        Do While Not _StopWork And .HasData And Not TransError And Not Me.ConnectionClosed
                            ErrCounter = 5
                            If .GetNextData(Buffer, Buffer.Length, BytesToSend) Then
                                ErrCounter = 6
                                ' TotalBytesSent counts plaintext bytes handed to the SSL stream,
                                ' not the encrypted bytes on the wire.
                                _SslStream.Write(Buffer, 0, BytesToSend)
                                _TotalBytesSnd += BytesToSend
                            Else
                                _Logger.AddEntryConn("Can't read send-data from sender!", MyMethodName)
                            End If

                            If Not (.WaitForCompelte And Not .DataCompl) Then
                                Exit Do
                            End If
                            TransError = TransError Or .CloseConnection
                        Loop
                        If Not Me.ConnectionClosed Then _SslStream.Flush()
                        TransError = TransError Or .CloseConnection
                    End With

                End If

                If Not _DataReceiver Is Nothing And Not _StopWork And Not TransError Then
                    With _DataReceiver
                        '#Set ConnectionClosedFlag
                        _DataReceiver.ConnectionClosed = Me.ConnectionClosed
                        ErrCounter = 20
                        If Not .RecCompl = LastReceiveFinished Then
                            If Not .RecCompl Then
                                _ActTransStart = DateTime.UtcNow
                                LastReceiveTime = _ActTransStart
                                _TotalRequests += 1
                            End If
                            LastReceiveFinished = .RecCompl
                        End If

                        If .ReadyToRead Then
                            Dim ByteRec As Integer = 0
                            Dim NwBuffer As Byte() = New Byte(10239) {}
                            Do While Not _StopWork And Not TransError And Not .RecCompl And Not Me.ConnectionClosed
                                ErrCounter = 21
                                ' Returns decrypted bytes, or 0 when the peer has closed. Byte
                                ' counts and rates therefore refer to plaintext.
                                ByteRec = _SslStream.Read(NwBuffer, 0, NwBuffer.Length)
                                If ByteRec > 0 Then
                                    ErrCounter = 22
                                    LastReceiveTimeSpan = CInt(DateTime.UtcNow.Subtract(LastReceiveTime).TotalMilliseconds)
                                    LastReceiveTime = DateTime.UtcNow
                                    _TotalBytesRec += ByteRec

                                    '#update receiver-object
                                    .RecLastTimeUTC = LastReceiveTime
                                    .LastReceivingSpan = LastReceiveTimeSpan

                                    LastTransferRate = LastReceiveTimeSpan
                                    If LastTransferRate = 0 Then LastTransferRate = 0.001D

                                    .LastRecRate = (ByteRec * 1000) / LastTransferRate
                                    .LastRecBytes = ByteRec
                                    .TotalRecBytes += ByteRec

                                    LastTransferRate = CDec(DateTime.UtcNow.Subtract(_ActTransStart).TotalMilliseconds)
                                    If LastTransferRate = 0 Then LastTransferRate = 0.001D

                                    .TotalRecRate = (.TotalRecBytes * 1000) / LastTransferRate

                                    'Set BufferLevel

                                    MaxBuffer += NwBuffer.Length
                                    .RecBufferLevel = (.TotalRecBytes * 100) / MaxBuffer

                                    '#store received Bytes and exit on error
                                    If Not .SetNextData(NwBuffer, ByteRec) Then
                                        _Logger.AddEntryConn("Can't write data to receiver-object!", MyMethodName)
                                        Throw New ApplicationException("Can't write data to receiver-object!")
                                    End If

                                Else
                                    TransError = True
                                End If
                                If Not (.WaitForCompelte And Not .RecCompl) Then Exit Do

                                TransError = TransError Or .CloseConnection
                                If _ReceiveDataTimeOut > 0 And CInt(DateTime.UtcNow.Subtract(LastReceiveTime).TotalMilliseconds) > _ReceiveDataTimeOut Then
                                    Throw New ApplicationException("Soft datatimeout (receive)")
                                End If
                            Loop
                        End If
                        TransError = TransError Or .CloseConnection
                    End With
                End If

            Loop While Not _StopWork And Not TransError

        Catch ex As System.Net.Sockets.SocketException
            _ReturnCode = ex.ErrorCode
            If _ReturnCode = KsTcpReturnCodes.Accepted Then _ReturnCode = -1
            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected
        Catch ex As System.Net.ProtocolViolationException
            _ReturnCode = -2
            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected
        Catch ex As NotSupportedException
            _ReturnCode = -3
            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected
        Catch ex As System.Net.WebException
            'Exception fängt sämtliche HTTP-Fehler ab!
            _ReturnMsg = ex.Message

            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected

            'Konvertiere Exception in Fehlercode!
            Select Case ex.Status
                Case System.Net.WebExceptionStatus.CacheEntryNotFound
                    _ReturnCode = -10
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.ConnectFailure
                    _ReturnCode = -11
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.ConnectionClosed
                    _ReturnCode = -12
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.KeepAliveFailure
                    _ReturnCode = -13
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.MessageLengthLimitExceeded
                    _ReturnCode = -14
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.NameResolutionFailure
                    _ReturnCode = -15
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.Pending
                    _ReturnCode = -16
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.ProtocolError
                    Try
                        Dim TempResponse As System.Net.HttpWebResponse = CType(ex.Response, System.Net.HttpWebResponse)
                        _ReturnCode = CInt(TempResponse.StatusCode)
                        _ReturnMsg += TempResponse.StatusDescription
                        TempResponse = Nothing
                    Catch ex2 As Exception
                    End Try
                Case System.Net.WebExceptionStatus.ProxyNameResolutionFailure
                    _ReturnCode = -17
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.ReceiveFailure
                    _ReturnCode = -18
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.RequestCanceled
                    _ReturnCode = -19
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.RequestProhibitedByCachePolicy
                    _ReturnCode = -20
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.RequestProhibitedByProxy
                    _ReturnCode = -21
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.SecureChannelFailure
                    _ReturnCode = -22
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.SendFailure
                    _ReturnCode = -23
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.Success
                Case System.Net.WebExceptionStatus.Timeout
                    _ReturnCode = -24
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.TrustFailure
                    _ReturnCode = -25
                    _ReturnMsg = ex.Message
                Case System.Net.WebExceptionStatus.UnknownError
                    _ReturnCode = -26
                    _ReturnMsg = ex.Message
                Case Else

                    Exit Select
            End Select

            'Falls ein HTTP-Returncode festgestellt wurde, diesen dem Fehler vorziehen!
            If _ReturnCode = KsTcpReturnCodes.Accepted Then _ReturnCode = -4

            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
        Catch ex As InvalidOperationException
            _ReturnCode = -5
            _Logger.AddEntryErr(ex, _ReturnCode, MyMethodName & "." & ErrCounter.ToString & ")", True)
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected

        Catch ex As Exception
            _Logger.AddEntryErr(ex, 0, MyMethodName, True)
            _ReturnCode = -99
            _ReturnMsg = ex.Message
            'Bei den folgenden Fehlern anhalten!
            If Not _TcpConn Is Nothing Then TransError = Not _TcpConn.Connected
        End Try
        If _StopWork Or TransError Then
            Disconnect()
        End If
        _MyThread = Nothing

    End Sub

    ''' <summary>
    ''' Opens a new socket and returns it connected, or returns Nothing. On success it stamps the
    ''' session times and raises ConnectionChanged. On failure it resets the times, raises the event
    ''' with connected False, sets ReturnCode -99 and ReturnMessage, and tears the half-built socket
    ''' down. The Finally block sets the logger addresses and the return value for both paths.
    ''' </summary>
    Private Function Connect(ByVal HostName As String, ByVal Port As Integer) As System.Net.Sockets.TcpClient
        Dim MyMethodName As String = "KsSvrTcpClient.Connect" & _instanceID
        Dim NewConn As System.Net.Sockets.TcpClient = Nothing
        Try

            NewConn = New System.Net.Sockets.TcpClient
            With NewConn
                ' NoDelay turns off Nagle's algorithm, so small chunks from the sender go out at
                ' once instead of being held back to be combined.
                .NoDelay = True
                .ReceiveTimeout = _ReceiveTimeOut
                .SendTimeout = _SendTimeOut
            End With

            Dim ar As IAsyncResult = Nothing
            ar = NewConn.Client.BeginConnect(HostName, Port, Nothing, Nothing)
            'waithandle will be signaled when the call completes
            If Not ar.AsyncWaitHandle.WaitOne(_ConnTimeOut, False) Then
                Throw New ApplicationException("Can not connect in time!")
            End If
            ' Rethrows any error from the asynchronous connect, for example a refused connection,
            ' as a SocketException for the catch block below.
            NewConn.Client.EndConnect(ar)

            _ConnStartUTC = DateTime.UtcNow
            _ConnEndUTC = #1/1/2100#   'Default-time

            If _FireEvents Then
                ' Reports NewConn.Connected rather than True, so the event shows the socket's
                ' actual state.
                RaiseEvent ConnectionChanged(Me, New KsTcpConnectEventArgs(NewConn.Connected, _ConnStartUTC, _ConnEndUTC))
            End If

        Catch ex As Exception
            _ConnStartUTC = #1/1/1900#
            _ConnEndUTC = #1/1/2100# 'Default-time
            If _FireEvents Then
                RaiseEvent ConnectionChanged(Me, New KsTcpConnectEventArgs(False, _ConnStartUTC, _ConnEndUTC))
            End If

            _Logger.AddEntryErr(ex, 0, MyMethodName, True)
            _ReturnCode = -99
            _ReturnMsg = ex.Message

            ' Each teardown step has its own Try, because Shutdown and Disconnect usually throw on
            ' a socket that never connected. Those errors are logged with False as the fourth
            ' argument.
            Try
                If Not NewConn Is Nothing Then
                    Try
                        NewConn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
                    Catch ex2 As Exception
                        _Logger.AddEntryErr(ex2, 0, MyMethodName & ".TcpShutdown", False)
                    End Try
                    Try
                        NewConn.Client.Disconnect(False)
                    Catch ex2 As Exception
                        _Logger.AddEntryErr(ex2, 0, MyMethodName & ".TcpDisconnect", False)
                    End Try

                    Try
                        NewConn.Client.Close()
                    Catch ex2 As Exception
                        _Logger.AddEntryErr(ex2, 0, MyMethodName & ".TcpSocketClose", False)
                    End Try
                    Try
                        NewConn.Close()
                    Catch ex2 As Exception
                        _Logger.AddEntryErr(ex2, 0, MyMethodName & ".TcpClose", False)
                    End Try
                    ' Makes the Finally block return Nothing and write "Unknown" to both logger
                    ' address fields.
                    NewConn = Nothing
                End If

            Catch ex2 As Exception
                _Logger.AddEntryErr(ex2, 0, MyMethodName & ".ClearConn", False)
            End Try
        Finally
            ' Runs on both paths. A connected socket supplies its local and remote endpoints for
            ' the logger's address fields.
            If Not NewConn Is Nothing Then
                _Logger.AddrLoc = NewConn.Client.LocalEndPoint.ToString
                _Logger.AddrRem = NewConn.Client.RemoteEndPoint.ToString

            Else
                _Logger.AddrLoc = "Unknown"
                _Logger.AddrRem = "Unknown"
            End If
            Connect = NewConn
        End Try

    End Function

    ''' <summary>
    ''' Accepts the server certificate only when there are no policy errors. In every other case it
    ''' collects the error flags into a text, logs it and returns False, which makes
    ''' AuthenticateAsClient throw.
    ''' </summary>
    Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal Chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
        Dim MyMethodName As String = "KsSvrTcpClient.ValidateSslServerCert." & _instanceID
        Try
            If SslPolErr = System.Net.Security.SslPolicyErrors.None Then
                Return True
            End If
            Dim TempErrDescript As String = String.Empty

            ValidateSslServerCert = False


            ' Each flag is tested on its own, so several can be reported at once. For example,
            ' chain errors together with a name mismatch give "RemoteCertChainError |
            ' RemoteCertNameMismatch | " followed by a line break.
            If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) = System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then
                TempErrDescript += "RemoteCertChainError | "
            End If

            If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) = System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch Then
                TempErrDescript += "RemoteCertNameMismatch | " & vbCrLf
            End If

            If (SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) = System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable Then
                TempErrDescript += "RemoteCertNotAvailable | " & vbCrLf
                ValidateSslServerCert = False
            End If

            _Logger.AddEntryConn(TempErrDescript, MyMethodName)

        Catch ex As Exception
            _Logger.AddEntryErr(ex, 0, MyMethodName, True)
            ValidateSslServerCert = False
        End Try
    End Function

    ''' <summary>
    ''' Convenience overload that discards the native error code and the would-block result.
    ''' </summary>
    Private Function TcpIsConnected() As Boolean
        Return TcpIsConnected(0, Nothing)
    End Function
    ''' <summary>
    ''' Probes the socket with a zero-byte send. A send that succeeds, or one that fails only with
    ''' WouldBlock, counts as connected. Any other socket error counts as not connected and returns
    ''' the native error code in NatErrCode. The lock on _TcpConn serializes concurrent probes, and
    ''' the Finally block restores the socket's Blocking setting.
    ''' </summary>
    Private Function TcpIsConnected(ByRef NatErrCode As Integer, ByRef SendBlock As Boolean) As Boolean
        Dim MyMethodName As String = "TcpSvrClient.TcpIsConnected: "
        Try
            TcpIsConnected = False
            If _TcpConn Is Nothing Then
                TcpIsConnected = False
                Exit Function
            End If

            ' If TcpClient already reports the socket as not connected, the probe is skipped and
            ' no send is attempted.
            If Not _TcpConn.Connected Then
                TcpIsConnected = False
                Exit Function
            End If

            SyncLock _TcpConn
                Dim blockingState As Boolean = _TcpConn.Client.Blocking
                Dim tmp(0) As Byte
                SendBlock = False
                NatErrCode = 0

                Try
                    ' A zero-byte send carries no data, but it still reports errors pending on the
                    ' socket.
                    _TcpConn.Client.Send(tmp, 0, System.Net.Sockets.SocketFlags.None)
                    SendBlock = False
                    TcpIsConnected = True

                Catch ex As System.Net.Sockets.SocketException
                    ' 10035 == WSAEWOULDBLOCK
                    If ex.NativeErrorCode = System.Net.Sockets.SocketError.WouldBlock Then
                        ' WouldBlock means the socket is alive but cannot send right now, so it
                        ' counts as connected and SendBlock tells the caller the send buffer was
                        ' full.
                        TcpIsConnected = True
                        SendBlock = True
                    Else
                        ' Any other socket error leaves the result at False, which was set at the
                        ' start, and returns the error code.
                        NatErrCode = ex.NativeErrorCode
                    End If

                Catch ex As ObjectDisposedException
                    TcpIsConnected = False

                Catch ex As Exception
                    TcpIsConnected = False
                Finally
                    _TcpConn.Client.Blocking = blockingState
                End Try
            End SyncLock

        Catch ex As Exception
            _Logger.AddEntryErr(ex, 0, MyMethodName, True)
            TcpIsConnected = False
        End Try

    End Function
#End Region
#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe
    ''' <summary>
    ''' Set at the start of Dispose and never cleared. While it is True, Start refuses, IsConnected
    ''' returns False, Disconnect skips the linger wait and uses a plain Close, and Disconnect
    ''' raises no event.
    ''' </summary>
    Private _Disposing As Boolean = False

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Set before the disposedValue guard, so a running worker, which sees the flag through
        ' ConnectionClosed, stops at once even when Dispose is called a second time. The disposing
        ' argument is not looked at, so every call does the same work.
        _Disposing = True
        _FireEvents = False
        If Not Me.disposedValue Then
            Dim MyMethodName As String = "KsSvrTcpClient.Dispose" & _instanceID
            Dim TempLastTime As DateTime

            ' The same stop sequence as Stop: set the flag, poll for up to a second, abort, poll
            ' again. It does not clear _StopWork afterwards, so the instance cannot be started
            ' again.
            If Not _MyThread Is Nothing Then

                Try
                    _StopWork = True
                    TempLastTime = DateTime.UtcNow
                    Do
                        Threading.Thread.Sleep(10)
                        If _MyThread Is Nothing Or DateTime.UtcNow.Subtract(TempLastTime).TotalMilliseconds > 1000 Then
                            Exit Do
                        End If
                    Loop

                    If Not _MyThread Is Nothing Then
                        _Logger.AddEntryWarn("Can't stop thread after 1 second! Try to abort!", MyMethodName)
                        Try
                            _MyThread.Abort()
                            TempLastTime = DateTime.UtcNow
                            Do
                                Threading.Thread.Sleep(10)
                                If _MyThread Is Nothing Or DateTime.UtcNow.Subtract(TempLastTime).TotalMilliseconds > 1000 Then
                                    Exit Do
                                End If
                            Loop

                            If _MyThread Is Nothing Then
                                _Logger.AddEntryTrace("Listener stopped at second try!", MyMethodName)
                            Else
                                _Logger.AddEntryWarn("Not able to stop listener at second try (abort!)!", MyMethodName)

                            End If

                        Catch ex As Exception
                            _Logger.AddEntryErr(ex, MyMethodName & ".StopThread2")

                        End Try

                    Else
                        _Logger.AddEntryTrace("Listener stopped!", MyMethodName)

                    End If
                Catch ex As Exception
                    _Logger.AddEntryErr(ex, MyMethodName & ".StopThread")

                End Try
            End If

            '# Close Conn

            Disconnect()

        End If
        ' Set even when the worker could not be stopped, so IsDisposed reports True from here on.
        Me.disposedValue = True
    End Sub

    ''' <summary>
    ''' Public entry point for disposal. It runs the full shutdown and then tells the garbage
    ''' collector not to finalize this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Once True, Start refuses to run and ConnectionClosed reports closed.
    ''' </summary>
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return _Disposing
        End Get
    End Property

#End Region

End Class
