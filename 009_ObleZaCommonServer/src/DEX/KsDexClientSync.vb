' Client for a DEX server that uses two TCP channel objects: a control channel for request/reply
' exchanges and a broadcast channel for data the server pushes. ConnectToServer must run first. It
' creates the control channel, sends dex_connect and opens a send gate. Optionally it then opens
' the broadcast channel and sends the endpoint the server reported. UserLogIn, UserLogOut,
' SendData and DisconnectFromServer each claim that gate, queue a KsDexRequest and poll shared
' flags every 5 ms. The poll ends when a channel event handler stores a reply, a timeout passes,
' or a CountDown listener sets Abort. Each method returns a Boolean and sets
' LastRetCode/LastRetMessage, where a server ReturnCode of 1 means success and negative codes mark
' local failures.
Imports ObleZa.Common.Server.Security
Namespace DEX
''' <summary>
''' Owns both channel objects for their whole life; Dispose releases them.
''' </summary>
Public Class KsDexClientSync
    Implements IDisposable
    ''' <summary>
    ''' Changed only by a control dex_connect reply (True for ReturnCode 1) and by
    ''' DisconnectFromServer; connect failures that get no reply keep the earlier value.
    ''' </summary>
    Private _Connected As Boolean = False
    ''' <summary>
    ''' True once the broadcast dex_connect reply carried ReturnCode 1; read it after the
    ''' six-argument ConnectToServer, whose result covers only the control channel.
    ''' </summary>
    Private _BroadCastConn As Boolean = False
    ''' <summary>
    ''' Doubles as a busy gate: every exchange method checks it, clears it while it works and sets
    ''' it again at the end. A second call made while one runs returns False without sending
    ''' anything.
    ''' </summary>
    Private _SendChannelUnlocked As Boolean = False
    Private _BcReadyToSend As Boolean = False
    ''' <summary>
    ''' Local failures are negative: -9999 abort, -9997 channel timeout, -10000 exception, small
    ''' negative values per method; other values come straight from the server reply.
    ''' </summary>
    Private _LastRetCode As Integer = 0
    Private _LastRetMsg As String = String.Empty
#Region "Transfer data declarations"
    Private _ConnID As String = String.Empty
    ''' <summary>
    ''' RemoteEP from the control dex_connect reply; the broadcast dex_connect sends it as its data,
    ''' so the control channel must connect first.
    ''' </summary>
    Private _MyShownEP As String = String.Empty
    ''' <summary>
    ''' Cleared before each control request and set by the DataReceived or TimeOutEvent handler; the
    ''' wait loops end when it turns True.
    ''' </summary>
    Private _SendReady As Boolean = False
    ''' <summary>
    ''' Reply of the current control exchange; cleared before each request so an older reply is
    ''' never taken for the new one.
    ''' </summary>
    Private _MyResp As KsDexResponse
    Private _MyReq As KsDexRequest
    ''' <summary>
    ''' Broadcast counterparts of _SendReady and _MyResp, used while the broadcast dex_connect waits
    ''' for its reply.
    ''' </summary>
    Private _BCSendReady As Boolean = False
    Private _BCMyResp As KsDexResponse
    Private _BCMyReq As KsDexRequest
    ''' <summary>
    ''' Set by the NewDataAvailable handler and cleared by GetNextBroadCastData.
    ''' </summary>
    Private _NewBroadCastData As Boolean
#End Region
    ''' <summary>
    ''' Handed to the broadcast channel when it is created. It decides whether the broadcast
    ''' dex_connect reply is awaited through DataReceived or taken from the queue.
    ''' </summary>
    Private _UseBrdCstQueue As Boolean
    ''' <summary>
    ''' Default seconds written straight to the fields; later values pass through the clamping
    ''' setters (10..600 and 5..120).
    ''' </summary>
    Private _RecTimeOut As Integer = 10
    Private _WaitTimeOut As Integer = 10
    Private _UseSSL As Boolean = False
    Private _LogFileName As String = String.Empty
    Private _LocalEndPoint As String = String.Empty
    ''' <summary>
    ''' Because these are WithEvents, assigning a new channel detaches the handlers below from the
    ''' old object and attaches them to the new one.
    ''' </summary>
    Private WithEvents _ControlChannel As KsDexTcpSynchControlChannel
    Private WithEvents _BroadCastChannel As KsDexTcpSyncBroadCastChannel

    Public Event IncomeData As KsDexClntIncomeDataEventHandler
    Public Event IncomeBroadCastData As KsDexClntIncomeDataEventHandler
    Public Event CountDown As KsSvrClientProgressEventHandler
    Public Event ConnectionStatesChanged As KsSvrClientConnStateChangeEventHandler

    Public Event CtrlChnlSendProgress As KsSvrClientProgressEventHandler
    Public Event CtrlChnlReceiveProgress As KsSvrClientProgressEventHandler
    Public Event BrdCstChnlSendProgress As KsSvrClientProgressEventHandler
    Public Event BrdCstChnlReceiveProgress As KsSvrClientProgressEventHandler

    ''' <summary>
    ''' Constructors only store settings, and no channel exists until ConnectToServer. Timeouts go
    ''' through the clamping setters, so New(1, 1000) gives a 5 s ready wait and a 600 s reply wait.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal UseBrdCstQueue As Boolean)
        _UseBrdCstQueue = UseBrdCstQueue
    End Sub
    Public Sub New(ByVal MaxWaitTime As Integer, ByVal MaxReceiveTime As Integer)
        MaxWait4ReadyTime = MaxWaitTime
        MaxWait4RespTime = MaxReceiveTime
    End Sub
    Public Sub New(ByVal MaxWaitTime As Integer, ByVal MaxReceiveTime As Integer, ByVal UseBrdCstQueue As Boolean)
        _UseBrdCstQueue = UseBrdCstQueue
        MaxWait4ReadyTime = MaxWaitTime
        MaxWait4RespTime = MaxReceiveTime
    End Sub
    Public Sub New(ByVal LogFile As String)
        LogFileName = LogFile
    End Sub
    Public Sub New(ByVal UseBrdCstQueue As Boolean, ByVal LogFile As String)
        _UseBrdCstQueue = UseBrdCstQueue
        LogFileName = LogFile
    End Sub
    Public Sub New(ByVal MaxWaitTime As Integer, ByVal MaxReceiveTime As Integer, ByVal LogFile As String)
        MaxWait4ReadyTime = MaxWaitTime
        MaxWait4RespTime = MaxReceiveTime
        LogFileName = LogFile
    End Sub
    Public Sub New(ByVal MaxWaitTime As Integer, ByVal MaxReceiveTime As Integer, ByVal UseBrdCstQueue As Boolean, ByVal LogFile As String)
        _UseBrdCstQueue = UseBrdCstQueue
        MaxWait4ReadyTime = MaxWaitTime
        MaxWait4RespTime = MaxReceiveTime
        LogFileName = LogFile
    End Sub
