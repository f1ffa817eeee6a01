' Runs one outgoing TCP or TLS connection on a background thread and moves bytes between it and
' two plug-in objects: a sender that supplies outgoing chunks and a receiver that takes incoming
' ones. Start checks the host and port and starts DoWork or DoWorkSSL. The worker connects through
' Connect, then loops: it drains the sender into the stream, then reads the stream into the
' receiver, until a stop is requested or a disconnect is raised. Stop and Dispose set _StopWork
' and poll until the worker sets _MyThread to Nothing as its last step. Worker errors are not
' thrown to callers; they are stored in ReturnCode and ReturnMessage, while ConnectionChanged
' reports connects and disconnects when FireEvents is on.
#Region " Option + Import "
Option Explicit On
Option Strict On
Option Infer Off
Imports ObleZa.Common20
#End Region
Public Class KsTcpClient
  Implements IDisposable

#Region " Properties and Variables MyGroup "

  ''' <summary>
  ''' Default logger; the second constructor replaces it only when it is given a non-null logger.
  ''' </summary>
  Private _Logger As New Common20.Logging.KsStandardLogger
  ''' <summary>
  ''' Non-Nothing from Start until the worker's final line clears it; IsWorking, Stop and Dispose
  ''' all depend on that handshake.
  ''' </summary>
  Private _MyThread As Threading.Thread
  ''' <summary>
  ''' Cooperative stop flag that the worker loops test on every pass; it is set by Stop and Dispose.
  ''' </summary>
  Private _StopWork As Boolean = False
  Private _Protocol As String = String.Empty
  Private _TcpConn As System.Net.Sockets.TcpClient = Nothing
  Private _NwStream As System.Net.Sockets.NetworkStream = Nothing
  Private _SslStream As System.Net.Security.SslStream = Nothing
  Private _Host As String = String.Empty
  Private _Port As Integer = 0
  Private _UseSSL As Boolean = False
  ''' <summary>
  ''' A fresh GUID in brackets, appended to every log source name so that traces from several
  ''' instances can be told apart.
  ''' </summary>
  Private _instanceID As String = "[" & Guid.NewGuid.ToString & "]"
  ''' <summary>
  ''' Milliseconds that Disconnect sleeps before shutdown. Rounded up to whole seconds, it is also
  ''' the socket close timeout, e.g. 1000 gives 1 second and 1500 gives 2.
  ''' </summary>
  Private _LingerTime As Integer = 1000
  Private _ReceiveTimeOut As Integer = 3000
  ''' <summary>
  ''' Soft receive timeout in milliseconds, measured from the last successful read while waiting for
  ''' a transfer to complete; 0 turns the check off.
  ''' </summary>
  Private _ReceiveDataTimeOut As Integer = 120000
  Private _SendTimeOut As Integer = 3000
  Private _ConnTimeOut As Integer = 3000
  ''' <summary>
  ''' A start of 1900 means no connection was made, and an end of 2100 means the connection is still
  ''' open; both values travel in the ConnectionChanged arguments.
  ''' </summary>
  Private _ConnStartUTC As DateTime = #1/1/1900#
  Private _ConnEndUTC As DateTime = #1/1/2100#
  Private _FireEvents As Boolean = False
  ''' <summary>
  ''' Holds the host:port of the last successful connect; the worker compares it with the current
  ''' target before connecting.
  ''' </summary>
  Private _LastEndPoint As String = String.Empty
  Private _DataSender As IKsTcpTrnsmSender
  Private _DataReceiver As IKsTcpTrnsmReceiver
  ''' <summary>
  ''' 0 after a receiver is assigned. Otherwise it holds a socket error code, an HTTP status code or
  ''' one of the negative category codes set in the worker catch blocks and in Connect.
  ''' </summary>
  Private _ReturnCode As Integer
  Private _ReturnMsg As String = String.Empty
  ''' <summary>
  ''' True only while Disconnect runs, so that ConnectionClosed reports closed during teardown.
  ''' </summary>
  Private _ClosingConn As Boolean = False
  ''' <summary>
  ''' Start of the current receive transfer; TotalRecRate is computed from this time.
  ''' </summary>
  Private _ActTransStart As DateTime
  Private _TotalBytesSnd As Long
  Private _TotalBytesRec As Long
  ''' <summary>
  ''' Counts receive transfers, adding one each time the receiver's RecCompl turns False.
  ''' </summary>
  Private _TotalRequests As Long
#End Region

#Region " Properties and Variables Dispose "

  Private disposedValue As Boolean = False
  ''' <summary>
  ''' Set when Dispose begins and never cleared. It makes Start refuse, skips the linger wait and
  ''' suppresses the disconnect event.
  ''' </summary>
  Private _Disposing As Boolean = False

#End Region

#Region " Events "

  ''' <summary>
  ''' Raised from Connect and from Disconnect, on whichever thread runs them, often the worker
  ''' thread.
  ''' </summary>
  Public Event ConnectionChanged As KsTcpClientConnectEvent

#End Region

#Region " New MyGroup "

  Public Sub New()

  End Sub

  ''' <summary>
  ''' A Nothing logger leaves the default logger in place.
  ''' </summary>
  Public Sub New(LogEng As Common20.Logging.KsStandardLogger)
    If Not LogEng Is Nothing Then _Logger = LogEng
  End Sub

#End Region

