' Runs one HTTP request at a time on a background worker thread and hands back the result through
' properties and optional events. SendRequest stores the request and starts ThreadSend. ThreadSend
' keeps the TCP connection when server and port match the previous request, registers one
' transmission object as both sender and receiver, and polls every 100 ms until the response is
' complete, stopped, failed or disconnected. Callers poll IsReady and HasResult, then read
' Response. The worker, the Abort setter and Dispose coordinate only through the plain fields
' _StopWork, _MyThread and _TcpClient; Dispose raises the stop flag and waits for the worker to
' clear _MyThread.
Imports System.Threading
Imports System.Runtime.CompilerServices
Imports ObleZa.Net.Data.Http
Imports ObleZa.Common20.Logging.Server

Public Class KsSvrHttpClient
    Implements IDisposable

#Region "Internal Definitions..."
    ''' <summary>
    ''' The Logger setter replaces Nothing with a fresh wrapper, so this field is never Nothing.
    ''' </summary>
    Private _Logger As New KsSvrLogWrapper
    Private _StopWork As Boolean = False
    Private _MyThread As Thread
    ''' <summary>
    ''' Appended to the log source name in Dispose to tell instances apart.
    ''' </summary>
    Private _instanceID As String = "[" + Guid.NewGuid().ToString + "]"
    ''' <summary>
    ''' Declared WithEvents so its ConnectionChanged is forwarded as Connection. It is replaced when
    ''' the server changes and set to Nothing after an exception or a forced stop.
    ''' </summary>
    Private WithEvents _TcpClient As KsSvrTcpClient

    'Times...
    Private _ConnTimeOut As Integer = 1500
    ''' <summary>
    ''' Timeouts in milliseconds, copied to the TCP client at the start of every request, so a
    ''' change takes effect on the next request even on a reused connection.
    ''' </summary>
    Private _SendTimeOut As Integer = 3000
    Private _RecvTimeOut As Integer = 3000
    Private _DataTimeOut As Integer = 1500

    ''' <summary>
    ''' Holds "server:port" of the last connection and is compared case-insensitively to decide
    ''' whether the TCP client can be reused.
    ''' </summary>
    Private _LastServer As String = String.Empty
    'Data Counter
    Private _DataSent As Long = 0
    Private _DataRec As Long = 0
    Private _ReqCount As Long = 0
    Private _MyRqst As KsHttpRequest
    Private _MyResp As KsHttpResponse
    ''' <summary>
    ''' Cleared when a request starts and set by the worker only at the end of the request.
    ''' </summary>
    Private _HasResult As Boolean = False
    ''' <summary>
    ''' Switches the Receive events in the polling loop and is also passed on to the TCP client.
    ''' </summary>
    Private _FireEvents As Boolean = False
    ''' <summary>
    ''' Raised on the worker thread; a handler that sets Abort on the arguments ends the polling
    ''' loop.
    ''' </summary>
    Public Event Receive As KsHttpClientReceiveEvent
    Public Event Connection As KsTcpClientConnectEvent
#End Region

#Region "Constructor/Destructors..."
    Sub New()
    End Sub
    ''' <summary>
    ''' Hands the logging engine to the wrapper, which also passes it on to every TCP client created
    ''' later.
    ''' </summary>
    Sub New(ByVal LogEng As KsSvrLoggerBase)
        _Logger.Logger = LogEng
    End Sub
#End Region

#Region "Logging Helper..."
    Public Property Logger() As KsSvrLogWrapper
        Get
            Return _Logger
        End Get
        Set(ByVal value As KsSvrLogWrapper)
            If value IsNot Nothing Then
                _Logger = value
            Else
                _Logger = New KsSvrLogWrapper
            End If
        End Set
    End Property
#End Region

