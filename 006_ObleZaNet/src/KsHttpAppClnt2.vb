Imports System.Runtime.CompilerServices
Imports System.Text
Imports System.Threading
Imports ObleZa.Common20
Imports ObleZa.Common20.Logging
Imports ObleZa.Net.Data
Imports ObleZa.Net.Data.Http
Imports ObleZa.Net.ProgAcc

''' <summary>
''' Implements a TCP application client that builds up only one connection (no multiplexing) to a server. It uses HTTP messaging for data exchange.
''' The KS-SERVER has to use the "ObleZa.Ksc.Net.TCP.KsHttpAppSvrConn" class (or any other extension of the base class 
''' "ObleZa.Ksc.Net.TCP.KsTcpAppSvrConnBase") on server-side.
''' </summary>
''' <remarks>
'''This implementation is not intended to handle multiple HTTP requests in parallel. If the comunication is handled in that way, 
'''the KS-SERVER will abort the connection since that is handled as an "unwanted" behaviour!
'''If this class is used as KS-PROTOCOL bridge handler the state-tracking does not match to real connection state. We will detect 
'''state (connected/disconnected) of the connection passive with this way! Therefore we will see the current connection state, but
'''disconnections or the end of connection maximal duration are not being reported in time. With a small amount of overhead (ideal 
'''would a "ping" request each couple of seconds) we can get faster information about the actual connection state.
'''Furthermore this class can not handle every possible client-server functionality! There are some standardized commands. More complex
'''or individual scenarios should be handled with a dedicated class that extends this base implementation!
''' </remarks>
Public Class KsHttpAppClnt2
    Implements IDisposable
#Region "Const"
    'Const
    Private Const cBffSize As Int32 = &H2800
    'My Version
    Private Const cCltVers As String = "2.0.0.0"
    Private Const cCltSftw As String = "OBLEZA HTTP Progr.-Zugriff"
    'My standard browser user agent
    Private Const cUsrAgnt As String = cCltSftw & " Vers.: " & cCltVers
#End Region
#Region "Variablen"
    'allgemeine Variablen
    Private _Logger As New Common20.Logging.KsStandardLogger
    Private _StopWork As Boolean = False
    Private _MyThread As Thread
    ''' <summary>
    ''' The GUID is used as the log source so entries of several instances sharing one logger can be
    ''' told apart.
    ''' </summary>
    Private ReadOnly _instanceID As String = "[" & Guid.NewGuid.ToString & "]" 'Name(Source) of instance, used to identify this instance in shared Logger
    Private ReadOnly _InitTime As DateTime = DateTime.UtcNow
    'Connection info
    Private _ConnTimeOut As Int32 = 1500
    Private _SendTimeOut As Int32 = 3000
    Private _RecvTimeOut As Int32 = 3000
    Private _DataTimeOut As Int32 = 1500
    'Statistic info
    Private _LastServer As String = String.Empty
    Private _DataSent As Long = 0
    Private _DataRec As Long = 0
    Private _ReqCount As Long = 0
    'Client request detail vars
    Private _MyRqst As KsHttpRequest
    Private _MyResp As KsHttpResponse
    Private _HasResult As Boolean = False
    'transfer event control vars
    Private _FireEvents As Boolean = False
    Private _PingInterv As Int32 = 0
    Private _LastPing As Date = Date.UtcNow
    Private _SendMsg As String = "senden"
    Private _RecvMsg As String = "empfangen"
    'Communication control settings
    Private _LinkBase As String = String.Empty
    Private _LinkExtPING As String = String.Empty
    Private _LinkExtConnInfo As String = String.Empty
    Private _LinkExtCmdBase As String = String.Empty
    'User management
    Private _CnnUserName As String = String.Empty
    Private _CnnUserPwd As String = String.Empty
    Private _CnnUserDbID As Int64 = -1
    Private _CnnUserSessID As String = String.Empty
    'User agent settings
    Private _HttpUsrAgent As String = cUsrAgnt
    Private _ClntSftw As String = cCltSftw
    Private _ClntVers As New Version(cCltVers)
    'Results
    Private _RqstHndl As Boolean = False
    Private _ConnState As KsTcpConnInfo 'Last received connection state (Null = no information)
    'Automatic mode
    Private _AutoPingInterv As Int32 = 0 'Disabled
    Private _AutoConnInfoInterv As Int32 = 0 'Disabled
    Private _XConn As KsTcpConnection
    Private _HasConn As Boolean = False
    'callbacks
    Private _ResultHandler As KsHttpAppClnt2ResultHandler = Nothing
    Private _CallResultHandler As KsHttpAppClnt2ResultHandler = Nothing
    'Check-Connection Pointer
    Private _dlgtChkConn As KsTcpClientCheckConnectionDelegate
    Private _ConnCheckType As Int32 = 0
#End Region
#Region "Objekt-Events"
    'Events
    Public Event Connection As KsTcpClientConnectEvent
    Public Event Progress As KsHttpChnkPrgsEventHandler
#End Region
#Region "Construct"
    Public Sub New()
    End Sub
    Public Sub New(LogEng As Common20.Logging.KsStandardLogger)
        ' A null logger keeps the default logger created with the field.
        If LogEng IsNot Nothing Then
            _Logger = LogEng
        End If
    End Sub
#End Region
#Region "Property"
    Public Property Logger As Common20.Logging.KsStandardLogger
        Get
            Return _Logger
        End Get
        Set(value As Common20.Logging.KsStandardLogger)
            ' A null logger is replaced by a new default logger, so _Logger is never Nothing.
            If value IsNot Nothing Then
                _Logger = value
            Else
                _Logger = New Common20.Logging.KsStandardLogger
            End If
        End Set
    End Property
    Public ReadOnly Property EndpointLocal As String
        Get
            Try
                If _XConn IsNot Nothing Then
                    Return _XConn.DbgEPLoc
                Else
                    Return """ncc"""
                End If
            Catch ex As Exception
                Return """./.c"""
            End Try
        End Get
    End Property
    Public ReadOnly Property EndpointRemote As String
        Get
            Try
                If _XConn IsNot Nothing Then
                    Return _XConn.DbgEPRem
                Else
                    Return """ncc"""
                End If
            Catch ex As Exception
                Return """./.c"""
            End Try
        End Get
    End Property
    Public Property LinkBase As String
        Get
            Return _LinkBase
        End Get
        Set(value As String)
            _LinkBase = (String.Empty & value).Trim.TrimEnd("/".ToCharArray)
        End Set
    End Property
    Public Property LinkExtensionPING As String
        Get
            Return _LinkExtPING
        End Get
        Set(value As String)
            ' A non-empty extension gets exactly one leading slash. For example, "ping" and
            ' "//ping" both become "/ping", while empty stays empty so the base link is used
            ' alone.
            value = (String.Empty & value).Trim
            If Not String.IsNullOrEmpty(value) Then
                value = "/" & value.TrimStart("/".ToCharArray)
            End If
            _LinkExtPING = value
        End Set
    End Property
    Public Property LinkExtensionConnInfo As String
        Get
            Return _LinkExtConnInfo
        End Get
        Set(value As String)
            value = (String.Empty & value).Trim
            If Not String.IsNullOrEmpty(value) Then
                value = "/" & value.TrimStart("/".ToCharArray)
            End If
            _LinkExtConnInfo = value
        End Set
    End Property
    Public Property LinkExtensionCmdBase As String
        Get
            Return _LinkExtCmdBase
        End Get
        Set(value As String)
            value = (String.Empty & value).Trim
            If Not String.IsNullOrEmpty(value) Then
                value = "/" & value.TrimStart("/".ToCharArray)
            End If
            _LinkExtCmdBase = value
        End Set
    End Property
    Public Property UserName As String
        Get
            Return _CnnUserName
        End Get
        Set(value As String)
            _CnnUserName = (String.Empty & value).Trim
        End Set
    End Property
    Public Property UserPwd As String
        Get
            Return _CnnUserPwd
        End Get
        Set(value As String)
            _CnnUserPwd = (String.Empty & value).Trim
        End Set
    End Property
    Public Property HttpUserAgent As String
        Get
            Return _HttpUsrAgent
        End Get
        Set(value As String)
            ' Only trailing blanks are removed. An empty value restores the default user agent.
            value = (String.Empty & value).TrimEnd
            If String.IsNullOrEmpty(value) Then
                _HttpUsrAgent = cUsrAgnt
            Else
                _HttpUsrAgent = value
            End If
        End Set
    End Property
    Public Property CmdObjClientSoftware As String
        Get
            Return _ClntSftw
        End Get
        Set(value As String)
            ' An empty software name restores both the default name and the default version.
            _ClntSftw = (String.Empty & value).Trim
            If String.IsNullOrEmpty(_ClntSftw) Then
                _ClntSftw = cCltSftw
                _ClntVers = New Version(cCltVers)
            End If
        End Set
    End Property
    Public Property CmdObjClientSwVers As String
        Get
            Return _ClntVers.ToString(4)
        End Get
        Set(value As String)
            Try
                value = (String.Empty & value).Trim
                If String.IsNullOrEmpty(value) Then
                    _ClntVers = New Version(0, 0, 0, 0)
                Else
                    _ClntVers = New Version(value)
                End If
            Catch ex As Exception
                _ClntVers = New Version(0, 0, 0, 0)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Is the instance ready to handle a new request
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsReady As Boolean
        Get
            ' Ready means no worker thread exists. The worker clears the reference itself when it
            ' ends.
            Return _MyThread Is Nothing
        End Get
    End Property
    ''' <summary>
    ''' Gets a value indicating if there is a result for the last requests
    ''' </summary>
    ''' <remarks>The property will be reset on beginn of a new request</remarks>
    Public ReadOnly Property HasResult As Boolean
        Get
            Return _HasResult
        End Get
    End Property
    Public ReadOnly Property IsTransmitting As Boolean
        Get
            If _XConn Is Nothing Then
                Return False
            Else
                Return _XConn.IsTransmitting
            End If
        End Get
    End Property
    Public ReadOnly Property Response As KsHttpResponse
        Get
            Return _MyResp
        End Get
    End Property
    Public ReadOnly Property ConnState As KsTcpConnInfo
        Get
            Return _ConnState
        End Get
    End Property
    Public ReadOnly Property IsConnected As Boolean
        Get
            If _XConn Is Nothing Then
                Return False
            Else
                ' Connected requires both an open socket and a server that has answered.
                Return _XConn.IsConnected And _HasConn
            End If
        End Get
    End Property
    Public Property ConnCheckType As Int32
        Get
            Return _ConnCheckType
        End Get
        Set(value As Int32)
            _ConnCheckType = value
        End Set
    End Property
    Public Property ConnCheckFunctionDelegate As KsTcpClientCheckConnectionDelegate
        Get
            Return _dlgtChkConn
        End Get
        Set(value As KsTcpClientCheckConnectionDelegate)
            _dlgtChkConn = value
        End Set
    End Property
    Public ReadOnly Property DataTotalSent As Long
        Get
            If _XConn Is Nothing Then
                Return 0
            Else
                Return _XConn.TotalBytesSent
            End If
        End Get
    End Property
    Public ReadOnly Property DataTotalReceive As Long
        Get
            If _XConn Is Nothing Then
                Return 0
            Else
                Return _XConn.TotalBytesReceived
            End If
        End Get
    End Property
    Public ReadOnly Property RequestCounter As Long
        Get
            Return _ReqCount
        End Get
    End Property
    Public ReadOnly Property LastTransmit As DateTime
        Get
            If _XConn IsNot Nothing Then
                Return _XConn.LastTransmission
            Else
                ' Before any connection object exists, the creation time of this instance is
                ' returned.
                Return _InitTime
            End If
        End Get
    End Property
    Public Property IntervAutoInfo As Int32
        Get
            Return _AutoConnInfoInterv
        End Get
        Set(value As Int32)
            ' Values below 2 disable the automatic info request. For example, 1 becomes 0, while 5
            ' means every 5 seconds of idle time.
            If value < 2 Then
                value = 0
            End If
            _AutoConnInfoInterv = value
        End Set
    End Property
    Public Property IntervAutoPing As Int32
        Get
            Return _AutoPingInterv
        End Get
        Set(value As Int32)
            ' Values below 2 disable auto-ping. For example, 1 becomes 0, while 5 pings after more
            ' than 5 idle seconds.
            If value < 2 Then
                value = 0
            End If
            _AutoPingInterv = value
        End Set
    End Property
    ''' <summary>
    ''' Get and set the SendTimeOut
    ''' </summary>
    ''' <value>The time out in miliseconds. Range: 0 to 60000 (60 sec.)</value>
    ''' <returns>SendTimeOut (in ms)</returns>
    ''' <remarks>The send time out is used for the socket send-operations</remarks>
    Public Property SendTimeOut As Int32
        Get
            Return _SendTimeOut
        End Get
        Set(value As Int32)
            ' The value is clamped to 0..60000 ms, for example -5 to 0 and 70000 to 60000, and is
            ' applied at once to an existing connection.
            If value < 0 Then
                value = 0
            ElseIf value > 60000 Then
                value = 60000
            End If
            _SendTimeOut = value
            If Not _XConn Is Nothing Then
                _XConn.SendTimeOut = _SendTimeOut
            End If
        End Set
    End Property
    ''' <summary>
    ''' Get and set the ReceiveTimeOut
    ''' </summary>
    ''' <value>The time in miliseconds. Range: 0 to 60000 (60 sec.)</value>
    ''' <returns>ReceiveTimeOut (in ms)</returns>
    ''' <remarks>The receive time out is used for the socket receive-operations</remarks>
    Public Property RecvTimeOut As Int32
        Get
            Return _RecvTimeOut
        End Get
        Set(value As Int32)
            ' The value is clamped to 0..60000 ms and is applied at once to an existing
            ' connection.
            If value < 0 Then
                value = 0
            ElseIf value > 60000 Then
                value = 60000
            End If
            _RecvTimeOut = value
            If Not _XConn Is Nothing Then
                _XConn.ReceiveTimeOut = _RecvTimeOut
            End If
        End Set
    End Property
    ''' <summary>
    ''' Get and set the ConnectingTimeOut
    ''' </summary>
    ''' <value>The time in miliseconds. Range: 0 to 60000 (60 sec.)</value>
    ''' <returns>ConnectingTimeOut (in ms)</returns>
    ''' <remarks>The conneting time-out is used to detect possible connection problems.
    ''' The time-out is used to wait for a connect-attempt (albeit without success)
    ''' as long as the specified time in the property "ConnectingTimeOut".</remarks>
    Public Property ConnTimeOut As Int32
        Get
            Return _ConnTimeOut
        End Get
        Set(value As Int32)
            ' The value is clamped to 0..60000 ms. It reaches the connection only while a
            ' connection object exists.
            If value < 0 Then
                value = 0
            ElseIf value > 60000 Then
                value = 60000
            End If
            _ConnTimeOut = value
            If Not _XConn Is Nothing Then
                _XConn.ConnectingTimeOut = _ConnTimeOut
            End If
        End Set
    End Property
    ''' <summary>
    ''' Get and set the Data-TimeOut for the KS-BPM
    ''' </summary>
    ''' <value>The time in miliseconds. Range: 0 to 120000 (120 sec.)</value>
    ''' <returns>Data-TimeOut (in ms)</returns>
    ''' <remarks>The receive time out is used for the request/response operations</remarks>
    Public Property DataTimeOut As Int32
        Get
            Return _DataTimeOut
        End Get
        Set(value As Int32)
            ' The value is clamped to 0..120000 ms. It is used only by the receive loop and is
            ' never given to the connection.
            If value < 0 Then
                value = 0
            ElseIf value > 120000 Then
                value = 120000
            End If
            _DataTimeOut = value
        End Set
    End Property
    Public Property FireEvents As Boolean
        Get
            Return _FireEvents
        End Get
        Set(value As Boolean)
            _FireEvents = value
        End Set
    End Property
    Public Property MsgSendEvt As String
        Get
            Return _SendMsg
        End Get
        Set(value As String)
            ' Null is stored as an empty string. An empty message is replaced by a default text
            ' when progress is reported.
            _SendMsg = String.Empty & value
        End Set
    End Property
    Public Property MsgRecvEvt As String
        Get
            Return _RecvMsg
        End Get
        Set(value As String)
            _RecvMsg = String.Empty & value
        End Set
    End Property
    Public WriteOnly Property ResultHandleDelegate As KsHttpAppClnt2ResultHandler
        Set(value As KsHttpAppClnt2ResultHandler)
            _ResultHandler = value
        End Set
    End Property
#End Region
#Region "Methodes"
    ''' <summary>
    ''' Connect to the server on the defined BaseURL (this method is basicly for initial connections. Furthermore 
    ''' the implementation should disconnect all other connections to the previous missing target-link BaseURL).
    ''' </summary>
    ''' <param name="BaseURL">The base link to the server (i.e. "http://localhost:8080")</param>
    ''' <returns>TRUE if successful; FALSE otherwise</returns>
    Public Function ConnectServer(ByVal BaseURL As String) As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        Try
            'Initialize Result
            ConnectServer = True
            'Check BaseURL
            BaseURL = (String.Empty & BaseURL).Trim
            ' An empty or blank URL returns False and leaves LinkBase unchanged.
            If String.IsNullOrEmpty(BaseURL) Then
                Return False
            End If
            'Set BaseURL to the connection control
            LinkBase = BaseURL
            'Connect
            ConnectServer = Me.ConnectServer()
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Connect to the server on the defined BaseURL
    ''' Two HTTP-Request are made. With the first (\) the raw connection to the server port will be established.
    ''' With the second requeste (/kscConnInfo) the connection information about this client will be requested
    ''' </summary>
    ''' <returns>TRUE if successful; FALSE otherwise</returns>
    Public Function ConnectServer() As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        Try
            'Initialize Result
            ConnectServer = True
            'Log
            _Logger.AddTrace(sName, "Start connecting server")
            'Vorbereitung aller benötigten Variablen
            Dim tgHost As String
            Dim tgPort As Int32
            Dim isSSL As Boolean
            Dim r1 As New KsHttpRequest
            r1.TotalURI = _LinkBase & "/"
            isSSL = r1.TotalURI.ToUpper.StartsWith("HTTPS://")
            tgHost = r1.CtrlServer
            tgPort = r1.CtrlServerPort
            r1.Dispose()
            'Connect
            Dim tgConnMsg As Boolean
            If _XConn Is Nothing Then
                _XConn = New KsTcpConnection
                With _XConn
                    ' The check type and check delegate are passed on only when the connection
                    ' object is created, so later changes to these properties do not reach an
                    ' existing connection.
                    .ConnCheckType = _ConnCheckType
                    .ConnCheckFunctionDelegate = _dlgtChkConn
                    .ReceiveTimeOut = _RecvTimeOut
                    .ReceiveWaitTime = 250
                    .SendTimeOut = _SendTimeOut
                    ' A newly created connection always uses a fixed 1000 ms connecting time-out
                    ' and a 250 ms receive wait. ConnTimeOut reaches the connection only when set
                    ' while a connection object exists.
                    .ConnectingTimeOut = 1000
                    If Not .Connect(tgHost, tgPort, isSSL) Then
                        Throw New ApplicationException("Connect with """ & tgHost & ":" & tgPort.ToString & """ failed!")
                    End If
                End With
            Else
                With _XConn
                    If Not .IsConnected Then
                        If Not .Connect(tgHost, tgPort, isSSL) Then
                            Throw New ApplicationException("Connect with """ & tgHost & ":" & tgPort.ToString & """ failed!")
                        End If
                    Else
                        ' An open connection is replaced only when the host differs, ignoring
                        ' case, or when the SSL flag or port differs. Otherwise the existing
                        ' connection is reused as is.
                        If Not .Host.ToUpper = tgHost.ToUpper Or .SSL <> isSSL Or .Port <> tgPort Then
                            .Disconnect()
                            If Not .Connect(tgHost, tgPort, isSSL) Then
                                Throw New ApplicationException("Connect with """ & tgHost & ":" & tgPort.ToString & """ failed!")
                            End If
                        End If
                    End If
                End With
            End If
            'Request connectioninfo from Server
            tgConnMsg = False
            ' Reachability is decided by the ping request. Connection info is fetched only when
            ' that ping answered with status 200.
            If ServerAvailable() Then
                _HasConn = True
                tgConnMsg = _MyResp.StatusCode = 200
            End If
            If tgConnMsg Then
                ServerConnState(_ConnState)
            End If
            If _FireEvents Then
                'Variables
                'RaiseEvent
                If Not _ConnState Is Nothing Then
                    Dim tgStart As DateTime = _ConnState.ConnStart
                    Dim tgEnde As DateTime = tgStart.AddSeconds(_ConnState.ConnRemainingDuration)
                    RaiseEvent Connection(Me, New KsTcpConnectEventArgs(_HasConn, tgConnMsg, _ConnState.ConnStart))
                Else
                    RaiseEvent Connection(Me, New KsTcpConnectEventArgs(_HasConn, tgConnMsg))
                End If
            End If
            'Start Worker
            StartWorker()
            'Log
            If _HasConn Then
                _Logger.AddTrace(sName, "Connection established (" & EndpointRemote & ")")
            Else
                _Logger.AddTrace(sName, "Connection to server " & EndpointRemote & " FAILED")
            End If
            'Set Result
            ConnectServer = _HasConn
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            _Logger.AddTrace(sName, "Connection to server " & EndpointRemote & " FAILED")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Disconnect from the server
    ''' </summary>
    ''' <returns>TRUE if successful; FALSE otherwise</returns>
    Public Function Disconnect() As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        Try
            'Initialize Result
            Disconnect = False
            If _XConn Is Nothing Then
                Disconnect = True
            Else
                ' A connection object that exists but is no longer connected is kept, so
                ' ConnectServer can reconnect it with its current settings.
                If Not _XConn.IsConnected Then
                    _Logger.AddTrace(sName, "Disconnected!")
                    Disconnect = True
                Else
                    _XConn.Dispose()
                    _HasConn = False
                    _XConn = Nothing
                    ' Clearing the state tells readers of ConnState that no connection information
                    ' is present.
                    _ConnState = Nothing
                    _Logger.AddTrace(sName, "Disconnected!")
                    Disconnect = True
                End If
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Send a HTTP-Request with the given request-command in this HTTP-Request, the serialized command data is sent in the HTTP-payload
    ''' </summary>
    ''' <param name="Command">The remote access request command</param>
    ''' <param name="Result">Buffer to recevie the remote access result-object</param>
    ''' <returns>Send result, the result buffer and "HasResult" property may indicate which senario is present</returns>
    Public Function SendRequest(Command As ProgAcc.KsRemAccCmd, ByRef Result As ProgAcc.KsRemRespObj) As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        Try
            'Initialize
            SendRequest = True
            'Check if the request can be send
            If Command Is Nothing Then
                Return False
            ElseIf IsDisposed Or IsDisposing Then
                Return False
            ElseIf _RqstHndl Then 'If there is currently a request handled (or being send) extend the waiting time
                Dim tStart, tDiff As DateTime
                Dim RequestToLong As Boolean
                tStart = DateTime.UtcNow
                RequestToLong = False
                Do
                    tDiff = DateTime.UtcNow
                    RequestToLong = tDiff.Subtract(tStart).TotalMinutes > 1500
                    Thread.Sleep(20)
                Loop Until _StopWork Or RequestToLong Or Not _RqstHndl
                If _RqstHndl Or _StopWork Or RequestToLong Then
                    Return False
                End If
            End If
            'The request is marked as handled by HandleRequest
            'Prepare the result
            If _MyRqst IsNot Nothing Then
                _MyRqst.Dispose()
                _MyRqst = New KsHttpRequest
            End If
            'Set instance information into the command-object
            SetInstanceDataToProgCmd(Command)
            'Create the HTTP-Request
            Dim tgMsg As KsHttpMessageBase = _MyResp
            Command.SetToHttpObj(tgMsg)
            _MyRqst = DirectCast(tgMsg, KsHttpRequest)
            With _MyRqst
                .TotalURI = LinkBase & LinkExtensionCmdBase  'Define the ("complex") desitination URL for the HTTP-Request
                .Method = KsHttpMethods.Post                 'Define the method for this HTTP-Request
                .Host = .CtrlServer & ":" & .CtrlServerPort  'Set the host-name into the HTTP-Request
                .KeepAlive = True                            'We try to keep the connection open...
                .HeaderValue(KsHttpHeaderFields.UserAgent) = cUsrAgnt
            End With
            'Make the request (send request and receive response)=
            Result = Nothing
            ' Result stays Nothing unless the request succeeds with a 2xx status and the binary
            ' result content type. Every other outcome returns False.
            If HandleRequest() Then
                If HasResult Then
                    If _MyResp.StatusCode > 199 And _MyResp.StatusCode < 300 Then
                        'Response-ContentType is "Application/RemAccResultObj" -> The payload contains a serialized remote access result-object
                        Select Case _MyResp.ContentType
                            Case "xApplication/KsRemRespObj"
                                Return False
                            Case "xApplication/KsRemRespObjbin"
                                Result = New KsRemRespObj
                                tgMsg = _MyResp
                                Return Result.GetFromHttpObj(tgMsg)
                            Case Else
                                Return False
                        End Select
                    Else
                        Return False
                    End If
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Check connection-status between client and KS-SERVER
    ''' </summary>
    ''' <returns></returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ServerPing() As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName
        Dim tgRTO As Int32 = If(_XConn IsNot Nothing, _XConn.ReceiveTimeOut, _RecvTimeOut) 'Define a temporary buffer for _XConn.ReceiveTimeOut
        Dim tgSTO As Int32 = If(_XConn IsNot Nothing, _XConn.SendTimeOut, _SendTimeOut) 'Define a temporary buffer for _XConn.SendTimeOut
        Try
            'Initialize
            ServerPing = True
            'Only when the worker thread isn't runnung ping the worker...
            If _StopWork Or IsDisposed Or IsDisposing Or String.IsNullOrEmpty(_LinkExtPING) Or _RqstHndl OrElse (_XConn Is Nothing OrElse _XConn.IsConnected = False) Then
                Return False
            Else
                StartWorker()
                'Prepare the HTTP-Request
                If _MyRqst IsNot Nothing Then
                    _MyRqst.Dispose()
                End If
                _MyRqst = New KsHttpRequest
                _MyRqst.TotalURI = _LinkBase & _LinkExtPING
                _MyRqst.Method = KsHttpMethods.Get
                'Make the request (send request and receive response)
                If HandleRequest() Then
                    '_MyResp is now a filled in instance of the HTTP-response
                    Return _MyResp.StatusCode = 200
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            Return False
        Finally
            Try
                If Not _XConn Is Nothing Then
                    ' The previous time-outs are restored in Finally, so a failed ping leaves the
                    ' connection settings as they were.
                    _XConn.ReceiveTimeOut = tgRTO 'Restore _XConn.ReceiveTimeOut
                    _XConn.SendTimeOut = tgSTO 'Restore _XConn.SendTimeOut
                Else
                    'Nothing to restore
                End If
            Catch ex2 As Exception

            End Try
        End Try
    End Function
    ''' <summary>
    ''' Check if the Server-SVC is available
    ''' </summary>
    ''' <returns></returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ServerAvailable() As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName
        Dim tgRTO As Int32 = RecvTimeOut 'Define a temporary buffer for _XConn.ReceiveTimeOut
        Dim tgSTO As Int32 = SendTimeOut 'Define a temporary buffer for _XConn.SendTimeOut
        Try
            'Initialize
            ServerAvailable = True
            ' While another request is running the server is taken as available without sending
            ' anything.
            If _RqstHndl Then
                Return True
            ElseIf _StopWork Or IsDisposed Or IsDisposing Or String.IsNullOrEmpty(_LinkExtPING) OrElse (_XConn Is Nothing OrElse _XConn.IsConnected = False) Then
                Return False
            Else
                StartWorker()
                'Prepare the HTTP-Request
                If _MyRqst IsNot Nothing Then
                    _MyRqst.Dispose()
                End If
                _MyRqst = New KsHttpRequest
                _MyRqst.TotalURI = _LinkBase & _LinkExtPING
                _MyRqst.Method = KsHttpMethods.Get
                'Make the request (send request and receive response)
                Return HandleRequest()
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            Return False
        Finally
            Try
                If Not _XConn Is Nothing Then
                    ' Restoring through the properties clamps the values to 0..60000 and also
                    ' writes the stored fields, not only the connection.
                    RecvTimeOut = tgRTO 'Restore _XConn.ReceiveTimeOut
                    SendTimeOut = tgSTO 'Restore _XConn.SendTimeOut
                Else
                    'Nothing to restore
                End If
            Catch ex2 As Exception

            End Try
        End Try
    End Function
    Public Function ServerConnState(ByRef State As KsTcpConnInfo) As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName
        Dim tgRTO As Int32 = If(_XConn IsNot Nothing, _XConn.ReceiveTimeOut, _RecvTimeOut) 'Define a temporary buffer for _XConn.ReceiveTimeOut
        Dim tgSTO As Int32 = If(_XConn IsNot Nothing, _XConn.SendTimeOut, _SendTimeOut) 'Define a temporary buffer for _XConn.SendTimeOut
        Try
            'Initialize
            ServerConnState = True
            State = Nothing
            'Only when the worker thread isn't runnung ping the worker...
            If _StopWork Or IsDisposed Or IsDisposing Or String.IsNullOrEmpty(_LinkExtConnInfo) Or _RqstHndl Or Not IsConnected Then
                Return False
            Else
                StartWorker()
                'Prepare the HTTP-Request
                If _MyRqst IsNot Nothing Then
                    _MyRqst.Dispose()
                End If
                _MyRqst = New KsHttpRequest
                _MyRqst.TotalURI = _LinkBase & _LinkExtConnInfo
                _MyRqst.Method = KsHttpMethods.Get
                'Make the request (send request and receive response)
                If HandleRequest() Then
                    '_MyResp is now a filled in instance of the HTTP-response
                    If _MyResp.StatusCode = 200 Then
                        ' The content type is compared case-insensitively.
                        If _MyResp.ContentType.ToLower.Equals("xApplication/KsTcpConnInfo".ToLower) Then
                            Dim tgData As Byte() = Nothing
                            If _MyResp.GetPayLoad(tgData) Then
                                State = New KsTcpConnInfo
                                ' A payload that cannot be deserialized yields Nothing in State
                                ' instead of a partly filled object.
                                If Not State.FromData(tgData, 0, tgData.Length) Then
                                    State = Nothing
                                    Throw New ApplicationException("Deserialize of conn-info FAILED!")
                                End If
                            Else
                                Throw New ApplicationException("Can not read payload!")
                            End If
                        Else
                            Throw New ApplicationException("Wrong response-contenttype (""" & _MyResp.ContentType & """)")
                        End If
                    Else
                        Throw New ApplicationException("Wrong response-status (" & _MyResp.StatusCode.ToString & " - " & _MyResp.StatusMsg & ")")
                    End If
                Else
                    Throw New ApplicationException("Requesthandling FAILED!")
                End If
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            State = Nothing
            Return False
        Finally
            Try
                If Not _XConn Is Nothing Then
                    ' The previous time-outs are restored in Finally, whatever the outcome of the
                    ' request.
                    _XConn.ReceiveTimeOut = tgRTO 'Restore _XConn.ReceiveTimeOut
                    _XConn.SendTimeOut = tgSTO 'Restore _XConn.SendTimeOut
                Else
                    'Nothing to restore
                End If
            Catch ex2 As Exception

            End Try
        End Try
    End Function
    ''' <summary>
    ''' Handles all appearing tasks for a request-command. This routine usually will be call by higher level methods!
    ''' </summary>
    ''' <returns>TRUE if successfully send; FALSE otherwise</returns>
    ''' <remarks>"SendRequest" and "ReceiveResponse" will be called within this routine</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Private Function HandleRequest() As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        Dim tgDiscon As Boolean = False
        Try
            'Initialize procedur-call...
            HandleRequest = True
            If _StopWork Or IsDisposed Or IsDisposing Then
                Return True
            End If
            If _RqstHndl Then
                Throw New ApplicationException("Can not handle request. An other request is handled at this moment!")
            End If
            ' The busy flag enforces one request at a time on the single connection. The server
            ' aborts the connection on parallel requests.
            _RqstHndl = True
            _HasResult = False
            If SendRequest() Then
                'Handel / receive response
                If ReceiveResponse() Then
                    _HasResult = True
                Else
                    tgDiscon = True
                End If
            Else
                tgDiscon = True
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            HandleRequest = False
            tgDiscon = True
        Finally
            ' Handle failing communication -> it can not be earlier because variables may must be changed to handle events
            If tgDiscon AndAlso _XConn IsNot Nothing Then
                ' Any failure in sending or receiving disposes and drops the connection, so
                ' ConnectServer builds a new one. Afterwards IsConnected is False and the worker
                ' reports the change.
                _XConn.Dispose()
                _XConn = Nothing
            End If
            ' The busy flag is cleared in Finally, so an exception during send or receive does not
            ' block every later request.
            _RqstHndl = False
        End Try
    End Function
    ''' <summary>
    ''' Send a HTTP-message to the server
    ''' </summary>
    ''' <returns>TRUE if successfully send; FALSE otherwise</returns>
    Private Function SendRequest() As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        'Initialize Result
        SendRequest = True
        Dim tgSendFail As Boolean = False
        Try
            If _StopWork Or IsDisposed Or IsDisposing Then
                Return True
            End If
            ' Chunked sending is chosen when either the request control flag or the
            ' Transfer-Encoding header asks for it. The header is compared case-insensitively.
            Dim tgChunked As Boolean = _MyRqst.CtrlChunked Or _MyRqst.HeaderValue(KsHttpHeaderFields.TransferEncoding).ToLower.Equals("chunked")
            ' Buffer of cBffSize bytes (&H2800 = 10240). The same size limits every send read and
            ' every chunk.
            Dim btData(-1 + cBffSize) As Byte
            Dim btCount As Int32 = 0
            Dim rgPrgr As New KsHttpChnkPrgr
            'Initialize ChunkData (Main-HTTP-Status Callback)
            If String.IsNullOrEmpty(_SendMsg) Then
                rgPrgr.Message = "senden ..."
            Else
                rgPrgr.Message = _SendMsg.Trim
            End If
            _MyRqst.HeaderValue(KsHttpHeaderFields.UserAgent) = _HttpUsrAgent
            _MyRqst.DontSaveData = False
            'Send
            If tgChunked Then
                'Prepare & Send the header (read 'til byte \r\n\r\n) (Standard HTTP message think different!)
                Dim btHead() As Byte = _MyRqst.GetHeaderData(False)
                ' The progress maximum counts only the header and the content length, not the
                ' chunk size lines and line ends. For example, a 20000-byte payload with a
                ' 300-byte header reports a maximum of 20300.
                rgPrgr.MaxI64 = _MyRqst.ContentLenI64 + btHead.Length
                rgPrgr.MinI64 = 0
                If Not _XConn.SendData(btHead) Then
                    'An error while sending...
                    tgSendFail = True
                Else
                    'Update transfer-status
                    rgPrgr.ValI64 += btHead.Length
                    'Send the payload chunk wise (chunked transfer encoding) or "as is" (transfer encoding NULL or not set or not "chunked")
                    Dim tgLen As Long = 0
                    Dim tgChnkSizC As String = String.Empty
                    Dim tgEnc As New ASCIIEncoding
                    ' The loop ends on the first read shorter than the buffer, so a payload that
                    ' is an exact multiple of 10240 bytes needs one more read that returns 0
                    ' bytes.
                    Do
                        If _MyRqst.GetPayLoad(btData, tgLen, cBffSize, btCount) Then
                            'Update transfer-position
                            tgLen += btCount
                            'Prepare size countieren of sending chunk
                            tgChnkSizC = btCount.ToString("X") & vbCrLf
                            'Send chunksize + \r\n
                            If _XConn.SendData(tgEnc.GetBytes(tgChnkSizC)) Then
                                'Send data
                                If _XConn.SendData(btData, 0, btCount) Then
                                    'Update transfer-status-handler (chunk wise)
                                    rgPrgr.ValI64 += btCount
                                    If _XConn.SendData(New Byte() {13, 10}) Then
                                        'Set event-status
                                        Me.EventControlProgress(New KsHttpChnkPrgsEventArgs(2, rgPrgr))
                                    Else
                                        'Send failed
                                        tgSendFail = True
                                    End If
                                Else
                                    'Send failed
                                    tgSendFail = True
                                End If
                            Else
                                'Send failed
                                tgSendFail = True
                            End If
                        Else
                            'Get payload chunk failed
                            tgSendFail = True
                        End If
                    Loop Until btCount < cBffSize Or _StopWork Or IsDisposed Or IsDisposing Or tgSendFail
                    ' A last read of 0 bytes has already gone out inside the loop as a zero-size
                    ' chunk, which ends the chunked body. The closing sequence is therefore added
                    ' only after a non-empty final chunk, and only when the send was neither
                    ' stopped nor failed.
                    If btCount > 0 And Not _StopWork And Not IsDisposed And Not IsDisposing And Not tgSendFail Then
                        'Last chunk
                        If Not _XConn.SendData(New Byte() {&H30, &HD, &HA, &HD, &HA}) Then
                            'Send failed
                            tgSendFail = True
                        End If
                    End If
                End If
            Else
                'Full-Content stream...
                If _MyRqst.GenerateRawData(False, False) Then
                    rgPrgr.MaxI64 = _MyRqst.CtrlRawLength
                    rgPrgr.MinI64 = 0
                    Do
                        If _MyRqst.GetData(btData, 0, cBffSize, btCount) Then
                            'Update transfer-state
                            If _XConn.SendData(btData, 0, btCount) Then
                                rgPrgr.ValI64 += btCount
                                Me.EventControlProgress(New KsHttpChnkPrgsEventArgs(2, rgPrgr))
                            Else
                                'Send failed
                                tgSendFail = True
                            End If
                        Else
                            'Couldn't generate chunk
                            tgSendFail = True
                        End If
                    Loop Until btCount < cBffSize Or _StopWork Or IsDisposed Or IsDisposing Or tgSendFail
                Else
                    'Couldn't generate content
                    tgSendFail = True
                End If
            End If
            If tgSendFail Then
                'Error while sending
                SendRequest = False
                _Logger.AddException(sName, "Can not send data. Connection maybe broken ...", "Transmission-Error")
            Else
                'Everything is fine
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            SendRequest = False
        End Try
        ' A stop request or a failed send closes the connection, even when the failure was only
        ' logged.
        If _StopWork Or tgSendFail Then
            _XConn.Disconnect()
        End If
    End Function
    ''' <summary>
    ''' Receive a HTTP-request to the server
    ''' </summary>
    ''' <returns>TRUE if successfully send; FALSE otherwise</returns>
    Private Function ReceiveResponse() As Boolean
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        'Initialize Result
        ReceiveResponse = True
        Dim tgError As Boolean = False
        Try
            If _StopWork Or IsDisposed Or IsDisposing Then
                Return True
            End If
            'Initialize global vars
            If _MyResp IsNot Nothing Then
                _MyResp.Dispose()
            End If
            _MyResp = New KsHttpResponse
            _MyResp.DelegateProgressData64 = AddressOf EventControlRespInp
            _MyResp.DontSaveData = False 'Save all received data into _MyResp (and process the raw message internal)
            'Variables
            Dim tgBuffer(-1 + cBffSize) As Byte
            Dim tgLen As Int32 = 0
            Dim tgSum As Long = 0
            'Define the message for progress report
            Dim s As String = _RecvMsg
            If String.IsNullOrEmpty(s) Then
                s = "empfangen ..."
            End If
            'Handle the incoming message
            Dim tgBffr As Date = DateTime.UtcNow
            Dim tgTimeOut As Boolean
            Do
                If _XConn.ReceiveData(tgBuffer, 0, tgLen) Then
                    'Loop / handle all incoming traffic
                    If tgLen > 0 Then
                        If _MyResp.AddData(tgBuffer, tgLen) Then
                            'Location/CTRL size of header...
                            tgSum += tgLen
                            If _MyResp.CtrlHeaderReceived Then
                                ' Progress for non-chunked responses is reported from here against
                                ' the content length. Chunked responses report through the
                                ' progress delegate set on _MyResp instead.
                                If Not _MyResp.HeaderValue(KsHttpHeaderFields.TransferEncoding).ToLower.Equals("chunked") Then
                                    'Only for "old" messages we can handle the progress in this routin.. chunked messages will handled in "chunk-callbacks"
                                    Dim tgAbort As Boolean = False
                                    Me.EventControlRespInp(Me, 2, 0, _MyResp.ContentLenI64, tgSum, s, tgAbort)
                                    _StopWork = _StopWork Or tgAbort
                                End If
                            Else
                                'Header processing still running ...
                            End If
                        Else
                            'The package is invalid, the processing procedur reported a severe error!
                            tgError = True
                        End If
                    ElseIf tgLen = 0 Then
                        'Currently no data received
                        'Nothing to do
                    End If
                Else
                    'Communication error...
                    tgError = True
                End If
                'Set status-vars to handle comunication problems
                tgTimeOut = CInt(DateTime.UtcNow.Subtract(_XConn.LastTransmission).TotalMilliseconds) > _DataTimeOut
            Loop Until _MyResp.DataComplete Or _StopWork Or tgError Or IsDisposed Or IsDisposing Or tgTimeOut Or _MyResp.CtrlAbortRequest
            'handling timeouts of the transmission (the KS-BPM can not send data in the default time slot)
            If tgTimeOut Then
                'Time out
                Throw New ApplicationException("Data-timeout (after " & _DataTimeOut.ToString("#,##0") & " ms). Connection maybe broken ...")
            End If
            'handle connection problems
            If tgError Then
                ReceiveResponse = False
                _Logger.AddException(sName, "Can not receive data. Connection maybe broken ...", "Transmission-Error")
            End If
            ' An abort set by a progress handler through the response closes the connection, so
            ' the rest of the response is never read.
            If _MyResp.CtrlAbortRequest Then
                ReceiveResponse = False
                _Logger.AddTrace(sName, "Abort requested by user. Will close connection!")
                _XConn.Disconnect()
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            tgError = True
            ReceiveResponse = False
        End Try
        ' A stop request or a receive error closes the connection so the next request does not
        ' read leftovers of this response.
        If _StopWork Or tgError Then
            _XConn.Disconnect()
        End If
    End Function
    Private Sub EventControlIsConn()
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        Try
            'Exit procedur if nothing to do
            If Not _FireEvents Or (IsDisposed Or IsDisposing Or _StopWork) Then
                Exit Sub
            End If
            'Check connection state and initialize event-var
            Dim EvtArg As KsTcpConnectEventArgs = Nothing
            If _XConn Is Nothing Then
                'Not "_IsConn"
                EvtArg = New KsTcpConnectEventArgs(False)
            Else
                EvtArg = New KsTcpConnectEventArgs(_XConn.IsConnected)
            End If
            'Raise the event
            RaiseEvent Connection(Me, EvtArg)
            ' An event handler can stop all work by setting Abort. Once set, _StopWork stays set
            ' because it is only ever combined with Or.
            _StopWork = _StopWork Or EvtArg.Abort
        Catch ex As Exception
            _Logger.AddException(sName, ex)
        End Try
    End Sub
    Private Sub EventControlProgress(ByRef EvtArg As KsHttpChnkPrgsEventArgs)
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        Try
            'Exit procedur if nothing to do
            If (Not _FireEvents Or (IsDisposed Or IsDisposing Or _StopWork)) And Not _XConn Is Nothing Then
                Exit Sub
            ElseIf Not _XConn.IsConnected Then
                'Not connected, nothing to report
            Else
                'Raise the event
                RaiseEvent Progress(Me, EvtArg)
                ' A progress handler can stop the current transfer and the worker by setting
                ' Abort. The flag is combined with Or so it is never cleared here.
                _StopWork = _StopWork Or EvtArg.Abort
            End If
        Catch ex As Exception
            _Logger.AddException(sName, ex)
        End Try
    End Sub
    Private Sub EventControlRespInp(ByVal Sender As Object, Index As Int32, Min As Int64, Max As Int64, Value As Int64, Message As String, ByRef Abort As Boolean)
        Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
        Try
            'Prepare event
            Dim evt As KsHttpChnkPrgr
            evt = New KsHttpChnkPrgr
            evt.MinI64 = Min
            evt.MaxI64 = Max
            evt.ValI64 = Value
            evt.Message = Message
            'Raise the event
            Dim ea As New KsHttpChnkPrgsEventArgs(Index, evt)
            EventControlProgress(ea)
            'Set "Abort-control-var"
            Abort = ea.Abort
        Catch ex As Exception
            _Logger.AddException(sName, ex)
        End Try
    End Sub
