Imports System.Net
Imports ObleZa.Common.Server.CommonTransp

Namespace Http
''' <summary>Class for processing of single HTTP messages.</summary>
''' <remarks>The AddData methods collect the content to post. Method SendData sends one request and receives the response.
'''   Only one send process of an instance can be used. After reset an instance can be used again.
'''   The class also manages the additional thread for a send request, if one is requested.</remarks>
Public Class KsHttpSnglMsgClient

    Private _MyUserAgent As String = "OBLEZA Simplyfied HTTP-Client, Vers.: " & System.Reflection.Assembly.GetAssembly(Me.GetType).GetName.Version.ToString(4)
    Private _MyState As KSMsgHndlgStates = KSMsgHndlgStates.Initialized
    Private _Url As String = String.Empty
    Private _TimeOut As Integer = 5
    Private _Method As String = "GET"
    Private _MethodEnum As KsHttpMethods = KsHttpMethods.Get

    Private _UserName As String = String.Empty
    Private _UserPwd As String = String.Empty

#Region "Declares for sending process"
    Private _Content As New KSSimpleContent
    Private _ReturnCode As Integer = 0
    Private _ReturnMsg As String = String.Empty
    Private _SndExcept As Exception = Nothing
    Private _Thrd As Global.System.Threading.Thread = Nothing
    Private _ReturnedData As String = String.Empty
    Private _ReturnedType As String = String.Empty
    Private _ReturnedContent As KSSimpleContent = Nothing
    Private _Abbort As Boolean = False
    ''' <summary>
    ''' The thread mode is -1, 0 or 1, as normalised by the constructors.
    ''' </summary>
    Private _ExtraThread As Integer = 0

    Private _InstanceID As String = Guid.NewGuid.ToString
    Private _ExternalKey As String = String.Empty
    Private _StartDate As DateTime = Now
    Private _SendTimeSpan As Global.System.TimeSpan
    Private _HttpReq As HttpWebRequest = Nothing
    Private _HttpRsp As HttpWebResponse = Nothing
    Private _StopWork As Boolean = False
    Private _Caller As String = String.Empty
    ''' <summary>
    ''' A value of -1 means nothing has been counted yet.
    ''' </summary>
    Private _BytesCrnt As Integer = -1
    Private _BytesTotal As Integer = -1
    Private _HttpRetries As Integer = 1
    Private _HttpsRetries As Integer = 5
    Private _tcpSender As KsHttpTcpClient
    Private _LingerTime As Integer = 2000
    Private _ExceptionAsync As Exception = Nothing
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub
    Public Sub New(ByVal xUrl As String, ByVal xMethod As String)
        URL = xUrl : HttpMethod = xMethod
    End Sub
    Public Sub New(ByVal xUrl As String, ByVal xMethod As String, ByVal xExtraThread As Integer, ByVal xTimeOut As Integer)
        URL = xUrl : HttpMethod = xMethod
        ' The thread mode is normalised to -1, 0 or 1. With -1 SendData always runs on the calling
        ' thread. With 0 the AsExtraThread argument decides, using a background thread. With 1
        ' SendData always starts a foreground thread, which keeps the process alive until the send
        ' ends.
        Select Case xExtraThread
            Case Is < 0 : _ExtraThread = -1
            Case 0 : _ExtraThread = 0
            Case Is > 0 : _ExtraThread = 1
        End Select
        TimeOut = xTimeOut
    End Sub
    Public Sub New(ByVal Data As KSSimpleContent, ByVal xUrl As String, ByVal xMethod As String)
        If Data IsNot Nothing Then _Content = Data
        URL = xUrl : HttpMethod = xMethod
    End Sub
    Public Sub New(ByVal Data As KSSimpleContent, ByVal xUrl As String, ByVal xMethod As String, ByVal xExtraThread As Integer, ByVal xTimeOut As Integer)
        If Data IsNot Nothing Then _Content = Data
        URL = xUrl : HttpMethod = xMethod
        Select Case xExtraThread
            Case Is < 0 : _ExtraThread = -1
            Case 0 : _ExtraThread = 0
            Case Is > 0 : _ExtraThread = 1
        End Select
        TimeOut = xTimeOut
    End Sub
    Public Sub New(ByVal xUsrName As String, ByVal xUrl As String, ByVal xMethod As String, ByVal xExtraThread As Integer, ByVal xTimeOut As Integer)
        UserName = xUsrName
        URL = xUrl : HttpMethod = xMethod
        Select Case xExtraThread
            Case Is < 0 : _ExtraThread = -1
            Case 0 : _ExtraThread = 0
            Case Is > 0 : _ExtraThread = 1
        End Select
        TimeOut = xTimeOut
    End Sub
    Public Sub New(ByVal xUsrName As String, ByVal xUsrPwd As String, ByVal xUrl As String, ByVal xMethod As String, ByVal xExtraThread As Integer, ByVal xTimeOut As Integer)
        UserName = xUsrName : UserPwd = xUsrPwd
        URL = xUrl : HttpMethod = xMethod
        Select Case xExtraThread
            Case Is < 0 : _ExtraThread = -1
            Case 0 : _ExtraThread = 0
            Case Is > 0 : _ExtraThread = 1
        End Select
        TimeOut = xTimeOut
    End Sub
