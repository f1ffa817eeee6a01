' Runs one client connection of the DEX exchange on a worker thread. DoWork opens a TCP
' connection, optionally wrapped in SSL, and then loops: each pass either reads and analyzes a
' reply or sends at most one pending request. Callers hand over requests through AddDataToSend,
' which accepts one only while the channel is idle in WaitForWork with nothing pending. The worker
' sends the request, clears the slot and waits in ResponseWaiting. Replies are matched to the last
' request ID, update session fields for connect, login and heartbeat commands, and reach
' subscribers through DataReceived. Idle periods trigger heartbeats, and Stop or Dispose set flags
' that end the loop and close the socket.
Namespace DEX
  ''' <summary>
  ''' Shares its state between the caller threads that use AddDataToSend, Stop and Dispose and the
  ''' worker thread running DoWork. The instance lock taken by the Synchronized attribute and by
  ''' SyncLock Me keeps a caller's request and a heartbeat from being placed in _Request at the same
  ''' time.
  ''' </summary>
  Friend Class KsDexTcpSynchControlChannel
    Inherits KsSvrThreadWrapperBase
    Implements IDisposable


#Region "Felder"
    ''' <summary>
    ''' Code page 1252 turns every received chunk into a string before it goes to
    ''' KsDexResponse.AddReceivedData, one byte per character.
    ''' </summary>
    Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
    ''' <summary>
    ''' Pause between loop passes in milliseconds; it is only written through LoopSleep, which keeps
    ''' it within 0 to 500.
    ''' </summary>
    Private _loopSleepTime As Integer = 10 'Millisec
    Private _Adress As String = String.Empty
    Private _Port As Integer = 0
    Private _tcpChannel As System.Net.Sockets.TcpClient
    ''' <summary>
    ''' Together with _CloseConn, this is the exit condition of both loops in DoWork; either flag
    ''' ends the worker after the current pass.
    ''' </summary>
    Private _StopWork As Boolean
    Private _CloseConn As Boolean
    ''' <summary>
    ''' Single slot for the next request to send. AddDataToSend fills it only when it is Nothing,
    ''' and DoWork empties it right after writing it to the stream.
    ''' </summary>
    Private _Request As KsDexRequest
    ''' <summary>
    ''' ID of the last accepted caller request; replies whose RequestID differs are treated as not
    ''' belonging to it.
    ''' </summary>
    Private _LastSendRequstID As String = String.Empty
    ''' <summary>
    ''' ID of the last heartbeat request; a dex_heartbeatack reply is acted on only if it carries
    ''' this ID.
    ''' </summary>
    Private _LastSendHeartBeatID As String = String.Empty
    Private _Response As KsDexResponse
    Private _ReadyForData As Boolean
    Private _LastActionTime As Date
    ''' <summary>
    ''' Set when a request has been written and reset to the Date default once its reply has been
    ''' handled; drives the _ServerWorkTimeOut check.
    ''' </summary>
    Private _StartTimeWait4Resp As Date
    ''' <summary>
    ''' Seconds between heartbeats as announced by the server in the connect reply; 0 disables
    ''' heartbeats.
    ''' </summary>
    Private _HeartBeatInterv As Integer
    ''' <summary>
    ''' True when the server asked for heartbeats that it acknowledges, which makes the loop send
    ''' dex_heartbeatack instead of dex_heartbeat.
    ''' </summary>
    Private _AckHeartBeats As Boolean = False
    ''' <summary>
    ''' Connection lifetime in seconds from the connect reply; -1 until one is received, and a
    ''' negative value means no closing time.
    ''' </summary>
    Private _RemainedTime As Integer = -1
    Private _ConnCloseTime As Date
    Private _MyRemoteEP As String = String.Empty
    Private _MyConnID As String = String.Empty
    Private _UserLogedIn As Boolean = False
    Private _SoftConn As Boolean = False
    Private _UseSSL As Boolean = False
    ''' <summary>
    ''' Seconds to wait for a reply before TimeOutEvent is raised; a positive WorkTimeOut in the
    ''' connect reply replaces this default.
    ''' </summary>
    Private _ServerWorkTimeOut As Integer = 60 'Sekunden
    Private _BytesRec As Long = 0L
    Private _BytesSend As Long = 0L
    Private _FireSendProg As Boolean
    Private _FireRecProg As Boolean
    ''' <summary>
    ''' Current step of the channel's state machine; it is written by both the worker and the
    ''' calling threads.
    ''' </summary>
    Private _States As KsDexClntChannelStates = KsDexClntChannelStates.Initialized
    ''' <summary>
    ''' State seen by the most recent AddDataToSend call, so a caller that was refused can tell why.
    ''' </summary>
    Private _AddStatesResult As KsDexClntChannelStates = KsDexClntChannelStates.Initialized
    ''' <summary>
    ''' Stamped into every outgoing request as SenderType.
    ''' </summary>
    Private _ClientID As String = GblValues.ClientVersDEX
#End Region

#Region "Ereignisse"
    Friend Event DataReceived As KsDexClntIncomeDataEventHandler
    Friend Event TimeOutEvent As KsDexClntTimeOutEventHandler
    Friend Event SendProgress As KsSvrClientProgressEventHandler
    Friend Event ReceiveProgress As KsSvrClientProgressEventHandler
#End Region

