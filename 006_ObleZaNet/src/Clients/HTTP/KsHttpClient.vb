#Region "Imports"

Imports ObleZa.Net.Data.Http
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.Logging.Server
Imports ObleZa.Net.TCP
Imports ObleZa.Common20
#End Region

Namespace Clients.HTTP
  ''' <summary>Base implementation of a HTTP-Client</summary>
  Partial Public Class KsHttpClient
    Inherits Object
    Implements IDisposable

#Region "    Constants"
    ''' <summary>Default buffer-size</summary>
    Private Const cBffSize As Integer = 10240                  ' Buffer-size (10 KB)

    ''' <summary>Default version of client</summary>
    Private Const cCltVers As String = "2.0.0.0"
    ''' <summary>Default software for client</summary>
    Private Const cCltSftw As String = "ORBITAL HTTP Client (II)"
    ''' <summary>Default name for the client</summary>
    Private Const cUsrAgnt As String = cCltSftw & " Vers.: " & cCltVers

    ''' <summary>Mask for stop of transmitting threads (IsTransmitting)</summary>
    Private Const cThrdStopMask As Integer = Threading.ThreadState.Stopped Or
                               Threading.ThreadState.Unstarted Or
                               Threading.ThreadState.Suspended Or
                               Threading.ThreadState.Aborted            ' = 344
#End Region
#Region "    Properties"
    ''' <summary>The AppLogger for this Class</summary>
    Private _Logger As KsCombinedLogWrapper

    ''' <summary>Flag to stop working-thread</summary>
    Private _StopWork As Boolean
    ''' <summary>Reference to my own (working)-thread</summary>
    Private _MyThread As Threading.Thread
    ''' <summary>Referece to my own (sync-working)-thread</summary>
    Private _MyAsyncThread As Threading.Thread
    ''' <summary>Unique ID of this server - key to connection-store</summary>
    Private _instanceID As String

    ''' <summary>Connection-data if set</summary>
    Private _TcpCnnData As IKsTcpConnData
    ''' <summary>TCP-connection</summary>
    Private _xConn As KsTcpConnection
    ''' <summary>Version which should be used by tcp-receiver of this client class</summary>
    Private _xConnRecVers As Integer
    ''' <summary>Time to wait between checks if received data isn't complete yet - this value is in [ms]</summary>
    Private _LoopWaitTime As Integer
    ''' <summary>Time to wait after data is received and additionally data is already received - this value is in [ms]</summary>
    Private _LoopOkWaitTime As Integer
    ''' <summary>Information for connection auto-reconnect by middle-check</summary>
    Private _AutoReconn As Boolean
    ''' <summary>Information if connection hat ever been established after starting client (auto-reconn-Feature)</summary>
    Private _HadConn As Boolean
    ''' <summary>Information if transmitting is active</summary>
    Private _IsTransmitting As Boolean
    ''' <summary>UTC-TimeStamp for last time an action during transmitting (Received/Sent) is done</summary>
    Private _LastTransmit As DateTime
    ''' <summary>TimeOut in [MilliSeconds] for  Http-TCP-Connections</summary>
    Private _HttpTimeout As Integer
    ''' <summary>Information if Threads will fire Events</summary>
    Private _FireEvents As Boolean
    ''' <summary>Function for progress-event handling</summary>
    Private _dlgtEvtCtrlPrg As KsHttpCrntPrgrHandler64
    ''' <summary>Function for handling of incoming data</summary>
    Private _dlgtCrntData As KsHttpCrntDataHandler
    ''' <summary>Delegate to handle client-connection-state</summary>
    Private _DlgtConnState As KsHttpClientConnStateDelegate
    ''' <summary>Information if is fast request (get aborted when connection is lost)</summary>
    Private _IsFastRqst As Boolean
    ''' <summary>Stop current Send/Receive</summary>
    Private _Abort As Boolean
    ''' <summary>Stop current thread</summary>
    Private _AbortThread As Boolean
    ''' <summary>Current state of connection</summary>
    Private _MyState As KsHttpConnStates
    ''' <summary>Information for all requests contains keepa live (from first)</summary>
    Private _ConnKeepOpen As Boolean
    ''' <summary>Next time try to do requests (retry-timeput)</summary>
    Private _NextPingDate As DateTime
    ''' <summary>Ping after connect - I think not needed for HTTP</summary>
    Private _PingAfterConnect As Boolean
    ''' <summary>Next time a connection could be established (retry-timeout)</summary>
    Private _NextRetryPossible As DateTime
    ''' <summary>Use minimum-ping for ping-timeout</summary>
    Private _UsePingShortest As Boolean
    ''' <summary>Currently used HTTP-TimeOut */depends on kind of request/response; e.g. raw data */</summary>
    Private _CrntUsedHttpTimeOut As Integer

    ''' <summary>User-Agent like speciefied through tcp-connect-data OR
    ''' <c>Private Const cUsrAgnt As String = cCltSftw & " Vers.: " & cCltVers</c>
    ''' </summary>
    Private _UserAgent As String
    ''' <summary>Timestamp when connecton will expire (maybe for automatic-disconnect)</summary>
    Private _ConnExpireDate As DateTime
    ''' <summary>Date of beginning of connection</summary>
    Private _ConnStartDate As DateTime
    ''' <summary>Time-interval in [s] to check if connection is still ok (to reconnect or auto-disconnect)</summary>
    Private _ConnCheckInterv As Integer

    ''' <summary>Last RetCode of PING-Result</summary>
    Private _PingLastRetCode As Integer
    ''' <summary>Last RetMsg of PING-Result</summary>
    Private _PingLastRetMsg As String
    ''' <summary>Last Timestamp when PING was received</summary>
    Private _PingLastRspDte As DateTime
    ''' <summary>Last RetCode of last Response</summary>
    Private _RespLastRetCode As Integer
    ''' <summary>Last RetMsg of last Response</summary>
    Private _RespLastRetMsg As String
    ''' <summary>Last Timestamp when last Response was received</summary>
    Private _RespLastRspDte As DateTime
    ''' <summary>Last RequestType</summary>
    Private _LastRequestType As String

    ''' <summary>Delegate for function to generate PING-request-data </summary>
    Private _dlgtGetPingRequest As KsHttpClientPingDataGeneratorDelegate

    ''' <summary>Current Request via <c>SendRequestAsync</c></summary>
    Private _thrdRqst As KsHttpRequest
    ''' <summary>Current Response via <c>SendRequestAsync</c></summary>
    Private _thrdResp As KsHttpResponse
    ''' <summary>Delegate for client result</summary>
    Private _thrdResultDlgt As KsHttpRequestReady2Delegate

    ''' <summary>Delegate for function to check if connection is still open</summary>
    Private _dlgtChkConn As KsTcpClientCheckConnectionDelegate
    ''' <summary>Type of check when CheckConnection is called</summary>
    Private _ConnCheckType As Integer