#End Region

#Region "Properties"
    ''' <summary>Individuel ID string of this instance.</summary>
    ''' <remarks>Instance IDs should be disjunct. They are created during instance initialisation.</remarks>
    Public ReadOnly Property InstanceID() As String
        Get
            Return _InstanceID
        End Get
    End Property
    ''' <summary>Actual state of this instance</summary>
    Public ReadOnly Property State() As KSMsgHndlgStates
        Get
            Return _MyState
        End Get
    End Property
    ''' <summary>Username to identify at related server. Username and Password are coded with the content of HTTP messages.</summary>
    Public Property UserName() As String
        Get
            Return _Content.UserName
        End Get
        Set(ByVal value As String)
            ' Credentials are stored inside _Content, not in this class. AddData(KSSimpleContent)
            ' and Reset replace _Content, so credentials set before either call are lost. Set them
            ' afterwards.
            _Content.UserName = value
        End Set
    End Property
    ''' <summary>Password associates to UserName to identify at related server. Username and Password are coded with the content of HTTP messages.</summary>
    Public Property UserPwd() As String
        Get
            Return _Content.UserPwd
        End Get
        Set(ByVal value As String)
            _Content.UserPwd = value
        End Set
    End Property
    ''' <summary>True if a exception is stored for last send operation.</summary>
    ''' <remarks>Exceptions of the send process are caught and can be queried by property SendException. </remarks>
    Public ReadOnly Property HasException() As Boolean
        Get
            Return (_SndExcept IsNot Nothing)
        End Get
    End Property
    ''' <summary>Return the occured send exception to be used in an outer rooll.</summary>
    Public ReadOnly Property SendException() As Exception
        Get
            Return _SndExcept
        End Get
    End Property
    ''' <summary>Return code of work function.</summary>
    ''' <remarks>Status code of the HTTP response or the return code of the TCP sender; -1 for an unexpected exception.</remarks>
    Public ReadOnly Property ReturnCode() As Integer
        Get
            Return _ReturnCode
        End Get
    End Property
    ''' <summary>Return mesage according the return code of work function.</summary>
    ''' <remarks>Return code and mesage of work function.</remarks>
    Public ReadOnly Property ReturnMessage() As String
        Get
            Return _ReturnMsg
        End Get
    End Property
    ''' <summary>Content data of the received HTTP response message.</summary>
    ''' <remarks>The content is returned base64-encoded.</remarks>
    Public ReadOnly Property ReturnedData() As String
        Get
            Return _ReturnedData
        End Get
    End Property
    ''' <summary>Data type string of the content of next HTTP-Protocol Response-Message.</summary>
    Public ReadOnly Property ReturnedDataType() As String
        Get
            Return _ReturnedType
        End Get
    End Property
    ''' <summary>Return thee content of a HTTP- Resonse-Message, if ReturnedDataType is app/vnd... as XML-encoded KsSimpleHttpContent-Object or Nothing.</summary>
    Public ReadOnly Property ReturnedSimpleContent() As KSSimpleContent
        Get
            Return _ReturnedContent
        End Get
    End Property
    ''' <summary>Return timespan since sending process started.</summary>
    Public ReadOnly Property SendTimeSpan() As Global.System.TimeSpan
        Get
            Return _SendTimeSpan
        End Get
    End Property
    ''' <summary>Indiviuell userags description stirng of a http-request.</summary>
    Public Property UserAgent() As String
        Get
            Return _MyUserAgent
        End Get
        Set(ByVal value As String)
            ' A null or blank value restores the default agent string with the four-part assembly
            ' version, such as 1.2.3.4.
            _MyUserAgent = (String.Empty & value).Trim
            If String.IsNullOrEmpty(_MyUserAgent) Then _MyUserAgent = "OBLEZA Simplyfied HTTP-Client, Vers.: " & System.Reflection.Assembly.GetAssembly(Me.GetType).GetName.Version.ToString(4)
        End Set
    End Property
    ''' <summary>Compleded already readen bytes on current receive.</summary>
    ''' <remarks>Returns -1, if no request is active.</remarks>
    Public ReadOnly Property BytesCurrent() As Integer
        Get
            ' Returns -1 whenever _HttpReq is Nothing, whatever the counter holds.
            If _HttpReq Is Nothing Then Return -1
            Return _BytesCrnt
        End Get
    End Property
    ''' <summary>Complete numbers of bytes to send or receive, -1 if no request is active.</summary>
    Public ReadOnly Property BytesTotal() As Integer
        Get
            If _HttpReq Is Nothing Then Return -1
            Return _BytesTotal
        End Get
    End Property
    ''' <summary>Number of TCP-conecten retries of HTTP unsecure protocol.</summary>
    Public Property HttpRetries() As Integer
        Get
            Return _HttpRetries
        End Get
        Set(ByVal value As Integer)
            ' The value is clamped to 1 to 10 attempts, so a connection is always tried at least
            ' once.
            Select Case value
                Case Is < 1 : _HttpRetries = 1
                Case Is > 10 : _HttpRetries = 10
                Case Else : _HttpRetries = value
            End Select
        End Set
    End Property
    ''' <summary>Number of TCP-conecten retries of HTTP secure SSL protocol.</summary>
    Public Property HttpSSLRetries() As Integer
        Get
            Return _HttpsRetries
        End Get
        Set(ByVal value As Integer)
            Select Case value
                Case Is < 1 : _HttpsRetries = 1
                Case Is > 10 : _HttpsRetries = 10
                Case Else : _HttpsRetries = value
            End Select
        End Set
    End Property
    ''' <summary>Contact address of server. Syntax: "&lt;scheme&gt;:////&lt;full qualified domain name&gt;{/&lt;absolute path name&gt;}.</summary>
    Public Property URL() As String
        Get
            Return _Url
        End Get
        Set(ByVal value As String)
            _Url = (String.Empty & value).Trim
        End Set
    End Property
    ''' <summary>HTTP method of the request-message (GET, POST, PUT, ...).</summary>
    Public Property HttpMethod() As String
        Get
            Return _Method
        End Get
        Set(ByVal value As String)
            ' The method string is kept as given after trimming, so "post" stays "post" while the
            ' enum becomes Post. Unrecognised names map to Unknown.
            _Method = (String.Empty & value).Trim
            _MethodEnum = GetMethEnumOfString(_Method)
        End Set
    End Property
    ''' <summary>Returns send method of a request-message.</summary>
    Public Property HttpMethodEnum() As KsHttpMethods
        Get
            Return _MethodEnum
        End Get
        Set(ByVal value As KsHttpMethods)
            _MethodEnum = value
            ' Setting the enum rewrites the string in upper case. Unknown gives an empty method
            ' string.
            _Method = GetMethStringOfEnum(_MethodEnum)
        End Set
    End Property
    ''' <summary>Individueller frei deklarierbarer externer Verknüpfungsschlüssel der Übertragungsinstanz.</summary>
    Public Property ExternalKey() As String
        Get
            Return _ExternalKey
        End Get
        Set(ByVal value As String)
            _ExternalKey = (String.Empty & value).Trim
        End Set
    End Property
    ''' <summary>Lingertime für TcpClient-Verbindung.</summary>
    ''' <remarks>Die Aufrufer-Session und die Server-Session können schwerpunktmäßig unterschiedlich eingestellt werden. </remarks>
    Public Property LingerTime() As Integer
        Get
            Return _LingerTime
        End Get
        Set(ByVal value As Integer)
            ' The value is clamped to 0 to 60000 before it is handed to the TCP sender.
            Select Case value
                Case Is < 0 : _LingerTime = 0
                Case Is > 60000 : _LingerTime = 60000
                Case Else : _LingerTime = value
            End Select
        End Set
    End Property
    ''' <summary>Start DateTime of last send process.</summary>
    Public ReadOnly Property StartDate() As Date
        Get
            Return _StartDate
        End Get
    End Property
    ''' <summary>Change or query name of creater of this instance. This information could be used to identify the master instance, which initialize this send process.</summary>
    Public Property Caller() As String
        Get
            Return _Caller
        End Get
        Set(ByVal value As String)
            _Caller = (String.Empty & value).Trim
        End Set
    End Property
    ''' <summary>The HTTP-Time To Live Value (in seconds), which the system hold this connection alive, after the last related history usage.</summary>
    Public Property ConnectionHoldTime() As Integer
        Get
            Return _ConnectionHoldTime
        End Get
        Set(ByVal value As Integer)
            ' The value is clamped to 0 to 7200 seconds. Zero makes the sender be disposed after
            ' every send.
            Select Case value
                Case Is < 0 : _ConnectionHoldTime = 0
                Case Is > 7200 : _ConnectionHoldTime = 7200
                Case Else : _ConnectionHoldTime = value
            End Select
        End Set
    End Property
    Private _ConnectionHoldTime As Integer = 0
    ''' <summary>Could be set or queried wheter connection should not be closed after read and response.</summary>
    Public Property KeepAlive() As Boolean
        Get
            Return _KeepAlive
        End Get
        Set(ByVal value As Boolean)
            _KeepAlive = value
        End Set
    End Property
    Private _KeepAlive As Boolean = False
#End Region

#Region "Access methods"
    ''' <summary>Sets the content to post with method SendData with current instance as a sender.</summary>
    ''' <param name="Data">Content to set.</param>
    ''' <returns>True for success, otherwise false.</returns>
    Public Function AddData(ByVal Data As KSSimpleContent) As Boolean
        AddData = True
        Try
            ' Content can be changed only before CloseDataInput or a send. In every other state
            ' the call returns False and changes nothing.
            If _MyState <> KSMsgHndlgStates.Initialized And _MyState <> KSMsgHndlgStates.DataSet Then
                Return False
            End If
            If Data Is Nothing Then Return False
            ' This replaces the whole content, including the UserName and UserPwd held inside it.
            _Content = Data
            _MyState = KSMsgHndlgStates.DataSet
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>Adds a dataset to the data to post with method SendData with current instance as a sender.</summary>
    ''' <param name="Data">Dataset to add.</param>
    ''' <returns>True for success, otherwise false.</returns>
    Public Function AddData(ByVal Data As KSSimpleContent.KSSimpleContentDataset) As Boolean
        Try
            AddData = True
            Try
                ' Same state rule as the other AddData overloads. A failed DataAdd still moves the
                ' state to DataSet.
                If _MyState <> KSMsgHndlgStates.Initialized And _MyState <> KSMsgHndlgStates.DataSet Then
                    Return False
                End If
                AddData = _Content.DataAdd(Data)
                _MyState = KSMsgHndlgStates.DataSet
            Catch ex As Exception
                Return False
            End Try
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>Adds a named content value pair to data to post with method SendData with current instance as a sender.</summary>
    ''' <param name="DataType">Name (data type) to add.</param>
    ''' <param name="Data">Value (data) to add.</param>
    ''' <returns>True for success, otherwise false.</returns>
    Public Function AddData(ByVal DataType As String, ByVal Data As String) As Boolean
        AddData = True
        Try
            If _MyState <> KSMsgHndlgStates.Initialized And _MyState <> KSMsgHndlgStates.DataSet Then
                Return False
            End If
            AddData = _Content.DataAdd(DataType, Data)
            _MyState = KSMsgHndlgStates.DataSet
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>Adds a content to post with method SendData with current instance as a sender.</summary>
    ''' <param name="Data">Content to add.</param>
    ''' <returns>True for success, otherwise false.</returns>
    Public Function AddData(ByVal Data As String) As Boolean
        AddData = True
        Try
            If _MyState <> KSMsgHndlgStates.Initialized And _MyState <> KSMsgHndlgStates.DataSet Then
                Return False
            End If
            AddData = _Content.DataAdd(Data)
            _MyState = KSMsgHndlgStates.DataSet
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>All informations to send are collected. Property State changes from Initialized | DataSet to WaitForSending.</summary>
    Public Sub CloseDataInput()
        ' Calls in any other state leave the state unchanged. SendData does not check this state.
        If _MyState = KSMsgHndlgStates.Initialized Or _MyState = KSMsgHndlgStates.DataSet Then _MyState = KSMsgHndlgStates.WaitForSending
    End Sub
    ''' <summary>Stops a working extra thread.</summary>
    ''' <remarks>After stopping, property State is set to Ready. Reset sets property State to Initialized and ready for sending again.<br/>
    ''' Please note: If you uses extra threds, the main thread might run ahead of the end of subthread. In consequence you are responsible to collect all threads you had started by method 
    ''' SendData. </remarks>
    Public Sub StopThread()
        Me.StopThread(2)
    End Sub
    ''' <summary>Stops a working thread and waits number of seconds for ending.</summary>
    ''' <param name="WaitTime">Wait time in seconds after call of thread method Interrupt or Abort for ending of working thread.</param>
    ''' <remarks>After stopping, property State is set to Ready. Reset sets property State to Initialized and ready for sending again.<br/>
    ''' Please note: If you uses extra threds, the main thread might run ahead of the end of subthread. In consequence you are responsible to collect all threads you had started by method 
    ''' SendData. </remarks>
    Public Sub StopThread(ByVal WaitTime As Integer)
        Try
            ' The flag is set first so the receive loop sees it and stops before the request and
            ' sender are torn down below.
            _StopWork = True
            Try
                If Not _HttpReq Is Nothing Then _HttpReq.Abort()
            Catch ex As Exception
            End Try
            Try
                If Not _tcpSender Is Nothing Then
                    If Not _tcpSender.IsStopped Then _tcpSender.StopWork = True
                End If
                _tcpSender.Dispose()
            Catch ex As Exception
            End Try
            If Not _Thrd Is Nothing Then
                ' A WaitTime below 1 second is replaced by 5 seconds.
                If WaitTime < 1 Then WaitTime = 5
                ' A thread blocked in Sleep, Wait or Join is woken with Interrupt, because Abort
                ' does not take effect while it stays blocked.
                If (_Thrd.ThreadState And Threading.ThreadState.WaitSleepJoin) = Threading.ThreadState.WaitSleepJoin Then _Thrd.Interrupt()
                Dim xTimeOut As Integer
                If Not ((_Thrd.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped Or (_Thrd.ThreadState And Threading.ThreadState.Aborted) = Threading.ThreadState.Aborted) Then
                    If Not ((_Thrd.ThreadState And Threading.ThreadState.StopRequested) = Threading.ThreadState.StopRequested Or (_Thrd.ThreadState And Threading.ThreadState.AbortRequested) = Threading.ThreadState.AbortRequested) Then xTimeOut = _TimeOut : _Thrd.Abort()
                End If
                Dim xStart As DateTime = Now
                ' This polls every 10 ms for at most WaitTime seconds. _Thrd is cleared only if
                ' the thread has really ended, so StateOfThread can still show a thread that
                ' ignored the abort.
                Do Until Now.Subtract(xStart).TotalSeconds > WaitTime
                    Threading.Thread.Sleep(10)
                    If (_Thrd.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped Or (_Thrd.ThreadState And Threading.ThreadState.Aborted) = Threading.ThreadState.Aborted Then Exit Do
                Loop
                If (_Thrd.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped Or (_Thrd.ThreadState And Threading.ThreadState.Aborted) = Threading.ThreadState.Aborted Then _Thrd = Nothing
            End If
            ' State becomes Ready even if the thread has not ended, so Reset can be called
            ' afterwards.
            _MyState = KSMsgHndlgStates.Ready
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>Sends content data of Initialized/data-set instance to target server. After posting status of instance changes to Ready.</summary>
    ''' <param name="xURL">Content address of server. Syntax: "&lt;scheme&gt;:////&lt;full qualified domain name&gt;{/&lt;absolute path name&gt;}.</param>
    ''' <param name="xMethod">HTTP method of the request (GET, POST, PUT, ...).</param>
    ''' <param name="xTimeOut">Timeout in seconds for connecting, reading and writing (5 to 120 seconds). 
    ''' Attention: Methods of this class are not thread save. the property State can be used to take general track of state.</param>
    ''' <param name="AsExtraThread">If true, the instance is generating a own thread for send process. If false, the process passes the send operation along with the bound thread of this instance.</param>
    ''' <returns>True if the send process was performed or started without exception, otherwise false.</returns>
    Public Function SendData(ByVal xURL As String, ByVal xMethod As String, ByVal AsExtraThread As Boolean, ByVal xTimeOut As Integer) As Boolean
        Try
            SendData = True : TimeOut = xTimeOut
            xURL = (String.Empty & xURL).Trim : xMethod = (String.Empty & xMethod).Trim
            ' An empty or blank URL or method keeps the value already set. The timeout is always
            ' taken from xTimeOut after clamping.
            If xURL.Length > 0 Then URL = xURL
            If xMethod.Length > 0 Then HttpMethod = xMethod
            _MyState = KSMsgHndlgStates.Connecting
            Select Case _ExtraThread
                Case -1
                    SendDataHttp()
                Case 0
                    If AsExtraThread Then
                        _Thrd = New Global.System.Threading.Thread(AddressOf SendDataHttp) : _Thrd.IsBackground = True : _Thrd.Start()
                    Else
                        SendDataHttp()
                    End If
                Case 1
                    _Thrd = New Global.System.Threading.Thread(AddressOf SendDataHttp) : _Thrd.Start()
            End Select
        Catch ex As Exception
            SendData = False : _SndExcept = ex
        Finally
            ' A stored exception also aborts the thread started just before, so no send continues
            ' after a failed start.
            If Not _SndExcept Is Nothing And Not _Thrd Is Nothing Then _Thrd.Abort()
            If _Thrd Is Nothing OrElse Not _Thrd.IsAlive Then _MyState = KSMsgHndlgStates.Ready
        End Try
    End Function
    ''' <summary>Threadstate. Returns the CLR-Classes State, if extra thread was started by sending process.</summary>
    Public ReadOnly Property StateOfThread() As Threading.ThreadState
        Get
            ' Unstarted is also reported after a synchronous send, or after StopThread has cleared
            ' an ended thread.
            If _Thrd Is Nothing Then Return Threading.ThreadState.Unstarted
            Return _Thrd.ThreadState
        End Get
    End Property
    ''' <summary>Sends content data of Initialized/data-set instance to target server. After posting status of instance changes to Ready.</summary>
    ''' <param name="xURL">Content address of server. Syntax: "&lt;scheme&gt;:////&lt;full qualified domain name&gt;{/&lt;absolute path name&gt;}.</param>
    ''' <param name="xMethod">HTTP method of the request (GET, POST, PUT, ...).</param>
    ''' <param name="AsExtraThread">If true, the instance is generating a own thread for send process. If false, the process passes the send operation along with the bound thread of this instance.</param>
    ''' <returns>True if the send process was performed or started without exception, otherwise false.</returns>
    Public Function SendData(ByVal xURL As String, ByVal xMethod As String, ByVal AsExtraThread As Boolean) As Boolean
        ' This overload fixes the timeout at 10 seconds.
        Return SendData(xURL, xMethod, AsExtraThread, 10)
    End Function
    ''' <summary>Sends content data of Initialized/data-set instance to target server. After posting status of instance changes to Ready.</summary>
    ''' <param name="xURL">Content address of server. Syntax: "&lt;scheme&gt;:////&lt;full qualified domain name&gt;{/&lt;absolute path name&gt;}.</param>
    ''' <param name="xMethod">HTTP method of the request (GET, POST, PUT, ...).</param>
    ''' <returns>True if the send process was performed or started without exception, otherwise false.</returns>
    Public Function SendData(ByVal xURL As String, ByVal xMethod As String) As Boolean
        Return SendData(xURL, xMethod, True, 10)
    End Function
    ''' <summary>Sends content data of Initialized/data-set instance to target server. After posting status of instance changes to Ready.</summary>
    ''' <returns>True if the send process was performed or started without exception, otherwise false.</returns>
    Public Function SendData() As Boolean
        ' This overload uses the current TimeOut and asks for an extra thread. The thread mode
        ' still decides whether one is started.
        Return SendData("", "", True, Me.TimeOut)
    End Function
    ''' <summary>Sends content data of Initialized/data-set instance to target server. After posting status of instance changes to Ready.</summary>
    ''' <returns>True if the send process was performed or started without exception, otherwise false.</returns>
    Public Function SendData(ByVal xTimeOut As Integer) As Boolean
        Return SendData("", "", True, xTimeOut)
    End Function
    ''' <summary>Resetet current instance to initialisation state.</summary>
    ''' <remarks>Reset sets property State to Initialized and ready for thread starting again.</remarks>
    Public Function Reset() As Boolean
        ' Reset works only from Ready or Initialized, so it is refused while a send is still in
        ' progress. Timeouts, retries, user agent, KeepAlive, hold time and the TCP sender are
        ' kept.
        If _MyState = KSMsgHndlgStates.Ready Or _MyState = KSMsgHndlgStates.Initialized Then
            _MyState = KSMsgHndlgStates.Initialized
            _Url = String.Empty
            _Method = "GET" : _MethodEnum = KsHttpMethods.Get
            _Content = New KSSimpleContent
            _ReturnCode = 0 : _ReturnMsg = String.Empty
            _ReturnedContent = Nothing : _ReturnedData = String.Empty : _ReturnedType = String.Empty
            _SndExcept = Nothing
            _Abbort = False
            ' The thread mode given to a constructor is dropped. Later sends follow the
            ' AsExtraThread argument.
            _ExtraThread = 0
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "Internal worker methods, extends the Base-class to set HTTP Fields as FQ-Name of server, etc and sends HTTP-Messages"
    Private Property TimeOut() As Integer
        Get
            Return _TimeOut
        End Get
        Set(ByVal value As Integer)
            ' The timeout is clamped to 5 to 120 seconds. For example, 0 becomes 5 and 300 becomes
            ' 120.
            Select Case value
                Case Is < 5 : _TimeOut = 5
                Case Is > 120 : _TimeOut = 120
                Case Else : _TimeOut = value
            End Select
        End Set
    End Property
    Private Sub SendDataHttp()
        Dim Retr As Integer, snd As Boolean                                                 ' Number of retries, if connection fails.
        Dim tcpHttp As KsHttpRequest, tcpHttpResp As KsHttpResponse

        ' The previous request and response objects are cleared before the first attempt.
        _StartDate = Now : _HttpReq = Nothing : _HttpRsp = Nothing

        Try
            _MyState = KSMsgHndlgStates.Connecting

            ' The scheme check ignores case. HTTPS uses its own retry count, which defaults to 5
            ' attempts against 1 for HTTP.
            snd = URL.ToLower.StartsWith("https:")
            Retr = 1 : If snd Then Retr = _HttpsRetries Else Retr = _HttpRetries
            ' The sender is built only when none exists, so its connect and read timeouts come
            ' from the values at that moment. Each attempt gets the total timeout split by the
            ' number of attempts. For example, TimeOut 10 with 5 HTTPS retries gives 10 * 1000 \ 5
            ' = 2000 ms per attempt.
            If _tcpSender Is Nothing Then _tcpSender = New KsHttpTcpClient(TimeOut * 1000 \ Retr, TimeOut * 1000 \ Retr, LingerTime) : _tcpSender.ConnectionHoldTime = ConnectionHoldTime
            Do
                tcpHttp = New KsHttpRequest : tcpHttpResp = Nothing
                With tcpHttp
                    ' The request URI is derived from the full URL string.
                    .TotalRequestURL = _Url : .URI = .GetUriOfTotReqStr()
                    .Headers(KsHttpHeaderFields.UserAgent) = _MyUserAgent
                    .Method = Me.HttpMethodEnum
                    CType(tcpHttp, KsHttpMessageBase).KeepAlive = KeepAlive
                    If .Method = KsHttpMethods.Post Or .Method = KsHttpMethods.Put And Not _Content Is Nothing Then
                        ' The content is encoded as ASCII, so any character outside 0 to 127 is
                        ' sent as '?'.
                        CType(tcpHttp, KsHttpMessageBase).ContentBinary = New System.Text.ASCIIEncoding().GetBytes(_Content.ToContentString)
                        CType(tcpHttp, KsHttpMessageBase).ContentType = _Content.HttpContentType
                    End If
                End With
                If _tcpSender.SendRequest(tcpHttp, tcpHttpResp) Then
                    If Not tcpHttpResp Is Nothing Then
                        _ReturnCode = tcpHttpResp.StatusCode : _ReturnMsg = tcpHttpResp.StatusMsg
                        ' The body is kept as base64 so that binary responses pass through the
                        ' string property unchanged.
                        _ReturnedData = Convert.ToBase64String(CType(tcpHttpResp, KsHttpMessageBase).ContentBinary)
                        _ReturnedType = CType(tcpHttpResp, KsHttpMessageBase).ContentType
                        If (String.Empty & _ReturnedType).Trim.ToLower = KSSimpleContent.HttpContentTypeS.ToLower Or (String.Empty & _ReturnedType).Trim.ToLower = "x-application/TmxSmpl01".ToLower Then
                            _ReturnedContent = New KSSimpleContent : _ReturnedContent.UserPwd = Me.UserPwd
                            If Not _ReturnedContent.FromContentString(CType(tcpHttpResp, KsHttpMessageBase).ContentISO8859_1) Then _ReturnedContent = Nothing
                        Else
                            _ReturnedContent = Nothing
                        End If
                    Else
                        ' The send counted as done but gave no response object, so the sender's
                        ' own code and message are reported.
                        _ReturnCode = _tcpSender.ReturnCode : _ReturnMsg = _tcpSender.ReturnMessage
                    End If
                Else
                    _ReturnCode = _tcpSender.ReturnCode : _ReturnMsg = _tcpSender.ReturnMessage
                End If
                ' Only a negative return code counts as a failed connection and uses up one
                ' attempt. Any HTTP status, including 4xx or 5xx, sets Retr to -1 and ends the
                ' loop at once.
                If _ReturnCode < 0 Then Retr -= 1 Else Retr = -1
            Loop While Retr >= 1
        Catch ex As Exception
            ' An unexpected exception ends all attempts at once. Return code -1 then means an
            ' exception, not a failed connection.
            _SndExcept = ex : _ReturnCode = -1 : _ReturnMsg = "Unexpected exception -> " & ex.Message
        Finally
            Try
                ' The sender is disposed unless KeepAlive is True and ConnectionHoldTime is above
                ' zero. Only then can the connection outlive this send.
                If Not KeepAlive Or ConnectionHoldTime = 0 Then If Not _tcpSender Is Nothing Then _tcpSender.Dispose() : _tcpSender = Nothing
            Catch ex As Exception
            End Try
            ' The time span covers all attempts, from the first connect to the end of the last
            ' one.
            _SendTimeSpan = Now.Subtract(_StartDate)
            _MyState = KSMsgHndlgStates.Ready
        End Try
    End Sub
    Private Sub ReqstPostPutCallBack(ByVal AsyncRes As System.IAsyncResult)
        Try
            _ExceptionAsync = Nothing
            Dim Request As HttpWebRequest = CType(AsyncRes.AsyncState, HttpWebRequest)
            Dim ReqstStream As System.IO.Stream = Request.EndGetRequestStream(AsyncRes)
            Dim PostData As String = _Content.ToContentString
            Dim ByteData As Byte() = New System.Text.ASCIIEncoding().GetBytes(PostData)

            Try
                Dim ReqStrm As New System.IO.MemoryStream(New System.Text.ASCIIEncoding().GetBytes(_Content.ToContentString))
                Dim snd(8192 - 1) As Byte, bct As Integer = 0
                _BytesTotal = ReqStrm.Length
                Do
                    ' The buffer holds 8 KB per step. A read shorter than the buffer is taken as
                    ' the end of the data.
                    bct = ReqStrm.Read(snd, 0, snd.Length)          ' stream can read & send up to 8K per step
                    ReqstStream.Write(snd, 0, bct)                  ' Schreiben in Senden-Stream
                    _BytesCrnt += bct
                Loop While Not bct < snd.Length
                ReqStrm.Close() : ReqstStream.Close()
            Catch ex As Exception
                _ExceptionAsync = ex                ' Store exception to be throwed by caller-process in proper -classEx-member.
            End Try
        Catch ex As Exception
            _ExceptionAsync = ex
        Finally
            Try
                ' The event is set in Finally, so a thread waiting on it is released even when
                ' writing failed.
                _AllDone.Set()
            Catch ex As Exception
                _ExceptionAsync = ex
            End Try
        End Try
    End Sub
    Private Function GetRespData(ByVal HttpRsp As HttpWebResponse, ByRef ResExcpt As Exception) As Boolean
        Dim Str As System.IO.Stream = Nothing
        Dim MsBin As System.IO.MemoryStream = Nothing
        Try
            _MyState = KSMsgHndlgStates.Receiving
            ' Both counters read -1 until the response stream is opened.
            _BytesCrnt = -1 : _BytesTotal = -1 : GetRespData = True
            Dim Rspns(8192 - 1) As Byte ' HTTPs response of stream content
            Str = HttpRsp.GetResponseStream() : _BytesTotal = HttpRsp.ContentLength : MsBin = New System.IO.MemoryStream
            Dim xRead As Integer = 0
            Dim rTimeout As Boolean = False, xDT As Date = Now : _BytesCrnt = 0
            Do
                xRead = Str.Read(Rspns, 0, Rspns.Length)                                ' Stream copy
                _BytesCrnt += xRead
                If xRead > 0 Then xDT = Now
                MsBin.Write(Rspns, 0, xRead)
                ' The timeout is measured from the last read that returned data, against the
                ' request timeout in milliseconds. A stream that keeps returning 0 bytes therefore
                ' ends here instead of looping forever.
                If Now.Subtract(xDT).TotalMilliseconds > _HttpReq.Timeout Then           ' Avoids neverending loop, if actual read-continuation returns 0 or have to less data.
                    ResExcpt = New WebException("Receive-TimeOut after " & Now.Subtract(xDT).TotalSeconds.ToString("#,##0")) : rTimeout = True : Exit Do
                End If
            Loop While Not (_BytesCrnt >= _BytesTotal Or _StopWork)
            ' After a stop or a receive timeout, the previous ReturnedData, type and content are
            ' left unchanged.
            If Not _StopWork And Not rTimeout Then
                _ReturnedData = Convert.ToBase64String(MsBin.ToArray())
                Try : _ReturnedType = (String.Empty & HttpRsp.ContentType).Trim : Catch ex As Exception : _ReturnedType = String.Empty : End Try
                ' Type names are compared without regard to case. Only these two types are parsed
                ' into a KSSimpleContent.
                If _ReturnedType.ToLower = KSSimpleContent.HttpContentTypeS.ToLower Or _ReturnedType.ToLower = "x-application/TmxSmpl01".ToLower Then
                    ' The password is set before parsing so that the parsed content carries the
                    ' same credentials as this instance.
                    _ReturnedContent = New KSSimpleContent : _ReturnedContent.UserPwd = Me.UserPwd
                    ' If parsing fails, ReturnedSimpleContent is Nothing while ReturnedData still
                    ' holds the raw body.
                    If Not _ReturnedContent.FromContentString(_ReturnedData) Then _ReturnedContent = Nothing
                Else
                    _ReturnedContent = Nothing
                End If
            End If
            Str.Close() : Str.Dispose() : Str = Nothing
        Catch ex As Exception
            ResExcpt = ex : Return False
        Finally
            ' State becomes Closing even when reading failed.
            _MyState = KSMsgHndlgStates.Closing
            If Not Str Is Nothing Then
                Try : Str.Close() : Str.Dispose() : Str = Nothing : Catch ex As Exception : End Try
            End If
        End Try
    End Function
    Private Function GetMethEnumOfString(ByVal MethStr As String) As KsHttpMethods
        ' The match ignores case and surrounding blanks. Any unrecognised name, including an empty
        ' one, gives Unknown.
        Dim xMethStr As String = (String.Empty & MethStr).Trim.ToUpper
        If xMethStr = "Connect".ToUpper Then
            Return KsHttpMethods.Connect
        ElseIf xMethStr = "Delete".ToUpper Then
            Return KsHttpMethods.Delete
        ElseIf xMethStr = "Get".ToUpper Then
            Return KsHttpMethods.Get
        ElseIf xMethStr = "Head".ToUpper Then
            Return KsHttpMethods.Head
        ElseIf xMethStr = "Options".ToUpper Then
            Return KsHttpMethods.Options
        ElseIf xMethStr = "Post".ToUpper Then
            Return KsHttpMethods.Post
        ElseIf xMethStr = "Put".ToUpper Then
            Return KsHttpMethods.Put
        ElseIf xMethStr = "Trace".ToUpper Then
            Return KsHttpMethods.Trace
        ElseIf xMethStr = "Unknown".ToUpper Then
            Return KsHttpMethods.Unknown
        Else
            Return KsHttpMethods.Unknown
        End If
    End Function
    Private Function GetMethStringOfEnum(ByVal MethEnum As KsHttpMethods) As String
        Dim xMethStr As String = String.Empty
        Select Case MethEnum
            Case KsHttpMethods.Connect
                xMethStr = "CONNECT"
            Case KsHttpMethods.Delete
                xMethStr = "DELETE"
            Case KsHttpMethods.Get
                xMethStr = "GET"
            Case KsHttpMethods.Head
                xMethStr = "HEAD"
            Case KsHttpMethods.Options
                xMethStr = "OPTIONS"
            Case KsHttpMethods.Post
                xMethStr = "POST"
            Case KsHttpMethods.Put
                xMethStr = "PUT"
            Case KsHttpMethods.Trace
                xMethStr = "TRACE"
            Case KsHttpMethods.Unknown
                xMethStr = String.Empty
        End Select
        Return xMethStr
    End Function
#End Region

    ''' <summary>
    ''' The states follow the order of one send, from collecting data up to Ready.
    ''' </summary>
    Enum KSMsgHndlgStates
        Initialized = 0
        DataSet = 1
        WaitForSending = 2
        Connecting = 3
        Sending = 4
        WaitForResponse = 5
        Receiving = 6
        Closing = 7
        Ready = 8
    End Enum

    ''' <summary>
    ''' A ManualResetEvent that starts unsignalled. Once set by the callback, it stays signalled
    ''' until it is reset.
    ''' </summary>
    Friend _AllDone As New Threading.ManualResetEvent(False)
End Class

End Namespace