#Region "Public Properties"
    Public ReadOnly Property Connected As Boolean
        Get
            Return _Connected
        End Get
    End Property
    Public ReadOnly Property BroadCastConn As Boolean
        Get
            Return _BroadCastConn
        End Get
    End Property
    ''' <summary>
    ''' NotAvailable before the first connect and after DisconnectFromServer has released the
    ''' channel.
    ''' </summary>
    Public ReadOnly Property BroadCastChnState As KsDexClntChannelStates
        Get
            If _BroadCastChannel Is Nothing Then
                Return KsDexClntChannelStates.NotAvailable
            Else
                Return _BroadCastChannel.ChannelStates
            End If
        End Get
    End Property
    Public ReadOnly Property ControlChannelState As KsDexClntChannelStates
        Get
            If _ControlChannel Is Nothing Then
                Return KsDexClntChannelStates.NotAvailable
            Else
                Return _ControlChannel.ChannelStates
            End If
        End Get
    End Property
    Public ReadOnly Property LastRetCode As Integer
        Get
            Return _LastRetCode
        End Get
    End Property
    Public ReadOnly Property LastRetMessage As String
        Get
            Return _LastRetMsg
        End Get
    End Property
    ''' <summary>
    ''' True only after a successful control connect, and only while no exchange holds the gate.
    ''' </summary>
    Public ReadOnly Property ReadyToSend As Boolean
        Get
            Return _SendChannelUnlocked
        End Get
    End Property
    ''' <summary>
    ''' Control reply of the latest exchange. It is Nothing while a request is pending and after a
    ''' timeout, because the TimeOutEvent handler clears it.
    ''' </summary>
    Public ReadOnly Property LastResponse As KsDexResponse
        Get
            Return _MyResp
        End Get
    End Property
    Public Property ConnID As String
        Get
            Return _ConnID
        End Get
        Set(value As String)
            ' Concatenating with String.Empty turns Nothing into "" before Trim, so "  ab "
            ' becomes "ab". The value is copied into each channel at creation, so set it before
            ' ConnectToServer.
            _ConnID = (String.Empty & value).Trim
        End Set
    End Property
    ''' <summary>
    ''' Items still waiting in the channel queue. It can be above zero while
    ''' NewBroadCastDataAvailable is False, because GetNextBroadCastData clears that flag after each
    ''' single dequeue.
    ''' </summary>
    Public ReadOnly Property CountBroadcastData As Integer
        Get
            If _BroadCastChannel Is Nothing Then
                Return 0
            Else
                Return _BroadCastChannel.QueueDataCount
            End If
        End Get
    End Property
    Public ReadOnly Property NewBroadCastDataAvailable As Boolean
        Get
            Return _NewBroadCastData
        End Get
    End Property
    Public Property UseBroadCastQueue As Boolean
        Get
            ' While a channel exists its own setting wins and is copied back into the field, so a
            ' later reconnect hands the same mode to the new channel.
            If _BroadCastChannel Is Nothing Then
                Return _UseBrdCstQueue
            Else
                _UseBrdCstQueue = _BroadCastChannel.UseQueue
                Return _BroadCastChannel.UseQueue
            End If
        End Get
        Set(value As Boolean)
            If Not _BroadCastChannel Is Nothing Then
                _BroadCastChannel.UseQueue = value
            End If
            ' Stored even without a channel so the next ConnectToServer passes it on.
            _UseBrdCstQueue = value
        End Set
    End Property
    ''' <summary>
    ''' The four progress switches below reach only an existing channel. Set before connecting they
    ''' are dropped and read back as False. A reconnect creates a new channel object that does not
    ''' get the earlier setting from this class, so set them after ConnectToServer.
    ''' </summary>
    Public Property FireBroadCastSendProgressEvent As Boolean
        Get
            If _BroadCastChannel Is Nothing Then
                Return False
            Else
                Return _BroadCastChannel.FireSendProgressEvent
            End If
        End Get
        Set(value As Boolean)
            If Not _BroadCastChannel Is Nothing Then
                _BroadCastChannel.FireSendProgressEvent = value
            End If
        End Set
    End Property
    Public Property FireBroadCastReceiveProgressEvent As Boolean
        Get
            If _BroadCastChannel Is Nothing Then
                Return False
            Else
                Return _BroadCastChannel.FireReceiveProgressEvent
            End If
        End Get
        Set(value As Boolean)
            If Not _BroadCastChannel Is Nothing Then
                _BroadCastChannel.FireReceiveProgressEvent = value
            End If
        End Set
    End Property
    Public Property FireControlSendProgressEvent As Boolean
        Get
            If _ControlChannel Is Nothing Then
                Return False
            Else
                Return _ControlChannel.FireSendProgressEvent
            End If
        End Get
        Set(value As Boolean)
            If Not _ControlChannel Is Nothing Then
                _ControlChannel.FireSendProgressEvent = value
            End If
        End Set
    End Property
    Public Property FireControlReceiveProgressEvent As Boolean
        Get
            If _ControlChannel Is Nothing Then
                Return False
            Else
                Return _ControlChannel.FireReceiveProgressEvent
            End If
        End Get
        Set(value As Boolean)
            If Not _ControlChannel Is Nothing Then
                _ControlChannel.FireReceiveProgressEvent = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Seconds the exchange methods wait for the control channel to become idle before queuing.
    ''' Clamped to 5..120, so 3 becomes 5 and 200 becomes 120.
    ''' </summary>
    Public Property MaxWait4ReadyTime As Integer
        Get
            Return _WaitTimeOut
        End Get
        Set(value As Integer)
            If value < 5 Then
                value = 5
            ElseIf value > 120 Then
                value = 120
            End If
            _WaitTimeOut = value
        End Set
    End Property
    ''' <summary>
    ''' Seconds to wait for a reply, clamped to 10..600; a successful connect replaces it with the
    ''' server's work timeout.
    ''' </summary>
    Public Property MaxWait4RespTime As Integer
        Get
            Return _RecTimeOut
        End Get
        Set(value As Integer)
            If value < 10 Then
                value = 10
            ElseIf value > 600 Then
                value = 600
            End If
            _RecTimeOut = value
        End Set
    End Property
    ''' <summary>
    ''' Read by the connect overloads that omit the flag; the overloads that take it write it here
    ''' first.
    ''' </summary>
    Public Property UseSsl As Boolean
        Get
            Return _UseSSL
        End Get
        Set(value As Boolean)
            _UseSSL = value
        End Set
    End Property
    ''' <summary>
    ''' Returns a fixed early sentinel date when no control channel exists, so callers can tell "no
    ''' channel" apart from a real close time.
    ''' </summary>
    Public ReadOnly Property CtrlConnCloseTime As Date
        Get
            If Not _ControlChannel Is Nothing Then
                Return _ControlChannel.ConnectionCloseTime
            Else
                Return New Date(1900, 1, 1, 0, 0, 0, 0)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Remaining time reported by the control channel; 0 without one.
    ''' </summary>
    Public ReadOnly Property CtrlConnLast As Integer
        Get
            If Not _ControlChannel Is Nothing Then
                Return _ControlChannel.RemainedTime
            Else
                Return 0
            End If
        End Get
    End Property
    Public ReadOnly Property BraodCastConnCloseTime As Date
        Get
            If Not _BroadCastChannel Is Nothing Then
                Return _BroadCastChannel.ConnectionCloseTime
            Else
                Return New Date(1900, 1, 1, 0, 0, 0, 0)
            End If
        End Get
    End Property
    Public ReadOnly Property BraodCastConnLast As Integer
        Get
            If Not _BroadCastChannel Is Nothing Then
                Return _BroadCastChannel.RemainedTime
            Else
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' Control endpoint, then " // ", then broadcast endpoint; the separator appears only when the
    ''' control part is non-empty. WriteLog puts this in every line, so any exception turns into
    ''' "Not Available" rather than losing the log entry.
    ''' </summary>
    Public ReadOnly Property LocalEndPoint As String
        Get
            Dim Res As String = String.Empty
            Try
                If Not _ControlChannel Is Nothing Then
                    Res = _ControlChannel.LocalEndPoint
                End If
                If Not _BroadCastChannel Is Nothing Then
                    If Not String.IsNullOrEmpty(Res) Then
                        Res &= " // "
                    End If
                    Res &= _BroadCastChannel.LocalEndPoint
                End If
                Return Res
            Catch ex As Exception
                Return "Not Available"
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Trimmed like ConnID. An empty name turns logging off, and the name is copied into each
    ''' channel when it is created.
    ''' </summary>
    Public Property LogFileName As String
        Get
            Return _LogFileName
        End Get
        Set(Value As String)
            _LogFileName = (String.Empty & Value).Trim
        End Set
    End Property
#End Region

#Region "Connection / Disconnect"
    ''' <summary>
    ''' The shorter overloads take UseSsl from the property and a 30 second connect timeout.
    ''' </summary>
    Public Function ConnectToServer(ByVal AdressIP As String, ByVal Port As Integer, ByVal BrdCstAdressIP As String, ByVal BrdCstPort As Integer, ByVal ConnTimeOut As Integer) As Boolean
        Return ConnectToServer(AdressIP, Port, BrdCstAdressIP, BrdCstPort, UseSsl, ConnTimeOut)
    End Function
    Public Function ConnectToServer(ByVal AdressIP As String, ByVal Port As Integer, ByVal BrdCstAdressIP As String, ByVal BrdCstPort As Integer) As Boolean
        Return ConnectToServer(AdressIP, Port, BrdCstAdressIP, BrdCstPort, UseSsl)
    End Function
    Public Function ConnectToServer(ByVal AdressIP As String, ByVal Port As Integer, ByVal BrdCstAdressIP As String, ByVal BrdCstPort As Integer, ByVal UseSSL As Boolean) As Boolean
        Return ConnectToServer(AdressIP, Port, BrdCstAdressIP, BrdCstPort, UseSSL, 30)
    End Function
    ''' <summary>
    ''' Full connect: the control channel first through the four-argument overload, then a new
    ''' broadcast channel, its dex_connect, and matching the reply by RequestID.
    ''' </summary>
    Public Function ConnectToServer(ByVal AdressIP As String, ByVal Port As Integer, ByVal BrdCstAdressIP As String, ByVal BrdCstPort As Integer, ByVal UseSSL As Boolean, ByVal ConnTimeOut As Integer) As Boolean
        Me.UseSsl = UseSSL
        ' Clamped to 2..120 seconds, so 0 becomes 2 and 300 becomes 120. Each of the up to four
        ' waits (control ready, control reply, broadcast ready, broadcast reply) gets the full
        ' value, so the call can last about four times it.
        If ConnTimeOut < 2 Then
            ConnTimeOut = 2
        ElseIf ConnTimeOut > 120 Then
            ConnTimeOut = 120
        End If
        ' If the control connect fails, the method returns at once and the broadcast channel is
        ' not touched.
        If ConnectToServer(AdressIP, Port, UseSSL, ConnTimeOut) Then
            Try
                ' The result reflects the control connection only. Whether the broadcast channel
                ' connected is read from BroadCastConn. A broadcast failure leaves the control
                ' channel open and reports through LastRetCode; only an abort or an exception
                ' returns False.
                ConnectToServer = _Connected
                WriteLog("DCLT - Start open Broadcast")
                Dim myArg As KsSvrClientProgressEventArgs = Nothing
                Dim myWaitTime As Integer = 0
                ' An earlier broadcast channel is stopped before the field is replaced.
                If Not _BroadCastChannel Is Nothing Then
                    _BroadCastChannel.Stop(2)
                End If
                ' The name "BC" plus address:port labels the channel; ConnID, log file and queue
                ' mode are fixed when it is created.
                _BroadCastChannel = New KsDexTcpSyncBroadCastChannel("BC" & BrdCstAdressIP & ":" & BrdCstPort.ToString,
                                                                      _LogFileName,
                                                                      BrdCstAdressIP,
                                                                      BrdCstPort,
                                                                      _ConnID,
                                                                      _UseBrdCstQueue)
                _BroadCastChannel.Start()
                WriteLog("DCLT - Start open Broadcastchannel started")
                Dim locStart As Date = Now
                With _BroadCastChannel
                    myWaitTime = ConnTimeOut
                    Do
                        ' Countdown rule used by every wait loop: myWaitTime holds the last whole
                        ' second reported, and the event fires only when the rounded remaining
                        ' time changes. With ConnTimeOut 30, at 0.4 s the remaining 29.6 rounds to
                        ' 30 and nothing fires; at 0.6 s 29.4 rounds to 29 and CountDown(29 of 30)
                        ' is raised.
                        If myWaitTime <> CInt(ConnTimeOut - Now.Subtract(locStart).TotalSeconds) Then
                            myWaitTime = ConnTimeOut - Now.Subtract(locStart).TotalSeconds
                            myArg = New KsSvrClientProgressEventArgs(myWaitTime, ConnTimeOut)
                            RaiseEvent CountDown(Me, myArg)
                            ' A listener's Abort only leaves the loop; the check after the loop
                            ' turns it into -9999 and False.
                            If myArg.Abort Then Exit Do
                        End If
                        Threading.Thread.Sleep(5)
                    Loop Until .ReadyForData Or (Now.Subtract(locStart).TotalSeconds > ConnTimeOut)

                    ' myArg stays Nothing when the channel became ready before the first event
                    ' fired, and then no abort can have been requested.
                    If Not myArg Is Nothing Then
                        If myArg.Abort Then
                            _LastRetCode = -9999
                            _LastRetMsg = "BROADCAST - Connect to server aborted!"
                            WriteLog("DCLT - Connect broadcast to server aborted")
                            Return False
                        End If
                    End If
                    ' The Ready state tells listeners the countdown ended, whatever the outcome.
                    myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
                    RaiseEvent CountDown(Me, myArg)

                    If .ReadyForData = True Then
                        WriteLog("DCLT - Broadcastchannel ready for data")
                        ' Cleared so the reply test below cannot pick up a reply from an earlier
                        ' connect.
                        _BCMyResp = Nothing
                        Dim myReq As New KsDexRequest
                        With myReq
                            ' The "BcCnn-" prefix plus a new GUID gives a unique RequestID; only a
                            ' reply carrying the same ID is accepted.
                            .RequestID = "BcCnn-" & Guid.NewGuid.ToString
                            .ConnID = _ConnID
                            .Command = "dex_connect"
                            .DataIso8859 = _MyShownEP
                        End With
                        ' Reset before queuing so a flag left True by an older reply or timeout
                        ' cannot end the wait early.
                        _BCSendReady = False
                        If .AddDataToSend(myReq) Then
                            WriteLog("DCLT - Broadcastchannel add ""BcCnn""")
                            locStart = Now
                            myWaitTime = ConnTimeOut
                            ' Without the queue, the DataReceived handler sets _BCMyResp and
                            ' _BCSendReady; with the queue the branch below waits for
                            ' NewDataAvailable and fetches the item itself.
                            If Not _UseBrdCstQueue Then
                                Do
                                    If myWaitTime <> CInt(ConnTimeOut - Now.Subtract(locStart).TotalSeconds) Then
                                        myWaitTime = ConnTimeOut - Now.Subtract(locStart).TotalSeconds
                                        myArg = New KsSvrClientProgressEventArgs(myWaitTime, ConnTimeOut)
                                        RaiseEvent CountDown(Me, myArg)
                                        If myArg.Abort Then
                                            WriteLog("DCLT - Broadcastchannel ""BcCnn"" aborted")
                                            Exit Do
                                        End If
                                    End If
                                    Threading.Thread.Sleep(5)
                                Loop Until (Now.Subtract(locStart).TotalSeconds > ConnTimeOut) Or _BCSendReady

                                myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
                                RaiseEvent CountDown(Me, myArg)

                            Else
                                ' Queue mode: wait for _NewBroadCastData, then take the first
                                ' queued item as the reply.
                                WriteLog("DCLT - Broadcastchannel ""AddToSend"" failed")
                                Do
                                    If myWaitTime <> CInt(ConnTimeOut - Now.Subtract(locStart).TotalSeconds) Then
                                        myWaitTime = ConnTimeOut - Now.Subtract(locStart).TotalSeconds
                                        myArg = New KsSvrClientProgressEventArgs(myWaitTime, ConnTimeOut)
                                        RaiseEvent CountDown(Me, myArg)
                                        If myArg.Abort Then
                                            WriteLog("DCLT - Broadcastchannel ""AddToSend"" wait aborted")
                                            Exit Do
                                        End If
                                    End If
                                    Threading.Thread.Sleep(5)
                                Loop Until (Now.Subtract(locStart).TotalSeconds > ConnTimeOut) Or _NewBroadCastData
                                myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
                                RaiseEvent CountDown(Me, myArg)
                                If _NewBroadCastData = True Then
                                    WriteLog("DCLT - New Broadcast data")
                                    Try
                                        ' Exactly one item is dequeued. If it is not a
                                        ' KsDexResponse the cast throws, the item is gone anyway,
                                        ' and the reply counts as missing (-7).
                                        _BCMyResp = CType(GetNextBroadCastData(), KsDexResponse)
                                    Catch ex As Exception
                                        _BCMyResp = Nothing
                                    End Try
                                End If
                            End If
                            If Not _BCMyResp Is Nothing Then
                                Dim myReqID As String = _BCMyResp.RequestID
                                ' A reply with another RequestID gives -8 and leaves BroadCastConn
                                ' unchanged.
                                If _BCMyResp.RequestID.Equals(myReq.RequestID) Then
                                    ' ReturnCode 1 is the success value here and in every other
                                    ' exchange of this class.
                                    _BroadCastConn = (_BCMyResp.ReturnCode = 1)
                                    _LastRetCode = _BCMyResp.ReturnCode
                                    _LastRetMsg = _BCMyResp.ReturnMessage
                                    _BcReadyToSend = _BroadCastConn
                                    WriteLog("DCLT - Broadcastchannel conn return codes: " & _LastRetCode.ToString & " // " & _LastRetMsg)
                                Else
                                    _LastRetCode = -8
                                    _LastRetMsg = "BC -> RequestID not equal"
                                    WriteLog("DCLT - Broadcastchannel RequestID not equal")
                                End If
                            Else
                                _LastRetCode = -7
                                _LastRetMsg = "BC -> No valid response"
                                WriteLog("DCLT - Broadcastchannel no valid response")
                            End If
                        Else
                            ' -5: the channel was ready but AddDataToSend refused the request.
                            _LastRetCode = -5
                            _LastRetMsg = "BC -> Connection not ready!"
                            WriteLog("DCLT - Broadcastchannel connection not ready")
                        End If
                    Else
                        ' -6: the channel never reported ReadyForData within the timeout, or the
                        ' wait was left early.
                        _LastRetCode = -6
                        _LastRetMsg = "BC -> Connection not established!"
                        WriteLog("DCLT - Broadcastchannel connection not established")
                    End If
                End With
            Catch ex As Exception
                ' An exception anywhere in the broadcast phase returns False, although the control
                ' channel stays connected and the gate stays open.
                _LastRetCode = -10000
                _LastRetMsg = "BC -> Exception: " & ex.Message
                WriteLog("DCLT - Connect BC internal Error [" & ex.GetType.Name & "] " & _LastRetMsg)
                Return False
            End Try
        Else
            WriteLog("DCLT - no mainchannel available")
            Return False
        End If
    End Function
    Public Function ConnectToServer(ByVal AdressIP As String, ByVal Port As Integer) As Boolean
        Return ConnectToServer(AdressIP, Port, UseSsl)
    End Function
    Public Function ConnectToServer(ByVal AdressIP As String, ByVal Port As Integer, ByVal UseSSL As Boolean) As Boolean
        Return ConnectToServer(AdressIP, Port, UseSSL, 30)
    End Function
    ''' <summary>
    ''' Control connect: creates a new control channel, waits until it is ready, and sends
    ''' dex_connect. On ReturnCode 1 it opens the send gate and adopts the server's work timeout.
    ''' </summary>
    Public Function ConnectToServer(ByVal AdressIP As String, ByVal Port As Integer, ByVal UseSSL As Boolean, ByVal ConnTimeOut As Integer) As Boolean
        Try
            WriteLog("DCLT - Start connect main-channel")

            ' Same 2..120 second clamp as the six-argument overload.
            If ConnTimeOut < 2 Then
                ConnTimeOut = 2
            ElseIf ConnTimeOut > 120 Then
                ConnTimeOut = 120
            End If
            Dim myArg As KsSvrClientProgressEventArgs = Nothing
            Dim myWaitTime As Integer = 0
            Me.UseSsl = UseSSL
            ' The previous control channel is stopped first; the WithEvents field then wires the
            ' handlers to the new one.
            If Not _ControlChannel Is Nothing Then
                _ControlChannel.Stop(2)
            End If
            _ControlChannel = New KsDexTcpSynchControlChannel("CC" & AdressIP & ":" & Port.ToString, _LogFileName, AdressIP, Port, _ConnID, UseSSL)
            ' Reset before Start so only events from this channel can end the waits below.
            _SendReady = False
            _ControlChannel.Start()
            WriteLog("DCLT - Start main-channel")
            Dim locStart As Date = Now
            ' The gate stays closed until a successful reply; every failure path below leaves it
            ' closed.
            _SendChannelUnlocked = False
            With _ControlChannel
                myWaitTime = ConnTimeOut
                Do
                    If myWaitTime <> CInt(ConnTimeOut - Now.Subtract(locStart).TotalSeconds) Then
                        myWaitTime = ConnTimeOut - Now.Subtract(locStart).TotalSeconds
                        myArg = New KsSvrClientProgressEventArgs(myWaitTime, ConnTimeOut)
                        RaiseEvent CountDown(Me, myArg)
                        If myArg.Abort Then Exit Do
                    End If
                    Threading.Thread.Sleep(5)
                Loop Until (.ReadyForData = True) Or _SendReady Or (Now.Subtract(locStart).TotalSeconds > ConnTimeOut)
                If Not myArg Is Nothing Then
                    If myArg.Abort Then
                        _LastRetCode = -9999
                        _LastRetMsg = "Connect to server aborted!"
                        WriteLog("DCLT - Connect to server aborted!")
                        Return False
                    End If
                End If
                myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
                RaiseEvent CountDown(Me, myArg)

                ' Readiness is tested again, so a wait that ended by timeout or by a TimeOutEvent
                ' leads to -3.
                If .ReadyForData = True Then
                    WriteLog("DCLT - Mainchannel ready for data")
                    _MyResp = Nothing
                    Dim myReq As New KsDexRequest
                    With myReq
                        .RequestID = "Cnn-" & Guid.NewGuid.ToString
                        .ConnID = _ConnID
                        .Command = "dex_connect"
                    End With
                    ' Reset again because a TimeOutEvent during the first wait may have set it.
                    _SendReady = False
                    If .AddDataToSend(myReq) Then
                        WriteLog("DCLT - Mainchannel connectiondata added")
                        locStart = Now
                        myWaitTime = ConnTimeOut
                        Do
                            If myWaitTime <> CInt(ConnTimeOut - Now.Subtract(locStart).TotalSeconds) Then
                                myWaitTime = ConnTimeOut - Now.Subtract(locStart).TotalSeconds
                                myArg = New KsSvrClientProgressEventArgs(myWaitTime, ConnTimeOut)
                                RaiseEvent CountDown(Me, myArg)
                                If myArg.Abort Then
                                    Exit Do
                                End If
                            End If
                            Threading.Thread.Sleep(5)
                        Loop Until (Now.Subtract(locStart).TotalSeconds > ConnTimeOut) Or _SendReady
                        ' Logs the reply wait in milliseconds, formatted like "1,234.50 ms".
                        WriteLog("DCLT - Connect: Waitseconds: " & Now.Subtract(locStart).TotalMilliseconds.ToString("#,##0.00\ \m\s") & ", Sendready = """ & _SendReady.ToString & """")
                        myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
                        RaiseEvent CountDown(Me, myArg)
                        ' After a channel timeout the TimeOutEvent handler has already cleared
                        ' _MyResp, so this path yields -4.
                        If Not _MyResp Is Nothing Then
                            ' Only a reply changes _Connected. The -2, -3 and -4 paths keep the
                            ' earlier value and the function returns its default False.
                            _Connected = (_MyResp.ReturnCode = 1)
                            ' Server work timeout plus a 3 s margin, clamped by the setter: 20
                            ' gives 23, and 2 gives 5, which is raised to 10.
                            If _Connected Then MaxWait4RespTime = .ServerWorkTimeOut + 3
                            ' Kept for the broadcast dex_connect, which sends it as its data.
                            _MyShownEP = _MyResp.RemoteEP
                            ConnectToServer = _Connected
                            _LastRetCode = _MyResp.ReturnCode
                            _LastRetMsg = _MyResp.ReturnMessage
                            WriteLog("DCLT - Connect last state: " & _LastRetCode.ToString & " // " & _LastRetMsg)
                            _SendChannelUnlocked = _Connected
                        Else
                            _LastRetCode = -4
                            _LastRetMsg = "No valid response"
                            WriteLog("DCLT - Connect no valid response")
                        End If
                    Else
                        _LastRetCode = -2
                        _LastRetMsg = "Connection not ready!"
                        WriteLog("DCLT - Connect ""Connection not ready""")
                    End If
                Else
                    _LastRetCode = -3
                    _LastRetMsg = "Connection not established!"
                    WriteLog("DCLT - Connect ""Connection not established""")
                End If
            End With
        Catch ex As Exception
            _LastRetCode = -10000
            _LastRetMsg = "Excption: " & ex.Message
            WriteLog("DCLT - Connect CC internal Error [" & ex.GetType.Name & "] " & _LastRetMsg)
            _SendChannelUnlocked = False
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Needs the gate open, that is a successful connect and no running exchange; otherwise it
    ''' returns False and leaves the channels alone.
    ''' </summary>
    Public Function DisconnectFromServer() As Boolean
        If _SendChannelUnlocked Then
            _SendChannelUnlocked = False
            Try
                ' If the channel is already broken, closed, closing or in error, no dex_disconn is
                ' sent. Both channels are stopped and released, and the call returns True with
                ' LastRetCode -13.
                If _ControlChannel.ChannelStates = KsDexClntChannelStates.xBrokenConn Or
                    _ControlChannel.ChannelStates = KsDexClntChannelStates.xClosed Or
                    _ControlChannel.ChannelStates = KsDexClntChannelStates.xClosingConn Or
                    _ControlChannel.ChannelStates = KsDexClntChannelStates.xError Then
                    _LastRetCode = -13
                    _LastRetMsg = "Disconnect from Sver - channel not available -> " & GetCtrlChannelModeString()
                    WriteLog("DCLT - " & _LastRetMsg)
                    ' Reopened so that, if stopping throws, the gate stays open for another try;
                    ' on success it is closed again below.
                    _SendChannelUnlocked = True
                    Try
                        If Not _BroadCastChannel Is Nothing Then
                            _BroadCastChannel.Stop(2)
                            _BroadCastChannel = Nothing
                        End If
                        If Not _ControlChannel Is Nothing Then
                            _ControlChannel.Stop(2)
                            _ControlChannel = Nothing
                        End If
                        _SendChannelUnlocked = False
                        _Connected = False
                        Return True
                    Catch ex As Exception
                        _LastRetCode = -131
                        _LastRetMsg = "Disconnect from Server - channel not available, exception: " & ex.Message
                        WriteLog("DCLT - " & _LastRetMsg)
                        Return False
                    End Try
                End If
                ' No reply is awaited here. The result is True only if dex_disconn was accepted
                ' into the send queue, and the stop below follows right after.
                _MyResp = Nothing
                Dim myReq As New KsDexRequest
                With myReq
                    .ConnID = _ConnID
                    .Command = "dex_disconn"
                End With
                If _ControlChannel.AddDataToSend(myReq) Then
                    DisconnectFromServer = True
                End If
                _SendChannelUnlocked = False
                _Connected = False
                ' Broadcast channel first, then control. Each gets Stop(2) and up to 6000 ms of
                ' polling IsCompleted before its field is released, so the call can block about 12
                ' s.
                If Not _BroadCastChannel Is Nothing Then
                    _BroadCastChannel.Stop(2)
                    Dim sdatetime As Date = Now
                    Do
                        Threading.Thread.Sleep(5)
                    Loop Until _BroadCastChannel.IsCompleted Or Now.Subtract(sdatetime).TotalMilliseconds > 6000
                    _BroadCastChannel = Nothing
                End If
                If Not _ControlChannel Is Nothing Then
                    _ControlChannel.Stop(2)
                    Dim sdatetime As Date = Now
                    Do
                        Threading.Thread.Sleep(5)
                    Loop Until _ControlChannel.IsCompleted Or Now.Subtract(sdatetime).TotalMilliseconds > 6000
                    _ControlChannel = Nothing
                End If
            Catch ex As Exception
                ' An exception returns False with the gate closed; a channel not yet stopped stays
                ' assigned.
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Login: claims the gate and builds the credential request with GetLogRequest. It waits until
    ''' the control channel is idle and soft-connected, queues the request and waits for the reply.
    ''' It returns True only for ReturnCode 1; with the gate closed it returns False and only raises
    ''' the final Ready event.
    ''' </summary>
    Public Function UserLogIn(ByVal UserID As String, ByVal UserPwd As String) As Boolean
        If _SendChannelUnlocked Then
            _SendChannelUnlocked = False
            ' For a channel that is broken, closed, closing or in error: code -23, gate reopened,
            ' nothing sent. The Return also skips the final Ready event.
            If _ControlChannel.ChannelStates = KsDexClntChannelStates.xBrokenConn Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xClosed Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xClosingConn Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xError Then
                _LastRetCode = -23
                _LastRetMsg = "UserLogIn - channel not available -> " & GetCtrlChannelModeString()
                _SendChannelUnlocked = True
                Return False
            End If
            _LastRetCode = 0
            _LastRetMsg = String.Empty
            Try
                _MyResp = Nothing
                Dim myArg As KsSvrClientProgressEventArgs = Nothing
                Dim myWaitTime As Integer = 0
                Dim locStart As Date
                ' The default True is overwritten on every path below; only a reply with
                ' ReturnCode 1 keeps it.
                UserLogIn = True
                ' When GetLogRequest fails it returns Nothing and the With block throws. The Catch
                ' then reports -10000 with the new exception's message in place of
                ' GetLogRequest's.
                Dim myReq As KsDexRequest = GetLogRequest(UserID, UserPwd)
                With myReq
                    .RequestID = "ULI-" & Guid.NewGuid.ToString
                    .ConnID = _ConnID
                    .Command = "dex_userlogin"
                End With
                _SendReady = False
                locStart = Now
                ' myWaitTime starts at 0, so the first pass raises CountDown with the full
                ' MaxWait4ReadyTime. Timeout or abort only end this wait; AddDataToSend is still
                ' tried and decides.
                Do
                    If myWaitTime <> CInt(MaxWait4ReadyTime - Now.Subtract(locStart).TotalSeconds) Then
                        myWaitTime = MaxWait4ReadyTime - Now.Subtract(locStart).TotalSeconds
                        myArg = New KsSvrClientProgressEventArgs(myWaitTime, MaxWait4ReadyTime)
                        RaiseEvent CountDown(Me, myArg)
                        If myArg.Abort Then Exit Do
                    End If
                    Threading.Thread.Sleep(5)
                Loop Until (Now.Subtract(locStart).TotalSeconds > MaxWait4ReadyTime) Or CtrlConnAndRead2Send()
                If _ControlChannel.AddDataToSend(myReq) Then
                    locStart = Now
                    Do
                        ' myWaitTime carries over from the ready wait, so the first event here
                        ' fires once the rounded remaining reply time differs from the last
                        ' reported value.
                        If myWaitTime <> CInt(MaxWait4RespTime - Now.Subtract(locStart).TotalSeconds) Then
                            myWaitTime = MaxWait4RespTime - Now.Subtract(locStart).TotalSeconds
                            myArg = New KsSvrClientProgressEventArgs(myWaitTime, MaxWait4RespTime)
                            RaiseEvent CountDown(Me, myArg)
                            If myArg.Abort Then Exit Do
                        End If
                        Threading.Thread.Sleep(5)
                    Loop Until (Now.Subtract(locStart).TotalSeconds > MaxWait4RespTime) Or _SendReady
                    myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
                    RaiseEvent CountDown(Me, myArg)
                    If Not _MyResp Is Nothing Then
                        UserLogIn = (_MyResp.ReturnCode = 1)
                        _LastRetCode = _MyResp.ReturnCode
                        _LastRetMsg = _MyResp.ReturnMessage
                    Else
                        ' No reply and _SendReady still False means the wait ran out or was
                        ' aborted (-20). True means an event such as TimeOutEvent set the flag
                        ' without a reply, and its -9997 is replaced by -21.
                        If Not _SendReady Then
                            _LastRetCode = -20
                            _LastRetMsg = "LogIn - internal timeout"
                        Else
                            _LastRetCode = -21
                            _LastRetMsg = "LogIn - no data received"
                        End If
                        UserLogIn = False
                    End If
                Else
                    _LastRetCode = -22
                    _LastRetMsg = "LogIn - channel not ready to accept data -> " & GetCtrlChannelModeString()
                    UserLogIn = False
                End If
            Catch ex As Exception
                _LastRetCode = -10000
                _LastRetMsg = ex.Message
                UserLogIn = False
            End Try
            ' The gate is reopened after every outcome, including a failed login.
            _SendReady = True
            _SendChannelUnlocked = True
        End If
        ' Raised on every path that reaches here, including the closed-gate case.
        Dim myArg2 As New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
        RaiseEvent CountDown(Me, myArg2)
    End Function
    ''' <summary>
    ''' Same flow as UserLogIn with dex_userlogout and codes -30 to -33, but the gate reopens only
    ''' while _Connected is True.
    ''' </summary>
    Public Function UserLogOut(ByVal UserID As String, ByVal UserPwd As String) As Boolean
        If _SendChannelUnlocked Then
            _SendChannelUnlocked = False
            If _ControlChannel.ChannelStates = KsDexClntChannelStates.xBrokenConn Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xClosed Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xClosingConn Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xError Then
                _LastRetCode = -33
                _LastRetMsg = "UserLogOut - channel not available -> " & GetCtrlChannelModeString()
                _SendChannelUnlocked = True
                Return False
            End If
            _LastRetCode = 0
            _LastRetMsg = String.Empty
            Try
                _MyResp = Nothing
                Dim myArg As KsSvrClientProgressEventArgs = Nothing
                Dim myWaitTime As Integer = 0
                Dim locStart As Date
                Dim myReq As KsDexRequest = GetLogRequest(UserID, UserPwd)
                With myReq
                    .RequestID = "ULO-" & Guid.NewGuid.ToString
                    .ConnID = _ConnID
                    .Command = "dex_userlogout"
                End With
                _SendReady = False
                locStart = Now
                Do
                    If myWaitTime <> CInt(MaxWait4ReadyTime - Now.Subtract(locStart).TotalSeconds) Then
                        myWaitTime = MaxWait4ReadyTime - Now.Subtract(locStart).TotalSeconds
                        myArg = New KsSvrClientProgressEventArgs(myWaitTime, MaxWait4ReadyTime)
                        RaiseEvent CountDown(Me, myArg)
                        If myArg.Abort Then Exit Do
                    End If
                    Threading.Thread.Sleep(5)
                Loop Until (Now.Subtract(locStart).TotalSeconds > MaxWait4ReadyTime) Or CtrlConnAndRead2Send()
                If _ControlChannel.AddDataToSend(myReq) Then
                    locStart = Now
                    Do
                        If myWaitTime <> CInt(MaxWait4RespTime - Now.Subtract(locStart).TotalSeconds) Then
                            myWaitTime = MaxWait4RespTime - Now.Subtract(locStart).TotalSeconds
                            myArg = New KsSvrClientProgressEventArgs(myWaitTime, MaxWait4RespTime)
                            RaiseEvent CountDown(Me, myArg)
                            If myArg.Abort Then Exit Do
                        End If
                        Threading.Thread.Sleep(5)
                    Loop Until (Now.Subtract(locStart).TotalSeconds > MaxWait4RespTime) Or _SendReady
                    myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
                    RaiseEvent CountDown(Me, myArg)
                    If Not _MyResp Is Nothing Then
                        UserLogOut = (_MyResp.ReturnCode = 1)
                        _LastRetCode = _MyResp.ReturnCode
                        _LastRetMsg = _MyResp.ReturnMessage
                    Else
                        If Not _SendReady Then
                            _LastRetCode = -30
                            _LastRetMsg = "LogOut - internal timeout"
                        Else
                            _LastRetCode = -31
                            _LastRetMsg = "LogOut - no data received"
                        End If
                        UserLogOut = False
                    End If
                Else
                    _LastRetCode = -32
                    _LastRetMsg = "LogOut - channel not ready to accept data -> " & GetCtrlChannelModeString()
                End If
            Catch ex As Exception
                _LastRetCode = -10000
                _LastRetMsg = ex.Message
                UserLogOut = False
            End Try
            _SendReady = True
            _SendChannelUnlocked = _Connected
        End If
        Dim myArg2 As New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
        RaiseEvent CountDown(Me, myArg2)
    End Function