#End Region

    ''' <summary>Event when state of the connection changed</summary>
    ''' <remarks>Eventdata: (<c>KsHttpClientStateChangedEvent...</c>)</remarks>
    Public Event StateChanged As KsHttpClientStateChangedEventHandler
    ''' <summary>Progress-Event for chunked data and single files (download + upload)</summary>
    Public Event Progress As KsHttpChnkPrgsEventHandler

    ''' <summary>Version to use by TCP-Receiver of this client</summary>
    Public Property TcpReceiverVers() As Integer
        Get
            Return _xConnRecVers
        End Get
        Set(ByVal value As Integer)
            _xConnRecVers = value
        End Set
    End Property
    ''' <summary>
    ''' Time to wait between checks if received data isn't complete yet
    ''' </summary>
    ''' <remarks>This value is in [ms]</remarks>
    Public Property TcpLoopWaitTime() As Integer
        Get
            Return _LoopWaitTime
        End Get
        Set(ByVal value As Integer)
            ' The wait is kept at 1 ms or more so that the no-data poll while receiving does not
            ' spin.
            If value < 1 Then value = 1
            _LoopWaitTime = value
        End Set
    End Property
    ''' <summary>
    ''' Time to wait after data is received and additionally data is already received
    ''' </summary>
    ''' <remarks>This value is in [ms]</remarks>
    Public Property TcpLoopOkWaitTime() As Integer
        Get
            Return _LoopOkWaitTime
        End Get
        Set(ByVal value As Integer)
            ' Zero is allowed here and means no pause after a successful read.
            If value < 0 Then value = 0
            _LoopOkWaitTime = value
        End Set
    End Property

    ''' <summary>Local Endpoint</summary>
    Public ReadOnly Property DbgEPLoc() As String
        Get
            Try
                If _xConn IsNot Nothing Then Return _xConn.DbgEPLoc
                Return """ncc"""
            Catch ex As Exception
                Return """./.c"""
            End Try
        End Get
    End Property
    ''' <summary>Remote Endpoint</summary>
    Public ReadOnly Property DbgEPRem() As String
        Get
            Try
                If _xConn IsNot Nothing Then Return _xConn.DbgEPRem
                Return """ncc"""
            Catch ex As Exception
                Return """./.c"""
            End Try
        End Get
    End Property

    ''' <summary>Get or Set the tcp-data</summary>
    Public Property ConnData() As IKsTcpConnData
        Get
            Return _TcpCnnData
        End Get
        Set(ByVal value As IKsTcpConnData)
            _TcpCnnData = value
        End Set
    End Property

    ''' <summary>Current selected LogEngine for simple-app-logging</summary>
    Public Property LogEngSimpleApp() As KsSimpleAppLogger
        Get
            Return _Logger.LogEngine
        End Get
        Set(ByVal value As KsSimpleAppLogger)
            _Logger.LogEngine = value
        End Set
    End Property
    ''' <summary>Current selected LogEngine for server-logging</summary>
    Public Property LogEngServer() As KsSvrLoggerBase
        Get
            Return _Logger.LogServer
        End Get
        Set(ByVal value As KsSvrLoggerBase)
            _Logger.LogServer = value
        End Set
    End Property
    ''' <summary>Current selected LogEngine for standard-logging</summary>
    Public Property LogEngStandard() As KsStandardLogger
        Get
            Return _Logger.LogStandard
        End Get
        Set(ByVal value As KsStandardLogger)
            _Logger.LogStandard = value
        End Set
    End Property

    ''' <summary>If it's set to true |default = true| Events will be fired</summary>
    Public Property FireEvents() As Boolean
        Get
            Return _FireEvents
        End Get
        Set(ByVal value As Boolean)
            _FireEvents = value
        End Set
    End Property

    ''' <summary>Interval in [seconds] after which a connection-clean-up should be checked</summary>
    ''' <remarks>Supported values: 0-5 *where 0 disables check*</remarks>
    Public Property ConnCheckInterv() As Integer
        Get
            Return _ConnCheckInterv
        End Get
        Set(ByVal value As Integer)
            ' The value is clamped to 0–5. For example, 10 becomes 5 and -1 becomes 0, where 0
            ' turns the connection-lost check off.
            Select Case value
                Case Is < 0
                    value = 0
                Case Is > 5
                    value = 5
            End Select
            _ConnCheckInterv = value
        End Set
    End Property
    ''' <summary>When connection expires (then it should be disconnected)</summary>
    ''' <remarks>This value will be converted by set to UTC-Time</remarks>
    Public Property ConnExpireDate() As DateTime
        Get
            Return _ConnExpireDate
        End Get
        Set(ByVal value As DateTime)
            Select Case value.Kind
                Case DateTimeKind.Local
                    value = value.ToUniversalTime
                Case DateTimeKind.Unspecified
                    ' An unspecified time keeps its ticks and is taken as UTC. 12:00 stays 12:00
                    ' UTC and is not shifted as a local time would be.
                    value = New DateTime(value.Ticks, DateTimeKind.Utc)
                Case Else       ' DateTimeKind.Utc
            End Select
            _ConnExpireDate = value
        End Set
    End Property
    ''' <summary>Delegate function to call when connection is checked</summary>
    ''' <remarks>It must be set/created by invoking function <c>KsTcpClientCheckConnectionDelegate</c></remarks>
    Public Property ConnCheckFunctionDelegate() As KsTcpClientCheckConnectionDelegate
        Get
            Return _dlgtChkConn
        End Get
        Set(ByVal value As KsTcpClientCheckConnectionDelegate)
            _dlgtChkConn = value
        End Set
    End Property

    ''' <summary>User Agent to set on request-generation</summary>
    Public Property UserAgent() As String
        Get
            Return _UserAgent
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty makes Nothing safe to Trim. A blank value falls back
            ' to the built-in agent string.
            value = String.Empty & value
            value = value.Trim
            If String.IsNullOrEmpty(value) Then value = cUsrAgnt
            _UserAgent = value
        End Set
    End Property
    ''' <summary>Current state of Connection</summary>
    ''' <value>Flags in <c>KsHttpConnStates</c></value>
    Public ReadOnly Property MyState() As KsHttpConnStates
        Get
            Return _MyState
        End Get
    End Property

    ''' <summary>Information if this instance has generic tcp-connection-data</summary>
    Public ReadOnly Property HasTcpConnData() As Boolean
        Get
            Return _TcpCnnData IsNot Nothing
        End Get
    End Property
    ''' <summary>Generic tcp-connection-data</summary>
    Public ReadOnly Property TcpConnData() As IKsTcpConnData
        Get
            Return _TcpCnnData
        End Get
    End Property

    ''' <summary>Next time a connection/request could retried (depends on retry-overrun)</summary>
    ''' <remarks>Direct check of connection should be handled by <c>Connect()</c></remarks>
    Public ReadOnly Property NextRetryAt() As DateTime
        Get
            Return _NextRetryPossible
        End Get
    End Property
    ''' <summary>Information if should send a PING-request after connection</summary>
    Public Property PingAfterConnect() As Boolean
        Get
            Return _PingAfterConnect
        End Get
        Set(ByVal value As Boolean)
            _PingAfterConnect = value
        End Set
    End Property

    ''' <summary>Information if Ping should use shortest possible timeout of current-timeout/ping-timeout</summary>
    Public Property PingUseShortest() As Boolean
        Get
            Return _UsePingShortest
        End Get
        Set(ByVal value As Boolean)
            _UsePingShortest = value
        End Set
    End Property

    ''' <summary>Information if transmitting is active</summary>
    Public ReadOnly Property IsTransmitting() As Boolean
        Get
            ' Being flagged as transmitting is not enough. The connection must also still be up.
            Return _IsTransmitting AndAlso
                   _xConn IsNot Nothing AndAlso
                   _xConn.IsConnected2
        End Get
    End Property
    ''' <summary>UTC-TimeStamp for last time an action during transmitting (Received/Sent) is done</summary>
    Public ReadOnly Property LastTransmit() As DateTime
        Get
            Return _LastTransmit
        End Get
    End Property
    ''' <summary>TimeOut in [MilliSeconds] for internal TCP-Connections. Changes will be used when next connection is established.</summary>
    Public ReadOnly Property HttpTimeout() As Integer
        Get
            Return _HttpTimeout
        End Get
    End Property
    ''' <summary>TimeOut in [MilliSeconds] which is used for current/last connection</summary>
    ''' <remarks>Value is set after connection is established. While not connected will return value of previous connection (or 0 if first connection)</remarks>
    Public ReadOnly Property HttpTimeoutCurrently() As Integer
        Get
            Return _CrntUsedHttpTimeOut
        End Get
    End Property

    ''' <summary>Current status of working thread</summary>
    Public ReadOnly Property ThreadIsWorking() As Boolean
        Get
            ' A thread counts as working unless Stopped(16), Unstarted(8), Suspended(64) or
            ' Aborted(256) is set; the mask is 344. A background thread in Sleep has state 36
            ' (Background 4 + WaitSleepJoin 32), and 36 And 344 = 0, so it counts as working. This
            ' is also why an aborted thread whose _MyThread reference was never cleared reads as
            ' stopped.
            Return _MyThread IsNot Nothing AndAlso
             (_MyThread.ThreadState And cThrdStopMask) = 0
        End Get
    End Property
    ''' <summary>Current status of async-working thread</summary>
    Public ReadOnly Property ThreadAsyncIsWorking() As Boolean
        Get
            Return _MyAsyncThread IsNot Nothing AndAlso
             (_MyAsyncThread.ThreadState And cThrdStopMask) = 0
        End Get
    End Property

    ''' <summary>Last RetCode of PING-Result</summary>
    Public ReadOnly Property PingLastStatusCode() As Integer
        Get
            Return _PingLastRetCode
        End Get
    End Property
    ''' <summary>Last RetMsg of PING-Result</summary>
    Public ReadOnly Property PingLastStatusMsg() As String
        Get
            Return _PingLastRetMsg
        End Get
    End Property
    ''' <summary>Last Timestamp when PING was received</summary>
    Public ReadOnly Property PingLastResponse() As DateTime
        Get
            Return _PingLastRspDte
        End Get
    End Property
    ''' <summary>Last RetCode of last Response</summary>
    Public ReadOnly Property ResponseLastStatusCode() As Integer
        Get
            Return _RespLastRetCode
        End Get
    End Property
    ''' <summary>Last RetMsg of last Response</summary>
    Public ReadOnly Property ResponseLastStatusMsg() As String
        Get
            Return _RespLastRetMsg
        End Get
    End Property
    ''' <summary>Last Timestamp when last Response was received</summary>
    Public ReadOnly Property ResponseLastResponse() As DateTime
        Get
            Return _RespLastRspDte
        End Get
    End Property
    ''' <summary>Last RequestType</summary>
    Public ReadOnly Property ResponstLastRequestType() As String
        Get
            Return _LastRequestType
        End Get
    End Property


    ''' <summary>Information if tcp-connection-instance is generally connected to remote endpoint</summary>
    ''' <remarks>This doesn't mean that connection is established. It only says that connection-object connected during it's previous lifetime (to any remote endpoint</remarks>
    Public ReadOnly Property HasTcpConnected() As Boolean
        Get
            Return _xConn IsNot Nothing AndAlso
                   _xConn.HasConnected
        End Get
    End Property
    ''' <summary>Information if tcp-connection-instance is generally connected to remote endpoint</summary>
    ''' <remarks>This controls connection by internal function <c>TcpPingconn</c> which sends an empty message 'ping|covenant' without waiting for an response</remarks>
    Public ReadOnly Property IsTcpConnected() As Boolean
        Get
            Return _xConn IsNot Nothing AndAlso
                   _xConn.IsConnected2
            ' 2011.04.10 - Modified to check if is realy connected
        End Get
    End Property

    ''' <summary>Returns total bytes sent by connection or every -1 if account disabled</summary>
    Public ReadOnly Property TcpBytesSent() As Long
        Get
            If _xConn Is Nothing Then Return 0
            Return _xConn.TotalBytesSent
        End Get
    End Property
    ''' <summary>Returns total bytes reveiced by connection or every -1 if account disabled</summary>
    Public ReadOnly Property TcpBytesReceived() As Long
        Get
            If _xConn Is Nothing Then Return 0
            Return _xConn.TotalBytesReceived
        End Get
    End Property

    ''' <summary>Delegate for function to generate PING-request-data</summary>
    ''' <value>With help of invoking function <c>KsHttpClientPingDataGeneratorDelegate</c> sets the delegate-function to to generate PING-request-data</value>
    Public WriteOnly Property dlgtGetPingRequest() As KsHttpClientPingDataGeneratorDelegate
        Set(ByVal value As KsHttpClientPingDataGeneratorDelegate)
            _dlgtGetPingRequest = value
        End Set
    End Property
    ''' <summary>Delegate function to do state-handling in external class (where client is used)</summary>
    ''' <value>With help of invoking function <c>KsHttpClientConnStateDelegate</c> sets the delegate-function to handle client-connection-state through external function</value>
    Public WriteOnly Property dlgtHandleExternStateChange() As KsHttpClientConnStateDelegate
        Set(ByVal value As KsHttpClientConnStateDelegate)
            _DlgtConnState = value
        End Set
    End Property
    ''' <summary>Delegate function which controls progress by thread/eventfired by first level processes (maybe GUI)</summary>
    ''' <remarks>Is involved when receiving/sending-files <c>SendFile()</c>, <c>GetFile()</c>.</remarks>
    Public WriteOnly Property dlgtHandleCurrentData() As KsHttpCrntDataHandler
        Set(ByVal value As KsHttpCrntDataHandler)
            _dlgtCrntData = value
        End Set
    End Property
    ''' <summary>Delegate function which controls progress by thread/eventfired by first level processes (maybe GUI)</summary>
    ''' <remarks>Is involved when receiving/sending-files <c>SendFile()</c>, <c>GetFile()</c>.</remarks>
    Public WriteOnly Property dlgtEventProgress() As KsHttpCrntPrgrHandler64
        Set(ByVal value As KsHttpCrntPrgrHandler64)
            _dlgtEvtCtrlPrg = value
        End Set
    End Property

    ''' <summary>Set it to true so the running functions will stop</summary>
    ''' <remarks>Then the class is going to dispose it will also automatically stop the running task</remarks>
    Public Property StopWork() As Boolean
        Get
            Return _StopWork
        End Get
        Set(ByVal value As Boolean)
            ' The setter only raises the flag; assigning False is ignored.
            If value Then _StopWork = True
        End Set
    End Property


#Region "    Connect/Disconnect"

    ''' <summary>
    ''' Connect with host by specific connect-data without authentification
    ''' </summary>
    ''' <param name="TcpConnData">Interface to connect-data with remoteHost, port and extended propertyFields</param>
    ''' <returns>Boolean: true on success - false on any error</returns>
    Public Function Connect(ByVal TcpConnData As IKsTcpConnData) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)
        Dim GenExcept As Exception

        Try
            Connect = True

            If DoDisposing() Then
                _Logger.AddSysMsg("Connection is doing disposework!", srcNme)
                Return False
            End If
            If _IsTransmitting Then
                _Logger.AddSysMsg("Transmission in progress!", srcNme)
                Return False
            End If

            If TcpConnData Is Nothing Then
                _Logger.AddSysMsg("No valid TCP-connect-data!", srcNme)
                Return False
            End If

            If _TcpCnnData Is Nothing Then
                _TcpCnnData = TcpConnData
            ElseIf Not _TcpCnnData.Equals(TcpConnData) Then
                Disconnect()
                _TcpCnnData = TcpConnData
            End If
            ' With empty parentheses this calls the parameterless overload. It does not read this
            ' function's return value.
            Connect = Connect()

        Catch ex As Exception
            GenExcept = ex
            _Logger.AddError(ex, srcNme)
            Return False
        Finally
            ' Every Return False also sets the return value, so any failed call disposes and
            ' clears the connection object.
            If Not Connect AndAlso _xConn IsNot Nothing Then
                _xConn.Dispose()
                _xConn = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Connect with host by previous set tcp-connection-and login-data without authentification
    ''' </summary>
    ''' <returns>Boolean: true on success - false on any error</returns>
    Public Function Connect() As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)

        Dim ConnectSelf As Boolean = False
        Dim GenExcept As Exception
        Dim HasDurations As Boolean

        Try
            Connect = True

            If DoDisposing() Then
                _Logger.AddSysMsg("Connection is doing disposework!", srcNme)
                Return False
            End If
            If _IsTransmitting Then
                _Logger.AddSysMsg("Transmission in progress!", srcNme)
                Return False
            End If

            If _TcpCnnData Is Nothing Then
                _Logger.AddSysMsg("No valid internal TCP-connect-data!", srcNme)
                Return False
            End If


            If _xConn Is Nothing Then
                ' Without a connection object there is nothing to check, so a new connection is
                ' built.
                Return Me.pvtMakeConnection(False)
            End If

            HasDurations = False

            If _xConn.IsConnected Then
                ' Check if duration of connection expired
                If _ConnExpireDate < DateTime.UtcNow Then
                    _Logger.AddSysMsg("Duration exceeded, will disconnect", srcNme)
                    ' The expiry time is compared in UTC. ConnExpireDate's setter converts values
                    ' for this reason.
                    _xConn.Disconnect()
                    HasDurations = True
                End If
            End If

            ' Host names are compared case-insensitively. A change of host or port always builds a
            ' new connection instead of reusing the old one.
            If (_xConn.Host.ToUpper <> _TcpCnnData.Host.ToUpper) Or (_TcpCnnData.Port <> _xConn.Port) Then
                ' Switching to another host
                _Logger.AddSysMsg("Connection-change!", srcNme)
                If _xConn.IsConnected2 Then
                    _Logger.AddTrace("Close established connection caused by connection-change!", srcNme)
                    _xConn.Disconnect()
                    _xConn.Dispose()
                End If
                Return Me.pvtMakeConnection(False)
            End If


            If Not _xConn.IsConnected2 Then
                ' Try to reconnect a lost connection

                HandleConnState(KsHttpConnStates.Disconnected)
                ' After an expiry disconnect just above, the connection is counted as
                ' intentionally closed. It is not reported as broken or disposed here before
                ' reconnecting.
                If Not HasDurations Then
                    _Logger.AddSysMsg("Previous connection is broken!", srcNme)
                    _xConn.Dispose()
                End If
                Return Me.pvtMakeConnection(False)
            End If

            Return True

        Catch ex As Exception
            GenExcept = ex
            _Logger.AddError(ex, srcNme)
            Return False
        Finally
            If ConnectSelf AndAlso _xConn IsNot Nothing Then
                _xConn.Dispose()
                _xConn = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Disconnect from Host and stops thread
    ''' </summary>
    ''' <returns>Boolean: true on success - false on any error</returns>
    Public Function Disconnect() As Boolean
        Return Disconnect(True)
    End Function
    ''' <summary>
    ''' Disconnect from Host
    ''' </summary>
    ''' <param name="StopThread">Boolean flag: true will stop thread, false: leaves thread as it is</param>
    ''' <returns>Boolean: true on success - false on any error</returns>
    Private Function Disconnect(ByVal StopThread As Boolean) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)

        Dim DisconnSelf As Boolean = False
        Dim StartTime As DateTime
        Dim TripTime As TimeSpan
        Dim Timeout As Boolean
        Dim GenExcept As Exception

        Try
            Disconnect = True

            If DoDisposing() Then
                _Logger.AddSysMsg("Connection is doing disposework!", srcNme)
                Return False
            End If
            If _IsTransmitting Then
                _Logger.AddSysMsg("Transmission in progress!", srcNme)
                Return False
            End If

            ' Both abort flags are raised before the connection is torn down, so running send and
            ' receive loops stop at their next check. The Finally lowers them again, so they only
            ' last for this call.
            _AbortThread = True
            _Abort = True

            _Logger.AddTrace("Start disconnecting ...", srcNme)
            HandleConnState(KsHttpConnStates.Disconnecting)

            If _xConn IsNot Nothing Then
                If _xConn.IsConnected2 Then
                    ' Http is stateless - so we can dispose connection directly after access

                    ' We have an established TCP-Connection so we should disconnect it
                    _Logger.AddTrnspMsg("disconnecting ...", "", srcNme)
                    _xConn.Disconnect()
                End If
                _xConn.Dispose()
                _xConn = Nothing
            End If


            ' Exit Function still runs the Finally, so the state becomes Disconnected and the
            ' current timeout is reset in both modes.
            If Not StopThread Then Exit Function

            ' Stop / quit thread
            StartTime = DateTime.UtcNow
            Timeout = False
            ' The worker is polled every 25 ms for up to 1.5 s. An abort follows with another 1 s
            ' of waiting, so a stuck worker can hold this call for about 2.5 s.
            Do
                TripTime = DateTime.UtcNow.Subtract(StartTime)
                Timeout = TripTime.TotalSeconds > 1.5
                Threading.Thread.Sleep(25)
            Loop While ThreadIsWorking And Not Timeout


            If ThreadIsWorking And Timeout Then
                ' Hmm... the return of our thread is a problem. Perhaps tcp-connection is the source of troubles
                ' - let the thread die with abort
                _Logger.AddSysMsg("Not able to stop thread. Try to abort", srcNme)

                ' Start timer
                StartTime = DateTime.UtcNow
                Timeout = False

                ' Abort thread 
                Try
                    ' The abort is a last resort when the worker does not leave its loop in time.
                    ' Failures of the abort call are ignored.
                    _MyThread.Abort()
                Catch ex As Exception
                    ' Nothing to do
                End Try


                Do
                    ' Until the thread is really stopped or until the timer expired
                    TripTime = DateTime.UtcNow.Subtract(StartTime)
                    Timeout = TripTime.TotalSeconds > 1
                    Threading.Thread.Sleep(25)
                Loop While ThreadIsWorking And Not Timeout

                If ThreadIsWorking Then
                    _Logger.AddSysMsg("DISCONNECT PROBLEM: Not able to ABORT thread!", srcNme)

                    Disconnect = False
                End If
            End If

        Catch ex As Exception
            GenExcept = ex
            _Logger.AddError(ex, srcNme)
            Return False
        Finally
            If DisconnSelf Then
                ' When a connection is lost the disconnect() is the way where
                '  the thread may leaves so we have to handle the abort here
                If _xConn IsNot Nothing Then
                    _xConn.Dispose()
                    _xConn = Nothing
                End If
            End If
            _Abort = False
            _AbortThread = False
            ' Disconnected is reported on every exit, including an early return while transmitting
            ' or disposing.
            HandleConnState(KsHttpConnStates.Disconnected)
            _CrntUsedHttpTimeOut = 0
        End Try
    End Function
