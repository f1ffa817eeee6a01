' Runs one HTTP request at a time on a background worker thread over a TCP connection that is kept
' and reused, and reports the outcome through polling properties and optional events. SendRequest
' stores the request and starts ThreadSend. ThreadSend keeps or replaces the KsTcpClient depending
' on the target server and port, attaches one transmission manager as both sender and receiver,
' then polls every 100 ms until the response is complete, an error occurs or an abort is
' requested. The thread reference doubles as the busy flag that IsReady reads, and _StopWork is
' shared by Abort, the worker and Dispose.
Imports ObleZa.Net.Data.Http
Imports ObleZa.Net.Data.KsTcpTransmEvents

Public Class KsHttpClient : Implements IDisposable
    Private _Logger As New ObleZa.Common20.Logging.KsStandardLogger
    Private _StopWork As Boolean = False
    Private _MyThread As System.Threading.Thread
    ''' <summary>
    ''' Used only to tag log entries written by Dispose.
    ''' </summary>
    Private _instanceID As String = "[" & Guid.NewGuid().ToString() & "]"
    ''' <summary>
    ''' WithEvents keeps the ConnectionChanged handler attached whenever this field is reassigned.
    ''' The worker replaces it when the server changes and sets it to Nothing after a failure or an
    ''' abort.
    ''' </summary>
    Private WithEvents _TcpClient As KsTcpClient
    ''' <summary>
    ''' These four values are copied onto the TCP client at the start of each request, so a change
    ''' takes effect with the next request.
    ''' </summary>
    Private _ConnTimeOut As Integer = 1500
    Private _SendTimeOut As Integer = 3000
    Private _RecvTimeOut As Integer = 3000
    Private _DataTimeOut As Integer = 1500
    ''' <summary>
    ''' Holds "server:port" of the current connection and is compared ignoring case to decide
    ''' whether the connection can be reused.
    ''' </summary>
    Private _LastServer As String = String.Empty
    Private _DataSent As Long = 0
    Private _DataRec As Long = 0
    Private _ReqCount As Long = 0
    Private _MyRqst As KsHttpRequest
    Private _MyResp As KsHttpResponse
    Private _HasResult As Boolean = False
    Private _FireEvents As Boolean = False
    '
    Public Event Receive As KsHttpClientReceiveEvent
    Public Event Connection As KsTcpClientConnectEvent
    '
    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' A Nothing logger keeps the default logger created by the field initializer.
    ''' </summary>
    Public Sub New(ByVal LogEng As ObleZa.Common20.Logging.KsStandardLogger)
        MyBase.New()
        If LogEng IsNot Nothing Then
            _Logger = LogEng
        End If
    End Sub
    '
    Public Property Logger() As ObleZa.Common20.Logging.KsStandardLogger
        Get
            Return _Logger
        End Get
        Set(ByVal Value As ObleZa.Common20.Logging.KsStandardLogger)
            ' Nothing is replaced by a new logger, so _Logger is never Nothing.
            If Value IsNot Nothing Then
                _Logger = Value
            Else
                _Logger = New ObleZa.Common20.Logging.KsStandardLogger
            End If
        End Set
    End Property
    '
    Public Function SendRequest(ByVal Url As String) As Boolean
        ' Builds a GET request from the full URL and forwards it to the request overload. An
        ' exception, for example while setting TotalURI, is logged and gives False.
        Dim PRet As Boolean = False
        '
        Try
            Dim Rq1 As New KsHttpRequest
            Rq1.TotalURI = Url
            Rq1.Method = KsHttpMethods.Get
            PRet = SendRequest(Rq1)
        Catch ex As Exception
            _Logger.AddException("KsHttpClient.SendRequest(1)", ex)
            PRet = False
        End Try
        Return PRet
    End Function
    ''' <summary>
    ''' Synchronized locks on the instance, so two concurrent callers cannot both see _MyThread as
    ''' Nothing and start two workers.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function SendRequest(ByVal Request As KsHttpRequest) As Boolean
        Dim PRet As Boolean = True
        Try
            ' Returns False without starting anything while a previous request is still running
            ' (IsReady is False), after Abort was set, or once Dispose has begun. The worker clears
            ' _StopWork when it finishes, so after Abort only calls made while it still runs return
            ' False.
            If _MyThread IsNot Nothing Or _StopWork Or IsDisposing Or IsDisposed Then
                PRet = False
                Exit Try
            End If
            ' Stored before the thread starts because the worker reads the request only from this
            ' field.
            _MyRqst = Request
            _HasResult = False
            _MyThread = New System.Threading.Thread(AddressOf ThreadSend)
            ' A background thread does not keep the process alive if the caller exits while a
            ' request is running.
            _MyThread.IsBackground = True
            If Not IsDisposing Then
                _StopWork = False
            End If
            _MyThread.Start()
        Catch ex As Exception
            _Logger.AddException("KsHttpClient.SendRequest(2)", ex)
            PRet = False
        End Try
        Return PRet
    End Function
    Public ReadOnly Property IsReady() As Boolean
        Get
            ' Becomes True again only when the worker's last step clears _MyThread.
            Return _MyThread Is Nothing
        End Get
    End Property
    Public ReadOnly Property HasResult() As Boolean
        Get
            Return _HasResult
        End Get
    End Property
    ''' <summary>
    ''' Keeps the previous request's response until the worker of a new request finishes and
    ''' replaces it.
    ''' </summary>
    Public ReadOnly Property Response() As KsHttpResponse
        Get
            Return _MyResp
        End Get
    End Property
    '
    Public ReadOnly Property DataTotalSent() As Long
        Get
            Return _DataSent
        End Get
    End Property
    Public ReadOnly Property DataTotalReceive() As Long
        Get
            Return _DataRec
        End Get
    End Property
    Public ReadOnly Property RequestCounter() As Long
        Get
            Return _ReqCount
        End Get
    End Property
    '
    Public Property Abort() As Boolean
        Get
            ' Reads True only while a stop is pending, because the worker clears the flag when it
            ' ends unless disposal has begun.
            Return _StopWork
        End Get
        Set(ByVal Value As Boolean)
            ' nur Abort() True bedeutet
            If Value Then
                _StopWork = True
            End If
        End Set
    End Property

    Public Property SendTimeOut() As Integer
        Get
            Return _SendTimeOut
        End Get
        Set(ByVal Value As Integer)
            ' Clamps the value, so 90000 is stored as 60000 and -5 as 0. The other two limits
            ' below work the same way.
            If Value < 0 Then
                Value = 0
            ElseIf Value > 60000 Then
                Value = 60000
            End If
            _SendTimeOut = Value
        End Set
    End Property
    Public Property RecvTimeOut() As Integer
        Get
            Return _RecvTimeOut
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then
                Value = 0
            ElseIf Value > 60000 Then
                Value = 60000
            End If
            _RecvTimeOut = Value
        End Set
    End Property
    Public Property ConnTimeOut() As Integer
        Get
            Return _ConnTimeOut
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then
                Value = 0
            ElseIf Value > 60000 Then
                Value = 60000
            End If
            _ConnTimeOut = Value
        End Set
    End Property
    Public Property DataTimeOut() As Integer
        Get
            Return _DataTimeOut
        End Get
        Set(ByVal Value As Integer)
            ' This limit is 120000, twice that of the other timeouts.
            If Value < 0 Then
                Value = 0
            ElseIf Value > 120000 Then
                Value = 120000
            End If
            _DataTimeOut = Value
        End Set
    End Property
    Public Property FireEvents() As Boolean
        Get
            Return _FireEvents
        End Get
        Set(ByVal Value As Boolean)
            ' Copied to the TCP client and also decides whether the worker raises Receive on every
            ' poll.
            _FireEvents = Value
        End Set
    End Property

    Private Sub _TcpClient_ConnectionChanged(ByVal Sender As System.Object, ByRef E As KsTcpConnectEventArgs) Handles _TcpClient.ConnectionChanged
        ' Re-raises the change with this client as sender and a new args object that carries the
        ' same connected flag and start and end times.
        RaiseEvent Connection(Me, New KsTcpConnectEventArgs(E.Isconnected, E.ConnectionStartUTC, E.ConnectionEndUTC))
    End Sub

    ''' <summary>
    ''' Worker body started by SendRequest. It reads _MyRqst, writes _MyResp and _HasResult, and
    ''' clears _MyThread last, whatever the outcome.
    ''' </summary>
    Private Sub ThreadSend()
        Dim MyCntxt As ObleZa.Net.Data.Http.KsHttpClientTransmManager01
        Dim Abort As Boolean = False
        Dim PService As String
        Dim MyInfoArgs As KsHttpClientInfoEventArgs = Nothing
        Dim MyTimeStart As DateTime
        '
        Try
            _HasResult = False
            ' A request to server srv on port 8080 gives the key "srv:8080".
            PService = _MyRqst.CtrlServer & ":" & _MyRqst.CtrlServerPort.ToString
            _MyRqst.CtrlUsedProgram = "KS HTTP-Client 2.0"
            ' A different key or a missing client disposes the old connection and creates a new
            ' one. Otherwise the open connection is reused.
            If PService.ToLower <> _LastServer.ToLower Or _TcpClient Is Nothing Then
                If _TcpClient IsNot Nothing Then
                    _TcpClient.Dispose()
                End If
                _LastServer = PService
                _TcpClient = New KsTcpClient(_Logger)
            End If
            With _TcpClient
                .FireEvents = _FireEvents
                .ReceiveTimeOut = _RecvTimeOut
                .SendTimeOut = _SendTimeOut
                .ConnectingTimeOut = _ConnTimeOut
                .ReceiveDataTimeOut = _DataTimeOut
                If Not .IsWorking Then
                    ' Start runs only when the client is not already working. If Start returns
                    ' False, the code leaves the Try with _HasResult False, and the cleanup after
                    ' the Try still runs.
                    If Not .Start(_MyRqst.CtrlServer, _MyRqst.CtrlServerPort, _MyRqst.CtrlUseSSL) Then Exit Try
                End If
            End With
            ' The Host value is taken from the control server the connection was opened to.
            _MyRqst.Host = _MyRqst.CtrlServer
            MyCntxt = New ObleZa.Net.Data.Http.KsHttpClientTransmManager01
            _MyRqst.GenerateRawData(False, True)
            MyCntxt.SndObj = _MyRqst
            ' A HEAD reply has no body, so the response is told to expect only the header.
            If _MyRqst.Method = KsHttpMethods.Head Then
                Dim MyResp As New KsHttpResponse
                MyResp.RequestMethod = KsHttpMethods.Head
                MyResp.CtrlReceiveOnlyHeader = True
                MyCntxt.RecObj = MyResp
            Else
                MyCntxt.RecObj = New ObleZa.Net.Data.Http.KsHttpResponse
            End If
            ' One manager serves as both sender and receiver, so the request and the parsed reply
            ' share one object, whose RecCompl ends the loop below.
            _TcpClient.DataSender = MyCntxt
            _TcpClient.DataReceiver = MyCntxt
            MyTimeStart = DateTime.UtcNow()
            Abort = False
            MyInfoArgs = Nothing
            ' The loop has no deadline of its own. It ends on a complete response, the Abort
            ' property, a nonzero ReturnCode, an abort set by a Receive handler, or the TCP client
            ' no longer working.
            Do
                Threading.Thread.Sleep(100)
                If _FireEvents Then
                    MyInfoArgs = New KsHttpClientInfoEventArgs(MyCntxt)
                    RaiseEvent Receive(Me, MyInfoArgs)
                    Abort = MyInfoArgs.Abort
                End If
                Try
                Catch ex As Exception

                End Try
            Loop Until MyCntxt.RecCompl Or _StopWork Or _TcpClient.ReturnCode <> 0 Or Abort Or Not _TcpClient.IsWorking
            ' One more event after the loop lets subscribers see the final state.
            If _FireEvents Then
                MyInfoArgs = New KsHttpClientInfoEventArgs(MyCntxt)
                RaiseEvent Receive(Me, MyInfoArgs)
                Abort = MyInfoArgs.Abort
            End If
            _MyResp = MyCntxt.RecObj
            ' A transport error code and message overwrite the response status, so callers tell
            ' transport failures from HTTP replies by StatusCode.
            If _TcpClient.ReturnCode <> 0 Then
                Try
                    _MyResp.StatusCode = _TcpClient.ReturnCode
                    _MyResp.StatusMsg = _TcpClient.ReturnMessage
                Catch ex As Exception

                End Try
            End If
            ' True for a complete response or a transport error, so callers must check
            ' Response.StatusCode. An abort before the response is complete gives False.
            _HasResult = MyCntxt.RecCompl Or _TcpClient.ReturnCode <> 0
        Catch ex As Exception
            ' On any failure the client is disposed and cleared, so the next request builds a new
            ' connection.
            _HasResult = False
            _Logger.AddException("KsHttpClient.ThreadSend", ex)
            Try
                _TcpClient.Dispose()
            Catch ex2 As Exception
                _Logger.AddException("KsHttpClient.ThreadSend", ex2)
            End Try
            _TcpClient = Nothing
        End Try
        '
        If _StopWork And Not (IsDisposed Or IsDisposing) Then
            Try
                _TcpClient.Dispose()
            Catch ex As Exception
                _Logger.AddException("KsHttpClient.ThreadSend", ex)
            End Try
            _TcpClient = Nothing
        End If
        ' Clearing the flag lets the next SendRequest proceed. During disposal it stays set, so
        ' later calls are refused.
        If Not (IsDisposed Or IsDisposing) Then
            _StopWork = False
        End If
        ' Must stay the last step: IsReady and the wait loops in Dispose watch for this.
        _MyThread = Nothing
    End Sub
    '
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Set first so a running worker keeps _StopWork set and skips its own disposal of the
        ' client.
        _Disposing = True
        If Not Me.disposedValue Then
            Dim PModule As String = "KsHttpClient.Dispose" & _instanceID
            _Disposing = True
            If disposing Then
            End If
            ' Clean up
            If _MyThread IsNot Nothing Then
                ' Waits up to 1 second in 10 ms steps for the worker to clear _MyThread. The
                ' worker checks _StopWork only at its 100 ms poll. If it is still running,
                ' Thread.Abort is tried, followed by another 1 second wait.
                Try
                    _StopWork = True
                    Dim StartTime As DateTime = DateTime.UtcNow()
                    Do
                        Threading.Thread.Sleep(10)
                    Loop Until _MyThread Is Nothing Or DateTime.UtcNow().Subtract(StartTime).TotalMilliseconds > 1000
                    If _MyThread IsNot Nothing Then
                        _Logger.AddTrace(PModule, "Can't stop thread after 1 second! Try to abort!")
                        Try
                            _MyThread.Abort()
                            StartTime = DateTime.UtcNow()
                            Do
                                Threading.Thread.Sleep(10)
                            Loop Until _MyThread Is Nothing Or DateTime.UtcNow().Subtract(StartTime).TotalMilliseconds > 1000
                            If _MyThread Is Nothing Then
                                _Logger.AddTrace(PModule, "Http-Client stopped at second try!")
                            Else
                                _Logger.AddTrace(PModule, "Not able to stop Http-Client at second try (abort!)!")
                            End If
                        Catch ex As Exception
                            _Logger.AddException(PModule & ".StopThread2", ex)
                        End Try
                    Else
                        _Logger.AddTrace(PModule, "Http-Client stopped!")
                    End If
                Catch ex As Exception
                    _Logger.AddException(PModule & ".StopThread", ex)
                End Try
            End If
            ' Set even when no worker ran, so any later SendRequest returns False.
            _StopWork = True
            If _TcpClient IsNot Nothing Then
                _TcpClient.Dispose()
            End If
            If _MyResp IsNot Nothing Then
                _MyResp.Dispose()
            End If
            If _MyRqst IsNot Nothing Then
                _MyRqst.Dispose()
            End If
        End If
        ' Set on every call, and a repeated call skips all cleanup.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    Private _Disposing As Boolean = False
    ''' <summary>
    ''' Becomes True when Dispose starts and never resets, so it stays True after disposal ends.
    ''' </summary>
    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return _Disposing
        End Get
    End Property

End Class