#End Region
#Region "Data Transfer"
    ''' <summary>
    ''' Same claim, idle wait, queue and reply wait as UserLogIn, for a request the caller builds;
    ''' the reply stays in LastResponse.
    ''' </summary>
    Public Function SendData(ByVal Request As KsDexRequest) As Boolean
        Dim myArg As KsSvrClientProgressEventArgs = Nothing
        Dim myWaitTime As Integer = 0
        If _SendChannelUnlocked Then
            _SendChannelUnlocked = False
            If _ControlChannel.ChannelStates = KsDexClntChannelStates.xBrokenConn Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xClosed Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xClosingConn Or
                _ControlChannel.ChannelStates = KsDexClntChannelStates.xError Then
                _LastRetCode = -43
                _LastRetMsg = "SendData - channel not available -> " & GetCtrlChannelModeString()
                _SendChannelUnlocked = True
                Return False
            End If
            _MyResp = Nothing
            _LastRetCode = 0
            _LastRetMsg = String.Empty
            Try
                _SendReady = False
                ' An empty RequestID is filled with a new GUID, written into the caller's own
                ' object.
                If Request.RequestID.Length = 0 Then
                    Request.RequestID = Guid.NewGuid.ToString
                End If
                Dim locStart As Date = Now
                Do
                    If myWaitTime <> CInt(MaxWait4ReadyTime - Now.Subtract(locStart).TotalSeconds) Then
                        myWaitTime = MaxWait4ReadyTime - Now.Subtract(locStart).TotalSeconds
                        myArg = New KsSvrClientProgressEventArgs(myWaitTime, MaxWait4ReadyTime)
                        RaiseEvent CountDown(Me, myArg)
                        If myArg.Abort Then
                            Exit Do
                        End If
                    End If
                    Threading.Thread.Sleep(5)
                Loop Until (Now.Subtract(locStart).TotalSeconds > MaxWait4ReadyTime) Or CtrlConnAndRead2Send()
                If _ControlChannel.AddDataToSend(Request) Then
                    locStart = Now
                    Do
                        If myWaitTime <> CInt(MaxWait4RespTime - Now.Subtract(locStart).TotalSeconds) Then
                            myWaitTime = MaxWait4RespTime - Now.Subtract(locStart).TotalSeconds
                            myArg = New KsSvrClientProgressEventArgs(myWaitTime, MaxWait4RespTime)
                            RaiseEvent CountDown(Me, myArg)
                            If myArg.Abort Then
                                Exit Do
                            End If
                        End If
                        Threading.Thread.Sleep(5)
                    Loop Until (Now.Subtract(locStart).TotalSeconds > MaxWait4RespTime) Or _SendReady
                    myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
                    RaiseEvent CountDown(Me, myArg)
                    If Not _MyResp Is Nothing Then
                        SendData = (_MyResp.ReturnCode = 1)
                        _LastRetCode = _MyResp.ReturnCode
                        _LastRetMsg = _MyResp.ReturnMessage
                    Else
                        ' -40 when the wait ran out or was aborted, -41 when an event ended it
                        ' without a reply.
                        If Not _SendReady Then
                            _LastRetCode = -40
                            _LastRetMsg = "Send Data - internal timeout"
                        Else
                            _LastRetCode = -41
                            _LastRetMsg = "Send Data - no data received"
                        End If
                        SendData = False
                    End If
                Else
                    _LastRetCode = -42
                    _LastRetMsg = "SendData - channel not ready to accept data -> " & GetCtrlChannelModeString()
                End If
            Catch ex As Exception
                _LastRetCode = -10000
                _LastRetMsg = ex.Message
                SendData = False
            End Try
            _SendReady = True
            ' The gate reopens only while connected; a failed send does not clear _Connected.
            _SendChannelUnlocked = _Connected
        End If
        myArg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.Ready, 0, 0)
        RaiseEvent CountDown(Me, myArg)
    End Function
    ''' <summary>
    ''' Dequeues one broadcast item; returns Nothing without a channel or on exception (-10000). The
    ''' new-data flag is cleared after every call even when items remain, so loop on
    ''' CountBroadcastData.
    ''' </summary>
    Public Function GetNextBroadCastData() As KsDexMessageBase
        Try
            If Not _BroadCastChannel Is Nothing Then
                GetNextBroadCastData = _BroadCastChannel.GetNextQueueData
                _NewBroadCastData = False
            Else
                Return Nothing
            End If
        Catch ex As Exception
            _LastRetCode = -10000
            _LastRetMsg = "GetNextBroadCastData -> " & ex.Message
            Return Nothing
        End Try
    End Function
#End Region

#Region "Main Channel Events"
    ''' <summary>
    ''' The reply is stored before _SendReady is set, because setting the flag is what ends the
    ''' waiting loop.
    ''' </summary>
    Private Sub _ControlChannel_DataReceived(Sender As Object, e As KsDexClntIncomeDataEventArgs) Handles _ControlChannel.DataReceived
        _MyResp = e.Response
        _SendReady = True
    End Sub
    Private Sub _ControlChannel_ReceiveProgress(Sender As Object, ByRef e As KsSvrClientProgressEventArgs) Handles _ControlChannel.ReceiveProgress
        RaiseEvent CtrlChnlReceiveProgress(Me, e)
    End Sub
    Private Sub _ControlChannel_SendProgress(Sender As Object, ByRef e As KsSvrClientProgressEventArgs) Handles _ControlChannel.SendProgress
        RaiseEvent CtrlChnlSendProgress(Me, e)
    End Sub
    ''' <summary>
    ''' Ends any pending control wait without a reply. The calling method then replaces -9997 with
    ''' its own "no data received" code.
    ''' </summary>
    Private Sub _ControlChannel_TimeOutEvent(Sender As Object, e As EventArgs) Handles _ControlChannel.TimeOutEvent
        _MyReq = Nothing
        _MyResp = Nothing
        _SendReady = True
        _LastRetCode = -9997
        _LastRetMsg = "Connection - TIME-OUT!!!"
    End Sub
#End Region
#Region "BroadCast Channel Events"
    ''' <summary>
    ''' Supplies the reply for the broadcast connect wait in non-queue mode and forwards every
    ''' received item to IncomeBroadCastData listeners.
    ''' </summary>
    Private Sub _BroadCastChannel_DataReceived(Sender As Object, e As KsDexClntIncomeDataEventArgs) Handles _BroadCastChannel.DataReceived
        _BCMyResp = e.Response
        _BCSendReady = True
        RaiseEvent IncomeBroadCastData(Me, e)
    End Sub
    ''' <summary>
    ''' Only sets the flag; the item stays in the channel queue until GetNextBroadCastData takes it.
    ''' </summary>
    Private Sub _BroadCastChannel_NewDataAvailable(Sender As Object, e As EventArgs) Handles _BroadCastChannel.NewDataAvailable
        _NewBroadCastData = True
    End Sub
    Private Sub _BroadCastChannel_ReceiveProgress(Sender As Object, ByRef e As KsSvrClientProgressEventArgs) Handles _BroadCastChannel.ReceiveProgress
        RaiseEvent BrdCstChnlReceiveProgress(Me, e)
    End Sub
    Private Sub _BroadCastChannel_SendProgress(Sender As Object, ByRef e As KsSvrClientProgressEventArgs) Handles _BroadCastChannel.SendProgress
        RaiseEvent BrdCstChnlSendProgress(Me, e)
    End Sub
    ''' <summary>
    ''' Ends the broadcast connect wait without a reply, which then yields -7.
    ''' </summary>
    Private Sub _BroadCastChannel_TimeOutEvent(Sender As Object, e As EventArgs) Handles _BroadCastChannel.TimeOutEvent
        _BCMyReq = Nothing
        _BCMyResp = Nothing
        _BCSendReady = True
    End Sub
#End Region

    ''' <summary>
    ''' Builds the credential payload. 128 random bytes are hashed into HashToValidate (base64) and
    ''' encrypted with KsSvrCrypt.EncryptData, using the byte array KsSvrMakeKeyS returns for the
    ''' password. Only the hash, the encrypted bytes and the user ID go into the request; the
    ''' password string itself does not.
    ''' </summary>
    Private Function GetLogRequest(ByVal UserID As String, ByVal UserPwd As String) As KsDexRequest
        Try
            Dim myHash As New KsSvrHashCodes
            Dim myRndArray() As Byte = KsSvrCrypt.GetRndByteArray(128)
            Dim myPwdArray() As Byte = KsSvrCrypt.KsSvrMakeKeyS(UserPwd)
            Dim myHashBase64 As String
            Dim myEncryptedArray() As Byte
            myHash.DataToHashByteA = myRndArray
            myHash.ComputeSHA1()
            myHashBase64 = myHash.HashAsBase64
            myEncryptedArray = KsSvrCrypt.EncryptData(myRndArray, myPwdArray)
            Dim myBack As New KsDexRequest
            With myBack
                .HashToValidate = myHashBase64
                .UserID = UserID
                .DataCryption = "KsStd"
                .DataBinary = myEncryptedArray
                .DataType = "ddt_log"
            End With
            Return myBack
        Catch ex As Exception
            ' On failure the caller gets Nothing, and LastRetCode/LastRetMessage hold the
            ' exception.
            _LastRetCode = -10000
            _LastRetMsg = ex.Message
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Idle test used before queuing: the control channel must be in WaitForWork and report
    ''' SoftConnected; False when there is no channel.
    ''' </summary>
    Private Function CtrlConnAndRead2Send() As Boolean
        If _ControlChannel Is Nothing Then
            Return False
        Else
            Return (_ControlChannel.ChannelStates = KsDexClntChannelStates.WaitForWork) And _ControlChannel.SoftConnected
        End If
    End Function
    Private Function GetCtrlChannelModeString() As String
        If _ControlChannel Is Nothing Then
            Return "No Controlchannel initialized"
        Else
            Return _ControlChannel.ChannelStates.ToString
        End If
    End Function
    ''' <summary>
    ''' Same WaitForWork test on the control channel, without the SoftConnected condition.
    ''' </summary>
    Private Function BrdCstConnAndRead2Send() As Boolean
        If _ControlChannel Is Nothing Then
            Return False
        Else
            Return (_ControlChannel.ChannelStates = KsDexClntChannelStates.WaitForWork)
        End If
    End Function
    ''' <summary>
    ''' Appends one line per call and opens and closes the file each time. An empty LogFileName
    ''' turns it off, a missing file or directory is created, and every error is swallowed so
    ''' logging never fails the caller.
    ''' </summary>
    Private Sub WriteLog(ByVal Text As String)
        Dim myLogStream As System.IO.FileStream = Nothing
        Dim myLogWriter As System.IO.StreamWriter = Nothing
        Try
            If String.IsNullOrEmpty(_LogFileName) Then Exit Sub
            Dim myFi As New System.IO.FileInfo(_LogFileName)
            If Not myFi.Exists Then
                If Not myFi.Directory.Exists Then
                    myFi.Directory.Create()
                End If
                myLogStream = New System.IO.FileStream(_LogFileName, IO.FileMode.Create)
            Else
                myLogStream = New System.IO.FileStream(_LogFileName, IO.FileMode.Append)
            End If
            myLogWriter = New System.IO.StreamWriter(myLogStream, New System.Text.UTF8Encoding)
            myFi = Nothing
            ' Prefix: two-digit day/month/year and time to milliseconds, "->", the local endpoint
            ' text, "-->", then the message.
            Text = Now.ToString("dd/MM/yy HH:mm:ss.fff\ \-\>\ ") & LocalEndPoint & " --> " & Text
            myLogWriter.WriteLine(Text)
        Catch ex As Exception
        Finally
            ' The nested Try/Finally blocks make Close, Dispose and the reset run even when Flush
            ' or Close throws. Closing the writer also closes the stream, so the stream is flushed
            ' only if it is still writable, and it is disposed either way.
            If Not myLogWriter Is Nothing Then
                Try
                    myLogWriter.Flush()
                Finally
                    Try
                        myLogWriter.Close()
                    Finally
                        Try
                            myLogWriter.Dispose()
                        Finally
                            myLogWriter = Nothing
                        End Try
                    End Try
                End Try
            End If
            If Not myLogStream Is Nothing Then
                Try
                    If myLogStream.CanWrite Then
                        Try
                            myLogStream.Flush()
                        Finally
                            Try
                                myLogStream.Close()
                            Catch ex As Exception
                            End Try
                        End Try
                    End If
                Finally
                    Try
                        myLogStream.Dispose()
                    Finally
                        myLogStream = Nothing
                    End Try
                End Try
            End If
        End Try
    End Sub

#Region "IDisposable Support"
    Private _disposedValue As Boolean = False ' Redundante Aufrufe ermitteln
    Public Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
        Private Set(value As Boolean)
            _disposedValue = value
        End Set
    End Property
    ''' <summary>
    ''' Disposes both channels only when called from Dispose(); the channel fields are not set to
    ''' Nothing, and the flag is set even when disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                If Not _ControlChannel Is Nothing Then
                    _ControlChannel.Dispose()
                End If
                If Not _BroadCastChannel Is Nothing Then
                    _BroadCastChannel.Dispose()
                End If
            End If
        End If
        Me._disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