#End Region
#Region "    Requests"

    ''' <summary>Set Request</summary>
    <System.Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function SendRequest(ByVal FastRequest As Boolean,
                                ByVal Request As KsHttpRequest,
                                ByVal CommandLink As String,
                                ByRef Response As KsHttpResponse) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)

        Dim ConnectionErrror As Boolean = False
        Dim strUrl As String

        Try
            SendRequest = True

            If DoDisposing() Then
                _Logger.AddSysMsg("Connection is doing disposework!", srcNme)
                Return False
            End If
            If _IsTransmitting Then
                _Logger.AddSysMsg("Transmission in progress!", srcNme)
                Return False
            End If

            If Request Is Nothing Then
                _Logger.AddError("No valid HTTP-request!", srcNme)
                Return False
            End If
            If Request.Method = KsHttpMethods.Unknown Then
                _Logger.AddError("No valid HTTP-method!", srcNme)
                Return False
            End If


            HandleConnState(KsHttpConnStates.Working)
            ' Concatenating with String.Empty turns Nothing into "" before Trim. A blank link then
            ' sends the request to the base URL unchanged.
            CommandLink = String.Empty & CommandLink
            CommandLink = CommandLink.Trim
            _IsFastRqst = FastRequest

            ' http[s]://host:port[/uri]
            strUrl = _TcpCnnData.GetHttpURL
            Dim TotalURL As String = String.Empty
            If String.IsNullOrEmpty(CommandLink) Then
                TotalURL = strUrl
            Else
                Select Case True
                    Case strUrl.EndsWith("/") And CommandLink.StartsWith("/")
                        ' Both have "/" in url: one has "/" so we would have "//" -> skip one "/"
                        TotalURL = strUrl & CommandLink.Substring(1)
                    ' And binds tighter than Or, so this is true when exactly one side has the
                    ' slash, which makes the branch an exclusive or.
                    Case strUrl.EndsWith("/") And Not CommandLink.StartsWith("/") Or
                         Not strUrl.EndsWith("/") And CommandLink.StartsWith("/")
                        ' First string has ends with "/" OR Second startswith "/" - not both!
                        TotalURL = strUrl & CommandLink
                    Case Not strUrl.EndsWith("/") And Not CommandLink.StartsWith("/")
                        ' Both haven't "/" in url - one "/" is needed
                        TotalURL = strUrl & "/" & CommandLink
                End Select
            End If
            If Not String.IsNullOrEmpty(Request.UriParamString) Then
                ' A leading "?" on the parameter string is removed, so "?x=1" and "x=1" both give
                ' exactly one "?" in the URI.
                TotalURL &= "?" & Request.UriParamString.TrimStart("?"c)
            End If
            Request.TotalURI = TotalURL


            ' The Authorization header always comes from the connection data and overwrites any
            ' value the caller put on the request.
            Request.HeaderValue(KsHttpHeaderFields.Authorization) = _TcpCnnData.GetCodedUserAuth
            _Logger.AddTrnspMsg("Start request", Request.TotalURI, srcNme)

            ' connect
            If Connect() Then
                ' Do the transmission of the request

                If pvtSendRequest(Request, Response) Then

                    ' All done - we have an response:

                    If Response IsNot Nothing Then
                        _RespLastRspDte = DateTime.UtcNow
                        _RespLastRetCode = Response.StatusCode
                        _RespLastRetMsg = Response.StatusMsg
                        _LastRequestType = "Request [" & Request.Method.ToString & "]"

                        ' Control if connection should be closed

                        If Not (Response.KeepAlive And Request.KeepAlive) Then
                            ' This point is reached when either side lacked keep-alive. The
                            ' connection is dropped so that the next request builds a new one.
                            If Not Request.KeepAlive Then
                                _Logger.AddTrnspMsg("Request asks server to close after response!", Request.TotalURI, srcNme)
                            End If
                            If Not Response.KeepAlive Then
                                _Logger.AddTrnspMsg("Host closes connection", Request.TotalURI, srcNme)
                            End If
                            ' connection-close is required for this request ...
                            If _xConn IsNot Nothing Then
                                ' Close connection because we wand an new connection for next request
                                HandleConnState(KsHttpConnStates.Disconnecting)
                                _xConn.Disconnect()
                                _xConn.Dispose()
                                _xConn = Nothing
                                HandleConnState(KsHttpConnStates.Disconnected)
                            End If
                        End If
                    Else
                        _Logger.AddSysMsg("REQUEST FAILED: No valid response-object (object is nothing)", srcNme)
                        ' Status codes set by this class: 1 means ping data could not be
                        ' generated, 2 means sending failed, 3 means no response object, 4 means a
                        ' local exception and 5 means no connection.
                        _RespLastRetCode = 3
                        _RespLastRetMsg = "REQUEST FAILED: No valid response-object (object is nothing)"
                        Return False
                    End If

                Else
                    ' Connection error
                    _RespLastRetCode = 2
                    _RespLastRetMsg = "REQUEST FAILED: Sending returns false"
                    _Logger.AddSysMsg("Request failed!", srcNme)
                    Return False
                End If

            Else
                _Logger.AddSysMsg("Can not connect to server", srcNme)
                _RespLastRetCode = 5
                _RespLastRetMsg = "REQUEST FAILED: Can not connect to server"
                Return False
            End If

        Catch ex As Exception
            _Logger.AddError(ex, srcNme)
            _RespLastRetCode = 4
            _RespLastRetMsg = "REQUEST FAILED: internal local error"
            ConnectionErrror = True
            Return False
        Finally
            ' The caller's request is disposed on every exit, early validation failures included.
            ' It must not be reused after this call.
            If Request IsNot Nothing Then Request.Dispose()
            If _xConn IsNot Nothing AndAlso _xConn.IsConnected Then
                HandleConnState(KsHttpConnStates.Idle)
                If ConnectionErrror Then
                    ' Connection is reset out of errorcondition - clear connection
                    _xConn.Dispose()
                    _xConn = Nothing
                    HandleConnState(KsHttpConnStates.Disconnected)
                Else
                    ' Control if connection should be disconnected
                    If _TcpCnnData.ConnDuration > 0 AndAlso _
                       DateTime.UtcNow.Subtract(_xConn.ConnBegin).TotalSeconds - _TcpCnnData.ConnDuration > 0 Then
                        _Logger.AddSysMsg("Connectionduration exceeded, will disconnect now!", srcNme)

                        _xConn.Disconnect()
                    End If
                End If
            Else
                HandleConnState(KsHttpConnStates.Disconnected)
            End If
        End Try
    End Function

    ''' <summary>Set Request (async)</summary>
    <System.Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function SendRequestAsync(ByVal FastRequest As Boolean,
                                     ByVal ResultDelegate As KsHttpRequestReady2Delegate,
                                     ByVal Request As KsHttpRequest,
                                     ByVal CommandLink As String,
                                     ByRef Response As KsHttpResponse) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)

        Dim ConnectionErrror As Boolean = False
        Dim strUrl As String

        Try
            SendRequestAsync = True

            If DoDisposing() Then
                _Logger.AddSysMsg("Connection is doing disposework!", srcNme)
                Return False
            End If
            ' The async thread also counts as busy, so only one asynchronous request can be
            ' outstanding.
            If _IsTransmitting OrElse ThreadAsyncIsWorking Then
                _Logger.AddSysMsg("Transmission in progress!", srcNme)
                Return False
            End If

            If ResultDelegate Is Nothing Then
                _Logger.AddSysMsg("No valid result-delegate!", srcNme)
                Return False
            Else
                ' The delegate is stored before the request is validated. A call rejected further
                ' down still replaces the previous delegate.
                _thrdResultDlgt = ResultDelegate
            End If

            If Request Is Nothing Then
                _Logger.AddError("No valid HTTP-request!", srcNme)
                Return False
            End If
            If Request.Method = KsHttpMethods.Unknown Then
                _Logger.AddError("No valid HTTP-method!", srcNme)
                Return False
            End If


            HandleConnState(KsHttpConnStates.Working)
            _IsFastRqst = FastRequest

            ' http[s]://host:port[/uri]
            strUrl = _TcpCnnData.GetHttpURL
            Dim TotalURL As String = String.Empty
            Select Case True
                ' Unlike SendRequest, CommandLink is used here as given. Nothing raises in
                ' StartsWith, and the call ends in the Catch with code 4.
                Case strUrl.EndsWith("/") And CommandLink.StartsWith("/")
                    ' Both have "/" in url: one has "/" so we would have "//" -> skip one "/"
                    TotalURL = strUrl & CommandLink.Substring(1)
                Case strUrl.EndsWith("/") And Not CommandLink.StartsWith("/") Or
                     Not strUrl.EndsWith("/") And CommandLink.StartsWith("/")
                    ' First string has ends with "/" OR Second startswith "/" - not both!
                    TotalURL = strUrl & CommandLink
                Case Not strUrl.EndsWith("/") And Not CommandLink.StartsWith("/")
                    ' Both haven't "/" in url - one "/" is needed
                    TotalURL = strUrl & "/" & CommandLink
            End Select
            If Not String.IsNullOrEmpty(Request.UriParamString) Then
                TotalURL &= "?" & Request.UriParamString.TrimStart("?"c)
            End If
            Request.TotalURI = TotalURL


            Request.HeaderValue(KsHttpHeaderFields.Authorization) = _TcpCnnData.GetCodedUserAuth
            _Logger.AddTrnspMsg("Start request", Request.TotalURI, srcNme)

            _thrdRqst = Request
            ' Only the current reference is copied into the field. The thread fills _thrdResp, and
            ' the caller sees the response through the result delegate, not through its ByRef
            ' argument.
            _thrdResp = Response

            ' The busy test is repeated just before the thread starts, after the request has been
            ' prepared.
            If _IsTransmitting OrElse ThreadAsyncIsWorking Then
                _Logger.AddSysMsg("Transmission in progress (2)!", srcNme)
                Return False
            End If


            ' connect
            If Connect() Then
                ' True is returned once the thread has started. The outcome of the send arrives
                ' later through _thrdResultDlgt.
                _MyAsyncThread = New Threading.Thread(AddressOf DoThreadWork2)
                _MyAsyncThread.IsBackground = True
                _MyAsyncThread.Start()                            ' run the send/receive thread
                Return True
            Else
                _Logger.AddSysMsg("Can not connect to server", srcNme)
                _RespLastRetCode = 5
                _RespLastRetMsg = "REQUEST FAILED: Can not connect to server"
                Return False
            End If

        Catch ex As Exception
            _Logger.AddError(ex, srcNme)
            _RespLastRetCode = 4
            _RespLastRetMsg = "REQUEST FAILED: internal local error"
            ConnectionErrror = True
            Return False
        Finally
            If Request IsNot Nothing AndAlso Not SendRequestAsync Then Request.Dispose()
            Try
                If _xConn IsNot Nothing AndAlso _xConn.IsConnected Then
                    HandleConnState(KsHttpConnStates.Idle)
                    If ConnectionErrror Then
                        ' Connection is reset out of errorcondition - clear connection
                        _xConn.Dispose()
                        _xConn = Nothing
                        HandleConnState(KsHttpConnStates.Disconnected)
                    Else
                        ' Control if connection should be disconnected
                        If _TcpCnnData.ConnDuration > 0 AndAlso
                           DateTime.UtcNow.Subtract(_xConn.ConnBegin).TotalSeconds - _TcpCnnData.ConnDuration > 0 Then
                            _Logger.AddSysMsg("Connectionduration exceeded, will disconnect now!", srcNme)

                            _xConn.Disconnect()

                        End If
                    End If
                Else
                    HandleConnState(KsHttpConnStates.Disconnected)
                End If
            Catch ex As Exception
                _Logger.AddError(ex, srcNme & ": " & "Clear Connection")
            End Try

            ' This reads the function's own return value, which each Return has already set. Only
            ' a failed start clears the transmit flag here.
            If False = SendRequestAsync Then
                _IsTransmitting = False
            End If
        End Try
    End Function


    ''' <summary>Send a ping-request</summary>
    <System.Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function Ping() As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)
        Dim ConnectionErrror As Boolean = False
        Dim PingReqMethod As KsHttpMethods = KsHttpMethods.Unknown
        Dim Response As KsHttpResponse
        Dim PingRqst As KsHttpRequest
        Dim GenError As Exception

        Try
            Ping = True

            If DoDisposing() Then
                _Logger.AddSysMsg("Connection is doing disposework!", srcNme)
                Return False
            End If
            If _IsTransmitting Then
                _Logger.AddSysMsg("Transmission in progress!", srcNme)
                Return False
            End If

            ' First try to create request-data for ping
            PingRqst = Nothing
            Response = Nothing
            If GetPingRequestData(PingRqst) Then
                PingReqMethod = PingRqst.Method
                ' FastRequest is True and the link is empty, so the ping always goes to the base
                ' URL of the connection data.
                If SendRequest(True, PingRqst, "", Response) Then

                    If Response IsNot Nothing Then
                        _PingLastRspDte = DateTime.UtcNow
                        _PingLastRetCode = Response.StatusCode
                        _PingLastRetMsg = Response.StatusMsg

                        Return HandlePingResponse(Response)
                    Else
                        _Logger.AddSysMsg("PING-REQUEST FAILED: No valid response-object (object is nothing)", srcNme)
                        _PingLastRetCode = 3
                        _PingLastRetMsg = "PING-REQUEST FAILED: No valid response-object (object is nothing)"
                        Return False
                    End If
                Else
                    ' Error on ping
                    _Logger.AddSysMsg("Sending PING-REQUEST FAILED!", srcNme)
                    _PingLastRetCode = 2
                    _PingLastRetMsg = "Sending PING-REQUEST FAILED!"
                    Return False
                End If
            Else
                ' Error on get-ping-data
                _Logger.AddSysMsg("Couldn't generate PING-REQUEST-DATA!", srcNme)
                ' When ping data cannot be generated the method stays Unknown, and the Finally
                ' records "Request PING [Unknown]".
                _PingLastRetCode = 1
                _PingLastRetMsg = "Couldn't generate PING-REQUEST-DATA!"
                Return False
            End If

        Catch ex As Exception
            GenError = ex
            _Logger.AddError(ex, srcNme)
            _PingLastRetCode = 4
            _PingLastRetMsg = "PING-REQUEST FAILED: internal local error"
            Return False
        Finally
            ' Cleanup
            If ConnectionErrror AndAlso _xConn IsNot Nothing Then
                _xConn.Dispose()
                _xConn = Nothing
            End If

            ' The ping outcome always replaces the response fields that SendRequest set. On
            ' failure the timestamp is that of the last ping that got a response.
            _RespLastRetCode = _PingLastRetCode
            _RespLastRetMsg = _PingLastRetMsg
            _RespLastRspDte = _PingLastRspDte

            _LastRequestType = "Request PING [" & PingReqMethod.ToString & "]"
        End Try
    End Function

    ''' <summary>Generates ping-request data</summary>
    ''' <param name="Request">Object for request of XResult</param>
    ''' <returns>Boolean: true on success - false on any error</returns>
    ''' <remarks>Will call the external dlgtGetPingRequest-funtcion if set. Without an external function a standard request will be generated with <c>KsHttpMethods.Options</c>.
    ''' If an external function is set the minimal content of request should be build by external function:
    ''' <c>Request.Method</c></remarks>
    Protected Overridable Function GetPingRequestData(ByRef Request As KsHttpRequest) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName

        Dim GenError As Exception

        Try
            GetPingRequestData = True

            ' An OPTIONS request is the default. With no delegate set, the function returns True
            ' with this request.
            Request = New KsHttpRequest
            Request.Method = KsHttpMethods.Options

            If _dlgtGetPingRequest Is Nothing Then Exit Function

            ' If the delegate reports failure, its partial request is dropped and a fresh OPTIONS
            ' request is used, so a ping can always be attempted.
            If Not _dlgtGetPingRequest(Request) Then
                If Request IsNot Nothing Then Request.Dispose()
                Request = New KsHttpRequest
                Request.Method = KsHttpMethods.Options
            End If

        Catch ex As Exception
            GenError = ex
            _Logger.AddError(ex, srcNme)
            GetPingRequestData = False
        End Try
    End Function
    ''' <summary>Handles the response of PING</summary>
    ''' <param name="Response">Generic response object</param>
    ''' <returns>Boolean: true: successful/ping automatic success, false: failed/ping automatic failed</returns>
    ''' <remarks>Isn't done in external function</remarks>
    Protected Overridable Function HandlePingResponse(ByVal Response As KsHttpResponse) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName
        Dim GenError As Exception

        Try
            HandlePingResponse = True

            ' Any status from 100 upward counts as success. A 404 or 500 still proves that the
            ' host answered.
            If Response Is Nothing Then
                ' If no response we will return false
                ' - check if Retcode is useful after creating response
                Return False
            End If

            ' No specified Ping-Result -  return true, if statuscode is greater than 99
            Return Response.StatusCode > 99
        Catch ex As Exception
            GenError = ex
            _Logger.AddError(ex, srcNme)
            Return False
        End Try
    End Function

    ''' <summary>Main thread</summary>
    Private Sub DoThreadWork()
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)

        Dim LastCheck As DateTime
        Dim CrntTime As DateTime
        Dim IsConn As Boolean
        ' In the .NET Framework a ThreadAbortException is raised again at the end of its Catch
        ' block. After an abort, the statements following this Try do not run and _MyThread stays
        ' set, so callers rely on ThreadIsWorking's state mask.
        Dim GenExcept As Threading.ThreadAbortException
        Dim GenError As Exception

        Try
            ' If we want to handle it local we have to set a reuqest to get response
            ' before connection has expired

            LastCheck = DateTime.UtcNow

            Do
                If Not (_IsTransmitting Or
                        _AbortThread Or
                        DoDisposing) Then
                    ' Automatic PING (retry/check)
                    If _TcpCnnData.PingAuto And
                        DateTime.Compare(DateTime.UtcNow, _NextPingDate) > 0 And
                        DateTime.Compare(_NextRetryPossible, DateTime.UtcNow) < 0 Then
                        ' The auto-ping runs only when PingAuto is on, _NextPingDate has passed
                        ' and _NextRetryPossible has passed. The And operators evaluate every
                        ' part, so _TcpCnnData must be set while this thread runs.
                        If Not Ping() Then
                            ' We will retry in the next 5 seconds
                            If _NextPingDate < DateTime.UtcNow.AddSeconds(5) Then
                                ' After a failed ping the next try is pushed at least 5 seconds
                                ' out. A _NextPingDate already further ahead is kept.
                                _NextPingDate = DateTime.UtcNow.AddSeconds(5)
                            End If
                        End If
                    End If
                End If

                ' 2011.02.01 / 2011.04.12: Added Check for connection-lost
                If Not (_IsTransmitting Or
                        _AbortThread Or
                        DoDisposing) AndAlso
                    _ConnCheckInterv > 0 AndAlso
                    _xConn IsNot Nothing Then
                    ' Check if connection is lost - if automatic-reconnect is on
                    CrntTime = DateTime.UtcNow
                    ' Both gaps must exceed the interval. With an interval of 5, a connection is
                    ' checked only after more than 5 s without traffic and more than 5 s since the
                    ' last check. An interval of 0 skips the check entirely.
                    If CrntTime.Subtract(_LastTransmit).TotalSeconds > _ConnCheckInterv AndAlso
                        CrntTime.Subtract(LastCheck).TotalSeconds > _ConnCheckInterv Then
                        ' We checked the connection at least _ConnCheckInterv secs ago, an we haven't had
                        ' a transmission for at least _ConnCheckInterv secs

                        IsConn = _xConn.IsConnected2
                        If False = IsConn Then
                            ' Connection is lost. We should do a reconn

                            Call HandleConnState(KsHttpConnStates.Disconnected)
                            If _TcpCnnData.AutoReconn Then
                                pvtMakeConnection(False)
                            End If
                        End If
                        LastCheck = DateTime.UtcNow
                    End If
                End If

                ' 2010.10.17: Check for connect-duration in middle-check also for working functions
                ' 2010.11.09 modified
                ' 2011.02.08 modified
                If Not (_IsTransmitting Or
                        _AbortThread Or
                        DoDisposing) Then
                    ' Check if duration of connection expired
                    If _ConnExpireDate < DateTime.UtcNow And _TcpCnnData.AutoReconn Then
                        ' Connection expired - shall be reconnected
                        _Logger.AddSysMsg("Duration exceeded, will reconnect", srcNme)
                        ' Disconnect's Finally resets _AbortThread to False before the loop
                        ' condition is tested. This Disconnect(False) called from the worker
                        ' itself therefore does not end the worker's loop.
                        Disconnect(False)
                        pvtMakeConnection(False)
                    End If
                End If

                ' Sleep
                Threading.Thread.Sleep(20)
            Loop While (Not (DoDisposing OrElse _AbortThread))
        Catch ex As Threading.ThreadAbortException
            GenExcept = ex
            _Logger.AddSysMsg("Thread is aborted by threadexception!", srcNme)
        Catch ex As Exception
            GenError = ex
            _Logger.AddError(ex, srcNme)
        End Try

        ' Reached only when the loop ends normally. ThreadIsWorking and Dispose both treat Nothing
        ' as stopped.
        _MyThread = Nothing
    End Sub
    ''' <summary>Secondary thread (for async-sync-result) </summary>
    Private Sub DoThreadWork2()
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)

        Dim ConnectionErrror As Boolean = False
        Dim ErrMsg As String = String.Empty
        Dim GenError As Exception = Nothing
        Dim GenExcept As Threading.ThreadAbortException

        Try
            ' This is the only place in this class that clears _StopWork, because the StopWork
            ' setter can only set it. A stop requested before this thread starts is lost.
            _StopWork = False

            If pvtSendRequest(_thrdRqst, _thrdResp) Then
                ' All done - we have an response:

                If _thrdResp IsNot Nothing Then
                    _RespLastRspDte = DateTime.UtcNow
                    _RespLastRetCode = _thrdResp.StatusCode
                    _RespLastRetMsg = _thrdResp.StatusMsg


                    ' Control if connection should be closed

                    If Not (_thrdResp.KeepAlive And _thrdRqst.KeepAlive) Then
                        If Not _thrdRqst.KeepAlive Then
                            _Logger.AddTrnspMsg("Request asks server to close after response!", _thrdRqst.TotalURI, srcNme)
                        End If
                        If Not _thrdResp.KeepAlive Then
                            _Logger.AddTrnspMsg("Host closes connection", _thrdRqst.TotalURI, srcNme)
                        End If
                        ' connection-close is required for this request ...
                        If _xConn IsNot Nothing Then
                            ' Close connection because we wand an new connection for next request
                            HandleConnState(KsHttpConnStates.Disconnecting)
                            _xConn.Disconnect()
                            _xConn.Dispose()
                            _xConn = Nothing
                            HandleConnState(KsHttpConnStates.Disconnected)
                        End If
                    End If
                Else
                    _Logger.AddSysMsg("REQUEST FAILED: No valid response-object (object is nothing)", srcNme)
                    _RespLastRetCode = 3
                    _RespLastRetMsg = "REQUEST FAILED: No valid response-object (object is nothing)"
                    ' The result delegate gets an ApplicationException that carries the same text
                    ' as _RespLastRetMsg. On success it gets Nothing.
                    GenError = New ApplicationException(_RespLastRetMsg)
                    GoTo FinishIt
                End If
            Else
                ' Connection error
                _RespLastRetCode = 2
                _RespLastRetMsg = "REQUEST FAILED: Sending returns false"
                _Logger.AddSysMsg("Request failed!", srcNme)
                GenError = New ApplicationException(_RespLastRetMsg)
                GoTo FinishIt
            End If
        Catch ex As Threading.ThreadAbortException
            GenExcept = ex
            _Logger.AddSysMsg("Thread is aborted by threadexception!", srcNme)
            GenError = GenExcept
        Catch ex As Exception
            GenError = ex
            _Logger.AddError(ex, srcNme)
        End Try


FinishIt:
        Try
            If Not DoDisposing() Then
                ' The result is delivered only through this delegate. Writes to _thrdResp do not
                ' reach the variable the caller passed ByRef.
                _thrdResultDlgt(_thrdRqst, _thrdResp, GenError)
            End If
            If _thrdRqst IsNot Nothing Then _thrdRqst.Dispose()
        Catch ex As Exception
            _Logger.AddError(ex, srcNme & "[2]: ")
        End Try

        _MyAsyncThread = Nothing
    End Sub

    ''' <summary>Send a request (to connection)</summary>
    <System.Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Private Function pvtSendRequest(ByVal Rqst As KsHttpRequest,
                                ByRef Resp As KsHttpResponse) As Boolean

        Dim srcNme As String = KsStdHelper.GetSourceName
        Dim TranspID As String = String.Empty

        Try
            ' A missing connection object fails the send without touching the transmit flag.
            If _xConn Is Nothing Then
                _Logger.AddError("No valid connection-object!", srcNme)
                Return False
            End If

            ' The client's user agent is only a fallback. A program name already set on the
            ' request wins.
            If String.IsNullOrEmpty(Rqst.CtrlUsedProgram) Then
                Rqst.CtrlUsedProgram = _UserAgent
            End If

            TranspID = Rqst.TotalURI
            ' The lock below is on the connection object, and its reference is read only once,
            ' when the lock is taken. Disconnect(False) can set _xConn to Nothing inside the
            ' block, and the lock is still released correctly. This method is also Synchronized on
            ' the instance, so the worker thread, the async thread and SendRequest never send at
            ' the same time.
            _IsTransmitting = True

            ' Lock connection before doing something
            SyncLock _xConn
                Dim RqstChunked As Boolean = _
                                Rqst.CtrlChunked Or
                                Rqst.HeaderValue(KsHttpHeaderFields.TransferEncoding).ToLower.Equals("chunked")

                ' HandleConnState replaces _Abort with the StateChanged handler's answer. A
                ' handler that leaves Abort unset therefore clears any abort requested before this
                ' point.
                HandleConnState(KsHttpConnStates.Sending)

                ' - - - SEND DATA

                Dim chnkPrgr As New KsHttpChnkPrgr
                chnkPrgr.Message = "Sending ..."

                ' BuffSiz is both the array's upper bound and the read count. SizeSendBuffer 8192
                ' gives an 8192-byte array, read 8191 bytes at a time.
                Dim BuffSiz As Integer = _TcpCnnData.SizeSendBuffer - 1
                Dim dataBuff(BuffSiz) As Byte
                Dim dataBffLen As Integer
                Dim dataFnsh As Boolean

                ' Init for transmission
                dataBffLen = 0
                dataFnsh = False
                Rqst.DontSaveData = False

                If RqstChunked Then
                    ' Request with chunked content
                    If dataBuff.Length < cBffSize Then ReDim dataBuff(cBffSize - 1)

                    ' Create header and send it
                    If Not Rqst.HeaderValue(KsHttpHeaderFields.TransferEncoding).ToLower.Equals("chunked") Then
                        ' The header is forced to chunked only when CtrlChunked asked for it. A
                        ' request that already carries "chunked" in any letter case keeps its own
                        ' spelling.
                        Rqst.HeaderValue(KsHttpHeaderFields.TransferEncoding) = "Chunked"
                    End If
                    Dim rqstHeadData As Byte() = Rqst.GetHeaderData(False)
                    ' The progress maximum counts the header bytes as well as the content.
                    ' Example: 1000 content bytes with a 200-byte header gives MaxI64 = 1200, and
                    ' ValI64 starts at 200 once the header is sent.
                    chnkPrgr.MaxI64 = Rqst.ContentLenI64 + rqstHeadData.Length
                    chnkPrgr.MinI64 = 0

                    If Not _xConn.SendData(rqstHeadData) Then
                        dataFnsh = True
                    Else


                        _LastTransmit = DateTime.UtcNow
                        chnkPrgr.ValI64 += rqstHeadData.Length


                        'The client should read with the HEADER "Content-Length: n1"
                        'the amount of data, and then read the next "Content-Length: 
                        'n2" (if specified) of chunk data and so on, until it encounters 
                        'a "Content-Length: 0", which indicates the end of the chunked data.

                        Dim cntOffset As Int64 = 0
                        Dim hexLenBff As String = String.Empty
                        Dim ascEncoding As New Text.ASCIIEncoding
                        Do
                            ' Chunks are always read in cBffSize pieces (10240 bytes), whatever
                            ' SizeSendBuffer is. The loop ends on the first read that returns
                            ' fewer bytes, and that short read is taken as the last chunk.
                            If Rqst.GetPayLoad(dataBuff, cntOffset, cBffSize, dataBffLen) Then
                                cntOffset += dataBffLen
                                ' The chunk size line is the byte count in hex, followed by CRLF.
                                ' A full chunk of 10240 bytes is sent as "2800" CRLF.
                                hexLenBff = dataBffLen.ToString("X") & vbCrLf
                                If _xConn.SendData(ascEncoding.GetBytes(hexLenBff)) Then
                                    _LastTransmit = DateTime.UtcNow

                                    If _xConn.SendData(dataBuff, 0, dataBffLen) Then
                                        _LastTransmit = DateTime.UtcNow
                                        chnkPrgr.ValI64 += dataBffLen
                                        ' CRLF closes each chunk's data. Progress is reported only
                                        ' after all three parts of a chunk have gone out.
                                        If _xConn.SendData(New Byte() {13, 10}) Then
                                            _LastTransmit = DateTime.UtcNow
                                            HandleProgress(New KsHttpChnkPrgsEventArgs(1, chnkPrgr))
                                        Else
                                            dataFnsh = True
                                            If _xConn.HasException Then
                                                _Logger.AddTrnspMsg("Senderror", TranspID, _xConn.LastException, srcNme)
                                            Else
                                                _Logger.AddError("Sending of data failed!", srcNme)
                                            End If
                                        End If
                                    Else
                                        '  If we can't Send that we should abort transmission
                                        '  - probably the connection is closed/not allowed to send
                                        dataFnsh = True
                                        If _xConn.HasException Then
                                            _Logger.AddTrnspMsg("Senderror", TranspID, _xConn.LastException, srcNme)
                                        Else
                                            _Logger.AddError("Sending of data failed!", srcNme)
                                        End If
                                    End If
                                Else
                                    '  If we can't Send that we should abort transmission
                                    '  - probably the connection is closed/not allowed to send
                                    dataFnsh = True
                                    If _xConn.HasException Then
                                        _Logger.AddTrnspMsg("Senderror", TranspID, _xConn.LastException, srcNme)
                                    Else
                                        _Logger.AddError("Sending of data failed!", srcNme)
                                    End If
                                End If
                            Else
                                dataFnsh = True
                                If _xConn.HasException Then
                                    _Logger.AddTrnspMsg("Senderror", TranspID, _xConn.LastException, srcNme)
                                Else
                                    _Logger.AddError("Sending of data failed!", srcNme)
                                End If
                            End If

                        Loop While dataBffLen >= cBffSize AndAlso
                                   Not (_StopWork Or _Abort Or DoDisposing() Or dataFnsh Or _AbortThread)

                        ' vgl.: "0" & vbCrLf & vbCrLf

                        If dataBffLen > 0 AndAlso
                            Not (_StopWork Or _Abort Or DoDisposing() Or dataFnsh) Then
                            ' These bytes are "0" CRLF CRLF: the zero-length chunk and the empty
                            ' trailer that end a chunked body.
                            If Not _xConn.SendData(New Byte() {48, 13, 10, 13, 10}) Then
                                dataFnsh = True
                            End If
                            _LastTransmit = DateTime.UtcNow
                        End If
                    End If
                Else
                    ' Send complete request
                    Rqst.GenerateRawData(False, True)
                    Dim cntOffset As Int64 = 0
                    Do
                        ' The loop stops after the first read that returns fewer than BuffSiz
                        ' bytes, which marks the end of the raw request.
                        If Rqst.GetData(dataBuff, cntOffset, BuffSiz, dataBffLen) Then
                            cntOffset += dataBffLen
                            If _xConn.SendData(dataBuff, 0, dataBffLen) Then
                                chnkPrgr.ValI64 += dataBffLen
                                HandleProgress(New KsHttpChnkPrgsEventArgs(1, chnkPrgr))
                                _LastTransmit = DateTime.UtcNow
                            Else
                                If _xConn.HasException Then
                                    _Logger.AddTrnspMsg("Senderror", TranspID, _xConn.LastException, srcNme)
                                Else
                                    _Logger.AddError("Sending of data failed!", srcNme)
                                End If
                                dataFnsh = True
                            End If
                        Else
                            If Rqst.HasError AndAlso Rqst.LastError.HasException Then
                                _Logger.AddTrnspMsg("Can not read request-data", TranspID, Rqst.LastError.Exception, srcNme)
                            Else
                                _Logger.AddError("Sending-error - can not read request-data!", srcNme)
                            End If
                            dataFnsh = True
                        End If
                    Loop While dataBffLen >= BuffSiz AndAlso
                               Not (_Abort Or DoDisposing() Or dataFnsh Or _AbortThread)
                End If

                If dataFnsh Then
                    _Logger.AddTrnspMsg("Sending failed, will disconnect", TranspID, srcNme)
                    ' This flag must be cleared before calling Disconnect(False). Disconnect
                    ' returns False at once while _IsTransmitting is set and would then leave the
                    ' connection open.
                    _IsTransmitting = False

                    Disconnect(False)

                    Return False
                End If

                ' - - - RECEIVE DATA


                If Not _Abort AndAlso
                   Not _AbortThread AndAlso
                   Not DoDisposing() Then
                    ' If we sent it without errors - get the response (A HTTP/1.1 conform server should respond 
                    ' with "continue" if requested by the client
                    '  - or with an possible error response

                    If ReceiveResponse(Resp, Rqst.Method, TranspID) Then
                        _IsTransmitting = False

                        HandleConnState(KsHttpConnStates.Idle)

                        Return True
                    Else
                        ' We got a connection error (-reset by host on the server/lost connection)
                        _Logger.AddTrnspMsg("Receive-error", TranspID, srcNme)
                        _IsTransmitting = False

                        Return False
                    End If
                End If
            End SyncLock

        Catch ex As Exception
            _Logger.AddTrnspMsg("Sending-error!", TranspID, ex, srcNme)
            _IsTransmitting = False

            Disconnect(False)

            Return False
        Finally
            ' Every exit passes through here. So _AbortThread and _IsTransmitting only last for
            ' this one send. When an abort or dispose skips the receive step, control leaves the
            ' SyncLock without a Return, and the function yields False because its return value
            ' was never set.
            _AbortThread = False
            _IsTransmitting = False
        End Try
    End Function

    ''' <summary>
    ''' Check if is connected - if not try to reconnect (if set)
    ''' - if socket is closed create a new one
    ''' </summary>
    ''' <returns>Boolean: true: connection ok. false: not connected, problem occured</returns>
    Private Function pvtHasConnection(ByVal Sender As KsTcpClientCheckConnSendDelegate,
                                      ByVal Receiver As KsTcpClientCheckConnRecvDelegate,
                                      ByRef Except As Exception) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)

        Dim GenError As Exception
        Dim PingRqst As KsHttpRequest = Nothing

        Try
            pvtHasConnection = True

            ' To check if connection is able to send/receive data we will send a ping
            ' and we will expect a response from server


            Dim PingRsp As KsHttpResponse = Nothing

            ' This check sends through the Sender and Receiver delegates it is given, not through
            ' _xConn, and always targets the base URL.
            If Not GetPingRequestData(PingRqst) Then Return False

            Dim TotalURL As String = _TcpCnnData.GetHttpURL
            PingRqst.TotalURI = TotalURL

            If Not PingRqst.GenerateRawData(False, True) Then Return False

            Dim dataBuff(cBffSize - 1) As Byte
            Dim dataLen As Integer
            Dim dataOffset As Int64
            Dim dataFnsh As Boolean

            dataLen = 0
            dataFnsh = False
            dataOffset = 0
            Do
                ' The request is sent in pieces of at most cBffSize bytes. The loop ends on the
                ' first short read.
                If PingRqst.GetData(dataBuff, dataOffset, dataBuff.Length, dataLen) Then
                    dataOffset += dataLen

                    If Sender(dataBuff, 0, dataLen) Then
                        _LastTransmit = DateTime.UtcNow
                    Else
                        dataFnsh = True
                    End If
                Else
                    If PingRqst.HasError AndAlso PingRqst.LastError.HasException Then
                        _Logger.AddTrnspMsg("Can not read request-data", PingRqst.TotalURI, PingRqst.LastError.Exception, srcNme)
                    Else
                        _Logger.AddError("Sending-error - can not read request-data!", srcNme)
                    End If
                    dataFnsh = True
                End If

            Loop While dataLen >= dataBuff.Length AndAlso
                       Not (_Abort Or DoDisposing() Or dataFnsh Or _AbortThread)

            If dataFnsh Then
                Return False
            End If

            ' Now try to receive a response
            PingRsp = New KsHttpResponse
            Dim RsltFnsh As Boolean = False
            Dim RsltTimeout As Integer = _TcpCnnData.TimeOutPingReceive
            Dim RsltTmo As Boolean = False
            ' The timeout counts from the last received data, not from the start. Example: with
            ' TimeOutPingReceive 3000, data arriving every second keeps the loop going.
            Dim LastReceTime As DateTime = DateTime.UtcNow
            System.Array.Clear(dataBuff, 0, dataBuff.Length)
            dataLen = 0
            Do
                If Not RsltFnsh Then
                    If Receiver(dataBuff, 0, dataLen) Then
                        ' If there is any data ...
                        If dataLen > 0 Then
                            LastReceTime = DateTime.UtcNow
                            _LastTransmit = LastReceTime
                            ' Handle the data
                            If Not PingRsp.AddData(dataBuff, dataLen) Then
                                '  Got an error/wrong data - quit
                                RsltFnsh = True

                                If PingRsp.LastError IsNot Nothing Then
                                    _Logger.AddError(PingRsp.LastError.Exception, "Rsp.Source: " & PingRsp.LastError.Source, srcNme)
                                Else
                                    _Logger.AddError("Couldn't handle received data", srcNme)
                                End If
                            Else
                                '  Wait untill more data arrives
                                If _LoopOkWaitTime > -1 Then
                                    Threading.Thread.Sleep(_LoopOkWaitTime)
                                End If
                            End If
                        Else
                            ' Sleep for a while and retry to receive data
                            Threading.Thread.Sleep(_LoopWaitTime)
                        End If
                    Else
                        RsltFnsh = True
                        _Logger.AddError("An unspecified error occurred while receiving data!", srcNme)
                    End If
                End If

                ' Check for timeout
                RsltTmo = (DateTime.UtcNow.Subtract(LastReceTime).TotalMilliseconds > RsltTimeout)

            Loop While Not (PingRsp.DataComplete Or
                            DoDisposing() Or
                            _StopWork Or
                            _Abort Or
                            RsltFnsh Or
                            RsltTmo Or _AbortThread)

            If RsltFnsh Then
                PingRsp.Dispose()
                Return False
            End If


            ' Same rule as HandlePingResponse: any status from 100 upward means the connection
            ' works. Except is only set when an exception is caught.
            pvtHasConnection = (PingRsp.StatusCode > 99)
            PingRsp.Dispose()

        Catch ex As Exception
            GenError = ex
            _Logger.AddError(ex, srcNme)
            Except = ex
            Return False
        Finally
            If PingRqst IsNot Nothing Then PingRqst.Dispose()
        End Try
    End Function
#End Region
#Region "    Events / Handle Anything"

    ''' <summary>Handles the current state (internal)</summary>
    ''' <param name="State">New state of connection</param>
    Private Sub HandleConnState(ByVal State As KsHttpConnStates)
        Dim srcNme As String = KsStdHelper.GetSourceName
        Dim IsStateChanged As Boolean
        Dim EvtArg As KsHttpClientStateChangedEventArgs
        Dim GenError As Exception

        Try
            ' The delegate and the event fire on every call, even when the state has not changed.
            ' Neither fires once disposing has started.
            IsStateChanged = State <> _MyState
            _MyState = State

            If Not DoDisposing() Then
                If _DlgtConnState IsNot Nothing Then _DlgtConnState(Me, State)

                If _FireEvents Then
                    EvtArg = New KsHttpClientStateChangedEventArgs(_MyState)
                    RaiseEvent StateChanged(Me, EvtArg)
                    ' The handler's Abort value replaces _Abort, so a state event can both request
                    ' and cancel an abort.
                    _Abort = EvtArg.Abort
                End If
            End If
        Catch ex As Exception
            GenError = ex
            _Logger.AddError(ex, srcNme)
        End Try
    End Sub
    ''' <summary>Handle progress</summary>
    ''' <param name="EvtArg">Eventargument threaddata</param>
    Private Sub HandleProgress(ByRef EvtArg As KsHttpChnkPrgsEventArgs)
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)
        Dim GenError As Exception

        Try
            If Not DoDisposing() AndAlso _FireEvents Then
                If _FireEvents Then
                    RaiseEvent Progress(Me, EvtArg)
                    ' The progress handler can stop a running send by setting Abort. This takes
                    ' effect at the next loop check in pvtSendRequest.
                    _Abort = EvtArg.Abort
                End If
            End If
        Catch ex As Exception
            GenError = ex
            _Logger.AddError(ex, srcNme)
        End Try
    End Sub
#End Region
#Region "    Implements IDisposable"
    ''' <summary>Just for detection of doubled calls of dispose</summary>
    Private disposedValue As Boolean ' To detect redundant calls

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' This is set before anything else, so DoDisposing is already True for every loop and for
        ' the threads while they are being stopped. It stays True after a repeated Dispose.
        _Disposing = True

        If Not Me.disposedValue Then
            Dim srcNme As String = KsStdHelper.GetSourceName

            Dim StartTime As DateTime = DateTime.UtcNow

            ' Code for checking worker before dispose

            If _MyThread IsNot Nothing Then
                Try
                    ' wait for up to one second if thread stops
                    _StopWork = True

                    Dim StartDTime As DateTime = DateTime.UtcNow
                    Do
                        System.Threading.Thread.Sleep(10)
                    Loop Until Not ThreadIsWorking OrElse DateTime.UtcNow.Subtract(StartDTime).TotalMilliseconds > 1000

                    If _MyThread IsNot Nothing Then
                        _Logger.AddSysMsg("Can't stop thread after 1 second! Try to abort!", srcNme)
                        Try
                            _MyThread.Abort()
                            ' wait for up to another second if thread stops
                            StartDTime = DateTime.UtcNow
                            Do
                                System.Threading.Thread.Sleep(10)
                            Loop Until Not ThreadIsWorking OrElse DateTime.UtcNow.Subtract(StartDTime).TotalMilliseconds > 1000
                            If _MyThread Is Nothing Then
                                _Logger.AddTrace("Thread stopped at second try!", srcNme)
                            Else
                                _Logger.AddSysMsg("Not able to stop thread at second try (abort!)!", srcNme)
                            End If

                        Catch ex As Exception
                            _Logger.AddError(ex, srcNme & ".StopThread2")
                        End Try
                    Else
                        _Logger.AddTrace("Thread stopped!", srcNme)
                    End If
                Catch ex As Exception
                    _Logger.AddError(ex, srcNme & ".StopThread")
                End Try
            End If

            If _MyAsyncThread IsNot Nothing Then
                Try
                    ' wait for up to one second if thread stops
                    _StopWork = True

                    Dim StartDTime As DateTime = DateTime.UtcNow
                    Do
                        System.Threading.Thread.Sleep(10)
                    Loop Until Not ThreadAsyncIsWorking OrElse DateTime.UtcNow.Subtract(StartDTime).TotalMilliseconds > 1000

                    If _MyAsyncThread IsNot Nothing Then
                        _Logger.AddSysMsg("Can't stop async-thread after 1 second! Try to abort!", srcNme)
                        Try
                            _MyAsyncThread.Abort()
                            ' wait for up to another second if thread stops
                            StartDTime = DateTime.UtcNow
                            Do
                                System.Threading.Thread.Sleep(10)
                            Loop Until Not ThreadAsyncIsWorking OrElse DateTime.UtcNow.Subtract(StartDTime).TotalMilliseconds > 1000
                            If _MyAsyncThread Is Nothing Then
                                _Logger.AddTrace("Async-Thread stopped at second try!", srcNme)
                            Else
                                _Logger.AddSysMsg("Not able to stop async-thread at second try (abort!)!", srcNme)
                            End If

                        Catch ex As Exception
                            _Logger.AddError(ex, srcNme & ".StopThread2(async)")
                        End Try
                    Else
                        _Logger.AddTrace("Async-Thread stopped!", srcNme)
                    End If
                Catch ex As Exception
                    _Logger.AddError(ex, srcNme & ".StopThread(asnync)")
                End Try
            End If

            ' The connection is disposed but the field is not cleared. Every public method refuses
            ' work through DoDisposing from now on.
            If _xConn IsNot Nothing Then _xConn.Dispose()

            _Logger.AddTimeMeasure(StartTime, DateTime.UtcNow, Me.GetType.Name, srcNme)
        End If
        Me.disposedValue = True
    End Sub

    ''' <summary>This code added by Visual Basic to correctly implement the disposable pattern.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>Controls if is already disposed</summary>
    ''' <returns>true: is already disposed - false: not yet disposed</returns>
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return Me.disposedValue
        End Get
    End Property

    Private _Disposing As Boolean
    Public ReadOnly Property IsDisposing() As Boolean
        Get
            Return _Disposing
        End Get
    End Property

    ''' <summary>Controls if is doing dispose-work at the moment</summary>
    ''' <returns>true: is dispoing/ready disposed</returns>
    ''' <remarks>Because this call works synchron - there's no wait-function and no own thread</remarks>
    Public ReadOnly Property DoDisposing() As Boolean
        Get
            ' True while disposing and after disposal, so methods bail out in both phases.
            Return _Disposing Or disposedValue
        End Get
    End Property

#End Region

  End Class
End Namespace