#Region "Communication-Worker"
    Private Sub StartWorker()
        Try
            'Check if thread exists...
            If _MyThread Is Nothing Then
                ' A background thread does not keep the process alive when the application exits.
                _MyThread = New Thread(AddressOf LoopWorker)
                _MyThread.IsBackground = True
                _MyThread.Start()
                _Logger.AddTrace("Worker-startprocedure finished successful")
            Else
                'already running
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub LoopWorker()
        'Initialize the Log-source (the usually class-name ...)
        Dim sName As String = Common20.KsStdHelper.GetSourceName
        Dim tgError As Boolean = False
        Try
            'Last State of event-var variables
            Dim tgIsConn As Boolean = False
            _HasConn = (Not _XConn Is Nothing AndAlso _XConn.IsConnected)
            Dim tgIsSvrActive As Boolean = False
            Dim tgBffr As Date = DateTime.UtcNow
            Dim tgTmConnRaised As Date = DateTime.UtcNow
            Dim tgTmConnExpiere As Date
            Dim tgTmConnStart As Date = DateTime.UtcNow
            Dim tgTmConnRmDu As Int32 = 0
            Do
                tgIsConn = (Not _XConn Is Nothing AndAlso _XConn.IsConnected)
                ' Connection changes are only tracked while events are on. With FireEvents off,
                ' _HasConn is not updated here.
                If (tgIsConn <> _HasConn) And _FireEvents Then
                    'Connection state has changed...
                    _HasConn = tgIsConn
                    If Not _HasConn Then
                        tgIsSvrActive = False
                    End If
                    RaiseEvent Connection(Me, New KsTcpConnectEventArgs(_HasConn, tgIsSvrActive))
                End If
                If tgIsConn Then
                    'Autoping
                    If _AutoPingInterv > 0 And DateTime.UtcNow.Subtract(_XConn.LastTransmission).TotalSeconds > _AutoPingInterv Then
                        'Working with autoping
                        If ServerPing() Then
                            If Not (_HasConn And tgIsSvrActive) Then
                                'Automatic connection succsess
                                tgIsSvrActive = True
                                _HasConn = True
                                If _FireEvents Then
                                    RaiseEvent Connection(Me, New KsTcpConnectEventArgs(_HasConn, tgIsSvrActive))
                                End If
                            End If
                        Else
                            'Ping failed (or KS-SVC not available)
                            Dim tgSvrCnSt As Boolean = False 'Autoping is on, serverstate is always "inactive"
                            ' After a failed ping the server state is always reported as inactive.
                            ' Reachability is then decided by ServerAvailable, and an event
                            ' follows when either value changed.
                            Dim tgHasConn As Boolean = ServerAvailable()
                            If (tgHasConn <> _HasConn) Or (tgSvrCnSt <> tgIsSvrActive And _FireEvents) Then
                                RaiseEvent Connection(Me, New KsTcpConnectEventArgs(tgHasConn, tgSvrCnSt))
                            End If
                            tgIsSvrActive = tgSvrCnSt
                            _HasConn = tgHasConn
                        End If
                    End If
                    'Autoconninfo
                    If _AutoConnInfoInterv > 0 And DateTime.UtcNow.Subtract(tgBffr).TotalSeconds > _AutoConnInfoInterv Then
                        'Working with autoconninfo
                        Dim tg As KsTcpConnInfo = Nothing
                        If ServerConnState(tg) Then
                            tgTmConnStart = tg.ConnStart
                            tgTmConnExpiere = tgTmConnStart.AddSeconds(tg.ConnMaxDuration)
                            ' The reported expiry is the connection start plus its maximum
                            ' duration, but an earlier session expiry takes its place. For
                            ' example, a start at 10:00 with 3600 s maximum and a session ending
                            ' at 10:30 gives 10:30.
                            If tg.HasSessionData And tgTmConnExpiere > tg.SessionExpiere Then
                                tgTmConnExpiere = tg.SessionExpiere
                            End If
                            ' The event is raised only when the expiry or the remaining duration
                            ' changed since the last raise, so an unchanged state does not repeat
                            ' the event every interval.
                            If _FireEvents And (tgTmConnExpiere <> tgTmConnRaised Or tgTmConnRmDu <> tg.ConnRemainingDuration) Then
                                RaiseEvent Connection(Me, New KsTcpConnectEventArgs(_HasConn, tgIsSvrActive, tgTmConnStart, tgTmConnExpiere))
                            End If
                            tgTmConnRaised = tgTmConnExpiere
                            tgTmConnRmDu = tg.ConnRemainingDuration
                            tgBffr = DateTime.UtcNow
                            Dim btBffr As Byte() = Nothing
                            ' The received state is serialized and loaded into the existing
                            ' _ConnState object under its lock, so code that holds the reference
                            ' from ConnState sees the new values instead of a replaced object.
                            If tg.ToData(btBffr) Then
                                If _ConnState Is Nothing Then
                                    _ConnState = New KsTcpConnInfo
                                End If
                                ' Lock on the shared state object so readers of ConnState do not
                                ' see a half-loaded state.
                                SyncLock _ConnState
                                    _ConnState.FromData(btBffr, 0, btBffr.Length)
                                End SyncLock
                            End If
                        Else
                            ' After a failed info request the timestamp is moved back by half the
                            ' interval, so the next attempt comes after about half the normal
                            ' wait. For example, an interval of 11 gives 11 \ 2 = 5, so the retry
                            ' starts roughly 6 seconds later instead of 11. The stale connection
                            ' state is dropped at the same time.
                            tgBffr = DateTime.UtcNow.AddSeconds(_AutoConnInfoInterv \ 2 * -1)
                            _ConnState = Nothing
                        End If
                    End If
                End If
                ' The 10 ms pause keeps the loop from spinning a full core. State changes are
                ' therefore seen within about 10 ms plus the time of any request made in this
                ' pass.
                Thread.Sleep(10)
            Loop Until Me._StopWork
        Catch ex As Exception
            _Logger.AddException(sName, ex)
            tgError = True
            'Throw the current connection state to not connected
            If _FireEvents Then
                ' A crash of the worker is reported as a lost connection, with a placeholder start
                ' and the current time as the end.
                RaiseEvent Connection(Me, New KsTcpConnectEventArgs(False, False, #1/1/1900#, Now.ToUniversalTime()))
            End If
        End Try
        If tgError AndAlso _XConn IsNot Nothing Then
            _XConn.Disconnect()
        End If
        ' Clearing the thread reference makes IsReady true again, lets StartWorker create a new
        ' worker, and ends the wait in Dispose.
        _MyThread = Nothing
    End Sub
    Private Sub SetInstanceDataToProgCmd(ByRef Cmd As KsRemAccCmd)
        'Routine shall never crash....
        Try
            'User-data
            If Not String.IsNullOrEmpty(UserName) Then
                Cmd.UserName = UserName
            End If
            If Not String.IsNullOrEmpty(UserPwd) Then
                Cmd.UserPwd = UserPwd
            End If
            ' The session ID is always written, even when empty. User name and password are set
            ' only when not empty, so values already in the command are kept.
            Cmd.UserSessionID = _CnnUserSessID
            ' A database ID of -1 means none is known, and the command's own value is kept.
            If _CnnUserDbID > -1 Then
                Cmd.UserDbID = _CnnUserDbID
            End If
            'Client OS-data
            Cmd.ClientOS = My.Computer.Info.OSFullName & " - " & My.Computer.Info.OSVersion & " [" & My.Computer.Info.OSPlatform & "]"
            Cmd.ClientSW = _ClntSftw
            Cmd.ClientVers = _ClntVers.ToString(4)
        Catch ex As Exception
            'Handel problems without LOG / report....
        End Try
    End Sub
#End Region
#End Region
#Region "IDisposable Support"
    Private disposedValue As Boolean 'To detect redundant calls
    Private _Disposing As Boolean = False
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The disposing flag is set before the redundant-call check, so IsDisposing stays True
        ' after the first call.
        _Disposing = True
        If Not Me.disposedValue Then
            Dim sName As String = Common20.KsStdHelper.GetSourceName(_instanceID)
            _Disposing = True   'Mark the current instance as status: disposing
            ' Events are switched off first so no handler runs while the instance is shutting
            ' down.
            _FireEvents = False 'This instance will no longer fire events (not needed anymore)
            ' Setting _StopWork ends the worker loop and the send and receive loops at their next
            ' check.
            _StopWork = True    'ABORT all current working tasks and stop any current action
            If disposing Then
            End If
            'Stop Thread
            If Not _MyThread Is Nothing Then
                'Give the thread 1 second to stop
                Try
                    ' The worker gets 1 second to clear _MyThread. Only then is it aborted,
                    ' followed by a second 1-second wait.
                    Dim TimeOut As Date = DateTime.UtcNow
                    Do
                        Thread.Sleep(10) 'Intervall to check
                    Loop Until (_MyThread Is Nothing) Or DateTime.UtcNow.Subtract(TimeOut).TotalMilliseconds > 1000
                    If Not _MyThread Is Nothing Then
                        'Second try
                        _Logger.AddTrace(sName, "Can't stop thread after 1 second! Try to abort!")
                        Try
                            _MyThread.Abort()
                            TimeOut = DateTime.UtcNow
                            Do
                                Thread.Sleep(10) 'Intervall to check
                            Loop Until (_MyThread Is Nothing) Or DateTime.UtcNow.Subtract(TimeOut).TotalMilliseconds > 1000
                            If _MyThread Is Nothing Then
                                _Logger.AddTrace(sName, "Http-Client stopped at second try!")
                            Else
                                _Logger.AddTrace(sName, "Not able to stop Http-APP-Client at second try (abort!)!")
                            End If
                        Catch ex As Exception
                            _Logger.AddException(sName & ".StopThread2", ex)
                        End Try
                    Else
                        _Logger.AddTrace(sName, "Http-APP-Client stopped!")
                    End If
                Catch ex As Exception
                    _Logger.AddException(sName & ".StopThread", ex)
                End Try
            End If
            'Close connection
            If Not _XConn Is Nothing Then
                ' The connection and the message objects are disposed only after the worker
                ' stopped or the waits ran out.
                _XConn.Dispose()
            End If
            If Not _MyResp Is Nothing Then
                _MyResp.Dispose()
            End If
            If Not _MyRqst Is Nothing Then
                _MyRqst.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me.disposedValue
        End Get
    End Property
    Public ReadOnly Property IsDisposing As Boolean
        Get
            Return Me._Disposing
        End Get
    End Property
#End Region
End Class
