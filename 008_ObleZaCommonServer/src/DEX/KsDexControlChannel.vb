' Runs one server-side client connection as a worker thread. It registers itself in the shared
' connection dictionary and optionally wraps the socket in TLS. It then loops reading bytes into a
' KsDexRequest until a message is complete, answers the built-in dex_* commands itself, hands
' every other command to an external worker, and writes the encoded KsDexResponse back. A worker
' is reached synchronously through IKsDexWorker.HandleRequest, through the WorkerRequest event, or
' by polling: the thread parks a request in _ExtReq, the worker reads it via ExternRequest and
' returns its answer through ExternResponseGiveBack into _ExtResp. The loop ends on dex_disconn, a
' fatal error, StopWork, the idle time-out or the maximum connection duration, after which
' streams, socket and the dictionary entry are released.
Option Explicit On
Option Strict On
Option Infer On

Imports ObleZa.Common.Server.Security
Imports System.Net.Sockets
Imports System.Threading
Imports System.Net.Security
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.IO
Imports ObleZa.Common.Server.DEX

Namespace DEX
    ''' <summary>Class that hanldes a client-connection for TcpServer</summary>
    ''' <remarks></remarks>
    Public Class KsDexControlChannel
        Inherits KsSvrThreadWrapperBase

#Region " *** Private Fields *** "

        ''' <summary>Flags that the work should be stoped inmmediately</summary>
        ''' <remarks></remarks>
        Private _StopWork As Boolean = False

        ''' <summary>Used to buffer alle data entries until connection closes</summary>
        ''' <remarks></remarks>
        Private _DataQueue As New Queue

        ''' <summary>Tcp client instance representing the communication link to a connected operator computer</summary>
        ''' <remarks></remarks>
        Private _TcpClient As TcpClient

        ''' <summary>Encoding format used to convert between byte array and string, depending on KS II reporting</summary>
        ''' <remarks></remarks>
        Private _Enc As System.Text.Encoding = Text.Encoding.GetEncoding(1252)

        ''' <summary>Last occured exception</summary>
        ''' <remarks></remarks>
        Private _LastExcpt As Exception

        ''' <summary>Lock object for reading the last occured exception</summary>
        ''' <remarks></remarks>
        Private ReadOnly _LastExcptLock As New Object

        ''' <summary>Holds sended byte count of current connection</summary>
        ''' <remarks></remarks>
        Private _BytesSent As Long

        ''' <summary>Holds received byte count of current connection</summary>
        ''' <remarks></remarks>
        Private _BytesRec As Long

        ''' <summary>Temp. hold the extern worker instance</summary>
        ''' <remarks></remarks>
        Private _Worker As IKsDexWorker

        ''' <summary>Holds the connection IP adress</summary>
        ''' <remarks></remarks>
        Private _AdressIP As String = String.Empty

        ''' <summary>Holds the connection-Id of the connection</summary>
        ''' <remarks></remarks>
        Private _ConnID As String = String.Empty

        ''' <summary>Holds the UserID of the connection</summary>
        ''' <remarks></remarks>
        Private _UserID As String = String.Empty

        ''' <summary>Holds the connected state of the connection ("Connect"/"Disconnect)</summary>
        ''' <remarks></remarks>
        Private _Connected As Boolean = False

        ''' <summary>Holds the timestamp of the last action done inside the connection</summary>
        ''' <remarks></remarks>
        Private _LastActionTime As DateTime

        ''' <summary>Autom. setted to true if an broken tcp-connection is detected in thread wrapper loop</summary>
        ''' <remarks></remarks>
        Private _BrokenConn As Boolean

        ''' <summary>Holds the adressee type, this server representating. Used to create the senddata objects</summary>
        ''' <remarks></remarks>
        Private _ServerType As String = GblValues.ServerVersDEX

        ''' <summary>Holds the timestamp the connection initialized</summary>
        ''' <remarks></remarks>
        Private _InitializedAt As DateTime = DateAndTime.Now

        ''' <summary>Holds the timestamp the connextion stopped. Default = 01.01.1900</summary>
        ''' <remarks></remarks>
        Private _StoppedAt As DateTime = #1/1/1900#

        ''' <summary>Instance of data object that wait for handling by an external worker</summary>
        ''' <remarks></remarks>
        Private _ExtReq As KsDexRequest = Nothing

        ''' <summary>Instance of return object that waits for sending by the conn thread</summary>
        ''' <remarks></remarks>
        Private _ExtResp As KsDexResponse = Nothing

        ''' <summary>Instance of broadcaster that private to this connection</summary>
        ''' <remarks></remarks>
        Private _BroadCast As KsDexBroadCast = Nothing

        ''' <summary>Flags that the own connections is removed from dictionary object</summary>
        ''' <remarks></remarks>
        Private _ConnRemovedFromDict As Boolean = False

        ''' <summary>Holds the logging struc for the connection</summary>
        ''' <remarks>Class is no thread class and no event capable</remarks>
        Private _Logger As KsTcpSvrCommLogWrapper

        ''' <summary>Holds some operation parameters</summary>
        ''' <remarks></remarks>
        Private _Params As KsSvrConnParams

        ''' <summary>Holds the connections dictionary</summary>
        ''' <remarks></remarks>
        Private _ChannelDict As Dictionary(Of String, KsDexControlChannel)

        ''' <summary>Signals that the connection is refused by to mutch connections</summary>
        ''' <remarks></remarks>
        Private _IsConnMax As Boolean = False

        ''' <summary>Holds the user infos</summary>
        ''' <remarks></remarks>
        Private _UserData As Dictionary(Of String, IKsDexUser)

        ''' <summary>Holds the external worker handler state</summary>
        ''' <remarks>Have to be initially NoData, if logon role, else Invalid</remarks>
        Private _ExtHdlStates As KsSvrExternWorkerHandlingStates = KsSvrExternWorkerHandlingStates.NoData

        ''' <summary>Holds the SSL-Certificate for connection if the server is SSL</summary>
        ''' <remarks></remarks>
        Private _X509Cert As X509Certificate2 = Nothing

        ''' <summary>Holds the total value handler</summary>
        ''' <remarks></remarks>
        Private _TotalValues As KsTcpTotalValues

        ''' <summary>Holds the connection-stream logger object</summary>
        ''' <remarks>Created in constructor to set to nothing. Will be initialized if used</remarks>
        Private _ConnStreamer As KsStreamlogger = Nothing

#End Region

#Region " *** Events *** "

        ''' <summary>Raised to report state and trace messages of the connection</summary>
        ''' <remarks></remarks>
        Public Event ConnectionEvent As KsSvrConnEventHandler

        ''' <summary>Raised to pass a request to an external worker</summary>
        ''' <remarks></remarks>
        Public Event WorkerRequest As DexWorkerRequestEventHandler

        ''' <summary>Raised to let the owner remove or add the handlers of a replaced broadcaster</summary>
        ''' <remarks></remarks>
        Public Event EventHandlerControl As KsSvrRemoveAddHandlerEventHandler

#End Region