#Region "Kontruktoren"
    ''' <summary>
    ''' Uses the default pause of 10 ms and no SSL. Detailed logging is switched on only when a log
    ''' file name is given.
    ''' </summary>
    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String, ByVal AdressIP As String, ByVal Port As Integer, ByVal ConnID As String)
      MyBase.New(ThreadName, ThreadLogFileName)
      Me.DetailedLog = Not String.IsNullOrEmpty(ThreadLogFileName)
      ' Concatenating with String.Empty turns a Nothing address into an empty string, so Trim
      ' cannot fail on it.
      _Adress = (String.Empty & AdressIP).Trim
      _Port = Port
      _MyConnID = ConnID
      LoopSleep = 10
    End Sub

    ''' <summary>
    ''' Takes its pause from LoopSleepTime, which the LoopSleep setter clamps; for example 700
    ''' becomes 500 and -5 becomes 0.
    ''' </summary>
    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String, ByVal AdressIP As String, ByVal Port As Integer, ByVal ConnID As String, ByVal LoopSleepTime As Integer)
      MyBase.New(ThreadName, ThreadLogFileName)
      Me.DetailedLog = Not String.IsNullOrEmpty(ThreadLogFileName)
      _Adress = (String.Empty & AdressIP).Trim
      _Port = Port
      _MyConnID = ConnID
      LoopSleep = LoopSleepTime
    End Sub

    ''' <summary>
    ''' Same as the first constructor but sets whether DoWork wraps the stream in SSL.
    ''' </summary>
    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String, ByVal AdressIP As String, ByVal Port As Integer, ByVal ConnID As String, ByVal xUseSSL As Boolean)
      MyBase.New(ThreadName, ThreadLogFileName)
      Me.DetailedLog = Not String.IsNullOrEmpty(ThreadLogFileName)
      _Adress = (String.Empty & AdressIP).Trim
      _Port = Port
      _MyConnID = ConnID
      LoopSleep = 10
      Me.UseSSL = xUseSSL
    End Sub

    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String, ByVal AdressIP As String, ByVal Port As Integer, ByVal ConnID As String, ByVal LoopSleepTime As Integer, ByVal xUseSSL As Boolean)
      MyBase.New(ThreadName, ThreadLogFileName)
      Me.DetailedLog = Not String.IsNullOrEmpty(ThreadLogFileName)
      _Adress = (String.Empty & AdressIP).Trim
      _Port = Port
      _MyConnID = ConnID
      LoopSleep = LoopSleepTime
      Me.UseSSL = xUseSSL
    End Sub
#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' True only in WaitForWork, which is the same state AddDataToSend requires before it accepts a
    ''' request.
    ''' </summary>
    Friend ReadOnly Property ReadyForData() As Boolean
      Get
        Dim Result As Boolean = False
        Select Case _States
          Case KsDexClntChannelStates.DataAnalyzing
            Result = False
          Case KsDexClntChannelStates.DataReceiving
            Result = False
          Case KsDexClntChannelStates.Initialized
            Result = False
          Case KsDexClntChannelStates.NotAvailable
            Result = False
          Case KsDexClntChannelStates.ReceivingUnexpected
            Result = False
          Case KsDexClntChannelStates.RequestSending
            Result = False
          Case KsDexClntChannelStates.ResponseReturning
            Result = False
          Case KsDexClntChannelStates.ResponseWaiting
            Result = False
          Case KsDexClntChannelStates.WaitForWork
            Result = True
          Case KsDexClntChannelStates.xBrokenConn
            Result = False
          Case KsDexClntChannelStates.xClosed
            Result = False
          Case KsDexClntChannelStates.xClosingConn
            Result = False
          Case KsDexClntChannelStates.xConnecting
            Result = False
          Case KsDexClntChannelStates.xError
            Result = False
        End Select
        Return Result
      End Get
    End Property

    Friend ReadOnly Property RemoteKnownAs() As String
      Get
        Return _MyRemoteEP
      End Get
    End Property

    Friend ReadOnly Property ChannelStates() As KsDexClntChannelStates
      Get
        Return _States
      End Get
    End Property

    Friend ReadOnly Property UserLogedIn() As Boolean
      Get
        Return _UserLogedIn
      End Get
    End Property

    Friend ReadOnly Property RemainedTime() As Integer
      Get
        Return _RemainedTime
      End Get
    End Property

    Friend ReadOnly Property ConnectionCloseTime() As Date
      Get
        Return _ConnCloseTime
      End Get
    End Property

    Friend ReadOnly Property SoftConnected() As Boolean
      Get
        Return _SoftConn
      End Get
    End Property

    Friend ReadOnly Property ServerWorkTimeOut() As Integer
      Get
        Return _ServerWorkTimeOut
      End Get
    End Property

    Friend Property FireSendProgressEvent() As Boolean
      Get
        Return _FireSendProg
      End Get
      Set(value As Boolean)
        _FireSendProg = value
      End Set
    End Property

    Friend Property FireReceiveProgressEvent() As Boolean
      Get
        Return _FireRecProg
      End Get
      Set(value As Boolean)
        _FireRecProg = value
      End Set
    End Property

    Friend Property UseSSL() As Boolean
      Get
        Return _UseSSL
      End Get
      Set(value As Boolean)
        _UseSSL = value
      End Set
    End Property

    ''' <summary>
    ''' Lets a caller see which state caused AddDataToSend to accept or refuse the last request.
    ''' </summary>
    Friend ReadOnly Property AddDataToSendState() As KsDexClntChannelStates
      Get
        Return _AddStatesResult
      End Get
    End Property

    ''' <summary>
    ''' Returns "Not Available" before the connection exists or after CloseConn has cleared it, and
    ''' "Not Available (I)" if reading the socket's endpoint throws.
    ''' </summary>
    Friend ReadOnly Property LocalEndPoint As String
      Get
        Dim Res As String = "Not Available"
        Try
          If (_tcpChannel IsNot Nothing) Then Res = _tcpChannel.Client.LocalEndPoint.ToString
        Catch ex As Exception
          Res = "Not Available (I)"
        End Try
        Return Res
      End Get
    End Property

