Imports System.Net.Sockets
Imports System.Threading

''' <summary>Asynchronous listener to create <see cref="ObleZa.Common.Server.KsSvrConnectedClientItem">KsSvrConnectedClientItem</see>s of <see cref="ObleZa.Common.Server.KsSvrConnectedClientItem_ConnTypes.Clnt">server-mode connection in client mode</see> on <see cref="ObleZa.Common.Server.KsSvrConnectedClientItem_ConnTypes.Svr">server-saide connection in server mode</see></summary>
Public Class KsSvrTcpListener_R02
    Implements IDisposable
#Region "Vars"
    Private _Port As Integer
    Private _IpAdress As Net.IPAddress
    Private _StopListen As Boolean = False
    Private _ListenerType As String = String.Empty
    Private _LoopErrOccurred As Boolean = False
    Private _LoopLastAction As Date = Now
    Private _LoopErrMsg As String = String.Empty
    Private _Listener As Net.Sockets.TcpListener = Nothing
    Private _InstanceID As String = Guid.NewGuid.ToString
    Private _DebugTest As Integer = 5

    ''' <summary>Logger object for use in multithreaded client communications</summary>
    ''' <remarks>Due to the srv communication mechanism the logger is <b>required</b> if used iin userthread-context!<br></br>
    ''' If the client will not work for the same time than the server the logger can be used from each client's workerthread or -cycle if and only if clients will be started in MTA-threads (¿multithreaded applications¿) and not in STA-threads (¿single threaded applications¿) <b>Be sure that working <u>single threaded</u> is only necessary for <u>GUIs</u><br></br><br></br>
    ''' <u>IMPORTANT</u>: Each client needs a its own file for logging. If not a workerthread-cycle will be failed by an IO-Exception of: ¿The file is in use by an other instance¿...<br></br><br></br>
    ''' This will be done by <u>filename-extension</u> (if the extension is included into file-name the last found '.' will be replaced by the connection-id and a '.' out of the file-name need <u>to work</u>...</b></remarks>
    Protected _Logger As KsTcpSvrCommLogWrapper
#End Region
#Region "Konstruktor"
    ''' <param name="ListenerType">A string which represents thee connections <b>type</b> like "normal" or "ssl"</param>
    ''' <param name="IpAdress"><see cref="System.Net.IPAddress">IpAdress</see> where the <b>IP</b> can be <b>listened on</b><br></br>
    ''' use an <b>EMPTY Array</b> -> "{}" to listen on all local ips</param>
    ''' <param name="Port"><b>Port-number</b> where the <b>IP can be listened on</b></param>
    ''' <param name="ThreadLogFileName"><b>File-name</b> of the <u>own</u> logfile <u>inclusive path</u></param>
    Sub New(ByVal ListenerType As String, ByVal IpAdress As Net.IPAddress, ByVal Port As Integer, ByVal ThreadLogFileName As String)
        _ListenerType = ListenerType
        _Port = Port
        _IpAdress = IpAdress
        _Logger = New KsTcpSvrCommLogWrapper
        ' Constructing the object already starts listening. Start errors do not throw; they
        ' surface through HasLoopErr and LoopErrMsg.
        DoWork()
    End Sub

    ''' <param name="ListenerType">A string which represents thee connections <b>type</b> like "normal" or "ssl"</param>
    ''' <param name="IpAdress"><see cref="System.Net.IPAddress">IpAdress</see> where the <b>IP</b> can be <b>listened on</b><br></br>
    ''' use an <b>EMPTY Array</b> -> "{}" to listen on all local ips</param>
    ''' <param name="Port"><b>Port-number</b> where the <b>IP can be listened on</b></param>
    ''' <param name="ThreadLogFileName"><b>File-name</b> of the <u>own</u> logfile <u>inclusive path</u></param>
    ''' <param name="Wrapper">optional <see cref="KsTcpSvrCommLogWrapper">log-wrapper-instace</see> to be used by the listener-instance instead of creating an own one for each listener</param>
    Sub New(ByVal ListenerType As String, ByVal IpAdress As Net.IPAddress, ByVal Port As Integer, ByVal ThreadLogFileName As String, ByVal Wrapper As KsTcpSvrCommLogWrapper)
        _ListenerType = ListenerType
        _Port = Port
        _IpAdress = IpAdress
        If Wrapper IsNot Nothing Then
            _Logger = Wrapper
        Else
            _Logger = New KsTcpSvrCommLogWrapper
        End If
        DoWork()
    End Sub
#End Region

    Public Sub DoWork()
        ' Each start gets a fresh "B->" prefixed id, so trace entries of different starts can
        ' be told apart.
        _InstanceID = "B->" & Guid.NewGuid.ToString()
        Try
            If _IpAdress IsNot Nothing Then
                _Logger.AddTraceEntry("KsSvrTcpListener_R02.DoWork: Try start TCP-Listener on IP """ & _IpAdress.ToString & " at Port " & _Port.ToString)
                _Listener = New TcpListener(_IpAdress, _Port)
            Else
                ' With no address given, only the first address the local host name resolves
                ' to is used, not all interfaces. If that list is empty the index fails, and
                ' the catch below records a loop error.
                _IpAdress = System.Net.Dns.GetHostEntry(System.Net.Dns.GetHostName()).AddressList(0)
                _Logger.AddTraceEntry("KsSvrTcpListener_R02.DoWork: Try start TCP-Listener on IP """ & _IpAdress.ToString & " at Port " & _Port.ToString)
                _Listener = New TcpListener(_IpAdress, _Port)
            End If
            Dim _ASyncRes As IAsyncResult = Nothing
            ' This must be set before Start, because TcpListener throws
            ' InvalidOperationException if it is changed once the socket is bound. False lets
            ' other sockets bind the same address and port.
            _Listener.ExclusiveAddressUse = False
            _Listener.Start()
            _Logger.AddTraceEntry("KsSvrTcpListener_R02.DoWork: TCP-Listener@[" & _InstanceID & "] started on IP """ & _IpAdress.ToString & " at Port " & _Port.ToString)
            ' The listener is passed as AsyncState so the callback works on the instance it
            ' was started on, even after Stop has set _Listener to Nothing.
            _Listener.BeginAcceptTcpClient(AddressOf AcceptClientsAsync, _Listener)
            _Logger.AddTraceEntry("KsSvrTcpListener_R02.DoWork: TCP-Listener@[" & _InstanceID & "] started working asynchron on IP """ & _IpAdress.ToString & " at Port " & _Port.ToString)
        Catch ex As Exception
            _LoopErrOccurred = True
            _LoopErrMsg = KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)
            _Logger.AddTraceEntry("KsSvrTcpListener_R02.DoWork: Exception@[" & _InstanceID & "] -> " & _LoopErrMsg)
            ' Once a stop was requested, start failures are only logged, and no
            ' CatchedException is raised.
            If _StopListen = False Then
                RaiseEvent CatchedException(Me, New KsSvrCatchedExceptionEventArgs("Listener_R2.DoWork", ex))
            End If
        End Try
    End Sub

    Public ReadOnly Property HasLoopErr() As Boolean
        Get
            Dim Tmp As Date = _LoopLastAction
            Return _LoopErrOccurred
        End Get
    End Property

    Public ReadOnly Property LoopErrMsg() As String
        Get
            ' Concatenating with String.Empty turns Nothing into "", so Trim cannot fail on an
            ' unset message.
            If (String.Empty & _LoopErrMsg).Trim.Length = 0 Then
                Dim _dt As Date = _LoopLastAction
                ' _LoopLastAction is only set when the instance is created. So more than 2000
                ' ms after construction, a missing message always reads as "Loop-Timeout".
                If Now.Subtract(_dt).TotalMilliseconds > 2000 Then
                    Return "Loop-Timeout"
                Else
                    Return "No message available"
                End If
            Else
                Return _LoopErrMsg
            End If
        End Get
    End Property

    ''' <summary>
    ''' Setting this to True only prevents re-arming the accept. The socket stays bound until
    ''' Stop is called.
    ''' </summary>
    Public Property StopListen() As Boolean
        Get
            Return _StopListen
        End Get
        Set(ByVal value As Boolean)
            _StopListen = value
        End Set
    End Property

    Public Sub Kill()
        Me.Stop()
    End Sub

    Public Sub [Stop]()
        Try
            ' The flag is set before the socket is stopped, so an accept callback that still
            ' completes does not start another BeginAcceptTcpClient.
            _StopListen = True
            If _Listener IsNot Nothing Then
                Try
                    Thread.Sleep(5)
                    Dim _Start As Date = Now
                    Do
                        Dim i As Integer = 1
                    Loop While Not (Not _Listener.Pending Or Now.Subtract(_Start).TotalMilliseconds > 200)
                    _Listener.Stop()
                    _Logger.AddTraceEntry("KsSvrTcpListener_R02.Stop: Listener stopped")
                    ' Clearing the reference makes a later Stop or Dispose skip this block.
                    _Listener = Nothing
                    _Logger.AddTraceEntry("KsSvrTcpListener_R02.Stop: Listener released")
                Catch ex As Exception
                    _Logger.AddTraceEntry("KsSvrTcpListener_R02.Stop: Exception on stop [" & ex.GetType().Name & "] -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                End Try
            End If
        Catch ex As Exception
            _Logger.AddTraceEntry("KsSvrTcpListener_R02.Stop: Exception on stop listener -> [" & ex.GetType().ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        End Try
    End Sub

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property


    Private Sub AcceptClientsAsync(ByVal Ar As System.IAsyncResult)
        Try
            ' AsyncState always holds the listener passed to BeginAcceptTcpClient.
            Dim Srv As Net.Sockets.TcpListener = CType(Ar.AsyncState, Net.Sockets.TcpListener)
            _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Entered @[" & _InstanceID & "]")
            If Srv IsNot Nothing Then
                If _StopListen = True Then _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Listener is not nothing@[" & _InstanceID & "] even if stopped")
                If disposedValue = True Then _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Listener is not nothing@[" & _InstanceID & "] even if disposed")
                If _StopListen Or disposedValue = True Then _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Listener will accecpt client @[" & _InstanceID & "] even if disposed or stopped")
                Dim NewClnt As TcpClient = Srv.EndAcceptTcpClient(Ar)
                Dim clntinfo As String = String.Empty
                Try
                    ' Reading the endpoints can throw if the socket is already closed. The
                    ' fallback text keeps the trace entry.
                    clntinfo = "[" & NewClnt.Client.RemoteEndPoint.ToString() & " -> " & NewClnt.Client.LocalEndPoint.ToString & "] "
                Catch ex As Exception
                    clntinfo = "[NO CONNDATA!]"
                End Try
                _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: " & clntinfo)
                ' Handlers run on the accept callback thread before the next accept is
                ' started, so a slow handler delays accepting further clients. The listener
                ' keeps no reference to the new TcpClient; closing it is up to the handlers.
                Try
                    RaiseEvent NewClient(Me, New KsSvrListenerEventArgs(_ListenerType, NewClnt))
                Catch
                    NewClnt.Close()
                    Throw
                End Try
                If _StopListen Or disposedValue = True Then _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Listener accecpted !!!! client @[" & _InstanceID & "] even if disposed or stopped")
                ' Only one accept is outstanding at a time. A new one is started only after a
                ' client was handled and only while StopListen is False.
                If _StopListen = False Then
                    _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Listener starts ""Begin_accecpt @[" & _InstanceID & "] on normal conditions")
                    Srv.BeginAcceptTcpClient(AddressOf AcceptClientsAsync, Srv)
                End If
            End If
        Catch ex As ObjectDisposedException
            _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Exception@[" & _InstanceID & "]  -> [" & ex.GetType().ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            If _StopListen = False AndAlso disposedValue = False Then
                _LoopErrMsg = "KsSvrTcpListener_R02.AcceptClientsAsync: Exception@[" & _InstanceID & "]  -> [" & ex.GetType().ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)
                _LoopErrOccurred = True
                RaiseEvent CatchedException(Me, New KsSvrCatchedExceptionEventArgs("Listener_R2.AcceptClientsAsync", ex))
            End If
        Catch ex As Exception
            If _StopListen = False AndAlso disposedValue = False Then
                Try
                    Dim ReSrv As Net.Sockets.TcpListener = CType(Ar.AsyncState, Net.Sockets.TcpListener)
                    If ReSrv IsNot Nothing Then ReSrv.BeginAcceptTcpClient(AddressOf AcceptClientsAsync, ReSrv)
                Catch exRearm As Exception
                    _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Exception@[" & _InstanceID & "]  -> [" & exRearm.GetType().ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(exRearm.Message))
                End Try
            End If
            _LoopErrMsg = "KsSvrTcpListener_R02.AcceptClientsAsync: Exception@[" & _InstanceID & "]  -> [" & ex.GetType().ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message)
            _Logger.AddTraceEntry("KsSvrTcpListener_R02.AcceptClientsAsync: Exception@[" & _InstanceID & "]  -> [" & ex.GetType().ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            _LoopErrOccurred = True
            RaiseEvent CatchedException(Me, New KsSvrCatchedExceptionEventArgs("Listener_R2.AcceptClientsAsync", ex))
        End Try
    End Sub

    Public Event NewClient As KsSvrTcpListenerEvtHandler

    Public Event CatchedException As KsSvrCatchedExceptionHandler

#Region " IDisposable Support "
    Private disposedValue As Boolean = False

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me.Stop()
            End If
        End If
        ' This is set even when Stop was skipped, so repeated Dispose calls do nothing
        ' further.
        Me.disposedValue = True
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        System.GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