#Region "Http-Client Functions..."
    ''' <summary>
    ''' Builds a GET request from the URL and delegates to the other overload. Any exception is
    ''' logged and gives False.
    ''' </summary>
    Public Function SendRequest(ByVal Url As String) As Boolean
        '----------------------------------------------------------------------------------------------------
        'Start ThreadSend and wait for connection
        '----------------------------------------------------------------------------------------------------
        Try
            Dim _
                NewReq As New KsHttpRequest
            NewReq.TotalURI = Url
            NewReq.Method = KsHttpMethods.Get
            Return SendRequest(NewReq)
        Catch ex As Exception
            _Logger.AddEntryErr(ex, "KsHttpClient.SendRequest(1)")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Synchronized locks on the instance, so two concurrent callers cannot both see _MyThread as
    ''' Nothing and start two workers. True only means the worker started; the result arrives later.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function SendRequest(ByVal Request As KsHttpRequest) As Boolean
        '----------------------------------------------------------------------------------------------------
        'Start ThreadSend and wait for connection
        '----------------------------------------------------------------------------------------------------
        Try
            SendRequest = True
            ' Refused while a request is running, during or after disposal, or once Abort was set.
            ' _StopWork is cleared after a successful start below and when the worker finishes,
            ' so after Abort only calls made while the worker still runs are refused.
            If _MyThread IsNot Nothing _
                Or _StopWork _
                Or IsDisposing _
                Or IsDisposed Then
                Return False
            End If
            ' The worker changes this object (CtrlUsedProgram, Host, raw data), and Dispose later
            ' disposes the last stored request.
            _MyRqst = Request
            _HasResult = False
            ' A background thread does not keep the process alive.
            _MyThread = New Thread(New ThreadStart(AddressOf ThreadSend))
            _MyThread.IsBackground = True
            If Not IsDisposing Then
                _StopWork = False
            End If
            _MyThread.Start()
            ' Leaves with the True assigned at the top of the method.
            Exit Function
        Catch ex As Exception
            _Logger.AddEntryErr(ex, "KsHttpClient.SendRequest(2)")
        End Try
        ' Reached only after an exception.
        Return False
    End Function
    Public ReadOnly Property IsReady() As Boolean
        Get
            ' The worker sets _MyThread to Nothing as its very last step, so this turns True only
            ' after all result fields are written.
            Return _MyThread Is Nothing
        End Get
    End Property
    Public ReadOnly Property HasResult() As Boolean
        Get
            Return _HasResult
        End Get
    End Property
    Public ReadOnly Property Response() As KsHttpResponse
        Get
            Return _MyResp
        End Get
    End Property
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
            '----------------------------------------------------------------------------------------------------
            'Number of requests
            '----------------------------------------------------------------------------------------------------
            Return _ReqCount
        End Get
    End Property
    ''' <summary>
    ''' Reads True while a stop is pending. Assigning False does nothing; only the worker (or
    ''' nothing, during disposal) clears the flag.
    ''' </summary>
    Public Property Abort() As Boolean
        Get
            Return _StopWork
        End Get
        Set(ByVal value As Boolean)
            If value Then
                _StopWork = True
            End If
        End Set
    End Property
    Public Property SendTimeOut() As Integer
        Get
            Return _SendTimeOut
        End Get
        Set(ByVal value As Integer)
            ' Clamped to 0..60000 ms, for example 90000 is stored as 60000 and -5 as 0.
            If value < 0 Then
                value = 0
            ElseIf value > 60000 Then
                value = 60000
            End If
            _SendTimeOut = value
        End Set
    End Property
    Public Property RecvTimeOut() As Integer
        Get
            Return _RecvTimeOut
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                value = 0
            ElseIf value > 60000 Then
                value = 60000
            End If
            _RecvTimeOut = value
        End Set
    End Property
    Public Property ConnTimeOut() As Integer
        Get
            Return _ConnTimeOut
        End Get
        Set(ByVal value As Integer)
            If value < 0 Then
                value = 0
            ElseIf value > 60000 Then
                value = 60000
            End If
            _ConnTimeOut = value
        End Set
    End Property
    Public Property DataTimeOut() As Integer
        Get
            Return _DataTimeOut
        End Get
        Set(ByVal value As Integer)
            ' The data timeout allows up to 120000 ms, twice the other limits.
            If value < 0 Then
                value = 0
            ElseIf value > 120000 Then
                value = 120000
            End If
            _DataTimeOut = value
        End Set
    End Property
    Public Property FireEvents() As Boolean
        Get
            Return _FireEvents
        End Get
        Set(ByVal value As Boolean)
            _FireEvents = value
        End Set
    End Property

#End Region

#Region "Event-Handlers"
    Private Sub _TcpClient_ConnectionChanged(ByVal Sender As Object, ByRef E As KsTcpConnectEventArgs) Handles _TcpClient.ConnectionChanged
        ' Copies the values into a new arguments object, so Connection handlers do not receive the
        ' TCP client's own instance.
        Dim NewE As New KsTcpConnectEventArgs(E.Isconnected, E.ConnectionStartUTC, E.ConnectionEndUTC)
        RaiseEvent Connection(Me, NewE)
    End Sub
#End Region

#Region "Private Functions and Subs..."
    ''' <summary>
    ''' Worker body. It connects, sends, polls until an end condition holds, then sets the response
    ''' and _HasResult. Every exit path, including exceptions, reaches the final _MyThread =
    ''' Nothing.
    ''' </summary>
    Private Sub ThreadSend()
        '----------------------------------------------------------------------------------------------------
        'Threadfunction for sending data
        '----------------------------------------------------------------------------------------------------
        Dim _MyTrnsm As KsHttpClientTransmManager01
        Dim NewArgs As KsHttpClientInfoEventArgs
        Dim WorkStart As Date
        Dim _ServerName As String
        Dim StopByEvent As Boolean
        Try
            _HasResult = False
            ' A server "srv" with port 8080 gives the key "srv:8080".
            _ServerName = _MyRqst.CtrlServer + ":" + _MyRqst.CtrlServerPort.ToString
            _MyRqst.CtrlUsedProgram = "KS HTTP-Client 2.0 Server"

            'Connect to Host...
            If _ServerName.ToLower <> _LastServer.ToLower _
                Or _TcpClient Is Nothing Then
                ' A different server key, or no client yet, means the old connection is disposed
                ' and a new client is created. The same key keeps the existing connection.
                If _TcpClient IsNot Nothing Then
                    _TcpClient.Dispose()
                End If
                _LastServer = _ServerName
                _TcpClient = New KsSvrTcpClient(_Logger.Logger)
            End If
            With _TcpClient
                'Apply parameter...
                .FireEvents = _FireEvents
                ' Applied on every request, so changed timeouts and the event flag reach a reused
                ' client too.
                .ReceiveTimeOut = _RecvTimeOut
                .SendTimeOut = _SendTimeOut
                .ConnectingTimeOut = _ConnTimeOut
                .ReceiveDataTimeOut = _DataTimeOut

                'Connect to Host if needs...
                If Not .IsWorking Then
                    ' Connects only when the client is not already working. A failed start leaves
                    ' the Try with _HasResult False and goes straight to the stop handling below.
                    If Not .Start(_MyRqst.CtrlServer, _MyRqst.CtrlServerPort, _MyRqst.CtrlUseSSL) Then Exit Try
                End If
            End With

            'First Set Host-Name in raw request...
            _MyRqst.Host = _MyRqst.CtrlServer + ":" + _MyRqst.CtrlServerPort.ToString
            'Create Transmission Object...
            _MyTrnsm = New KsHttpClientTransmManager01

            'Register Request...
            _MyRqst.GenerateRawData(False, False)
            ' The same manager object is both the sender of the request and the receiver of the
            ' response (see below).
            _MyTrnsm.SndObj = _MyRqst
            'then Register Response...
            If _MyRqst.Method = KsHttpMethods.Head Then
                Dim NewHead As New KsHttpResponse
                NewHead.CtrlReceiveOnlyHeader = True
                NewHead.RequestMethod = KsHttpMethods.Head
                NewHead.CtrlTraceRaw = True
                _MyTrnsm.RecObj = NewHead
            Else
                Dim NewResp As New KsHttpResponse
                NewResp.CtrlTraceRaw = True
                _MyTrnsm.RecObj = NewResp
            End If

            'Register Transm. Object...
            _TcpClient.DataSender = _MyTrnsm
            ' Registering the receiver lets the TCP client start filling RecObj; the loop below
            ' only watches for it to finish.
            _TcpClient.DataReceiver = _MyTrnsm

            'Loops until complete or timeout...
            WorkStart = Date.UtcNow
            StopByEvent = False
            NewArgs = Nothing

            'Transmission Loop
            Do
                ' Polling interval: events fire about ten times per second, and completion or a
                ' stop is noticed up to 100 ms late.
                Thread.Sleep(100)

                'Throw event...
                If _FireEvents Then
                    ' The manager supplies the counters through IKsTcpTrnsmReceiver, so each event
                    ' carries a fresh snapshot.
                    NewArgs = New KsHttpClientInfoEventArgs(_MyTrnsm)
                    RaiseEvent Receive(Me, NewArgs)
                    ' A handler's Abort ends the loop after this pass; unlike _StopWork it does
                    ' not tear down the connection afterwards.
                    StopByEvent = NewArgs.Abort
                End If

                'Possible stop inserted here!
                Try
                Catch ex As Exception
                End Try
            Loop _
                Until _MyTrnsm.RecCompl _
                    Or _StopWork _
                    Or _TcpClient.ReturnCode <> KsTcpReturnCodes.Accepted _
                    Or StopByEvent _
                    Or Not _TcpClient.IsWorking
            'Normal end...
            If _FireEvents Then
                ' One last event after the loop, so handlers see the final totals.
                NewArgs = New KsHttpClientInfoEventArgs(_MyTrnsm)
                RaiseEvent Receive(Me, NewArgs)
                StopByEvent = NewArgs.Abort
            End If

            'assign result...
            _MyResp = _MyTrnsm.RecObj

            'set connction info stats...
            If _TcpClient.ReturnCode <> KsTcpReturnCodes.Accepted Then
                ' On a TCP failure the response's status code and message are overwritten with the
                ' TCP return code. _HasResult then becomes True for a complete response or such a
                ' failure, and stays False when the loop ended only through Abort, an event stop
                ' or a dropped connection.
                Try
                    _MyResp.StatusCode = _TcpClient.ReturnCode
                    _MyResp.StatusMsg = _TcpClient.ReturnMessage
                Catch ex As Exception
                End Try
            End If

            'finally set Result...
            _HasResult = _MyTrnsm.RecCompl Or _TcpClient.ReturnCode <> KsTcpReturnCodes.Accepted
        Catch ex As Exception
            ' After an exception the TCP client is dropped, so the next request builds a new
            ' connection.
            _HasResult = False
            _Logger.AddEntryErr(ex, "KsHttpClient.ThreadSend")
            Try
                _TcpClient.Dispose()
            Catch ex1 As Exception
                _Logger.AddEntryErr(ex1, "KsHttpClient.ThreadSend")
            End Try
            _TcpClient = Nothing
        End Try

        'eventually owerwrite forced abort...
        If _StopWork And Not (IsDisposed Or IsDisposing) Then
            ' After an Abort that is not part of disposal, the connection is torn down so the next
            ' request does not reuse a half-read stream.
            Try
                _TcpClient.Dispose()
            Catch ex As Exception
                _Logger.AddEntryErr(ex, "KsHttpClient.ThreadSend")
            End Try
            _TcpClient = Nothing
        End If

        'Threadfunction finishes here...
        If Not (IsDisposed Or IsDisposing) Then
            ' Re-enables SendRequest after an Abort. During disposal the flag stays True, so later
            ' requests are refused.
            _StopWork = False
        End If
        ' Must be the last step: it makes IsReady True and ends the wait loop in Dispose.
        _MyThread = Nothing
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False
    Private _Disposing As Boolean = False


    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Set before the disposedValue check, so IsDisposing blocks new requests at once, even on
        ' a repeated call.
        _Disposing = True
        If Not disposedValue Then
            Dim StrClsName As String = "KsHttpClient.Dispose" + _instanceID

            _Disposing = True
            If disposing Then

            End If

            'First stopping thread...
            If _MyThread IsNot Nothing Then
                'Try to stop thread...
                Try
                    Dim StartTime As Date
                    ' The worker sees this at its next loop check, normally within about 100 ms.
                    _StopWork = True
                    StartTime = Date.UtcNow
                    ' Waits up to 1 second in 10 ms steps for the worker to clear _MyThread.
                    Do
                        Thread.Sleep(10)
                    Loop Until _MyThread Is Nothing _
                        Or Date.UtcNow.Subtract(StartTime).TotalMilliseconds > 1000
                    If _MyThread IsNot Nothing Then
                        'If thread cannot stop normal
                        _Logger.AddEntryWarn("Can't stop thread after 1 second! Try to abort!", StrClsName)
                        Try
                            ' Second attempt: aborts the thread, then waits again for up to 1
                            ' second.
                            _MyThread.Abort()
                            StartTime = Date.UtcNow
                            Do
                                Thread.Sleep(10)
                            Loop Until _MyThread Is Nothing _
                                Or Date.UtcNow.Subtract(StartTime).TotalMilliseconds > 1000
                            If _MyThread Is Nothing Then
                                'then write log...
                                _Logger.AddEntryTrace("Http-Client stopped at second try!", StrClsName)
                            Else
                                _Logger.AddEntryWarn("Not able to stop Http-Client at second try (abort!)!", StrClsName)
                            End If
                        Catch ex As Exception
                            _Logger.AddEntryErr(ex, StrClsName + ".StopThread2")
                        End Try
                    Else
                        'successful...
                        _Logger.AddEntryTrace("Http-Client stopped!", StrClsName)
                    End If
                Catch ex As Exception
                    _Logger.AddEntryErr(ex, StrClsName + ".StopThread")
                End Try
            End If

            '(2) provide thread aborting...
            _StopWork = True

            'then TCP-Client...
            If _TcpClient IsNot Nothing Then
                ' Disposed only after the worker has been asked to stop, so the connection is not
                ' closed under a normal send.
                _TcpClient.Dispose()
            End If

            'Response & Request...
            If _MyResp IsNot Nothing Then
                ' The last response and the last request are disposed too, so objects handed out
                ' earlier through Response, or passed in to SendRequest, should not be used after
                ' Dispose.
                _MyResp.Dispose()
            End If
            If _MyRqst IsNot Nothing Then
                _MyRqst.Dispose()
            End If
        End If
        ' Set even on repeated calls, which then skip all cleanup above.
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        'Do not change this Code! Put Cleanup-Code in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        ' Stops a finalizer from running Dispose a second time.
        GC.SuppressFinalize(Me)
    End Sub

    ReadOnly Property IsDisposed() As Boolean
        '----------------------------------------------------------------------------------------------------
        'Returns wether the class was disposed
        '----------------------------------------------------------------------------------------------------
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' True from the first line of Dispose onward and never reset.
    ''' </summary>
    ReadOnly Property IsDisposing() As Boolean
        '----------------------------------------------------------------------------------------------------
        'Returns wether the class is on disposing
        '----------------------------------------------------------------------------------------------------
        Get
            Return _Disposing
        End Get
    End Property


#End Region

End Class