#Region " *** Constructor / Destructor *** "

        ''' <summary>Handles a single client connection at a TcpServer (NO BROADCAST CHANNEL)</summary>
        ''' <param name="ConnParams">Parameters for logging and timeouts</param>
        ''' <param name="Client">TcpClient represents the connected client</param>
        ''' <param name="Connections">Reference to the connectionlist of the server. Must be threadsave!</param>
        ''' <param name="LogFiles">List of log-files (not threadsr!)</param>
        ''' <param name="Worker">The extern worker to get the respond data</param>
        ''' <param name="ThreadLogFileName">Name of the thread log file entry</param>
        ''' <param name="IsConnMax">Signal the system is at its connection limit</param>
        ''' <param name="StreamerUse">Flags that the streamer should be used for the connection</param>
        ''' <param name="StreamerDir">Directory of the streamlog files</param>
        ''' <param name="StreamerReopen">Flags that the streamlog file should be reopend at connection restart</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal ConnParams As KsSvrConnParams, ByVal Client As TcpClient, ByVal Connections As Dictionary(Of String, KsDexControlChannel), _
                       ByVal LogFiles As IKsDexLogger, ByVal Worker As IKsDexWorker, ByVal ThreadLogFileName As String, ByVal IsConnMax As Boolean, _
                       ByVal StreamerUse As Boolean, ByVal StreamerDir As String, ByVal StreamerReopen As Boolean)
            ' The thread name is "Conn@" plus the remote endpoint text. Reading RemoteEndPoint
            ' needs a connected socket, so an unconnected Client throws here before any field is
            ' set.
            MyBase.New(True, "Conn@" & Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)

            Me._IsConnMax = IsConnMax
            Me._Params = ConnParams
            Me._ChannelDict = Connections
            Me._TcpClient = Client
            Me._Worker = Worker
            ' The endpoint text (address and port) is the first dictionary key of this connection.
            ' DoWork keeps using it until a dex_connect carrying a ConnID re-keys the entry, and
            ' it also names the stream log file.
            Me._AdressIP = _TcpClient.Client.RemoteEndPoint.ToString
            ' All trace, traffic, data, user and time entries written by DoWork and the helper
            ' methods go through this wrapper around the shared log files.
            Me._Logger = New KsTcpSvrCommLogWrapper(LogFiles)
            Me._LastActionTime = DateAndTime.Now
            ' With StreamerUse off, _ConnStreamer stays Nothing and every stream-log call in
            ' DoWork is skipped by its Nothing check. When it is on, the file name is set and the
            ' file is opened only once DoWork starts.
            If StreamerUse Then Me._ConnStreamer = New KsStreamlogger(StreamerDir, "", StreamerReopen)
            ' The caller sets X509Cert and TotalValueHandler where it uses them, then starts the thread
            ' with Start(True).
        End Sub

        ''' <summary>Handles a single client connection at a TcpServer (Broadcast Channel is used)</summary>
        ''' <param name="ConnParams">Parameters for logging and timeouts</param>
        ''' <param name="Client">TcpClient represents the connected client</param>
        ''' <param name="Connections">Reference to the connectionlist of the server. Must be threadsave!</param>
        ''' <param name="LogFiles">List of log-files (not threadsr!)</param>
        ''' <param name="Worker">The extern worker to get the respond data</param>
        ''' <param name="ThreadLogFileName">Name of the thread log file entry</param>
        ''' <param name="IsConnMax">Signal the system is at its connection limit</param>
        ''' <param name="UserData">Collection of possible users</param>
        ''' <param name="StreamerUse">Flags that the streamer should be used for the connection</param>
        ''' <param name="StreamerDir">Directory of the streamlog files</param>
        ''' <param name="StreamerReopen">Flags that the streamlog file should be reopend at connection restart</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal ConnParams As KsSvrConnParams, ByVal Client As TcpClient, ByVal Connections As Dictionary(Of String, KsDexControlChannel), _
                       ByVal LogFiles As IKsDexLogger, ByVal Worker As IKsDexWorker, ByVal ThreadLogFileName As String, ByVal IsConnMax As Boolean, _
                       ByVal UserData As Dictionary(Of String, IKsDexUser), ByVal StreamerUse As Boolean, ByVal StreamerDir As String, _
                       ByVal StreamerReopen As Boolean)
            ' Same setup as the first constructor, plus the user collection that dex_userlogin and
            ' dex_userlogout check through IsUserOk.
            MyBase.New(True, "Conn@" & Client.Client.RemoteEndPoint.ToString, ThreadLogFileName)

            Me._IsConnMax = IsConnMax
            Me._Params = ConnParams
            Me._ChannelDict = Connections
            Me._TcpClient = Client
            Me._Worker = Worker
            Me._AdressIP = _TcpClient.Client.RemoteEndPoint.ToString
            Me._Logger = New KsTcpSvrCommLogWrapper(LogFiles)
            Me._LastActionTime = DateAndTime.Now
            ' If no collection is given here or through UserData later, IsUserOk answers every
            ' login and logout check with 304.
            Me._UserData = UserData
            If StreamerUse Then Me._ConnStreamer = New KsStreamlogger(StreamerDir, "", StreamerReopen)
            ' The caller sets X509Cert and TotalValueHandler where it uses them, then starts the thread
            ' with Start(True).
        End Sub

#End Region

#Region " *** Properties *** "

        ''' <summary>Holds the state of external worker message handling</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ExternWorkState() As KsSvrExternWorkerHandlingStates
            Get
                ' A parked request decides the state. With nothing in _ExtReq the result is
                ' NoData, whatever _ExtHdlStates still holds from an earlier command.
                If _ExtReq Is Nothing Then Return KsSvrExternWorkerHandlingStates.NoData
                Return _ExtHdlStates
            End Get
        End Property

        ''' <summary>Last occured exception</summary>
        ''' <value></value>
        ''' <remarks>Locked while reading!</remarks>
        Public ReadOnly Property LastException() As Exception
            Get
                ' Reads go through _LastExcptLock. DoWork sets the field in its exception handlers
                ' when the connection breaks.
                SyncLock _LastExcptLock
                    Return _LastExcpt
                End SyncLock
            End Get
        End Property

        ''' <summary>Determine if the worker had an error</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property HasLastExcpt() As Boolean
            Get
                SyncLock _LastExcptLock
                    Return Not (_LastExcpt Is Nothing)
                End SyncLock
            End Get
        End Property

        ''' <summary>Holds sended byte count of current connection</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property BytesSent() As Long
            Get
                Return _BytesSent
            End Get
        End Property

        ''' <summary>Holds received byte count of current connection</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property BytesRec() As Long
            Get
                Return _BytesRec
            End Get
        End Property

        ''' <summary>Holds the timestamp the connection initialized</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property InitializedAt() As DateTime
            Get
                Return _InitializedAt
            End Get
        End Property

        ''' <summary>Holds the timestamp the connextion stopped. Default = 01.01.1900</summary>
        ''' <value></value>
        ''' <remarks>Not related to thread!</remarks>
        Public ReadOnly Property StoppedAt() As DateTime
            Get
                Return _StoppedAt
            End Get
        End Property

        ''' <summary>Access to the clone of the instance of data object that wait for handling by an external worker</summary>
        ''' <value></value>
        ''' <remarks>Returns nothing if there is no request avaible, waiting for external process</remarks>
        Public ReadOnly Property ExternRequest() As KsDexRequest
            Get
                ' A local copy is taken so that DoWork clearing _ExtReq between the Nothing check
                ' and the SyncLock cannot make the lock target Nothing.
                Dim req As KsDexRequest = _ExtReq
                If req Is Nothing Then Return Nothing

                SyncLock req
                    ' Handing out the request moves the state to WorkerHandlesData. The caller
                    ' receives what MyClone returns, not the parked object itself.
                    _ExtHdlStates = KsSvrExternWorkerHandlingStates.WorkerHandlesData
                    Return req.MyClone
                End SyncLock
            End Get
        End Property

        ''' <summary>Should be used by extern worker to sign the handling answer to the connection thread</summary>
        ''' <param name="Resp">Response object send to the connection thread</param>
        ''' <returns></returns>
        ''' <remarks>External response handling result gets richted at return</remarks>
        Public Function ExternResponseGiveBack(ByVal Resp As KsDexResponse) As Boolean
            Try
                Dim RetValue As Boolean = True

                ' A Nothing response is refused with False and leaves the handling state
                ' unchanged.
                If Resp Is Nothing Then
                    RetValue = False
                Else
                    SyncLock Resp
                        ' Only one answer may be pending at a time. The first one stored wins, and
                        ' a second call before DoWork or HandleExtSyncLoop has consumed and
                        ' cleared _ExtResp returns False without replacing it.
                        If _ExtResp Is Nothing Then
                            _ExtHdlStates = KsSvrExternWorkerHandlingStates.WorkerGivesBackData
                            ' Setting _ExtResp is what ends the wait loops in DoWork and
                            ' HandleExtSyncLoop. In the external-loop mode, the stored RequestID
                            ' must also equal the GUID placed in the parked request, or the answer
                            ' is discarded there.
                            _ExtResp = Resp.MyClone
                        Else
                            RetValue = False
                        End If
                    End SyncLock
                End If

                Return RetValue
            Catch ex As Exception
                Return True
            End Try
        End Function

        ''' <summary>Holds the extern worker delegate</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property MyWorker() As IKsDexWorker
            Set(ByVal value As IKsDexWorker)
                _Worker = value
            End Set
            Get
                Return _Worker
            End Get
        End Property

        ''' <summary>Holds the connection IP adress</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property AdressIP() As String
            Get
                ' Concatenating with String.Empty turns a Nothing field into an empty string, so
                ' callers always receive a string.
                Return String.Empty & _AdressIP
            End Get
        End Property

        ''' <summary>Holds the connection-Id of the connection</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property ConnID() As String
            Get
                Return _ConnID
            End Get
        End Property

        ''' <summary>Holds the UserID of the connection</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property UserID() As String
            Get
                Return _UserID
            End Get
        End Property

        ''' <summary>Holds the connected state of the connection ("Connect"/"Disconnect)</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property IsConnected() As Boolean
            Get
                Return _Connected
            End Get
        End Property

        ''' <summary>Holds the timestamp of the last action done inside the connection</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property LastActionTime() As DateTime
            Get
                Return _LastActionTime
            End Get
        End Property

        ''' <summary>Autom. setted to true if an broken tcp-connection is detected in thread wrapper loop</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property BrokenConn() As Boolean
            Get
                Return _BrokenConn
            End Get
        End Property

        ''' <summary>Access to the broadcaster if this connection holds one</summary>
        ''' <value></value>
        ''' <remarks>Returns NOTHING if no broadcaster avaible</remarks>
        Public ReadOnly Property Broadcaster() As KsDexBroadCast
            Get
                Return _BroadCast
            End Get
        End Property

        ''' <summary>Sets the servers connections dictionary object</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public WriteOnly Property ConnectionDict() As Dictionary(Of String, KsDexControlChannel)
            Set(ByVal value As Dictionary(Of String, KsDexControlChannel))
                _ChannelDict = value
            End Set
        End Property

        ''' <summary>Set the userdata information of the server</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public WriteOnly Property UserData() As Dictionary(Of String, IKsDexUser)
            Set(ByVal value As Dictionary(Of String, IKsDexUser))
                _UserData = value
            End Set
        End Property

        ''' <summary>Set the Cert. x509-Security-Certificate for the connection if SSL is used</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public WriteOnly Property X509Cert() As X509Certificate2
            Set(ByVal value As X509Certificate2)
                _X509Cert = value
            End Set
        End Property

        ''' <summary>Set the total value handler</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public WriteOnly Property TotalValueHandler() As KsTcpTotalValues
            Set(ByVal value As KsTcpTotalValues)
                _TotalValues = value
            End Set
        End Property

        ''' <summary>Flags that the work should be stoped. Passed to the broadcaster, if one exists</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public Property StopWork() As Boolean
            Get
                Return _StopWork
            End Get
            Set(ByVal value As Boolean)
                ' The broadcaster is told first, so a stop reaches both the return channel and
                ' this connection's loop. The loop checks _StopWork on each pass and inside its
                ' read and send loops.
                If Not _BroadCast Is Nothing Then _BroadCast.StopWork = value
                _StopWork = value
            End Set
        End Property

#End Region

#Region " *** Public Methods *** "

        ''' <summary>Adds a new broadcaster for the private connection</summary>
        ''' <param name="Broadcaster">Instance of brodcaster object to add</param>
        ''' <returns>True, if OK, else (e.g. object to add is wrong) False</returns>
        ''' <remarks>Old instance (if exists) of broadcaster will be stopped and removed before new object is added</remarks>
        Public Function AddNewBroadcaster(ByVal Broadcaster As KsDexBroadCast) As Boolean
            Try
                Dim RetValue As Boolean = True

                ' A broadcaster is accepted only if its ConnID equals the one set by dex_connect.
                ' A Nothing argument throws on this line and ends as False in the handler below.
                If Not Broadcaster.ConnID = ConnID Then
                    RetValue = False

                ElseIf _BroadCast Is Nothing Then
                    ' For the first broadcaster it is simply stored and no handler event is
                    ' raised.
                    _BroadCast = Broadcaster

                Else
                    ' When a broadcaster is replaced, the old one is stopped if it has not
                    ' completed. The owner is then informed through EventHandlerControl, with the
                    ' flag in the arguments set to False. Any non-zero ReturnCode aborts and keeps
                    ' the old broadcaster in place.
                    SyncLock _BroadCast
                        If Not _BroadCast.IsCompleted Then _BroadCast.Stop()
                        Dim e As New KsSvrRemoveAddHandlerEventArgs(_BroadCast, False)
                        RaiseEvent EventHandlerControl(Me, e)
                        If Not e.ReturnCode = 0 Then Return (False)
                        _BroadCast = Nothing
                        _BroadCast = Broadcaster
                    End SyncLock
                End If

                Return (RetValue)
            Catch ex As Exception
                ' Any exception, including one thrown by the owner's event handler, is reported as
                ' False.
                Return (False)
            End Try
        End Function

#End Region

#Region " *** Protected Methods *** "

        ''' <summary>Handels with the clientconneciton and made the connected communication loop</summary>
        ''' <remarks></remarks>
        Protected Overrides Sub DoWork()
            ' Everything up to the normal disconnect sits in one Try. Socket and other exceptions
            ' jump to the handlers at the end, which close the socket and mark the connection
            ' broken. The cleanup after the Try runs on every path.
            Try
                '*** Try create an NetworkStream for communication with server
                Dim ByteStrm(1023) As Byte              'Byte array for reciveing messages and buffer
                Dim DataByteCount As Integer = 0        'Holds the temp. counter of read bytes
                Me._Logger.AddTraceEntryDex("Connection: Start work ")
                If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection: Start work", 1))

                ' The plain network stream is always fetched. With TLS it becomes the inner stream
                ' of SslStrm and all traffic then goes through SslStrm.
                Dim myStream As NetworkStream = Me._TcpClient.GetStream()
                Dim SslStrm As SslStream = Nothing

                Dim Req As KsDexRequest = Nothing
                Dim Resp As KsDexResponse = Nothing
                Dim FatalError As Boolean = False
                If Not _ConnStreamer Is Nothing Then
                    ' The stream log file is named after the remote endpoint with every '.' and
                    ' ':' replaced by '_', so the endpoint text yields a usable file name.
                    Dim FileName As String = _TcpClient.Client.RemoteEndPoint.ToString
                    FileName = FileName.Replace(".", "_")
                    FileName = FileName.Replace(":", "_")
                    _ConnStreamer.FileName = FileName
                    _ConnStreamer.Open()
                End If

                ' The connection first registers under its endpoint text. Add throws on a
                ' duplicate key, so it is retried up to ten times with a short sleep while the
                ' dictionary stays locked. Success sets tmp to -1 and each failure counts down.
                ' Only ten failures leave tmp at exactly 0, which throws and ends the connection
                ' through the general exception handler.
                SyncLock Me._ChannelDict
                    Dim tmp As Integer = 10
                    Do
                        Try
                            Me._ChannelDict.Add(Me.AdressIP, Me)
                            tmp = -1
                        Catch ex As Exception
                            tmp -= 1
                            Me.ThreadSleep(3)
                        End Try
                    Loop Until tmp <= 0
                    If tmp = 0 Then Throw New ApplicationException("Connection couldn't add to collection. Stop working")
                End SyncLock

                ' TLS is used only when a certificate was set before the thread started; otherwise
                ' the plain stream carries all traffic.
                If Not _X509Cert Is Nothing Then
                    Me._Logger.AddTraficEntryDex("SSL-Connection. Try to authenticate")
                    Try
                        SslStrm = New SslStream(myStream, False)
                        ' The server authenticates with the given certificate, does not ask for a
                        ' client certificate, allows TLS 1.0, 1.1 and 1.2, and checks revocation.
                        ' The call blocks until the handshake ends or fails.
                        SslStrm.AuthenticateAsServer(Me._X509Cert, False, SslProtocols.Tls Or SslProtocols.Tls11 Or SslProtocols.Tls12, True)
                        Me._Logger.AddTraficEntryDex("SSL-Connection. Authentification succuessful")
                    Catch ex2 As Exception
                        Dim msg2 As String = "KsDexControlChannel.DoWork.SslAuthenfication: [" & ex2.GetType.ToString & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex2.Message)
                        If Not ex2.InnerException Is Nothing Then msg2 &= " // " & KsSvrHelpers.ExceptMsgToLineFormat(ex2.InnerException.Message)
                        Me._Logger.AddTraceEntryDex(msg2)
                        ' Close and Dispose are each guarded, so a failure here, including SslStrm
                        ' still being Nothing when its constructor threw, cannot replace the
                        ' handshake error already logged.
                        Try
                            SslStrm.Close()
                        Catch
                        End Try
                        Try
                            SslStrm.Dispose()
                        Catch
                        End Try
                        SslStrm = Nothing
                        ' A failed handshake skips the message loop entirely. Because SslStrm is
                        ' Nothing again, the disconnect code closes the plain stream instead.
                        FatalError = True
                    End Try
                End If

                Dim Measure As KsTcpSvrMessureClass = Nothing
                ' Each pass reads and answers at most one complete message, then tests the idle
                ' and duration limits and sleeps GenSleepTime. FatalError still lets the current
                ' answer be sent before the loop ends.
                Do While ((Not _StopWork) And (Not FatalError))
                    '*** Wait for receive a message
                    If _Params.DexOnlyConnWithBroadCast Then
                        If Not _BroadCast Is Nothing Then
                            If Not _BroadCast.Connected Then
                            End If
                        End If
                    End If

                    ' A pass starts reading only when the socket already holds buffered bytes.
                    ' With nothing waiting, the pass goes straight to the time-out checks.
                    If _TcpClient.Available > 0 Then
                        ' A fresh request, response and timing measurement are created per
                        ' message. The measurement collects the receive, process and send steps
                        ' and goes to the time log after the message.
                        Measure = New KsTcpSvrMessureClass("KsDexControlChannel.DoWork.HandleData", True)
                        Req = New KsDexRequest
                        Resp = New KsDexResponse

                        '*** Read the received bytes from tcp stream, convert it to string and attach to databuffer
                        Dim MsgState As KsMsgReceiveState
                        Do
                            If _X509Cert Is Nothing Then
                                ' Read returns up to 1024 bytes. A result of 0 makes the thread
                                ' sleep briefly and try again until the conditions below end the
                                ' read loop.
                                DataByteCount = myStream.Read(ByteStrm, 0, ByteStrm.Length)
                            Else
                                DataByteCount = SslStrm.Read(ByteStrm, 0, ByteStrm.Length)
                            End If
                            ' The bytes are logged as read, which for SslStream means after
                            ' decryption and before they are decoded to text.
                            If Not _ConnStreamer Is Nothing Then _ConnStreamer.InpAppendData(ByteStrm, DataByteCount)

                            If DataByteCount > 0 Then
                                _BytesRec += DataByteCount
                                If Not _TotalValues Is Nothing Then _TotalValues.ReceivedBytes(DataByteCount)
                                ' Bytes are decoded with code page 1252 and appended to the
                                ' request, whose returned state drives the read loop. Because 1252
                                ' maps every byte to one character, a message split across reads
                                ' decodes the same as one read in one piece.
                                MsgState = Req.AddReceivedData(_Enc.GetString(ByteStrm, 0, DataByteCount))
                                ' Every received slice counts as activity, so a slow but steady
                                ' sender does not hit the action time-out.
                                _LastActionTime = DateAndTime.Now
                            Else
                                Me.ThreadSleep(1)
                            End If
                        Loop Until (_StopWork Or Not (MsgState = KsMsgReceiveState.NoData Or MsgState = KsMsgReceiveState.HeaderIncomplete Or MsgState = KsMsgReceiveState.DataIncomplete)) _
                                    Or (DateAndTime.Now.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut)
                        ' The read loop ends once the state is none of NoData, HeaderIncomplete or
                        ' DataIncomplete, on StopWork, or after more than GenActionTimeOut seconds
                        ' without received bytes. In the time-out case the incomplete state falls
                        ' to the Case Else below and is answered with 101.
                        Measure.AddMessureStep("Receive data")

                        ' After StopWork nothing is answered. Only the timing entry is written and
                        ' the hand-off fields are cleared.
                        If Not _StopWork Then
                            Select Case MsgState
                                ' Both completed states are handled alike. The dex_* commands
                                ' listed below are answered by the connection itself, and
                                ' everything else goes to the worker path after the inner Select.
                                Case KsMsgReceiveState.Completed, KsMsgReceiveState.CompletedWithHash
                                    Try
                                        ' Heartbeats are kept out of the general traffic and trace
                                        ' entries; their own flags decide below whether they are
                                        ' logged.
                                        If Not Req.Command = "dex_heartbeat" And Not Req.Command = "dex_heartbeatack" Then
                                            Me._Logger.AddTraficEntry(Req)
                                            Me._Logger.AddTraceEntryDex("Connection: Start handling request [" & Req.RemoteEP & "]")
                                        End If
                                        If _Params.GenFireTraceEvents > 2 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Start handling request", 3))

                                        ' request_handled tells the worker path whether this
                                        ' connection already produced the answer. It stays False
                                        ' only for commands that reach the worker.
                                        Dim request_handled As Boolean = False
                                        Select Case Req.Command
                                            ' dex_disconn ends the loop after this pass and drops
                                            ' the connected state. The broadcaster is stopped and
                                            ' the dictionary entry removed right away. The cleanup
                                            ' call to RemoveMeFromDict at the end of DoWork then
                                            ' returns at once because of _ConnRemovedFromDict.
                                            Case "dex_disconn"
                                                request_handled = True
                                                FatalError = True
                                                _Connected = False
                                                If _Params.LogDataIncoming Then Me._Logger.AddDataEntry(Req)
                                                Try
                                                    If Not Broadcaster Is Nothing Then Broadcaster.Stop()
                                                    RemoveMeFromDict()
                                                Catch ex2 As Exception
                                                    Me._Logger.AddTraceEntryDex("Exception while removing connection """ & _ConnID & "/" & _AdressIP & """: " & ex2.Message)
                                                    If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Exception while removing connection """ & _ConnID & "/" & _AdressIP & """: " & ex2.Message, 1))
                                                End Try

                                            Case "dex_connect"
                                                request_handled = True
                                                If _Params.LogDataIncoming Then Me._Logger.AddDataEntry(Req)

                                                ' At the connection limit the client receives 202
                                                ' and the connection is closed after that answer is
                                                ' sent.
                                                If Me._IsConnMax Then
                                                    FatalError = True
                                                    Resp = New KsDexResponse
                                                    With Resp
                                                        .RemoteEP = _AdressIP
                                                        .ReturnCode = 202
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End With

                                                ElseIf _Connected Then
                                                    ' A repeated dex_connect on an established
                                                    ' connection is answered with 200 and changes
                                                    ' nothing.
                                                    Resp = New KsDexResponse
                                                    Me._Logger.AddTraceEntryDex("Connection allready established")
                                                    If _Params.GenFireTraceEvents > 2 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection allready established", 3))
                                                    With Resp
                                                        .RemoteEP = _AdressIP
                                                        .SendDate = DateAndTime.Now
                                                        .ReturnCode = 200
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End With

                                                Else
                                                    Resp = New KsDexResponse
                                                    ' A ConnID supplied by the client becomes the
                                                    ' dictionary key. If that key is already taken, the
                                                    ' answer is 204 and _Connected stays False.
                                                    ' Otherwise this connection is added under ConnID
                                                    ' and its endpoint key is removed, so the connection
                                                    ' keeps a single entry.
                                                    If Req.ConnID.Length > 0 Then
                                                        SyncLock _ChannelDict
                                                        If _ChannelDict.ContainsKey(Req.ConnID) Then
                                                            With Resp
                                                                .RemoteEP = _AdressIP
                                                                .SendDate = DateAndTime.Now
                                                                .ReturnCode = 204
                                                                .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                            End With
                                                            Me._Logger.AddTraceEntryDex(Resp.ReturnMessage & " (ConnID: " & Req.ConnID & ")")
                                                            If _Params.GenFireTraceEvents > 2 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " " & Resp.ReturnMessage & " (ConnID: " & Req.ConnID & ")", 3))
                                                        Else
                                                            _ConnID = Req.ConnID
                                                            _ChannelDict.Add(_ConnID, Me)
                                                            If _ChannelDict.ContainsKey(_AdressIP) Then _ChannelDict.Remove(_AdressIP)
                                                            With Resp
                                                                .RemoteEP = _AdressIP
                                                                .ReturnCode = 1
                                                                .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                            End With
                                                        End If
                                                        End SyncLock

                                                    Else
                                                        ' Without a ConnID the connection stays registered
                                                        ' under its endpoint text and is accepted with code
                                                        ' 1.
                                                        With Resp
                                                            .RemoteEP = _AdressIP
                                                            .ReturnCode = 1
                                                            .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                        End With

                                                    End If

                                                    ' Only code 1 marks the connection as established
                                                    ' and attaches a state message. ConnTimeLasts is the
                                                    ' remaining lifetime in seconds: with
                                                    ' GenMaxConnDuration 3600 and 100 seconds since
                                                    ' creation it is 3500. The heartbeat interval equals
                                                    ' GenActionTimeOut, the idle limit checked at the
                                                    ' end of each pass.
                                                    If Resp.ReturnCode = 1 Then
                                                        Dim ConnState As New KsDexConnStateMsg
                                                        With ConnState
                                                            .ConnTimeLasts = _Params.GenMaxConnDuration - CInt(DateAndTime.Now.Subtract(_InitializedAt).TotalSeconds)
                                                            .HeartBeatAckInterv = -1
                                                            .HeartBeatInterval = _Params.GenActionTimeOut
                                                            .LogedUser = _UserID
                                                            .NeedRetChnl = _Params.DexOnlyConnWithBroadCast
                                                            .RemoteEP = _AdressIP
                                                            .WorkTimeOut = _Params.GenExternWorkerTimeOut
                                                        End With
                                                        With Resp
                                                            .RawDataB64 = ConnState.ToTransferString
                                                            .DataType = ConnState.DexDataType
                                                        End With
                                                        _Connected = True
                                                        Me._Logger.AddTraceEntryDex("CtrlChnl: connection installed")
                                                        If _Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " CtrlChnl: connection installed", 2))
                                                    End If
                                                End If

                                            ' A heartbeat only refreshes the idle timer. Code 0
                                            ' makes the send step below skip it, so no reply goes
                                            ' back.
                                            Case "dex_heartbeat"
                                                request_handled = True
                                                If _Params.DexLogDataIncomeHeartBeats Then Me._Logger.AddDataEntry(Req)
                                                If _Params.DexLogTraficIncomeHeartBeats Then Me._Logger.AddTraficEntry(Req)
                                                Resp.ReturnCode = 0
                                                _LastActionTime = DateAndTime.Now

                                            Case "dex_heartbeatack"
                                                request_handled = True

                                                ' dex_heartbeatack is answered with the state
                                                ' message from GetConnState and echoes the request's
                                                ' RequestID. At the connection limit the answer is
                                                ' 202 instead and the connection closes.
                                                Dim ConnState As KsDexConnStateMsg = Me.GetConnState
                                                Resp = New KsDexResponse
                                                If Me._IsConnMax Then
                                                    FatalError = True
                                                    Resp.ReturnCode = 202
                                                    Resp.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Resp.ReturnCode)

                                                Else
                                                    With Resp
                                                        .DataType = ConnState.DexDataType
                                                        .HeaderCoding = KsDexHeaderEncoding.Plain
                                                        .RawDataB64 = ConnState.ToTransferString
                                                        .RemoteEP = _AdressIP
                                                        .RequestID = Req.RequestID
                                                        .ReturnCode = 1
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End With

                                                End If
                                                If _Params.DexLogDataIncomeHeartBeats Then Me._Logger.AddDataEntry(Req)
                                                If _Params.DexLogTraficIncomeHeartBeats Then Me._Logger.AddTraficEntry(Req)
                                                _LastActionTime = DateAndTime.Now

                                            Case "dex_userlogin"
                                                If _Params.LogDataIncoming Then Me._Logger.AddDataEntry(Req)

                                                ' Login requires a completed dex_connect. Before
                                                ' that it is refused with 201 and the user
                                                ' collection is not consulted.
                                                If Not _Connected Then
                                                    Resp = New KsDexResponse
                                                    With Resp
                                                        .ReturnCode = 201
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End With
                                                    Me._Logger.AddTraceEntryDex("Connection: User-Login: " & Resp.ReturnMessage & " (ConnID: " & Req.ConnID & ")")
                                                    If _Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " " & Resp.ReturnMessage & " (ConnID: " & Req.ConnID & ")", 2))

                                                Else
                                                Resp = New KsDexResponse
                                                With Resp
                                                    ' IsUserOk returns 1 or a failure code. Only 1
                                                    ' stores the user, both on this connection and on
                                                    ' its broadcaster if one exists.
                                                    .ReturnCode = IsUserOk(_UserData, Req)
                                                    .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                End With
                                                If Resp.ReturnCode = 1 Then
                                                    _UserID = Req.UserID
                                                    If Not _BroadCast Is Nothing Then _BroadCast.UserID = _UserID
                                                End If
                                                End If
                                                request_handled = True
                                                ' The message uses _UserID after the check, so a
                                                ' failed login shows the previously logged-in user
                                                ' or an empty name.
                                                Dim msg As String = "Connection: User """ & _UserID & """ tried login. Result: " & Resp.ReturnCode.ToString & " - " & Resp.ReturnMessage
                                                If _Params.DexFireUserLogEvents Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(msg, 1, "Log"))
                                                Me._Logger.AddTraceEntryDex(msg)
                                                Me._Logger.AddUserEntry(Req, Resp)

                                            Case "dex_userlogout"
                                                Resp = New KsDexResponse
                                                ' The name is saved first because a successful
                                                ' logout clears _UserID before the log message is
                                                ' built.
                                                Dim LastUser As String = _UserID
                                                If _Params.LogDataIncoming Then Me._Logger.AddDataEntry(Req)

                                                With Resp
                                                    ' Logout with no user logged in answers 308.
                                                    ' Otherwise the request's credentials are checked
                                                    ' like a login, and only code 1 clears the user here
                                                    ' and on the broadcaster.
                                                    If _UserID.Length = 0 Then
                                                        .ReturnCode = 308
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    Else
                                                        .ReturnCode = IsUserOk(_UserData, Req)
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End If
                                                End With

                                                If Resp.ReturnCode = 1 Then
                                                    _UserID = String.Empty
                                                    If Not _BroadCast Is Nothing Then _BroadCast.UserID = String.Empty
                                                End If
                                                request_handled = True
                                                Dim msg As String = "Connection: User """ & LastUser & """ tried logout. Result: " & Resp.ReturnCode.ToString & " - " & Resp.ReturnMessage
                                                If _Params.DexFireUserLogEvents Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(msg, 1, "Log"))
                                                Me._Logger.AddTraceEntryDex(msg)
                                                Me._Logger.AddUserEntry(Req, Resp)

                                            Case Else
                                                If _Params.LogDataIncoming Then Me._Logger.AddDataEntry(Req)

                                                ' In semi-synchronous mode the client first gets an
                                                ' immediate acknowledgement with code 2, and the
                                                ' request then continues to the worker path. At the
                                                ' connection limit it gets 202 instead, the request
                                                ' counts as handled and the connection closes.
                                                If _Params.DexAsyncMode = KsSvrConnSyncMode.SemiSynchon Then
                                                    Dim AckResp As New KsDexResponse
                                                    If Me._IsConnMax Then
                                                        request_handled = True
                                                        FatalError = True
                                                        With AckResp
                                                            .ReturnCode = 202
                                                            .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                        End With

                                                    Else
                                                        With AckResp
                                                            .RemoteEP = _AdressIP
                                                            .ReturnCode = 2
                                                            .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                        End With
                                                        request_handled = False
                                                    End If

                                                    Measure.AddMessureStep("Process data")

                                                    '*** Handel received string and send resulting answer to sender
                                                    With AckResp
                                                        .RequestID = Req.RequestID
                                                        .RemoteEP = _AdressIP
                                                        .SenderType = _ServerType
                                                        .SendDate = DateAndTime.Now
                                                    End With

                                                    ' The acknowledgement is written in one piece and
                                                    ' flushed at once, ahead of whatever answer the
                                                    ' worker path produces.
                                                    Dim ByteA() As Byte = AckResp.ToTransportData

                                                    If SslStrm Is Nothing Then
                                                        myStream.Write(ByteA, 0, ByteA.Length)
                                                        myStream.Flush()
                                                    Else
                                                        SslStrm.Write(ByteA, 0, ByteA.Length)
                                                        SslStrm.Flush()
                                                    End If
                                                    Measure.AddMessureStep("Send data")
                                                    If Not _ConnStreamer Is Nothing Then _ConnStreamer.OutAppendData(ByteA, ByteA.Length)
                                                    _LastActionTime = DateAndTime.Now
                                                    Me._Logger.AddTraficEntry(AckResp)
                                                    If _Params.LogDataOutgoing Then Me._Logger.AddDataEntry(AckResp)

                                                End If
                                        End Select

                                        ' Commands not handled above reach the worker path. A
                                        ' worker object or the external-loop mode takes the first
                                        ' branch: FullSynchron uses the worker's HandleRequest
                                        ' result, and FullSynchExtLoop waits in HandleExtSyncLoop
                                        ' for a polling worker. In any other mode this branch
                                        ' leaves Resp as it was.
                                        If Not request_handled Then
                                            If (Not _Worker Is Nothing) Or (_Params.DexAsyncMode = KsSvrConnSyncMode.FullSynchExtLoop) Then
                                                Try
                                                    If _Params.DexAsyncMode = KsSvrConnSyncMode.FullSynchron Then
                                                        Resp = _Worker.HandleRequest(Req)

                                                    ElseIf _Params.DexAsyncMode = KsSvrConnSyncMode.FullSynchExtLoop Then
                                                        Resp = HandleExtSyncLoop(Req)

                                                    End If
                                                Catch ex As Exception
                                                    ' An exception from the worker becomes a 108 answer,
                                                    ' so the client still receives a reply.
                                                    Resp = New KsDexResponse
                                                    With Resp
                                                        .ReturnCode = 108
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End With
                                                    Me._Logger.AddTraceEntryDex(Resp.ReturnMessage)
                                                    If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " " & Resp.ReturnMessage, 1))
                                                End Try

                                            Else
                                                ' Without a worker object, the request is either
                                                ' published through the WorkerRequest event or, with
                                                ' events off, parked in _ExtReq for a worker polling
                                                ' ExternRequest.
                                                Dim ea As New KsDexWorkerRequestEventArgs(Req)
                                                If _Params.FireWorkerEvents Then
                                                    RaiseEvent WorkerRequest(Me, ea)
                                                Else
                                                    _ExtReq = Req
                                                End If

                                                ' The event handler signals through the arguments. A
                                                ' value of -1 closes the connection after this
                                                ' message, 1 produces a 106 answer at once, and any
                                                ' other value means an answer is expected through
                                                ' ExternResponseGiveBack.
                                                If ea.ReturnCode = -1 Then FatalError = True

                                                If ea.ReturnCode = 1 Then
                                                    Resp = New KsDexResponse
                                                    With Resp
                                                        .ReturnCode = 106
                                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                    End With
                                                    Me._Logger.AddTraceEntryDex("External error by ""Worker-Request-Event""-Argument")
                                                    If _Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " External error by ""Worker-Request-Event""-Argument", 2))

                                                Else

                                                    ' Waits in 10 ms steps until _ExtResp is set or
                                                    ' GenExternWorkerTimeOut seconds pass. With a limit
                                                    ' of 30, a worker that never answers yields 107
                                                    ' after about 30 seconds.
                                                    Dim StartDate As DateTime = DateAndTime.Now
                                                    Do While (_ExtResp Is Nothing) And (DateAndTime.Now.Subtract(StartDate).TotalSeconds < _Params.GenExternWorkerTimeOut)
                                                        Me.ThreadSleep(10)
                                                    Loop

                                                    If _ExtResp Is Nothing Then
                                                        Me._Logger.AddTraceEntryDex("Worker-Timeout")
                                                        If _Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Worker-Timeout", 2))
                                                        Resp = New KsDexResponse
                                                        With Resp
                                                            .ReturnCode = 107
                                                            .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                        End With

                                                    Else
                                                        ' The worker's object itself becomes the answer.
                                                        ' _ExtResp is cleared only at the end of this pass.
                                                        Resp = _ExtResp

                                                        Select Case Req.Command
                                                            Case "dex_userlogin"
                                                                Me._Logger.AddUserEntry(Req, Resp)
                                                                If Resp.ReturnCode = 1 Then _UserID = Req.UserID
                                                            Case "dex_userlogout"
                                                                Me._Logger.AddUserEntry(Req, Resp)
                                                                If Resp.ReturnCode = 1 Then _UserID = String.Empty
                                                        End Select

                                                    End If
                                                End If
                                            End If

                                            With Resp
                                                .SenderType = _ServerType
                                            End With
                                        End If

                                    Catch ex As Exception
                                        ' Any exception while building an answer is logged
                                        ' together with the request and replaced by a 101 answer,
                                        ' which is still sent below.
                                        Me._Logger.AddTraceEntryDex("Connection: Exception at handling dataresponse: " & ex.Message)
                                        Me._Logger.AddDataEntry(Req)
                                        Me._Logger.AddTraficEntry(Req)
                                        If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection: Exception at handling dataresponse: " & ex.Message, 1))
                                        Resp = New KsDexResponse
                                        With Resp
                                            .ReturnCode = 101
                                            .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                        End With
                                    End Try
                                    Dim tmp As String = Req.Command

                                    If Not Resp Is Nothing Then
                                        Measure.AddMessureStep("Process data")

                                        ' Only positive return codes are sent, so heartbeats with
                                        ' code 0 get no reply. The fields stamped here are set
                                        ' last and override whatever a handler or worker put into
                                        ' them.
                                        If Resp.ReturnCode > 0 Then
                                            '*** Handel received string and send resulting answer to sender
                                            With Resp
                                                .RequestID = Req.RequestID
                                                .RemoteEP = _AdressIP
                                                .SenderType = _ServerType
                                                .SendDate = DateAndTime.Now
                                            End With

                                            ' The encoded answer is written in 1024-byte slices,
                                            ' and the counters and stream log follow each slice.
                                            ' The loop continues while a full slice was read: 2500
                                            ' bytes go out as 1024, 1024 and 452, while exactly
                                            ' 2048 bytes end with an empty third read that writes
                                            ' nothing. StopWork breaks off between slices.
                                            Dim stream As New IO.MemoryStream(Resp.ToTransportData)
                                            Dim readbuffer(1023) As Byte
                                            Dim readcnt As Integer = 0

                                            If SslStrm Is Nothing Then
                                                Do
                                                    readcnt = stream.Read(readbuffer, 0, readbuffer.Length)
                                                    _BytesSent += readcnt
                                                    myStream.Write(readbuffer, 0, readcnt)
                                                    If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(readcnt)
                                                    If Not _ConnStreamer Is Nothing Then _ConnStreamer.OutAppendData(readbuffer, readcnt)
                                                Loop While (readcnt >= readbuffer.Length) And Not _StopWork
                                                myStream.Flush()
                                            Else
                                                Do
                                                    readcnt = stream.Read(readbuffer, 0, readbuffer.Length)
                                                    _BytesSent += readcnt
                                                    SslStrm.Write(readbuffer, 0, readcnt)
                                                    If Not _ConnStreamer Is Nothing Then _ConnStreamer.OutAppendData(readbuffer, readcnt)
                                                    If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(readcnt)
                                                Loop While (readcnt >= readbuffer.Length) And Not _StopWork
                                                SslStrm.Flush()
                                            End If

                                            Measure.AddMessureStep("Send data")
                                            If _StopWork Then Me._Logger.AddTraceEntryDex("Connection: Current datatransfer abborded")

                                            ' In the external-loop mode the hand-off is reset
                                            ' after sending so the next command can park a new
                                            ' request. The state returns to NoData only when an
                                            ' answer was actually received.
                                            If _Params.DexAsyncMode = KsSvrConnSyncMode.FullSynchExtLoop Then
                                                If Not _ExtResp Is Nothing Then _ExtHdlStates = KsSvrExternWorkerHandlingStates.NoData
                                                _ExtResp = Nothing
                                                _ExtReq = Nothing
                                            End If

                                            Me._Logger.AddTraficEntry(Resp)
                                            If _Params.LogDataOutgoing Then Me._Logger.AddDataEntry(Resp)

                                        End If
                                    End If

                                    _LastActionTime = DateAndTime.Now

                                ' The request could not be decoded, so the client gets 105. The
                                ' connection closes only if the decoded command was dex_disconn.
                                Case KsMsgReceiveState.FatalClientError
                                    If _Params.LogDataIncoming Then Me._Logger.AddDataEntry(Req)
                                    FatalError = Req.Command.Equals("dex_disconn")
                                    Resp = New KsDexResponse
                                    With Resp
                                        .ReturnCode = 105
                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                    End With

                                    Me._Logger.AddTraficEntry(Req)
                                    Me._Logger.AddTraficEntry(Resp)
                                    Me._Logger.AddTraceEntryDex("Connection: Datadecoding detects exception")
                                    If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection: Datadecoding detects exception", 1))

                                    Dim tmp As String = Req.Command

                                    Measure.AddMessureStep("Process data")
                                    '*** Handel received string and send resulting answer to sender
                                    With Resp
                                        .RequestID = Req.RequestID
                                        .RemoteEP = _AdressIP
                                        .SenderType = _ServerType
                                        .SendDate = DateAndTime.Now
                                    End With

                                    ' The answer is sent in one write, with byte counters, total
                                    ' values and the stream log updated as in the main send step.
                                    Dim ByteA() As Byte = Resp.ToTransportData
                                    If SslStrm Is Nothing Then
                                        _BytesSent += ByteA.Length
                                        myStream.Write(ByteA, 0, ByteA.Length)
                                        myStream.Flush()
                                        If Not _ConnStreamer Is Nothing Then _ConnStreamer.OutAppendData(ByteA, ByteA.Length)
                                        If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(ByteA.Length)
                                    Else
                                        _BytesSent += ByteA.Length
                                        SslStrm.Write(ByteA, 0, ByteA.Length)
                                        SslStrm.Flush()
                                        If Not _ConnStreamer Is Nothing Then _ConnStreamer.OutAppendData(ByteA, ByteA.Length)
                                        If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(ByteA.Length)
                                    End If

                                    Measure.AddMessureStep("Send data")

                                    _LastActionTime = DateAndTime.Now

                                    If _Params.LogDataOutgoing Then Me._Logger.AddDataEntry(Resp)

                                ' Any other final state, including a message still incomplete when
                                ' the read loop timed out, is answered with 101 and logged with
                                ' the state name.
                                Case Else
                                    Resp = New KsDexResponse
                                    With Resp
                                        .ReturnCode = 101
                                        .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                    End With

                                    Me._Logger.AddTraficEntry(Req)
                                    Me._Logger.AddTraficEntry(Resp)
                                    Me._Logger.AddTraceEntryDex("Connection: Datadecoding detects wrong datastate: " & MsgState.ToString)
                                    If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection: Datadecoding detects wrong datastate: " & MsgState.ToString, 1))

                                    Dim tmp As String = Req.Command

                                    Measure.AddMessureStep("Process data")
                                    With Resp
                                        .RequestID = Req.RequestID
                                        .RemoteEP = _AdressIP
                                        .SenderType = _ServerType
                                        .SendDate = DateAndTime.Now
                                    End With

                                    Dim ByteA() As Byte = Resp.ToTransportData
                                    If SslStrm Is Nothing Then
                                        _BytesSent += ByteA.Length
                                        myStream.Write(ByteA, 0, ByteA.Length)
                                        myStream.Flush()
                                        If Not _ConnStreamer Is Nothing Then _ConnStreamer.OutAppendData(ByteA, ByteA.Length)
                                        If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(ByteA.Length)
                                    Else
                                        _BytesSent += ByteA.Length
                                        SslStrm.Write(ByteA, 0, ByteA.Length)
                                        SslStrm.Flush()
                                        If Not _ConnStreamer Is Nothing Then _ConnStreamer.OutAppendData(ByteA, ByteA.Length)
                                        If Not _TotalValues Is Nothing Then _TotalValues.SentBytes(ByteA.Length)
                                    End If

                                    _LastActionTime = DateAndTime.Now

                                    Measure.AddMessureStep("Send data")
                                    If _Params.LogDataOutgoing Then Me._Logger.AddDataEntry(Resp)

                            End Select
                        End If

                        ' Timing is logged for every received message, also when StopWork
                        ' suppressed the answer.
                        Measure.Stop()
                        Me._Logger.AddTimeEntry(Measure)

                        'Reset values for next command sequenz
                        _ExtReq = Nothing
                        ' Clearing both fields after each message means every command starts with
                        ' no parked request and no pending answer.
                        _ExtResp = Nothing
                    End If

                    '*** Check for exit criteria
                    If DateAndTime.Now.Subtract(_LastActionTime).TotalSeconds > _Params.GenActionTimeOut Then
                        ' The idle limit ends the loop after more than GenActionTimeOut seconds
                        ' without received data, a heartbeat or a sent answer. For example, a
                        ' limit of 60 is exceeded when the last activity was 61 seconds ago.
                        Dim msg = "Connection: Action-Timeout (" & CInt(DateAndTime.Now.Subtract(_LastActionTime).TotalSeconds).ToString & " sec.)"
                        Me._Logger.AddTraceEntryDex(msg)
                        If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " " & msg, 1))
                        Exit Do
                    End If

                    ' The connection also ends once GenMaxConnDuration seconds have passed since
                    ' the object was created, however active it is. This is the same span
                    ' announced to the client as ConnTimeLasts.
                    If DateAndTime.Now.Subtract(_InitializedAt).TotalSeconds > _Params.GenMaxConnDuration Then
                        Dim msg = "Connection: Duration-Timeout (" & CInt(DateAndTime.Now.Subtract(_InitializedAt).TotalSeconds).ToString & " sec.)"
                        Me._Logger.AddTraceEntryDex(msg)
                        If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " " & msg, 1))
                        Exit Do
                    End If

                    'Sleeps configured timeSpan
                    Me.ThreadSleep(_Params.GenSleepTime)
                Loop

                ' On a normal end of the loop, only the outer stream is closed. An SslStream
                ' created with leaveInnerStreamOpen False also closes the network stream beneath
                ' it.
                Me._Logger.AddTraceEntryDex("Connection: Try disconnect normaly")
                If _Params.GenFireTraceEvents > 1 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection: Try disconnect normaly", 2))

                If SslStrm Is Nothing Then
                    Try
                        myStream.Close()
                        myStream.Dispose()
                    Catch
                    End Try
                Else
                    Try
                        SslStrm.Close()
                        SslStrm.Dispose()
                    Catch
                    End Try
                End If

                ' The socket is shut down in both directions and closed. _BrokenConn is set even
                ' on a normal end, so Connected reports False from now on.
                Me._TcpClient.Client.Shutdown(SocketShutdown.Both)
                Me._TcpClient.Client.Close()
                Me._TcpClient = Nothing
                Me._Logger.AddTraceEntryDex("Connection: normaly DISCONNECTED")
                If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection: normaly DISCONNECTED", 1))
                _BrokenConn = True

            Catch err As SocketException
                ' Socket failures such as a reset by the client land here. Shutdown and Close are
                ' attempted but can themselves throw on a dead socket, hence the nested guards.
                If Not _TcpClient Is Nothing Then
                    Try
                        _TcpClient.Client.Shutdown(SocketShutdown.Both)
                        Try
                            _TcpClient.Client.Close()
                        Catch
                        End Try
                    Catch
                    End Try
                    _TcpClient = Nothing
                End If

                Me._Logger.AddTraceEntryDex("Connection: broken connection by SOCKET-Exception: " & KsSvrHelpers.ExceptMsgToLineFormat(err.Message))
                If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection: broken connection by SOCKET-Exception: " & err.Message, 1))
                _LastExcpt = err
                _BrokenConn = True

            Catch ex As Exception
                ' Any other exception, including a failed dictionary registration, ends the
                ' connection the same way and is kept for LastException.
                If Not _TcpClient Is Nothing Then
                    Try
                        _TcpClient.Client.Shutdown(SocketShutdown.Both)
                        Try
                            _TcpClient.Client.Close()
                        Catch
                        End Try
                    Catch
                    End Try
                    _TcpClient = Nothing
                End If

                Me._Logger.AddTraceEntryDex("Connection: broken connection by Exception: " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                If _Params.GenFireTraceEvents > 0 Then RaiseEvent ConnectionEvent(Me, New KsSvrConnEventArgs(Me._AdressIP & " Connection: broken connection by Exception: " & ex.Message, 1))
                _LastExcpt = ex
                _BrokenConn = True

            End Try

            ' This cleanup runs after every exit path: the stream log is closed, the dictionary
            ' entry removed and the stop time recorded.
            If Not _ConnStreamer Is Nothing Then
                _ConnStreamer.Dispose()
                _ConnStreamer = Nothing
            End If

            RemoveMeFromDict()

            Try
                ' _StoppedAt leaves its 1900 default only here, so a finished connection can be
                ' recognised by it. The total-value handler is told the connection has closed.
                _StoppedAt = DateAndTime.Now
                If Not _TotalValues Is Nothing Then _TotalValues.ConnClosed()
            Catch ex As Exception
            End Try

        End Sub

#End Region

#Region " *** Private Methods *** "

        ''' <summary>Checks the login data of a request against the user collection</summary>
        ''' <param name="_Users">Collection of possible users</param>
        ''' <param name="Request">Incoming request object</param>
        ''' <returns>1 if the user is valid, else the status code of the failure</returns>
        ''' <remarks></remarks>
        Private Function IsUserOk(ByVal _Users As Dictionary(Of String, IKsDexUser), ByVal Request As KsDexRequest) As Integer
            ' The checks run in order and return the first failure code: 304 for no user
            ' collection, 305 for an empty collection, 301 for an unknown user ID.
            Try
                Dim RetVal As Integer = 302

                If _Users Is Nothing Then
                    RetVal = 304
                    Return (RetVal)
                ElseIf _Users.Count = 0 Then
                    RetVal = 305
                    Return (RetVal)
                ElseIf Not _Users.ContainsKey(Request.UserID) Then
                    RetVal = 301
                    Return (RetVal)
                End If

                '1. Read userdata from the user collection
                Dim UserInfo As IKsDexUser = Nothing
                ' The entry is read under the collection's own lock, since the same collection is
                ' passed in to every connection.
                SyncLock _Users
                    UserInfo = _Users.Item(Request.UserID)
                End SyncLock

                ' While another user is logged in on this connection, a different user ID is
                ' accepted only for an entry whose IsOp is set; otherwise the result is 307. The
                ' same user ID passes this check.
                If _UserID.Length > 0 And (Not _UserID.Equals(Request.UserID)) Then
                    If Not UserInfo.IsOp Then
                        RetVal = 307
                        Return (RetVal)
                    End If
                End If

                '2. decode password to byte
                Dim PwdByteA() As Byte = System.Convert.FromBase64String(UserInfo.UserPwd)

                '3. extract binarydata
                Dim binSendData() As Byte = Request.DataBinary

                '4. decrypt data to hash
                Dim HashData() As Byte = KsSvrCrypt.DecryptData(binSendData, PwdByteA)

                ' The stored password, Base64-decoded, is the key for KsSvrCrypt.DecryptData over
                ' the request's binary data. Decrypted data shorter than 64 bytes is refused with
                ' 306 before any hash is computed.
                If HashData.Length < 64 Then
                    RetVal = 306

                Else
                    '5. compute the SHA1 hash of the received data
                    Dim tmpHash As New KsSvrHashCodes
                    ' The Base64 SHA-1 of the decrypted bytes must equal the request's
                    ' HashToValidate exactly: 1 on a match, 303 otherwise.
                    tmpHash.DataToHashByteA = HashData
                    tmpHash.ComputeSHA1()

                    '6. compare hash's
                    If Request.HashToValidate.Equals(tmpHash.HashAsBase64) Then
                        RetVal = 1
                    Else
                        RetVal = 303
                    End If
                End If

                Return (RetVal)
            Catch ex As Exception
                ' Any exception, such as a stored password that is not valid Base64, is reported
                ' as 105.
                Return (105)
            End Try
        End Function

        ''' <summary>Handles the external handling in SyncLoop</summary>
        ''' <param name="Request">Incoming request object</param>
        ''' <returns>Resulting response object (to sender)</returns>
        ''' <remarks></remarks>
        Private Function HandleExtSyncLoop(ByVal Request As KsDexRequest) As KsDexResponse
            ' The response starts with code 0 so the Finally block can tell that no path produced
            ' a result and turn it into 107.
            Dim Resp As KsDexResponse = New KsDexResponse With {.ReturnCode = 0}
            Dim ConnID As String
            Dim StartDate As DateTime
            Try
                If Request Is Nothing Then
                    Resp = New KsDexResponse With {.ReturnCode = 105}
                    _Logger.AddTraceEntryDex("Es wurden keine zulässigen Anfragedaten übergeben (Request = Nothing!)")
                    Exit Try

                ElseIf Not _ExtReq Is Nothing Then
                    ' A request still parked from an earlier command blocks a new one: the answer
                    ' is 231 and the hand-off fields are not touched.
                    Resp = New KsDexResponse With {.ReturnCode = 231}
                    _Logger.AddTraceEntryDex("Datenabfrage beim Eingang der erneuten Abfrage noch nicht abgearbeitet")

                Else
                    ' A new GUID, held in the local ConnID, replaces the RequestID in the parked
                    ' copy, so only an answer carrying this GUID is accepted. The caller's request
                    ' gets its original ID back right after the copy is taken, and DoWork stamps
                    ' the reply with it.
                    ConnID = Guid.NewGuid.ToString
                    Dim request_rqid As String = String.Empty
                    request_rqid = Request.RequestID
                    Request.RequestID = ConnID
                    _ExtReq = Request.MyClone
                    _Logger.AddTraceEntryDex("Connection external LoopWorkerHandler: inform worker to start! (" & _AdressIP & ")")
                    ' WaitForWorker lets a worker polling ExternWorkState see that a request is
                    ' ready; ExternRequest then moves the state to WorkerHandlesData.
                    _ExtHdlStates = KsSvrExternWorkerHandlingStates.WaitForWorker
                    Request.RequestID = request_rqid
                    StartDate = DateAndTime.Now
                    ' The inner loop polls every 10 ms until an answer arrives, StopWork is set,
                    ' or GenExternWorkerTimeOut seconds have passed since the request was parked.
                    Do
                        Do
                            Me.ThreadSleep(10)
                        Loop Until (Not _ExtResp Is Nothing) Or _StopWork Or (DateAndTime.Now.Subtract(StartDate).TotalSeconds > _Params.GenExternWorkerTimeOut)

                        If _ExtResp Is Nothing Then
                            ' No answer within the limit means a time-out, reported as 107 with
                            ' the caller's request ID.
                            Resp.ReturnCode = 107
                            Resp.RequestID = Request.RequestID
                        Else
                            ' An answer with another RequestID is discarded, and the outer loop
                            ' keeps waiting within the same time limit. A matching answer is taken
                            ' and the state becomes DataSending.
                            If _ExtResp.RequestID.Equals(ConnID) Then
                                Resp = _ExtResp.MyClone
                                _ExtHdlStates = KsSvrExternWorkerHandlingStates.DataSending
                                Exit Do
                            Else
                                'Reset data
                                _ExtResp = Nothing
                            End If
                        End If
                    Loop Until _StopWork Or (DateAndTime.Now.Subtract(StartDate).TotalSeconds > _Params.GenExternWorkerTimeOut) Or (Not _ExtResp Is Nothing)
                End If

            Catch ex As Exception
                ' An exception gives 105; the Finally block still fills in a missing message.
                Resp.ReturnCode = 105
                _Logger.AddTraceEntryDex("Connection external LoopWorkerHander: Execption -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            Finally
                If Resp.ReturnCode = 0 Then
                    Resp.ReturnCode = 107
                    _Logger.AddTraceEntryDex("Connection external LoopWorkerHandler: Resp.code = 0, will set timeout! (" & _AdressIP & ")")
                End If
                If Resp.ReturnCode = 107 Then _Logger.AddTraceEntryDex("Connection external LoopWorkerHandler: Timeout! (" & _AdressIP & ")")
                ' A message already supplied by the worker is kept; only an empty one is filled
                ' from the status table.
                If Resp.ReturnMessage.Length = 0 Then Resp.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Resp.ReturnCode)
            End Try

            Return (Resp)
        End Function

        ''' <summary>Cancels the threadobject</summary>
        ''' <remarks></remarks>
        Public Overloads Overrides Sub [Stop]()
            ' Sets StopWork, which also reaches the broadcaster, then checks repeatedly until the
            ' thread completes or GenMaxStopTime milliseconds pass. Only a thread still running
            ' after that is stopped through the base class.
            Dim start As DateTime = DateAndTime.Now
            Me.StopWork = True
            Do
            Loop Until (DateAndTime.Now.Subtract(start).TotalMilliseconds > _Params.GenMaxStopTime) Or Me.IsCompleted
            If Not Me.IsCompleted Then MyBase.Stop()
        End Sub

        ''' <summary>Determine if the tcp connection behind the thread object still alive</summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Friend ReadOnly Property Connected() As Boolean
            Get
                Try
                    ' After DoWork ends, _TcpClient is Nothing and _BrokenConn is set on every
                    ' exit path, so only a running thread with a live socket reports True.
                    If _TcpClient Is Nothing Then
                        Return (False)
                    Else
                        Return (Not (Me.BrokenConn Or Me.IsCompleted))
                    End If

                Catch ex As Exception
                    Return (False)
                End Try
            End Get
        End Property

        ''' <summary>Return full connected state message. Bases on current connection-paramteres</summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetConnState() As KsDexConnStateMsg
            Dim RetValue As New KsDexConnStateMsg
            With RetValue
                ' Exactly one of the two heartbeat intervals is set to GenActionTimeOut and the
                ' other to -1. DexAckHeartBeat selects the acknowledged interval; otherwise the
                ' plain interval is used.
                If _Params.DexAckHeartBeat Then
                    .HeartBeatAckInterv = _Params.GenActionTimeOut
                    .HeartBeatInterval = -1
                Else
                    .HeartBeatAckInterv = -1
                    .HeartBeatInterval = _Params.GenActionTimeOut
                End If

                .LogedUser = _UserID
                .NeedRetChnl = _Params.DexOnlyConnWithBroadCast
                .RetChnlStat = 0
                .RemoteEP = _AdressIP
                ' This is the remaining lifetime in seconds, with elapsed time rounded by CInt.
                ' For example, 3600 minus 3599.6 elapsed seconds, rounded to 3600, gives 0.
                .ConnTimeLasts = _Params.GenMaxConnDuration - CInt(DateAndTime.Now.Subtract(_InitializedAt).TotalSeconds)
            End With
            Return (RetValue)
        End Function

        ''' <summary>Tries to remove the thread from connection dictionary</summary>
        ''' <returns>True if sucesful, else False</returns>
        ''' <remarks></remarks>
        Private Function RemoveMeFromDict() As Boolean
            Try
                ' After one successful removal every later call returns True at once, so
                ' dex_disconn and the cleanup in DoWork can both call it.
                If _ConnRemovedFromDict Then Return (True)

                ' The broadcaster is stopped and dropped first, under its own lock, before the
                ' connection's dictionary entry is removed.
                If Not _BroadCast Is Nothing Then
                    SyncLock _BroadCast
                        _BroadCast.Stop()
                        _BroadCast = Nothing
                    End SyncLock
                End If

                If Not _ChannelDict Is Nothing Then
                    SyncLock _ChannelDict
                        Dim key_to_use As String = String.Empty
                        Dim flag As Boolean = False
                        ' The endpoint key is tried first, because it stays in use until
                        ' dex_connect re-keys the entry, and ConnID second. If neither key is
                        ' present, nothing is removed and only the not-found entry is logged.
                        If _ChannelDict.ContainsKey(AdressIP) Then
                            key_to_use = AdressIP
                        Else
                            key_to_use = ConnID
                            If _ChannelDict.ContainsKey(ConnID) Then
                                key_to_use = ConnID
                            Else
                                key_to_use = String.Empty
                                _Logger.AddTraceEntryDex("Connection: NOT removed from dictionary, entry not found. Entry: """ & ConnID & "/" & AdressIP & """")
                            End If
                        End If

                        If key_to_use.Length > 0 Then
                            ' Remove is retried up to ten times with a 5 ms sleep. Success sets
                            ' tmp to 0 and the result to True, while each failure counts down, so
                            ' ten failures leave the result at its default False.
                            Dim tmp As Integer = 10
                            Do
                                Try
                                    _ChannelDict.Remove(key_to_use)
                                    _Logger.AddTraceEntryDex("Connection: Removed from dictionary")
                                    RemoveMeFromDict = True
                                    _ConnRemovedFromDict = True
                                    flag = True
                                    tmp = 0
                                Catch ex As Exception
                                    tmp -= 1
                                    Me.ThreadSleep(5)
                                End Try
                            Loop While Not tmp = 0
                        End If

                        ' flag stays False when no key was found or every attempt failed, and
                        ' either case is logged.
                        If Not flag Then _Logger.AddTraceEntryDex("Connection: NOT removed from dictionary, multiply tryings failed. Entry: """ & ConnID & "/" & AdressIP & """")
                    End SyncLock
                End If

            Catch ex As Exception
                ' Errors are only logged, and the function returns False. A later call tries
                ' again, since _ConnRemovedFromDict is still False.
                _Logger.AddTraceEntryDex("Connection: Removing from dictionary failed. Entry: """ & ConnID & "/" & AdressIP & """, message: " & ex.Message)
            End Try
        End Function

#End Region

    End Class
End Namespace