#End Region

#Region "Methoden -Öffentlich - AddDataToSend"
    Friend Sub _Init()
    End Sub

    ''' <summary>
    ''' Daten zum senden in die Notifikation übergeben.
    ''' </summary>
    ''' <param name="Request">Die Anfrage, die später übertragen wird</param>
    ''' <returns>True, Notifikation wurde erfolgreich auf den Weg geschickt. 
    ''' False, Notifikation wurde noch nicht gesendet (wahrscheinlich zu viel zu tun, 
    ''' im Status "ReceiverBrokenConn" kann die Methode dauerhaft False zurück liefern.
    ''' Dann muß nach mehreren Minuten eine Fehlerüberprüfung erfolgen. 
    ''' Wahrscheinlich ist der Empfänger tot. Showstopper!</returns>
    <System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.[Synchronized])>
    Friend Function AddDataToSend(ByVal Request As KsDexRequest) As Boolean
      Try
        If IsDisposed Then Return False
        ' Polls for up to 1.5 seconds until the worker is idle with an empty slot. The decision
        ' below is then made from the state at that moment.
        Dim Start As Date = Now
        Dim Zeit As TimeSpan
        Do
          Zeit = Now.Subtract(Start)
        Loop Until Zeit.TotalMilliseconds > 1500.0R Or (_States = KsDexClntChannelStates.WaitForWork And _Request Is Nothing)
        SyncLock Request
          If _States = KsDexClntChannelStates.WaitForWork AndAlso _Request Is Nothing Then
            ' Stores a clone so changes the caller later makes to its own object do not reach the
            ' data being sent. The ID is kept to match the reply.
            _Request = Request.MyClone
            _AddStatesResult = _States
            _LastSendRequstID = _Request.RequestID
            WriteLog("DCLT - TCC AddDataToSend - Data added")
            Return True
          Else
            _AddStatesResult = _States
            ' Clearing the ID on refusal means a late reply to an earlier request no longer
            ' matches.
            _LastSendRequstID = String.Empty
            WriteLog("DCLT - TCC AddDataToSend - Data NOT added, state: " & _States.ToString)
            Return False
          End If
        End SyncLock
      Catch ex As Exception
        WriteLog("DCLT - TCC AddDataToSend - ERROR [" & ex.GetType.ToString & "] -- " & ex.Message)
        ' Any failure here puts the whole channel into xError, which also blocks later
        ' AddDataToSend calls.
        _States = KsDexClntChannelStates.xError
        Return False
      End Try
    End Function
#End Region

    ''' <summary>
    ''' Thread body. It connects, then alternates between reading a reply while in ResponseWaiting
    ''' and sending a pending request or heartbeat otherwise, until _StopWork or _CloseConn is set.
    ''' </summary>
    Protected Overrides Sub DoWork()
      Try
        Dim CMD As String = String.Empty
        WriteLog("DCLT - TCC start work")
        _States = KsDexClntChannelStates.xConnecting
        ' The TcpClient constructor resolves the address and connects before returning. A failure
        ' here reaches the outer catch, which sets xError and raises TimeOutEvent.
        _tcpChannel = New System.Net.Sockets.TcpClient(_Adress, _Port)
        ' With these timeouts, a read or write that stalls for 5 seconds throws an IOException.
        ' The inner catch-all turns that into a closed connection in state xError.
        _tcpChannel.ReceiveTimeout = 5000
        _tcpChannel.SendTimeout = 5000
        _LastActionTime = Now
        _States = KsDexClntChannelStates.WaitForWork
        WriteLog("DCLT - TCC ""DoWork"" - TcpChannel established")
        ' The body is left only after the inner loop or one of its catches has set _StopWork or
        ' _CloseConn, so the connection is not reopened here.
        Do While (Not _StopWork) And (Not _CloseConn)
          Try
            Dim NS As System.Net.Sockets.NetworkStream = _tcpChannel.GetStream
            WriteLog("DCLT - TCC ""DoWork"" - Stream established")
            Dim SslStr As System.Net.Security.SslStream = Nothing
            If _UseSSL Then
              Try
                SslStr = New System.Net.Security.SslStream(NS, False, AddressOf Me.ValidateSslServerCert, Nothing)
                ' Authenticates against the configured address as host name. A certificate refused
                ' by ValidateSslServerCert makes this throw, and the rethrow ends the connection.
                SslStr.AuthenticateAsClient(_Adress)
                WriteLog("DCLT - TCC ""DoWork"" - SSL-stream established")
              Catch ex As Exception
                WriteLog("DCLT - TCC ""DoWork"" - SSL-stream NOT established ERROR [" & ex.GetType.ToString & "] -- " & ex.Message)
                Throw
              End Try
            End If
            ' Marks that reply data arrived during the current pass; the analysis branch below
            ' runs only when it is set.
            Dim intZw As Boolean = False
            Do
              Dim BytesReceived As Byte() = New Byte(1023) {}
              Dim LenRead As Integer = 0
              Dim TotalLen As Long = 0L
              Dim TotalRecLen As Long = 0L
              Dim MStream As System.IO.MemoryStream
              MStream = New System.IO.MemoryStream
              Dim ReceiveState As KsMsgReceiveState
              ' A fresh response object per pass collects the text of one reply across all reads
              ' of this pass.
              _Response = New KsDexResponse
              ' Reads happen only while a reply is expected. In every other state the pass goes
              ' straight to the send and heartbeat branch.
              If (_States = KsDexClntChannelStates.ResponseWaiting) Then
                Do
                  If Not _UseSSL Then
                    LenRead = NS.Read(BytesReceived, 0, BytesReceived.Length)
                  Else
                    LenRead = SslStr.Read(BytesReceived, 0, BytesReceived.Length)
                  End If
                  If LenRead > 0 Then
                    MStream.Write(BytesReceived, 0, LenRead)
                    If Not intZw Then
                      WriteLog("DCLT - TCC ""DoWork"" - Start data incomming!")
                      intZw = True
                      If _States = KsDexClntChannelStates.ResponseWaiting Then
                        _States = KsDexClntChannelStates.DataReceiving
                      Else
                        _States = KsDexClntChannelStates.ReceivingUnexpected
                        WriteLog("DCLT - TCC ""DoWork"" - unexpected receiving!")
                      End If
                    End If
                    _BytesRec += LenRead
                    TotalRecLen += LenRead
                    ' Until the length check passes, TotalLen stays at or below zero and collects the
                    ' negated byte count. After reads of 1024 and 300 bytes it is -1324.
                    If TotalLen <= 0 Then TotalLen -= LenRead
                    ' Each chunk is decoded on its own, which works for a single-byte code page
                    ' because no character spans two reads.
                    ReceiveState = _Response.AddReceivedData(_Enc.GetString(BytesReceived, 0, LenRead))
                    If ReceiveState = KsMsgReceiveState.LenCheckOK Then
                      ' Once the length check passes, TotalLen becomes the positive number of
                      ' bytes that had arrived before it. It is not changed again, so the progress
                      ' maximum is DataLen plus that count.
                      TotalLen = Math.Abs(TotalLen)
                      Me.FireProgEvent(TotalRecLen, _Response.DataLen + TotalLen, False, False)
                    End If
                    _LastActionTime = Now
                  Else
                    ' A zero-length read means the peer closed its side; the flag ends the loop
                    ' after this pass, and CloseConn releases the socket.
                    _CloseConn = True
                    Exit Do
                  End If
                  ' The inner loop ends on a completed reply, an error state, _StopWork or a
                  ' zero-length read, which means the server closed the connection.
                  If ReceiveState = KsMsgReceiveState.ReceiveCompleted Or _
                            ReceiveState = KsMsgReceiveState.ReceiveCompletedLenError Then
                    WriteLog("DCLT - TCC ""DoWork"" - Datareceived complete")
                    Exit Do
                  Else
                    If _StopWork Or ReceiveState = KsMsgReceiveState.Error Then Exit Do
                  End If
                Loop
              End If
              If Not intZw Then
                _Response = Nothing
                ' The year check skips the Date default (year 1) that _StartTimeWait4Resp holds
                ' before the first request is written and after each handled reply.
                If (_ServerWorkTimeOut > 0) And (_StartTimeWait4Resp.Year > 1999) Then
                  Dim Zeit2 As TimeSpan = Now.Subtract(_StartTimeWait4Resp)
                  ' For example, with the default of 60 and a request written at 10:00:00, a pass
                  ' at 10:01:01 with no data raises TimeOutEvent and drops the pending request and
                  ' response.
                  If Zeit2.TotalSeconds > _ServerWorkTimeOut Then
                    ' TimeOut
                    WriteLog("DCLT - TCC ""DoWork"" - receive TIMEOUT - Connection RESET!")
                    RaiseEvent TimeOutEvent(Me, New EventArgs)
                    CMD = String.Empty
                    _Response = Nothing
                    _Request = Nothing
                  End If
                End If
              End If
              If intZw Then
                'Input daten verarbeiten
                WriteLog("DCLT - TCC ""DoWork"" - Incomedata handling")
                ' From here on the reply is judged against CMD, the command of the last request
                ' written, which the send branch sets.
                _States = KsDexClntChannelStates.DataAnalyzing
                Dim DoEvent As Boolean = True
                Select Case ReceiveState
                  Case KsMsgReceiveState.ReceiveCompleted, KsMsgReceiveState.ReceiveCompletedLenError
                    WriteLog("DCLT - TCC ""DoWork"" - Income data ")
                    _MyRemoteEP = _Response.RemoteEP
                    Select Case CMD
                      Case "dex_connect"
                        WriteLog("DCLT - TCC ""DoWork"" - Data CONNECT received ")
                        Select Case _Response.ReturnCode
                          Case 1
                            WriteLog("DCLT - TCC ""DoWork"" - Data received (1)")
                            ' A connect reply with a different ID leaves _SoftConn False and the
                            ' connection open.
                            If _LastSendRequstID.Equals(_Response.RequestID) Then
                              Dim MSG As New KsDexConnStateMsg
                              If _Response.DataType.Equals(MSG.DexDataType) Then
                                If MSG.FromTransferString(_Response.RawDataB64) Then
                                  _RemainedTime = MSG.ConnTimeLasts
                                  ' A negative lifetime sets the closing time to the year 2100,
                                  ' which in practice means no closing time.
                                  If _RemainedTime < 0 Then
                                    _ConnCloseTime = #1/1/2100#
                                  Else
                                    _ConnCloseTime = Now.AddSeconds(_RemainedTime)
                                  End If
                                  _MyRemoteEP = MSG.RemoteEP
                                  _HeartBeatInterv = 0
                                  If MSG.HeartBeatInterval > 0 Then
                                    _AckHeartBeats = False
                                    _HeartBeatInterv = MSG.HeartBeatInterval
                                  End If
                                  ' The acknowledged interval is checked second, so it wins when
                                  ' both are positive. For example, 30 and 20 give acknowledged
                                  ' heartbeats every 20 seconds.
                                  If MSG.HeartBeatAckInterv > 0 Then
                                    _AckHeartBeats = True
                                    _HeartBeatInterv = MSG.HeartBeatAckInterv
                                  End If
                                  If MSG.WorkTimeOut > 0 Then
                                    _ServerWorkTimeOut = MSG.WorkTimeOut
                                  End If
                                End If
                              End If
                              WriteLog("DCLT - TCC ""DoWork"" - Data CONNECT received OK")
                              ' _SoftConn is set as soon as the IDs match, even if the payload had
                              ' another data type or could not be parsed.
                              _SoftConn = True
                            Else
                              _SoftConn = False
                              WriteLog("DCLT - TCC ""DoWork"" - Data CONNECT ID ERROR")
                            End If
                          Case 200 ';CONNECT: 200 dex_already_connected
                            _SoftConn = True
                            WriteLog("DCLT - TCC ""DoWork"" - Data CONNECT received, conn. allready established")
                          Case 202 ';CONNECT: 202 dex_connlimit_reached
                            WriteLog("DCLT - TCC ""DoWork"" - Data CONNECT received, conn. count exceeded")
                            _SoftConn = False
                            ' Setting the flag ends the loop after this pass, so the connection is
                            ' closed.
                            _CloseConn = True
                          Case 204
                            WriteLog("DCLT - TCC ""DoWork"" - Data CONNECT received, MATCHING ERROR")
                            _SoftConn = False
                        End Select
                      ' Heartbeat replies are swallowed: subscribers never see them.
                      Case "dex_heartbeat"
                        WriteLog("DCLT - TCC ""DoWork"" - Data HEARTBEAT")
                        DoEvent = False
                        _Response = Nothing
                        _States = KsDexClntChannelStates.WaitForWork
                      Case "dex_heartbeatack"
                        WriteLog("DCLT - TCC ""DoWork"" - Data HEARTBEAT ackn.")
                        DoEvent = False
                        ' An acknowledgement for an older heartbeat is ignored, but the reset
                        ' after this Select still returns the channel to WaitForWork.
                        If _LastSendHeartBeatID.Equals(_Response.RequestID) Then
                          If (_Response.ReturnCode = 1) Then
                            _States = KsDexClntChannelStates.WaitForWork
                          Else
                            _CloseConn = True
                          End If
                        End If
                      Case "dex_userlogin"
                        WriteLog("DCLT - TCC ""DoWork"" - Data USER LogIn")
                        If _LastSendRequstID.Equals(_Response.RequestID) Then
                          ' Only return code 1 counts as a successful login; any other code leaves
                          ' the user logged out.
                          _UserLogedIn = _Response.ReturnCode = 1
                          DoEvent = True
                          If _UserLogedIn Then
                            WriteLog("DCLT - TCC ""DoWork"" - Data USER LogIn OK")
                          Else
                            WriteLog("DCLT - TCC ""DoWork"" - Data USER LogIn FAILED " & _Response.ReturnCode.ToString & " -- " & _Response.ReturnMessage)
                          End If
                        Else
                          WriteLog("DCLT - TCC ""DoWork"" - Data USER LogIn, MATCHING ERROR")
                          DoEvent = False
                        End If
                      Case "dex_userlogout"
                        WriteLog("DCLT - TCC ""DoWork"" - Data USER LogOut")
                        If _LastSendRequstID.Equals(_Response.RequestID) Then
                          ' Here return code 1 means the logout succeeded, so the flag is its
                          ' negation.
                          _UserLogedIn = Not (_Response.ReturnCode = 1)
                          If Not _UserLogedIn Then
                            WriteLog("DCLT - TCC ""DoWork"" - Data USER LogOut OK")
                          Else
                            WriteLog("DCLT - TCC ""DoWork"" - Data USER LogOut FAILED " & _Response.ReturnCode.ToString & " -- " & _Response.ReturnMessage)
                          End If
                          DoEvent = True
                        Else
                          DoEvent = False
                        End If
                      Case Else
                        ' Replies to other commands are passed on only if they answer the last
                        ' accepted request.
                        DoEvent = (_LastSendRequstID.Equals(_Response.RequestID))
                        If (Not DoEvent) Then
                          WriteLog("DCLT - TCC ""DoWork"" - Data IGNORED RETURN! DATA MATCHING ERROR, RESP ID.: " & _Response.RequestID)
                          _Response = Nothing
                          ' A reply for another request is discarded, and the channel keeps
                          ' waiting for the matching one.
                          _States = KsDexClntChannelStates.ResponseWaiting
                        Else
                          ' Return code 2 marks a reply that is followed by more. Staying in
                          ' ResponseWaiting keeps CMD so the next part is read and matched the
                          ' same way.
                          If _Response.ReturnCode = 2 Then
                            WriteLog("DCLT - TCC ""DoWork"" - Data received")
                            _States = KsDexClntChannelStates.ResponseWaiting
                          End If
                        End If
                    End Select
                    If DoEvent Then
                      ' Subscribers get a clone, so what they do with it does not affect the
                      ' response this loop still uses.
                      Dim Arg As New KsDexClntIncomeDataEventArgs(_Response.MyClone)
                      RaiseEvent DataReceived(Me, Arg)
                      If _Response.ReturnCode = 2 Then
                      Else
                        CMD = String.Empty
                        _Response = Nothing
                        _Request = Nothing
                      End If
                      ' A handler can close the connection by setting the argument's ReturnCode to
                      ' -1.
                      If Arg.ReturnCode = -1 Then
                        _States = KsDexClntChannelStates.xClosingConn
                        _CloseConn = True
                      End If
                    End If
                  Case KsMsgReceiveState.Error
                    _States = KsDexClntChannelStates.xError
                    WriteLog("DCLT - TCC ""DoWork"" - Data ADD-DATA-ERROR (receiving)")
                    ' On a receive error the partial response is still handed out. A handler
                    ' ReturnCode of 1 resets the channel, and -1 closes it.
                    Dim Arg As New KsDexClntIncomeDataEventArgs(_Response.MyClone)
                    RaiseEvent DataReceived(Me, Arg)
                    If Arg.ReturnCode = 1 Then
                      CMD = String.Empty
                      _Request = Nothing
                      _Response = Nothing
                      _States = KsDexClntChannelStates.WaitForWork
                    End If
                    If Arg.ReturnCode = -1 Then
                      _States = KsDexClntChannelStates.xClosingConn
                      _CloseConn = True
                    End If
                End Select
                ' Unless the channel is closing or still waiting for further parts, the reply is
                ' done. The wait start is reset to the Date default, which the timeout check
                ' skips, and the channel goes back to WaitForWork.
                If (_States <> KsDexClntChannelStates.xClosingConn) And (_States <> KsDexClntChannelStates.ResponseWaiting) Then
                  _LastActionTime = Now
                  _StartTimeWait4Resp = Nothing
                  _States = KsDexClntChannelStates.WaitForWork
                End If
                intZw = False
              Else
                If Not (_StopWork Or _CloseConn) Then
                  If _Request Is Nothing Then
                    If (_HeartBeatInterv > 0) Then
                      Dim Zeit4Heart As TimeSpan = Now.Subtract(_LastActionTime)
                      ' A heartbeat goes out once idle time exceeds two thirds of the interval.
                      ' For example, with 30 seconds it is sent after more than 19.8 seconds
                      ' without activity.
                      If Zeit4Heart.TotalSeconds > _HeartBeatInterv * 0.66 Then
                        SyncLock Me
                          ' The slot and state are checked again under the instance lock because
                          ' AddDataToSend may have placed a request since the check above.
                          If (_Request Is Nothing) AndAlso ((_States = KsDexClntChannelStates.WaitForWork) Or (_States = KsDexClntChannelStates.DataAnalyzing) Or (_States = KsDexClntChannelStates.ResponseReturning)) Then
                            _States = KsDexClntChannelStates.RequestSending
                            WriteLog("DCLT - TCC ""DoWork"" - Prepare heartbeats")
                            _Request = GetHeartBeatRequest(_AckHeartBeats)
                            _LastSendHeartBeatID = _Request.RequestID
                          End If
                        End SyncLock
                      End If
                    End If
                  Else
                    _States = KsDexClntChannelStates.RequestSending
                  End If
                  If Not (_Request Is Nothing) Then
                    _States = KsDexClntChannelStates.RequestSending
                    ' Stamps sender, endpoint, connection ID and send time just before sending,
                    ' which overrides what GetHeartBeatRequest or the caller had set.
                    _Request.SenderType = _ClientID
                    _Request.RemoteEP = _MyRemoteEP
                    _Request.ConnID = _MyConnID
                    _Request.SendDate = Now
                    WriteLog("DCLT - TCC ""DoWork"" - Send data to """ & _MyRemoteEP & """, ConnID: " & _ClientID)
                    Dim Stream2Send As New System.IO.MemoryStream(_Request.ToTransportData)
                    Dim dataWrite As Byte() = New Byte(1023) {}
                    Dim LenWrite As Integer = 0
                    Dim TotalWriteLen As Long = 0L
                    ' Writes in 1024-byte chunks and stops after the first short chunk. For
                    ' example, 2500 bytes go out as 1024, 1024 and 452. With exactly 2048, a final
                    ' zero-length read ends the loop.
                    Do
                      LenWrite = Stream2Send.Read(dataWrite, 0, dataWrite.Length)
                      If Not _UseSSL Then
                        NS.Write(dataWrite, 0, LenWrite)
                      Else
                        SslStr.Write(dataWrite, 0, LenWrite)
                      End If
                      _BytesSend += LenWrite
                      TotalWriteLen += LenWrite
                      Me.FireProgEvent(TotalWriteLen, Stream2Send.Length, True, False)
                      _LastActionTime = Now
                    Loop While LenWrite >= dataWrite.Length

                    If _UseSSL Then
                      SslStr.Flush()
                    Else
                      NS.Flush()
                    End If
                    WriteLog("DCLT - TCC ""DoWork"" - Data sent to """ & _MyRemoteEP & """, ConnID: " & _ClientID)
                    _LastActionTime = Now
                    ' Waiting starts only after the flush, and _StartTimeWait4Resp is set here for
                    ' the timeout check.
                    _States = KsDexClntChannelStates.ResponseWaiting
                    CMD = _Request.Command
                    _StartTimeWait4Resp = Now
                    ' Plain heartbeats expect no reply, so the channel is idle again at once.
                    If _Request.Command.Equals("dex_heartbeat") Then
                      _States = KsDexClntChannelStates.WaitForWork
                    End If
                    ' After a disconnect request the loop ends and the connection is closed
                    ' without waiting for a reply.
                    If _Request.Command.Equals("dex_disconn") Then
                      _States = KsDexClntChannelStates.xClosingConn
                      _CloseConn = True
                    End If
                    ' The slot is emptied as soon as the data is written. AddDataToSend still
                    ' refuses new requests until the state returns to WaitForWork.
                    _Request = Nothing
                  End If
                End If
              End If
              ' Sleeps between passes so the loop does not spin while idle.
              If (LoopSleep > 0) Then Me.ThreadSleep(LoopSleep)
            Loop Until _StopWork Or _CloseConn
            Me.CloseConn()
          Catch ex As System.Threading.ThreadAbortException
            WriteLog("DCLT - TCC ""DoWork"" - HARD EXIT(A) [" & ex.GetType.ToString & "] -- " & ex.Message)
            ' Thread aborts are passed on to the outer catch, which only logs them.
            Throw ex
          Catch ex1 As System.Net.Sockets.SocketException
            WriteLog("DCLT - TCC ""DoWork"" - LOOP SOCKETEXCEPTION """ & _MyRemoteEP & """, ConnID: """ & _ClientID & """ --- [" & ex1.GetType.Name & "] -- " & ex1.Message)
            ' If CloseConn itself threw at the end of the loop, this second call finds the channel
            ' already cleared and does nothing.
            Me.CloseConn()
            _StopWork = True
            _CloseConn = True
            _States = KsDexClntChannelStates.xError
          Catch ex As Exception
            WriteLog("DCLT - TCC ""DoWork"" - LOOP EXCEPTION """ & _MyRemoteEP & """, ConnID: """ & _ClientID & """ --- [" & ex.GetType.Name & "] -- " & ex.Message)
            Me.CloseConn()
            _StopWork = True
            _CloseConn = True
            _States = KsDexClntChannelStates.xError
          End Try
        Loop
      Catch ex As System.Threading.ThreadAbortException
        WriteLog("DCLT - TCC ""DoWork"" - HARD EXIT(B) [" & ex.GetType.ToString & "] -- " & ex.Message)
      Catch ex As Exception
        WriteLog("DCLT - TCC ""DoWork"" - ERROR [" & ex.GetType.ToString & "] -- " & ex.Message)
        _States = KsDexClntChannelStates.xError
        RaiseEvent TimeOutEvent(Me, New EventArgs)
      End Try
    End Sub

#Region "Stop"
    Public Overrides Sub [Stop]()
      MyBase.Stop()
    End Sub

    ''' <summary>
    ''' Asks the worker to finish and waits for up to StopTime seconds; values below 1 become 2. The
    ''' base Stop is called only if the worker has not completed by then.
    ''' </summary>
    Public Overloads Sub [Stop](ByVal StopTime As Integer)
      If (StopTime < 1) Then StopTime = 2
      Dim Start As Date = Now
      _StopWork = True
      Do
      Loop Until ((Now.Subtract(Start).TotalSeconds > StopTime) Or Me.IsCompleted)
      If (Not Me.IsCompleted) Then MyBase.Stop()
    End Sub
#End Region


    <System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.[Synchronized])>
    Private Sub CloseConn()
      ' Calling it again after a close does nothing, because the channel is already Nothing.
      If Not _tcpChannel Is Nothing Then
        SyncLock _tcpChannel
          WriteLog("DCLT - TCC start connection close")
          Try
            _States = KsDexClntChannelStates.xClosingConn
            _SoftConn = False
            If Not _tcpChannel Is Nothing Then
              Try
                _tcpChannel.Client.Shutdown(System.Net.Sockets.SocketShutdown.Both)
              Finally
                Try
                  _tcpChannel.Client.Close()
                Finally
                  Try
                    _tcpChannel.Close()
                  Finally
                    _States = KsDexClntChannelStates.xClosed
                    _tcpChannel = Nothing
                    WriteLog("DCLT - TCC start connection closed")
                  End Try
                End Try
              End Try
            End If
          Finally
          End Try
        End SyncLock
      End If
    End Sub

    ''' <summary>
    ''' Builds the heartbeat request kind the server asked for in the connect reply. The GUID-based
    ''' ID is stored by the caller for matching the acknowledgement.
    ''' </summary>
    Private Function GetHeartBeatRequest(ByVal Acknowledged As Boolean) As KsDexRequest
      Dim Req As New KsDexRequest
      With Req
        If Acknowledged Then
          .Command = "dex_heartbeatack"
          .RequestID = "HBA - " & Guid.NewGuid.ToString
        Else
          .RequestID = "HB - " & Guid.NewGuid.ToString
          .Command = "dex_heartbeat"
        End If
        .RemoteEP = String.Empty
        .ConnID = _MyConnID
        .UserID = String.Empty
      End With
      Return Req
    End Function

    ''' <summary>
    ''' Raises SendProgress or ReceiveProgress only if enabled, and returns the handler's Abort
    ''' value through StopWork.
    ''' </summary>
    Private Sub FireProgEvent(ByVal Current As Long, ByVal MaxValue As Long, ByVal IsSend As Boolean, ByRef StopWork As Boolean)
      If IsSend Then
        If Not _FireSendProg Then
          StopWork = False
          Return
        End If
      Else
        If Not _FireRecProg Then
          StopWork = False
          Return
        End If
      End If
      Dim Multi4Progress As Integer = 1
      ' Scales values that do not fit an Integer by 1 KiB, 1 MiB or 1 GiB. For example,
      ' 5,000,000,000 divided by 1024 gives 4,882,812, so the multiplier is 1024 and it is passed
      ' along with the scaled values.
      If MaxValue > Integer.MaxValue Then
        Multi4Progress = 1024
        If (MaxValue \ Multi4Progress > Integer.MaxValue) Then
          Multi4Progress = 1048576
          If (MaxValue \ Multi4Progress > Integer.MaxValue) Then
            Multi4Progress = 1073741824
          End If
        End If
      End If
      Dim Arg4Progress As New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.ProgressCount, _
                                                       CInt(Current \ Multi4Progress), CInt(MaxValue \ Multi4Progress), Multi4Progress)
      If IsSend Then
        RaiseEvent SendProgress(Me, Arg4Progress)
      Else
        RaiseEvent ReceiveProgress(Me, Arg4Progress)
      End If
      StopWork = Arg4Progress.Abort
    End Sub

#Region "LoopSleep"
    Private Property LoopSleep() As Integer
      Get
        Return _loopSleepTime
      End Get
      Set(ByVal value As Integer)
        ' Clamps the pause to 0 to 500 ms; 0 makes the loop skip ThreadSleep entirely.
        If value < 0 Then
          _loopSleepTime = 0
        ElseIf value > 500 Then
          _loopSleepTime = 500
        Else
          _loopSleepTime = value
        End If
      End Set
    End Property
#End Region

#Region "ValidateSslServerCert"
    ''' <summary>
    ''' Accepts the server certificate only when no policy error is reported. Every SslPolicyErrors
    ''' flag is checked, so any error rejects it and AuthenticateAsClient throws.
    ''' </summary>
    Private Function ValidateSslServerCert(ByVal Sender As Object, _
                                       ByVal Cert As System.Security.Cryptography.X509Certificates.X509Certificate, _
                                       ByVal Chain As System.Security.Cryptography.X509Certificates.X509Chain, _
                                       ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
      Try
        If SslPolErr = Net.Security.SslPolicyErrors.None Then Return True
        Dim ResText As String = String.Empty
        Dim Result As Boolean = True
        If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) _
            = Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then
          ResText &= "RemoteCertChainError" & vbNewLine
          Result = False
        End If
        If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) _
           = Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch Then
          ResText &= "RemoteCertNameMismatch" & vbNewLine
          Result = False
        End If
        If (SslPolErr And Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) _
           = Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable Then
          ResText &= "RemoteCertNotAvailable" & vbNewLine
          Result = False
        End If
        Return Result
      Catch ex As Exception
        WriteLog("DCLT - TCC ""SSLCHK"" - EXCEPTION """ & _MyRemoteEP & """, ConnID: """ & _ClientID & """ --- [" & ex.GetType.Name & "] -- " & ex.Message)
        ' An exception during the check rejects the certificate as well.
        Return False
      End Try
    End Function
#End Region

#Region "IDisposable Support"
    ''' <summary>
    ''' Once set, AddDataToSend refuses every request.
    ''' </summary>
    Public Property IsDisposed() As Boolean
      Get
        Return _disposedValue
      End Get
      Private Set(value As Boolean)
        _disposedValue = value
      End Set
    End Property
    Private _disposedValue As Boolean = False ' Ermittelt, ob redundante Aufrufe vorhanden sind.
    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
      If Not Me._disposedValue Then
        If disposing Then
          _StopWork = True
          _CloseConn = True
          Me.CloseConn()
          MyBase.Stop()
        End If
      End If
      ' Marked disposed even when called without disposing, so later calls do nothing.
      Me._disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
      ' Kürzen Sie diese Zeile nicht. Ändern Sie den Bereinigungscode in Dispose(disposing As Boolean) oben.
      Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub
#End Region
  End Class
End Namespace