#Region " Properties MyGroup "

  Public ReadOnly Property InstanceID As String
    Get
      Return _instanceID
    End Get
  End Property


  ''' <summary>
  ''' Values are clamped to 0..60000 ms; for example, -5 stores 0 and 90000 stores 60000.
  ''' </summary>
  Public Property LingerTime As Integer

    Get
      Return _LingerTime
    End Get

    Set(value As Integer)
      Select Case value
        Case Is < 0
          value = 0
        Case Is > 60000
          value = 60000
      End Select
      _LingerTime = value
    End Set

  End Property

  ''' <summary>
  ''' Clamped to 0..300000 ms. The worker reapplies it to the TcpClient at the start of each loop
  ''' pass, so a change takes effect on the next pass; TcpClient treats 0 as no timeout.
  ''' </summary>
  Public Property ReceiveTimeOut As Integer
    Get
      Return _ReceiveTimeOut
    End Get

    Set(value As Integer)
      Select Case value
        Case Is < 0
          value = 0
        Case Is > 300000
          value = 300000
      End Select
      _ReceiveTimeOut = value
    End Set
  End Property

  ''' <summary>
  ''' Clamped to 0..120000 ms; 0 disables the soft data timeout check in the worker.
  ''' </summary>
  Public Property ReceiveDataTimeOut As Integer
    Get
      Return _ReceiveDataTimeOut
    End Get

    Set(value As Integer)
      Select Case value
        Case Is < 0
          value = 0
        Case Is > 120000
          value = 120000
      End Select
      _ReceiveDataTimeOut = value
    End Set
  End Property

  ''' <summary>
  ''' Clamped to 0..300000 ms and reapplied to the TcpClient on each worker pass, like
  ''' ReceiveTimeOut.
  ''' </summary>
  Public Property SendTimeOut As Integer
    Get
      Return _SendTimeOut
    End Get

    Set(value As Integer)
      Select Case value
        Case Is < 0
          value = 0
        Case Is > 300000
          value = 300000
      End Select
      _SendTimeOut = value
    End Set
  End Property

  ''' <summary>
  ''' Clamped to 0..60000 ms and used as the wait limit in Connect; with 0, an attempt that has not
  ''' already finished fails at once.
  ''' </summary>
  Public Property ConnectingTimeOut As Integer
    Get
      Return _ConnTimeOut
    End Get

    Set(value As Integer)
      Select Case value
        Case Is < 0
          value = 0
        Case Is > 60000
          value = 60000
      End Select
      _ConnTimeOut = value
    End Set
  End Property

  ''' <summary>
  ''' Dispose forces this to False, so no events are raised during or after disposal.
  ''' </summary>
  Public Property FireEvents As Boolean
    Get
      Return _FireEvents
    End Get

    Set(value As Boolean)
      _FireEvents = value
    End Set
  End Property

  Public ReadOnly Property ReturnCode As Integer
    Get
      Return _ReturnCode
    End Get

  End Property

  Public ReadOnly Property ReturnMessage As String
    Get
      Return _ReturnMsg
    End Get

  End Property

  ''' <summary>
  ''' True from Start until the worker's last line; nothing joins the thread, so this is the only
  ''' sign that it has ended.
  ''' </summary>
  Public ReadOnly Property IsWorking() As Boolean
    Get
      Return Not _MyThread Is Nothing
    End Get
  End Property

  Public Property DataSender As IKsTcpTrnsmSender
    Get
      Return _DataSender
    End Get
    Set(value As IKsTcpTrnsmSender)
      _DataSender = value
    End Set
  End Property

  ''' <summary>
  ''' Assigning a non-null receiver clears ReturnCode and ReturnMessage and restarts the transfer
  ''' clock, so the results of an earlier transfer do not carry over.
  ''' </summary>
  Public Property DataReceiver As IKsTcpTrnsmReceiver
    Get
      Return _DataReceiver
    End Get

    Set(value As IKsTcpTrnsmReceiver)
      _DataReceiver = value
      If Not _DataReceiver Is Nothing Then
        _ActTransStart = Date.UtcNow
        _ReturnCode = 0
        _ReturnMsg = String.Empty
      End If
    End Set
  End Property

  ''' <summary>
  ''' Concatenating with an empty string turns Nothing into an empty string before the value is
  ''' trimmed.
  ''' </summary>
  Public WriteOnly Property Protocol As String
    Set(value As String)
      _Protocol = (String.Empty & value).Trim
    End Set
  End Property

  ''' <summary>
  ''' True if there is no TcpClient, or while disposed, disposing, stopping or disconnecting, or
  ''' when the zero-byte send probe fails. Every read of this property runs that probe, and the
  ''' worker loops read it on every iteration.
  ''' </summary>
  Public ReadOnly Property ConnectionClosed As Boolean
    Get
      If _TcpConn Is Nothing Then Return True
      Return (IsDisposed Or _StopWork Or _Disposing Or _ClosingConn Or Not TcpIsConnected())
    End Get
  End Property

  Public ReadOnly Property TotalBytesSent As Long
    Get
      Return _TotalBytesSnd
    End Get
  End Property

  Public ReadOnly Property TotalBytesReceived As Long
    Get
      Return _TotalBytesRec
    End Get
  End Property

  Public ReadOnly Property TotalRequests As Long
    Get
      Return _TotalRequests
    End Get
  End Property

#End Region

#Region " Start and Stop "

  ''' <summary>
  ''' Returns True only when a worker thread has been started; connecting happens later on that
  ''' thread, so success must be read from IsConnected, ReturnCode or ConnectionChanged. It returns
  ''' False, with a trace, when the instance is disposed, a stop is pending, a worker is already
  ''' running, the port is outside 1..65535 or the host is empty.
  ''' </summary>
  Public Function Start(Host As String, Port As Integer, UseSSL As Boolean) As Boolean
    Dim cProcName As String = "KsSvrTcpClient.Start" & _instanceID

    Try
      ' Start is the implicit VB return value: it is set to True first, and every rejection sets
      ' it to False before leaving.
      Start = True
      ' === Don't start if Dispose is inprogress or Listener stops =======================
      If IsDisposed Or _Disposing Then
        _Logger.AddTrace(cProcName, "Can't start client. Instance is disposed")
        Start = False
        Exit Function
      End If

      ' === Don't start if Stopping process is active ====================================
      If _StopWork Then
        _Logger.AddTrace(cProcName, "Can't start client. Stop is requested!")
        Start = False
        Exit Function
      End If
      ' === Don't start if procedure is active ===========================================
      If IsWorking Then
        _Logger.AddTrace(cProcName, "Can't start client. Instance is allready working!")
        Start = False
        Exit Function
      End If

      ' === Test if PortNbr is valid =====================================================
      If Port < 1 Or Port > 65535 Then
        _Logger.AddTrace(cProcName, "Can't start client! Portnbr. not valid (port: " & Port.ToString & ")")
        Start = False
        Exit Function
      End If
      ' The port is stored before the host is checked, so a call rejected for an empty host still
      ' leaves the new port in _Port.
      _Port = Port

      ' === Test if host is set ==========================================================
      Host = String.Empty & Host
      ' Only an empty string is rejected here; a host made of blanks passes and fails later when
      ' the worker tries to connect.
      If String.IsNullOrEmpty(Host) Then
        _Logger.AddTrace(cProcName, "Can't start client! No host given!")
        Start = False
        Exit Function
      End If
      _Host = Host

      ' The UseSSL argument only chooses the worker method; the _UseSSL field is not updated.
      If UseSSL Then
        _MyThread = New Threading.Thread(AddressOf DoWorkSSL)
      Else
        _MyThread = New Threading.Thread(AddressOf DoWork)
      End If
      ' A background thread does not keep the process alive on exit.
      _MyThread.IsBackground = True

      _MyThread.Start()
    Catch ex As Exception
      _Logger.AddException(cProcName, ex)
      Start = False
    End Try

  End Function

  ''' <summary>
  ''' Polls every 10 ms for up to 1 second for the worker to end, then aborts it and waits one more
  ''' second. A worker blocked in Read can take up to ReceiveTimeOut (3000 ms by default) to notice
  ''' the flag, so the abort path runs in that case. Returns False if the thread is still set after
  ''' that or if an exception occurs.
  ''' </summary>
  Public Function [Stop]() As Boolean
    Const cProcNameS As String = "KsSvrTcpClient.Stop"
    Dim cProcName As String = cProcNameS & _instanceID

    [Stop] = True

    If Not _MyThread Is Nothing Then
      Try
        ' _StopWork stays True until the worker has ended, then Stop clears it for the next Start.
        _StopWork = True
        Dim SW As DateTime = Date.UtcNow
        Do
          Threading.Thread.Sleep(10)
        Loop Until _MyThread Is Nothing Or Date.UtcNow.Subtract(SW).TotalMilliseconds > 1000

        If Not _MyThread Is Nothing Then
          _Logger.AddTrace(cProcName, "Can't stop thread after 1 second! Try to abort!")
          Try
            _MyThread.Abort()
            SW = Date.UtcNow
            Do
              Threading.Thread.Sleep(10)
            Loop Until _MyThread Is Nothing Or Date.UtcNow.Subtract(SW).TotalMilliseconds > 1000

            If _MyThread Is Nothing Then
              _Logger.AddTrace(cProcName, "Client stopped at second try!")
            Else
              _Logger.AddTrace(cProcName, "Not able to stop Client at second try (abort!)!")
              [Stop] = False
            End If

          Catch ex As Exception
            _Logger.AddException(cProcName & ".StopThread2", ex)
            [Stop] = False
          End Try

        Else
          _Logger.AddTrace(cProcName, "Client stopped!")
        End If

      Catch ex As Exception
        _Logger.AddException(cProcName & ".StopThread", ex)
        [Stop] = False
      End Try
    End If

    ' Runs even when no worker existed. With nothing open, it still stamps the end time and may
    ' raise the disconnect event.
    Disconnect()
    ' A stop that failed leaves _StopWork True, so Start keeps refusing until the worker ends.
    If _MyThread Is Nothing Then _StopWork = False

  End Function

#End Region

#Region "   Connect and disconnect   "

  ''' <summary>
  ''' Tears down in this order: flush the streams, linger, shut down, disconnect the socket, close
  ''' the socket and the TcpClient, then close the SSL stream and the network stream. Each step has
  ''' its own Try, so one failure does not skip the rest. The end time and the event are also
  ''' produced when nothing was open.
  ''' </summary>
  Public Sub Disconnect(Reuse As Boolean)
    Const cProcNameS As String = "KsSvrTcpClient.Disconnect"
    Dim cProcName As String = cProcNameS & _instanceID
    ' While this is True, ConnectionClosed is True, which ends the worker loops that test it.
    _ClosingConn = True

    ' === Make sure all data are sent =========================================================
    If Not _TcpConn Is Nothing Then
      If Not _SslStream Is Nothing Then
        Try
          _SslStream.Flush()
        Catch ex As Exception
          _Logger.AddException(cProcName & ".SSLflush", ex)
        End Try
      End If

      If Not _NwStream Is Nothing Then
        Try
          _NwStream.Flush()
        Catch ex As Exception
          _Logger.AddException(cProcName & ".NWSflush", ex)
        End Try
      End If

      ' === Shutdown and disconnect ==========================================================
      Try
        ' Sleeps in 10 ms steps until more than LingerTime has passed, which gives at least one
        ' sleep even when LingerTime is 0; the wait is skipped during Dispose. It measures local
        ' time rather than UTC.
        If Not _Disposing Then
          Const cWaitTime As Integer = 10
          Dim SW As DateTime = Now
          Do
            Threading.Thread.Sleep(cWaitTime)
          Loop Until Now.Subtract(SW).TotalMilliseconds > _LingerTime
        End If
        _TcpConn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
      Catch ex As Exception
        _Logger.AddException(cProcName & ".TcpShutdown", ex)
      End Try

      Try
        ' Reuse is passed to Socket.Disconnect to say whether the socket may be reused afterwards.
        _TcpConn.Client.Disconnect(Reuse)
      Catch ex As Exception
        _Logger.AddException(cProcName & ".TcpDisconnect", ex)
      End Try

      ' === Close connection socket ======================
      Try
        ' During Dispose the socket closes at once. Otherwise the close timeout is the linger time
        ' rounded up to seconds: 1 ms gives 1 s, and 0 ms gives 0 s.
        If _Disposing Then
          _TcpConn.Client.Close()
        Else
          _TcpConn.Client.Close(CInt(System.Math.Ceiling(_LingerTime / 1000.0)))
        End If
      Catch ex As Exception
        _Logger.AddException(cProcName & ".TcpSocketClose", ex)
      End Try
      Try
        _TcpConn.Close()
      Catch ex As Exception
        _Logger.AddException(cProcName & ".TcpClose", ex)
      End Try
      ' Clearing the field makes ConnectionClosed and IsConnected report no connection from here
      ' on.
      _TcpConn = Nothing

      _Logger.AddTrace("TcpConn closed!")
    End If

    ' === Close SSLstream ========================================================
    If Not _SslStream Is Nothing Then
      Try
        _SslStream.Close()
      Catch ex As Exception
        _Logger.AddException(cProcName & ".SSLclose", ex)
      End Try

      Try
        _SslStream.Dispose()
      Catch ex As Exception
        _Logger.AddException(cProcName & ".SSLdispose", ex)
      End Try
      _SslStream = Nothing

      _Logger.AddTrace("SSL-Networkstream closed!")
    End If

    ' === Close Networkstream ===================================================
    If Not _NwStream Is Nothing Then
      Try
        _NwStream.Close()
      Catch ex As Exception
        _Logger.AddException(cProcName & ".NWSclose", ex)
      End Try

      Try
        _NwStream.Dispose()
      Catch ex As Exception
        _Logger.AddException(cProcName & ".NWSdispose", ex)
      End Try
      _NwStream = Nothing

      _Logger.AddTrace("Networkstream closed!")
    End If

    ' The end stamp replaces the 2100 "still open" marker that Connect set.
    _ConnEndUTC = Date.UtcNow
    _ClosingConn = False

    ' No event is raised while disposing, even though Dispose calls this method.
    If _FireEvents And Not _Disposing Then
      RaiseEvent ConnectionChanged(Me, New KsTcpConnectEventArgs(False, _ConnStartUTC, _ConnEndUTC))
    End If

    _Logger.AddTrace(cProcName, "TCP-Disconnect finished")

  End Sub

  ''' <summary>
  ''' Disconnects without marking the socket as reusable.
  ''' </summary>
  Public Sub Disconnect()
    Disconnect(False)
  End Sub

  ''' <summary>
  ''' Returns False when disposed, disposing, stopping or without a TcpClient; otherwise it uses the
  ''' probe send. Unlike ConnectionClosed, it ignores _ClosingConn.
  ''' </summary>
  Public Function IsConnected() As Boolean
    Const cProcNameS As String = "KsTcpClient.IsConnected"
    Dim cProcName As String = cProcNameS & _instanceID

    Try
      If IsDisposed Or IsDisposing Or _StopWork Then
        Return False
      End If

      If _TcpConn Is Nothing Then
        Return False
      End If

      Return TcpIsConnected()

    Catch ex As Exception
      _Logger.AddException(cProcName, ex)
      Return False
    End Try

  End Function

#End Region

#Region " DoWork "

  ''' <summary>
  ''' The worker body for plain TCP. It reconnects, then alternates a send phase and a receive phase
  ''' until a stop or a disconnect. All failures are caught and turned into ReturnCode and
  ''' ReturnMessage, and _MyThread is always cleared at the end.
  ''' </summary>
  Private Sub DoWork()
    Const cProcNameS As String = "KsSvrTcpClient.DoWork."
    Dim cProcName As String = cProcNameS & _instanceID
    Dim StepCnt As Integer = 0
    Dim DiscRaised As Boolean = False

    Try
      Dim HostEndPoint As String = _Host & ":" & _Port.ToString

      ' An existing TcpClient is closed first. Otherwise a changed endpoint only clears
      ' _LastEndPoint; the Disconnect call there stamps the end time and may raise an event.
      ' Either way a new connection is always made below.
      If Not _TcpConn Is Nothing Then
        Me.Disconnect()
      Else
        If _LastEndPoint <> HostEndPoint Then
          Me.Disconnect()
          _LastEndPoint = String.Empty
        End If
      End If

      ' === Connect to host =======================================================================
      StepCnt = 1
      ' StepCnt marks progress and appears in exception log names: 1 connect, 2-3 stream setup, 4
      ' loop start, 5-6 send, 20-22 receive.
      _TcpConn = Connect(_Host, _Port)

      StepCnt = 2
      ' Connect returns Nothing on failure. The exception thrown here reaches the final catch,
      ' which overwrites ReturnCode with -99 and ReturnMsg with this text.
      If _TcpConn Is Nothing Then
        _Logger.AddTrace(cProcName, "Connection not established!")
        Throw New ApplicationException("Connection not established!")
      Else
        _LastEndPoint = HostEndPoint
      End If
      StepCnt = 3
      _NwStream = _TcpConn.GetStream

      ' === Prepare ==============================================================================
      Dim TrnsmDatas As Byte() = New Byte(10239) {}
      Dim NewDatas As String = String.Empty
      Dim SendSize As Integer = 0
      Dim RcVRate As Integer = 0
      ' Running total of read-buffer capacity over all reads in this worker run, 10240 bytes per
      ' read; it is the divisor for RecBufferLevel.
      Dim RecBuffLevel As Decimal = 0D
      ' Starts as True, so a receiver whose RecCompl is already False on the first pass is counted
      ' as a new transfer.
      Dim LastRecCompl As Boolean = True
      Dim SwRecAct As Decimal = 0D
      Dim SwRecW As Date = Date.UtcNow

      ' Once the clock has been set in the past, this resets it to now whenever a receiver is
      ' present at worker start.
      If Date.Compare(_ActTransStart, Date.UtcNow) < 0 And Not _DataReceiver Is Nothing Then
        _ActTransStart = Date.UtcNow
      End If

      ' === Start Stream work loop ================================================================
      Do

        ' === Nextstep  ===========================================================================
        StepCnt = 4

        ' Timeouts are reapplied on each pass, so property changes reach an active connection.
        _TcpConn.ReceiveTimeout = _ReceiveTimeOut
        _TcpConn.SendTimeout = _SendTimeOut

        ' The send phase runs only with a sender, no pending stop and no disconnect raised in an
        ' earlier pass.
        If Not _DataSender Is Nothing And _StopWork = False And Not DiscRaised Then

          ' === Send data to host =================================================================
          _DataSender.ConnectionClosed = Me.ConnectionClosed

          With _DataSender
            ' Each check of ConnectionClosed in this condition runs the zero-byte probe send.
            Do While _StopWork = False And .HasData And DiscRaised = False And ConnectionClosed = False
              StepCnt = 5
              ' Up to the buffer length (10240 bytes) is requested. If the sender reports failure,
              ' nothing is written, and the loop still applies the exit and close rules below.
              If .GetNextData(TrnsmDatas, TrnsmDatas.Length, SendSize) Then
                StepCnt = 6
                _NwStream.Write(TrnsmDatas, 0, SendSize)
                _TotalBytesSnd += SendSize
              Else
                _Logger.AddTrace(cProcName, "Can't read send-data from sender!")
              End If

              ' === Exit if waiting for completion is not requested =============================
              If (Not (.WaitForCompelte And Not .DataCompl)) Then Exit Do
              ' A close request from the sender raises a disconnect, which ends the outer loop and
              ' leads to Disconnect at the end.
              DiscRaised = DiscRaised Or .CloseConnection
            Loop

            ' The flush is skipped once the connection is closed, so it cannot fail on a dead
            ' stream.
            If Not ConnectionClosed Then
              _NwStream.Flush()
            End If
            DiscRaised = DiscRaised Or .CloseConnection
          End With

        End If

        ' === Get data from host =================================================================
        If Not _DataReceiver Is Nothing And _StopWork = False And Not DiscRaised Then

          _DataReceiver.ConnectionClosed = Me.ConnectionClosed

          ' === Get data from host ================================================================
          With _DataReceiver

            StepCnt = 20

            ' LastRecCompl holds RecCompl from the previous pass, so this fires once when RecCompl
            ' turns False. That pass restarts the transfer clock and the soft-timeout watch and
            ' counts one more request.
            If .RecCompl <> LastRecCompl Then
              If Not .RecCompl Then
                ' === Resett Receive start ===================================================
                _ActTransStart = Date.UtcNow
                SwRecW = _ActTransStart
                _TotalRequests += 1
              End If
            End If
            LastRecCompl = .RecCompl

            ' If the receiver is not ready, this pass reads nothing; the outer loop has no delay,
            ' so it repeats at once.
            If .ReadyToRead Then
              Dim RecVal As Integer = 0
              ' A new 10240-byte buffer is used for each receive phase.
              Dim DataBuffer(10239) As Byte
              Do While _StopWork = False And DiscRaised = False And .RecCompl = False And ConnectionClosed = False
                StepCnt = 21
                ' A read that exceeds ReceiveTimeout throws, and the worker ends through the catch
                ' blocks below. A return of 0 means the peer closed the connection, which ends
                ' the loops.
                RecVal = _NwStream.Read(DataBuffer, 0, DataBuffer.Length)
                If RecVal > 0 Then

                  ' === Increase current amount of received bytes =========================
                  StepCnt = 22
                  ' Milliseconds since the last successful read, or since the transfer start for
                  ' the first read.
                  RcVRate = CInt(Date.UtcNow.Subtract(SwRecW).TotalMilliseconds)
                  ' === Set watch and get last time ========================================
                  SwRecW = Date.UtcNow
                  _TotalBytesRec += RecVal

                  .RecLastTimeUTC = SwRecW
                  .LastReceivingSpan = RcVRate

                  ' === Calculate last receiving rate ======================================
                  SwRecAct = CDec(RcVRate)
                  ' Guards against division by zero. For example, 2048 bytes after 16 ms gives
                  ' 2048*1000/16 = 128000 bytes/s, while 2048 bytes after 0 ms is divided by 0.001
                  ' instead.
                  If SwRecAct = 0D Then SwRecAct = 0.001D
                  ' RecVal is at most 10240, so RecVal*1000 stays within Integer range.
                  .LastRecRate = CDec(RecVal * 1000) / SwRecAct
                  .LastRecBytes = RecVal
                  ' === Calculate current average  ==========================================
                  .TotalRecBytes += RecVal
                  ' The average covers the whole transfer: 50000 total bytes over 2000 ms since
                  ' _ActTransStart gives 25000 bytes/s.
                  SwRecAct = CDec(Date.UtcNow.Subtract(_ActTransStart).TotalMilliseconds)
                  If SwRecAct = 0D Then SwRecAct = 0.001D
                  .TotalRecRate = CDec(.TotalRecBytes * 1000) / SwRecAct

                  ' === Calulate receive buffer level ======================================
                  RecBuffLevel += DataBuffer.Length
                  .RecBufferLevel = CDec(.TotalRecBytes * 100) / RecBuffLevel

                  ' === Write data to receive area =========================================
                  If Not .SetNextData(DataBuffer, RecVal) Then
                    _Logger.AddTrace(cProcName, "Can't write data to receiver-object!")
                    Throw New ApplicationException("Can't write data to receiver-object!")
                  End If
                Else
                  ' A read of 0 bytes means the peer has closed, so a disconnect is raised.
                  DiscRaised = True
                End If

                ' === Exit if waiting for completion is not requested =====================
                If (Not (.WaitForCompelte And Not .RecCompl)) Then Exit Do
                DiscRaised = DiscRaised Or .CloseConnection

                ' === Check for Datatimeout ===============================================
                If _ReceiveDataTimeOut > 0 And CInt(Date.UtcNow.Subtract(SwRecW).TotalMilliseconds) > _ReceiveDataTimeOut Then
                  Throw New ApplicationException("Soft datatimeout (receive)")
                End If

              Loop
            End If

            ' A close request from the receiver ends the outer loop even if no read took place.
            DiscRaised = DiscRaised Or .CloseConnection

          End With

        End If

        ' === Exit if procedure or connection abort ===============================================
      Loop While _StopWork = False And DiscRaised = False

    Catch ex As System.Net.Sockets.SocketException
      ' The socket error code is kept as ReturnCode, and 0 becomes -1 so that a failure never
      ' looks like success. NetworkStream reports socket failures inside Read and Write as
      ' IOException, so those reach the final catch instead.
      _ReturnCode = ex.ErrorCode
      If _ReturnCode = 0 Then
        _ReturnCode = -1
      End If

      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)
      _ReturnMsg = ex.Message


      If Not _TcpConn Is Nothing Then
        ' Disconnect runs at the end only if the socket no longer reports connected; otherwise the
        ' connection is kept.
        DiscRaised = Not _TcpConn.Connected
      End If

    Catch ex As System.Net.ProtocolViolationException
      ' Protocol violations are reported as -2.
      _ReturnCode = -2
      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)
      _ReturnMsg = ex.Message

      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If

    Catch ex As NotSupportedException
      ' NotSupportedException is reported as -3.
      _ReturnCode = -3
      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)
      _ReturnMsg = ex.Message

      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If

    Catch ex As System.Net.WebException
      ' Each listed status maps to a fixed code from -10 to -26. ProtocolError instead takes the
      ' HTTP status code and appends its description. Success and unlisted statuses keep the
      ' previous code, and a code that is still 0 becomes -4.
      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If
      _ReturnMsg = ex.Message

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
          ' A response that is missing or not HTTP makes this block fail quietly, so the previous
          ' code is kept.
          Try
            Dim HTTPex As System.Net.HttpWebResponse = DirectCast(ex.Response, System.Net.HttpWebResponse)
            _ReturnCode = CInt(HTTPex.StatusCode)
            _ReturnMsg += HTTPex.StatusDescription
            HTTPex = Nothing
          Catch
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
      End Select

      If _ReturnCode = 0 Then
        _ReturnCode = -4
      End If
      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)

    Catch ex As InvalidOperationException
      ' InvalidOperationException is reported as -5, after checking whether the socket is still
      ' connected.
      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If
      _ReturnCode = -5
      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)
      _ReturnMsg = ex.Message

    Catch ex As Exception
      ' Every other exception, including the ApplicationExceptions thrown in this method, ends up
      ' here as -99.
      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If
      _Logger.AddException(cProcName, ex)
      _ReturnCode = -99
      _ReturnMsg = ex.Message
    End Try

    ' Without a stop or a raised disconnect, _TcpConn stays open after the worker ends, and the
    ' next worker run closes it before reconnecting.
    If _StopWork Or DiscRaised Then
      Disconnect()
    End If
    ' This must be the last step: Stop, Dispose and IsWorking all wait for this field to become
    ' Nothing.
    _MyThread = Nothing
  End Sub

  ''' <summary>
  ''' The same loop as DoWork, but all reads and writes go through an SslStream that authenticates
  ''' the server first. Before each phase it also updates ConnectionClosed on both the sender and
  ''' the receiver, and it maps errors to the same return codes.
  ''' </summary>
  Private Sub DoWorkSSL()
    Const cProcNameS As String = "KsSvrTcpClient.DoWorkSSL."
    Dim cProcName As String = cProcNameS & _instanceID
    Dim StepCnt As Integer = 0
    Dim DiscRaised As Boolean = False

    Try
      Dim HostEndPoint As String = _Host & ":" & _Port.ToString

      If Not _TcpConn Is Nothing Then
        Me.Disconnect()
      Else
        If _LastEndPoint <> HostEndPoint Then
          Me.Disconnect()
          _LastEndPoint = String.Empty
        End If
      End If

      ' === Connect to host =======================================================================
      StepCnt = 1
      _TcpConn = Connect(_Host, _Port)

      ' === Initiate SSl stream ==================================================================
      StepCnt = 2
      If _TcpConn Is Nothing Then
        _Logger.AddTrace(cProcName, "Connection not established!")
        Throw New ApplicationException("Connection not established!")
      Else
        _LastEndPoint = HostEndPoint
      End If
      StepCnt = 3
      _NwStream = _TcpConn.GetStream

      ' With leaveInnerStreamOpen set to False, closing the SslStream also closes the network
      ' stream. Server certificates are checked by ValidateSslServerCert.
      _SslStream = New System.Net.Security.SslStream(_NwStream, False, _
          New System.Net.Security.RemoteCertificateValidationCallback( _
          AddressOf ValidateSslServerCert), Nothing)
      ' The host name is the target name that the server certificate must match. A rejected
      ' certificate or failed handshake throws into the final catch with -99.
      _SslStream.AuthenticateAsClient(_Host)

      ' === Prepare ==============================================================================
      Dim TrnsmDatas As Byte() = New Byte(10239) {}
      Dim NewDatas As String = String.Empty
      Dim SendSize As Integer = 0
      Dim RcVRate As Integer = 0
      Dim RecBuffLevel As Decimal = 0D
      Dim LastRecCompl As Boolean = True
      Dim SwRecAct As Decimal = 0D
      Dim SwRecW As Date = Date.UtcNow

      If Date.Compare(_ActTransStart, Date.UtcNow) < 0 And Not _DataReceiver Is Nothing Then
        _ActTransStart = Date.UtcNow
      End If

      ' === Start Stream work loop ================================================================
      Do

        ' === Nextstep  ===========================================================================
        StepCnt = 4

        ' Reapplied each pass so that property changes reach the connection; SslStream reads and
        ' writes use the same socket limits.
        _TcpConn.ReceiveTimeout = _ReceiveTimeOut
        _TcpConn.SendTimeout = _SendTimeOut

        ' Both plug-ins are updated here, and each update runs the probe send.
        If Not _DataReceiver Is Nothing Then _DataReceiver.ConnectionClosed = Me.ConnectionClosed
        If Not _DataSender Is Nothing Then _DataSender.ConnectionClosed = Me.ConnectionClosed

        If Not _DataSender Is Nothing And _StopWork = False And Not DiscRaised Then

          ' === Send data to host =================================================================
          With _DataSender
            ' Each check of ConnectionClosed in this condition runs a probe send, as in DoWork.
            Do While _StopWork = False And .HasData And DiscRaised = False And ConnectionClosed = False
              StepCnt = 5
              If .GetNextData(TrnsmDatas, TrnsmDatas.Length, SendSize) Then
                StepCnt = 6
                ' Data is encrypted by the SslStream, so TotalBytesSent counts plain bytes, not
                ' bytes on the wire.
                _SslStream.Write(TrnsmDatas, 0, SendSize)
                _TotalBytesSnd += SendSize
              Else
                _Logger.AddTrace(cProcName, "Can't read send-data from sender!")
              End If

              ' === Exit if waiting for completion is not requested =============================
              If (Not (.WaitForCompelte And Not .DataCompl)) Then Exit Do
              DiscRaised = DiscRaised Or .CloseConnection
            Loop

            If Not ConnectionClosed Then
              ' Flushes the SslStream only while the connection is still open.
              _SslStream.Flush()
            End If
            DiscRaised = DiscRaised Or .CloseConnection
          End With

        End If

        ' === Get data from host =================================================================
        If Not _DataReceiver Is Nothing Then _DataReceiver.ConnectionClosed = Me.ConnectionClosed
        If Not _DataSender Is Nothing Then _DataSender.ConnectionClosed = Me.ConnectionClosed

        ' Same gating as the receive phase in DoWork.
        If Not _DataReceiver Is Nothing And _StopWork = False And Not DiscRaised Then

          ' === Get data from host ================================================================
          With _DataReceiver

            StepCnt = 20

            ' Fires once when RecCompl turns False, restarting the transfer clock and the
            ' soft-timeout watch and counting a request.
            If .RecCompl <> LastRecCompl Then
              If Not .RecCompl Then
                ' === Resett Receive start ===================================================
                _ActTransStart = Date.UtcNow
                SwRecW = _ActTransStart
                _TotalRequests += 1
              End If
            End If
            LastRecCompl = .RecCompl

            If .ReadyToRead Then
              Dim RecVal As Integer = 0
              Dim DataBuffer(10239) As Byte
              ' The same loop conditions as in DoWork; each ConnectionClosed check runs a probe.
              Do While _StopWork = False And DiscRaised = False And .RecCompl = False And ConnectionClosed = False
                StepCnt = 21
                ' Returns decrypted bytes, and 0 once the peer has closed the stream.
                RecVal = _SslStream.Read(DataBuffer, 0, DataBuffer.Length)
                If RecVal > 0 Then

                  ' === Increase current amount of received bytes =========================
                  StepCnt = 22
                  RcVRate = CInt(Date.UtcNow.Subtract(SwRecW).TotalMilliseconds)
                  ' === Set watch and get last time ========================================
                  SwRecW = Date.UtcNow
                  _TotalBytesRec += RecVal

                  .RecLastTimeUTC = SwRecW
                  .LastReceivingSpan = RcVRate

                  ' === Calculate last receiving rate ======================================
                  SwRecAct = CDec(RcVRate)
                  If SwRecAct = 0D Then SwRecAct = 0.001D
                  ' Same rate calculation as in DoWork, with the same 0.001 ms guard against
                  ' division by zero.
                  .LastRecRate = CDec(RecVal * 1000) / SwRecAct
                  .LastRecBytes = RecVal
                  ' === Calculate current average  ==========================================
                  .TotalRecBytes += RecVal
                  SwRecAct = CDec(Date.UtcNow.Subtract(_ActTransStart).TotalMilliseconds)
                  If SwRecAct = 0D Then SwRecAct = 0.001D
                  .TotalRecRate = CDec(.TotalRecBytes * 1000) / SwRecAct

                  ' === Calulate receive buffer level ======================================
                  RecBuffLevel += DataBuffer.Length
                  ' Same buffer-level percentage as in DoWork, based on decrypted byte counts.
                  .RecBufferLevel = CDec(.TotalRecBytes * 100) / RecBuffLevel

                  ' === Write data to receive area =========================================
                  If Not .SetNextData(DataBuffer, RecVal) Then
                    _Logger.AddTrace(cProcName, "Can't write data to receiver-object!")
                    Throw New ApplicationException("Can't write data to receiver-object!")
                  End If
                Else
                  DiscRaised = True
                End If

                ' === Exit if waiting for completion is not requested =====================
                If (Not (.WaitForCompelte And Not .RecCompl)) Then Exit Do
                DiscRaised = DiscRaised Or .CloseConnection

                ' === Check for Datatimeout ===============================================
                If _ReceiveDataTimeOut > 0 And CInt(Date.UtcNow.Subtract(SwRecW).TotalMilliseconds) > _ReceiveDataTimeOut Then
                  Throw New ApplicationException("Soft datatimeout (receive)")
                End If

              Loop
            End If

            DiscRaised = DiscRaised Or .CloseConnection

          End With

        End If

        ' === Exit if procedure or connection abort ===============================================
      Loop While _StopWork = False And DiscRaised = False

    Catch ex As System.Net.Sockets.SocketException
      ' The same error mapping as in DoWork; a socket error code of 0 becomes -1.
      _ReturnCode = ex.ErrorCode
      If _ReturnCode = 0 Then
        _ReturnCode = -1
      End If

      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)
      _ReturnMsg = ex.Message


      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If

    Catch ex As System.Net.ProtocolViolationException
      _ReturnCode = -2
      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)
      _ReturnMsg = ex.Message

      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If

    Catch ex As NotSupportedException
      _ReturnCode = -3
      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)
      _ReturnMsg = ex.Message

      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If

    Catch ex As System.Net.WebException
      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If
      _ReturnMsg = ex.Message

      ' The same status-to-code table as in DoWork; unlisted statuses keep the prior code, and 0
      ' becomes -4 below.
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
            Dim HTTPex As System.Net.HttpWebResponse = DirectCast(ex.Response, System.Net.HttpWebResponse)
            _ReturnCode = CInt(HTTPex.StatusCode)
            _ReturnMsg += HTTPex.StatusDescription
            HTTPex = Nothing
          Catch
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
      End Select

      If _ReturnCode = 0 Then
        _ReturnCode = -4
      End If
      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)

    Catch ex As InvalidOperationException
      ' In this method -5 is set before the connected check; the result is the same as in DoWork.
      _ReturnCode = -5
      _Logger.AddException(cProcName & "." & StepCnt.ToString & ")", ex)
      _ReturnMsg = ex.Message

      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If

    Catch ex As Exception
      _Logger.AddException(cProcName, ex)
      _ReturnCode = -99
      _ReturnMsg = ex.Message

      If Not _TcpConn Is Nothing Then
        DiscRaised = Not _TcpConn.Connected
      End If

    End Try

    ' As in DoWork, the connection is kept unless a stop or a disconnect was raised.
    If _StopWork Or DiscRaised Then
      Disconnect()
    End If
    ' The final handshake that Stop and Dispose wait for.
    _MyThread = Nothing
  End Sub

#End Region

#Region " Connect "

  ''' <summary>
  ''' Builds a new TcpClient and starts an asynchronous connect that resolves the host name. It
  ''' waits up to ConnectingTimeOut ms (3000 by default) for the attempt to finish. On a timeout or
  ''' any exception, the client is torn down, ReturnCode becomes -99 and Nothing is returned; the
  ''' Finally block supplies the return value on both paths.
  ''' </summary>
  Private Function Connect(HostName As String, Port As Integer) As System.Net.Sockets.TcpClient
    Const cProcNameS As String = "KsSvrTcpClient.Connect"
    Dim cProcName As String = cProcNameS & _instanceID
    Dim RetConn As System.Net.Sockets.TcpClient = Nothing

    Try
      ' === Connect to server =======================================================================
      Try
        RetConn = New System.Net.Sockets.TcpClient
        With RetConn
          ' Disabling Nagle's algorithm sends small writes at once instead of collecting them.
          .NoDelay = True
          .ReceiveTimeout = _ReceiveTimeOut
          .SendTimeout = _SendTimeOut

          Dim IASync As IAsyncResult = Nothing

          IASync = RetConn.Client.BeginConnect(HostName, Port, Nothing, Nothing)
          ' Waits for the attempt to finish, not for it to succeed; the event below reports
          ' RetConn.Connected as it stands at that moment.
          Dim wait As Boolean = IASync.AsyncWaitHandle.WaitOne(_ConnTimeOut, False)

          If wait = False Then
            Throw New ApplicationException("Can not connect in time!")
          End If

          ' === Set start and end time for connection =============================================
          _ConnStartUTC = Date.UtcNow
          ' Resets the end time to the 2100 "still open" marker for the new connection.
          _ConnEndUTC = #1/1/2100#

          ' === Fire conntect event ====================================================================
          If _FireEvents Then
            RaiseEvent ConnectionChanged(Me, New KsTcpConnectEventArgs(RetConn.Connected, _ConnStartUTC, _ConnEndUTC))
          End If
        End With

      Catch ex As Exception
        ' The failure path: start and end are reset to 1900 and 2100, an optional event reports
        ' not connected, and each teardown step is tried on its own.
        _Logger.AddException(cProcName, ex)
        _ReturnCode = -99
        _ReturnMsg = ex.Message

        ' === Set start and end time for connection =============================================
        _ConnStartUTC = #1/1/1900#
        _ConnEndUTC = #1/1/2100#

        If _FireEvents Then
          RaiseEvent ConnectionChanged(Me, New KsTcpConnectEventArgs(False, _ConnStartUTC, _ConnEndUTC))
        End If

        Try
          If Not RetConn Is Nothing Then
            Try
              RetConn.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
            Catch exShutdown As Exception
              _Logger.AddException(cProcName & ".TcpShutdown", exShutdown)
            End Try

            Try
              RetConn.Client.Disconnect(False)
            Catch exDisconnect As Exception
              _Logger.AddException(cProcName & ".TcpDisconnect", exDisconnect)
            End Try

            Try
              RetConn.Client.Close()
            Catch exSocketClose As Exception
              _Logger.AddException(cProcName & ".TcpSocketClose", exSocketClose)
            End Try

            Try
              RetConn.Close()
            Catch exClose As Exception
              _Logger.AddException(cProcName & ".TcpClose", exClose)
            End Try

            RetConn = Nothing
          End If
        Catch exClear As Exception
          _Logger.AddException(cProcName & ".ClearConn", exClear)
        End Try
      End Try

    Finally
      Connect = RetConn
    End Try

  End Function

  ''' <summary>
  ''' Accepts the server certificate only when there are no policy errors. Otherwise it traces which
  ''' error flags are set and returns False, which makes AuthenticateAsClient fail; for a name
  ''' mismatch alone, the trace reads "RemoteCertNameMismatch | ".
  ''' </summary>
  Private Function ValidateSslServerCert(Sender As Object, _
        Cert As System.Security.Cryptography.X509Certificates.X509Certificate, _
        Chain As System.Security.Cryptography.X509Certificates.X509Chain, _
        SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
    Const cProcNameS As String = "KsSvrTcpClient.ValidateSslServerCert."
    Dim cProcName As String = cProcNameS & _instanceID

    ' === Validate ssl certificate from server ============================================================
    Try
      If SslPolErr = System.Net.Security.SslPolicyErrors.None Then
        Return True

      Else
        Dim ERRstr As String = String.Empty
        ' The implicit return value is set to False first, so every path through the error branch
        ' rejects the certificate.
        ValidateSslServerCert = False

        If CBool(SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) Then
          ERRstr &= "RemoteCertChainError | "
        End If

        If CBool(SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) Then
          ERRstr &= "RemoteCertNameMismatch | " & vbCrLf
        End If

        If CBool(SslPolErr And System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) Then
          ERRstr &= "RemoteCertNotAvailable | " & vbCrLf
          ValidateSslServerCert = False
        End If

        _Logger.AddTrace(cProcName, ERRstr)
      End If

    Catch ex As Exception
      _Logger.AddException(cProcName, ex)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' Runs the probe and discards its detail outputs.
  ''' </summary>
  Private Function TcpIsConnected() As Boolean
    Return TcpIsConnected(0, False)
  End Function

  ''' <summary>
  ''' Returns False if there is no client or it no longer reports Connected. Otherwise it sends zero
  ''' bytes: success means connected, WouldBlock still counts as connected and sets SendBlock, and
  ''' any other socket error puts its native code in NatErrCode and returns False.
  ''' </summary>
  Private Function TcpIsConnected(ByRef NatErrCode As Integer, ByRef SendBlock As Boolean) As Boolean
    Const cProcNameS As String = "KsTcpClient.TcpIsConnected: "

    Try
      TcpIsConnected = False

      If _TcpConn Is Nothing Then Return False
      If Not _TcpConn.Connected Then Return False

      ' === Check if network connection is active =======================================================
      SyncLock _TcpConn
        Dim SenBlock As Boolean = _TcpConn.Client.Blocking
        ' A one-byte buffer is passed with length 0, so nothing is sent to the peer.
        Dim SenBuff() As Byte = New Byte(0) {}
        SendBlock = False
        NatErrCode = 0

        Try
          _TcpConn.Client.Send(SenBuff, 0, System.Net.Sockets.SocketFlags.None)
          SendBlock = False
          TcpIsConnected = True

        Catch ex As System.Net.Sockets.SocketException
          If ex.NativeErrorCode = System.Net.Sockets.SocketError.WouldBlock Then
            TcpIsConnected = True
            SendBlock = True

          Else
            ' === Some error at socket. Update uplink status V1.0.0.51 ====================================
            NatErrCode = ex.NativeErrorCode
          End If

        Catch ex As ObjectDisposedException
          ' === Not connected ===========================================================================
          TcpIsConnected = False

        Catch ex As Exception
          ' === Not connected ===========================================================================
          TcpIsConnected = False
        End Try

        ' Puts back the blocking mode saved before the probe.
        _TcpConn.Client.Blocking = SenBlock
      End SyncLock

    Catch ex As Exception
      _Logger.AddException(cProcNameS, ex)
      Return False
    End Try

  End Function

#End Region

#Region "     IDisposable Support     "

  ' === Dispose pattern V2.0 ===============================================================

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Protected Overridable Sub Dispose(disposing As Boolean)
    ' Both flags are set before the disposedValue check, so even a second Dispose call turns
    ' events off and keeps the instance marked as disposing.
    _Disposing = True
    _FireEvents = False

    ' Stops the worker in the same two steps as Stop but reports no result; _StopWork is left True
    ' afterwards.
    If Not Me.disposedValue Then
      Const cProcNameS As String = "KsSvrTcpClient.Dispose"
      Dim cProcName As String = cProcNameS & _instanceID

      If disposing Then
      End If

      If Not _MyThread Is Nothing Then
        Try
          _StopWork = True
          Dim SW As DateTime = Date.UtcNow
          Do
            Threading.Thread.Sleep(10)
          Loop Until _MyThread Is Nothing Or Date.UtcNow.Subtract(SW).TotalMilliseconds > 1000

          If Not _MyThread Is Nothing Then
            _Logger.AddTrace(cProcName, "Can't stop thread after 1 second! Try to abort!")
            Try
              _MyThread.Abort()
              SW = Date.UtcNow
              Do
                Threading.Thread.Sleep(10)
              Loop Until _MyThread Is Nothing Or Date.UtcNow.Subtract(SW).TotalMilliseconds > 1000

              If _MyThread Is Nothing Then
                _Logger.AddTrace(cProcName, "Listener stopped at second try!")
              Else
                _Logger.AddTrace(cProcName, "Not able to stop listener at second try (abort!)!")
              End If

            Catch ex As Exception
              _Logger.AddException(cProcName & ".StopThread2", ex)
            End Try

          Else
            _Logger.AddTrace(cProcName, "Listener stopped!")
          End If

        Catch ex As Exception
          _Logger.AddException(cProcName & ".StopThread", ex)
        End Try
      End If

      ' With _Disposing set, this skips the linger wait, closes the socket at once and raises no
      ' event.
      Disconnect()
    End If

    ' From here on, IsDisposed is True and Start refuses to run.
    Me.disposedValue = True
  End Sub

  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
    Dispose(True)
    ' Tells the garbage collector not to run finalization for this instance.
    GC.SuppressFinalize(Me)
  End Sub

  ''' <summary>
  ''' True after Dispose finishes; Start, IsConnected and ConnectionClosed all check it.
  ''' </summary>
  Public ReadOnly Property IsDisposed As Boolean
    Get
      Return disposedValue
    End Get
  End Property

  ''' <summary>
  ''' True from the start of Dispose onward; it is never reset.
  ''' </summary>
  Public ReadOnly Property IsDisposing As Boolean
    Get
      Return _Disposing
    End Get
  End Property

#End Region

End Class
