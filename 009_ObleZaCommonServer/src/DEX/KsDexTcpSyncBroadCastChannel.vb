' Runs a worker thread that opens one TCP connection to a fixed address and port and exchanges DEX
' requests and responses over it. Callers hand outgoing dex_connect or dex_disconn requests to
' AddDataToSend, and the DoWork loop writes them whenever no incoming bytes are pending. Incoming
' bytes are parsed as a response right after a dex_connect and as a request otherwise. Each
' complete message is either queued for GetNextQueueData or raised through DataReceived, whose
' handler may supply a reply. The caller and the worker share _States, _Request, the queue and the
' stop flags, and an idle timeout derived from the connect response ends the connection.
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading
Imports System.Runtime.CompilerServices

Namespace DEX
''' <summary>
''' The worker moves through KsDexClntChannelStates as it runs: xConnecting, then WaitForWork, then
''' receiving, analysing or sending, and finally xClosingConn or xClosed, or xError after an
''' exception; callers read this through ChannelStates and ReadyForData.
''' </summary>
Friend Class KsDexTcpSyncBroadCastChannel
    Inherits KsSvrThreadWrapperBase
    Implements IDisposable

#Region "Constructors"

    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String,
                   ByVal AdressIP As String, ByVal Port As Integer,
                   ByVal ConnID As String)
        MyBase.New(ThreadName, ThreadLogFileName)
        ' Concatenating with String.Empty turns a Nothing address into an empty string, so Trim
        ' cannot throw here; this overload leaves UseQueue False.
        _Adress = (String.Empty & AdressIP).Trim
        _Port = Port
        _MyConnID = ConnID
        ' Assigned through the LoopSleep property so the 0..500 ms clamp applies.
        Me.LoopSleep = 20
    End Sub

    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String,
                   ByVal AdressIP As String, ByVal Port As Integer,
                   ByVal ConnID As String, ByVal UseQueue As Boolean)
        MyBase.New(ThreadName, ThreadLogFileName)
        _Adress = (String.Empty & AdressIP).Trim
        _Port = Port
        _MyConnID = ConnID
        _UseQueue = UseQueue
        Me.LoopSleep = 20
    End Sub

    Friend Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String,
                   ByVal AdressIP As String, ByVal Port As Integer,
                   ByVal ConnID As String, ByVal UseQueue As Boolean,
                   LoopSleepTime As Integer)
        MyBase.New(ThreadName, ThreadLogFileName)
        _Adress = (String.Empty & AdressIP).Trim
        _Port = Port
        _MyConnID = ConnID
        _UseQueue = UseQueue
        ' The value passes through the LoopSleep setter, so 1000 becomes 500 and -5 becomes 0.
        Me.LoopSleep = LoopSleepTime
    End Sub


#End Region

#Region " KsDexTcpSyncBroadCastChannel Class Interface "

#Region "Custom Events"
    ''' <summary>
    ''' Carries each complete incoming message when the queue is off; a handler that sets ReturnCode
    ''' to -1 makes the loop close the connection, and on a synchronous channel ReturnCode 1 with a
    ''' ReturnResponse makes the loop send that reply.
    ''' </summary>
    Friend Event DataReceived As KsDexClntIncomeDataEventHandler

    ''' <summary>
    ''' Raised once, just before the socket is closed, when the time since the last read or write
    ''' exceeds the heartbeat interval.
    ''' </summary>
    Friend Event TimeOutEvent As KsDexClntTimeOutEventHandler

    ''' <summary>
    ''' Raised after each enqueue in queue mode; the consumer then drains the items with
    ''' GetNextQueueData.
    ''' </summary>
    Friend Event NewDataAvailable As KsDexClntBrdCstNewDataAvailableEventHandler
    ''' <summary>
    ''' Raised by FireProgEvent only while the matching FireSendProgressEvent or
    ''' FireReceiveProgressEvent flag is set.
    ''' </summary>
    Friend Event SendProgress As KsSvrClientProgressEventHandler
    Friend Event ReceiveProgress As KsSvrClientProgressEventHandler
#End Region

#Region "Public Properties HOT"
    ''' <summary>
    ''' Checked once per incoming message, so a change takes effect on the next message; while it is
    ''' False, GetNextQueueData and QueueDataCount ignore anything already in the queue.
    ''' </summary>
    Friend Property UseQueue() As Boolean
        Get
            Return _UseQueue
        End Get
        Set(ByVal Value As Boolean)
            _UseQueue = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the same condition AddDataToSend requires before it accepts a request.
    ''' </summary>
    Friend ReadOnly Property ReadyForData As Boolean
        Get
            Return (_States = KsDexClntChannelStates.WaitForWork)
        End Get
    End Property

    Friend ReadOnly Property RemoteKnownAs As String
        Get
            ' Empty until a successful connect response carries the remote endpoint text.
            Return _MyRemoteEP
        End Get
    End Property

    Friend ReadOnly Property ChannelStates() As KsDexClntChannelStates
        Get
            Return _States
        End Get
    End Property

    ''' <summary>
    ''' Seconds taken from the connect response; it stays -1 until then, and a negative value means
    ''' no end time.
    ''' </summary>
    Friend ReadOnly Property RemainedTime As Integer
        Get
            Return _RemainedTime
        End Get
    End Property

    ''' <summary>
    ''' Holds the default Date until a connect response arrives; after that it is Now plus
    ''' RemainedTime, or a fixed far-future date when RemainedTime is negative.
    ''' </summary>
    Friend ReadOnly Property ConnectionCloseTime As Date
        Get
            Return _ConnCloseTime
        End Get
    End Property

    Friend ReadOnly Property SoftConnected() As Boolean
        Get
            ' Becomes True on return codes 1 and 200, and False on 202 to 205 or whenever
            ' CloseConn runs.
            Return _SoftConn
        End Get
    End Property

    Friend ReadOnly Property QueueDataCount() As Integer
        Get
            If Not _UseQueue Then
                Return 0
            End If
            Dim RetData As Integer
            ' Reads under the same queue lock the worker holds while enqueueing, so the count is
            ' never taken in the middle of an Enqueue.
            SyncLock _DataQueue
                RetData = _DataQueue.Count
            End SyncLock
            Return RetData
        End Get
    End Property

    Friend ReadOnly Property IsAsyncChannel As Boolean
        Get
            ' Copied from the connect payload; when it is True, incoming requests get no automatic
            ' reply from the loop.
            Return _ChnnlIsAsync
        End Get
    End Property
    Friend Property FireSendProgressEvent() As Boolean
        Get
            Return _FireSendProg
        End Get
        Set(ByVal Value As Boolean)
            _FireSendProg = Value
        End Set
    End Property

    Friend Property FireReceiveProgressEvent() As Boolean
        Get
            Return _FireRecProg
        End Get
        Set(ByVal Value As Boolean)
            _FireRecProg = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Removes the oldest queued item in FIFO order and returns a clone of requests and responses,
    ''' so the caller never shares an object with the queue; it returns Nothing when the queue is
    ''' off or empty, or when anything throws.
    ''' </summary>
    Friend Function GetNextQueueData() As Object
        Try
            If Not _UseQueue Then
                Return Nothing
            End If

            Dim oQueueData As Object
            oQueueData = Nothing
            SyncLock _DataQueue
                If _DataQueue.Count > 0 Then
                    oQueueData = _DataQueue.Dequeue
                End If
            End SyncLock
            If Not oQueueData Is Nothing Then
                ' Select Case True runs the first branch whose TypeOf test holds; items of any
                ' other type are returned as stored.
                Select Case True
                    Case TypeOf oQueueData Is KsDexRequest
                        Return DirectCast((oQueueData), KsDexRequest).MyClone
                    Case TypeOf oQueueData Is KsDexResponse
                        Return DirectCast((oQueueData), KsDexResponse).MyClone
                    Case Else
                        Return oQueueData
                End Select
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Synchronized locks the instance, so two callers cannot interleave their checks and writes of
    ''' _Request; SyncLock Request also holds the argument while it is cloned.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Friend Function AddDataToSend(ByVal Request As KsDexRequest) As Boolean
        Try
            SyncLock Request
                ' A request is taken only in WaitForWork and only for dex_connect or dex_disconn,
                ' and every other case returns False; the stored clone is sent on the worker's
                ' next idle pass, and a second accepted call before then replaces the first.
                If _States = KsDexClntChannelStates.WaitForWork Then
                    If Request.Command = "dex_connect" Or Request.Command = "dex_disconn" Then
                        _Request = Request.MyClone
                        Return True
                    End If
                    Return False
                End If
                Return False
            End SyncLock
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Read-Only Properties"
    Friend ReadOnly Property LocalEndPoint() As String
        Get
            ' Gives "Not Available" before the connection exists or after CloseConn clears it, and
            ' "Not Available (I)" when reading the endpoint throws.
            Dim RetVal As String = "Not Available"
            Try
                If Not _tcpChannel Is Nothing Then
                    RetVal = _tcpChannel.Client.LocalEndPoint.ToString
                End If
            Catch ex As Exception
                RetVal = "Not Available (I)"
            End Try
            Return RetVal
        End Get
    End Property
#End Region


#Region "Private Help Methods"

    ''' <summary>
    ''' The worker body: it connects, then alternates between draining incoming messages and sending
    ''' any pending request, with one sleep per pass, until a stop, close or idle timeout ends the
    ''' inner loop; every exit path runs CloseConn.
    ''' </summary>
    Protected Overrides Sub DoWork()
        Dim LastAction As String = String.Empty
        Dim LastRequest As KsDexRequest = Nothing
        Dim LastMessage As KsDexMessageBase = Nothing

        ' Declared outside the loops, so it keeps the last state returned by AddReceivedData from
        ' one message to the next; each receive pass overwrites it on its first read.
        Dim _msgState As KsMsgReceiveState

        _States = KsDexClntChannelStates.xConnecting
        ' The TcpClient constructor connects synchronously, and this line sits outside both Try
        ' blocks, so a failed connect propagates out of DoWork to the base class.
        _tcpChannel = New System.Net.Sockets.TcpClient(_Adress, _Port)
        _LastActionTime = Now
        _States = KsDexClntChannelStates.WaitForWork

        Try

            Do While ((Not _StopWork) And (Not _CloseConn))
                Try
                    Dim networkStream As NetworkStream = _tcpChannel.GetStream
                    Dim connClosed As Boolean = False
                    Do
                        ' Pending incoming bytes always take priority; an outgoing request is
                        ' written only on a pass that finds nothing available to read.
                        If _tcpChannel.Available > 0 Then '                        ********************** START RECEIVING - Server -> Local
                            ' Bytes that arrive while the channel is waiting for a response or
                            ' idle count as expected; arrivals in any other state are marked
                            ' ReceivingUnexpected but are parsed the same way.
                            If (_States = KsDexClntChannelStates.ResponseWaiting Or _States = KsDexClntChannelStates.WaitForWork) Then
                                _States = KsDexClntChannelStates.DataReceiving
                            Else
                                _States = KsDexClntChannelStates.ReceivingUnexpected
                            End If
                            Dim buffLen As Integer = 1024
                            Dim data(buffLen - 1) As Byte
                            Dim LastReadCount As Integer = 0
                            Dim LastTotalDataLen As Long = 0

                            Dim DataRec As Long = 0

                            ' Only the message after a sent dex_connect is parsed as a response;
                            ' everything else is parsed as a request from the peer, and which of
                            ' _Response or LastRequest is Nothing later tells the analysis which
                            ' case applied.
                            If LastAction = "dex_connect" Then
                                LastRequest = Nothing
                                _Response = New KsDexResponse
                                LastMessage = _Response
                            Else
                                _Response = Nothing
                                LastRequest = New KsDexRequest
                                LastMessage = LastRequest
                            End If
                            ' Polls Available and reads up to 1024 bytes whenever some are
                            ' present; the loop ends on stop, a finished or malformed message, a
                            ' socket error, or the idle check below.
                            Do
                                If _tcpChannel.Available > 0 Then
                                    LastReadCount = networkStream.Read(data, 0, data.Length)
                                    _BytesRec += LastReadCount
                                    DataRec += LastReadCount
                                    ' Until the header is parsed, LastTotalDataLen holds minus the
                                    ' bytes read so far; at FirstHeaderReadReady Math.Abs makes it
                                    ' positive and counting stops. For example, two reads of 1024
                                    ' give -2048, which becomes 2048, and the progress maximum is
                                    ' DataLen + 2048.
                                    If LastTotalDataLen <= 0 Then
                                        LastTotalDataLen -= LastReadCount
                                    End If
                                    ' Code page 1252 is a single-byte encoding, so each chunk
                                    ' decodes on its own and a character is never split across two
                                    ' reads.
                                    _msgState = LastMessage.AddReceivedData(_Enc.GetString(data, 0, LastReadCount))
                                    If _msgState = KsMsgReceiveState.FirstHeaderReadReady Then
                                        LastTotalDataLen = Math.Abs(LastTotalDataLen)
                                        FireProgEvent(DataRec, LastMessage.DataLen + LastTotalDataLen, False, False)
                                    End If
                                    _LastActionTime = Now
                                End If
                                ' With an interval set, a message that stalls longer than the
                                ' interval ends the receive loop early; the partial state then
                                ' leads to the incomplete-message branch below.
                                If _HeartBeatInterv > 0 Then
                                    Dim RecNowTime As Date = Now
                                    Dim RecTimeSpan As TimeSpan = RecNowTime.Subtract(_LastActionTime)
                                    If RecTimeSpan.TotalSeconds > _HeartBeatInterv Then
                                        Exit Do
                                    End If
                                End If

                            Loop Until (_StopWork Or (_msgState = KsMsgReceiveState.SocketError) Or
                                           _msgState = KsMsgReceiveState.Finished Or _msgState = KsMsgReceiveState.WrongDataFormat)
                            _States = KsDexClntChannelStates.DataAnalyzing
                            Dim DataMsgComplete As Boolean = True

                            Select Case _msgState
                                ' Both Finished and WrongDataFormat are treated as a complete
                                ' message here.
                                Case KsMsgReceiveState.WrongDataFormat, KsMsgReceiveState.Finished
                                    ' A non-null _Response means this was the answer to our
                                    ' dex_connect; otherwise a request from the peer arrived.
                                    If Not _Response Is Nothing Then
                                        Select Case _Response.ReturnCode
                                            Case 1 ' Dex ok
                                                _SoftConn = True
                                                Dim ConnStart As New KsDexConnStateMsg
                                                ' The payload is parsed only when the response's
                                                ' DataType matches the connection-state message;
                                                ' otherwise code 1 only sets the soft-connected
                                                ' flag.
                                                If _Response.DataType.Equals(ConnStart.DexDataType) Then
                                                    If ConnStart.FromTransferString(_Response.RawDataB64) Then
                                                        _RemainedTime = ConnStart.ConnTimeLasts
                                                        If _RemainedTime < 0 Then
                                                            _ConnCloseTime = #1/1/2100#
                                                        Else
                                                            _ConnCloseTime = Now.AddSeconds(_RemainedTime)
                                                        End If
                                                        _MyRemoteEP = ConnStart.RemoteEP
                                                        ' The interval is reset, then the plain heartbeat
                                                        ' value applies and the acknowledged one overrides
                                                        ' it. For example, HeartBeatInterval 30 and
                                                        ' HeartBeatAckInterv 10 give ack mode with 10 s,
                                                        ' while both 0 leave 0, which turns off the idle
                                                        ' timeout.
                                                        _HeartBeatInterv = 0
                                                        _ChnnlIsAsync = ConnStart.IsAsyncChannel
                                                        If ConnStart.HeartBeatInterval > 0 Then
                                                            _AckHeartBeats = False
                                                            _HeartBeatInterv = ConnStart.HeartBeatInterval
                                                        End If
                                                        If ConnStart.HeartBeatAckInterv > 0 Then
                                                            _AckHeartBeats = True
                                                            _HeartBeatInterv = ConnStart.HeartBeatAckInterv
                                                        End If
                                                    End If

                                                End If
                                            ' Codes 200 and 204 change only the soft-connected
                                            ' flag, while 202, 203 and 205 also end the loop
                                            ' through _CloseConn; any other code leaves both flags
                                            ' as they were.
                                            Case 200 ' dex conn only 
                                                _SoftConn = True
                                            Case 202 ' ok conn close
                                                _SoftConn = False
                                                _CloseConn = True
                                            Case 204
                                                _SoftConn = False
                                            Case 203, 205
                                                _SoftConn = False
                                                _CloseConn = True
                                        End Select
                                        ' In queue mode a clone is queued and listeners are only
                                        ' notified; in event mode the handler gets a clone, and
                                        ' its ReturnCode -1 closes the connection.
                                        If _UseQueue Then
                                            ' add Response to Queue
                                            LastAction = String.Empty
                                            SyncLock _DataQueue
                                                _DataQueue.Enqueue(_Response.MyClone)
                                            End SyncLock
                                            RaiseEvent NewDataAvailable(Me, New EventArgs)
                                            _Response = Nothing

                                        Else
                                            Dim ClientAction As New KsDexClntIncomeDataEventArgs(_Response.MyClone)
                                            RaiseEvent DataReceived(Me, ClientAction)
                                            LastAction = String.Empty
                                            _Response = Nothing
                                            _Request = Nothing
                                            If ClientAction.ReturnCode = -1 Then
                                                _States = KsDexClntChannelStates.xClosingConn
                                                _CloseConn = True
                                            End If
                                        End If
                                    Else
                                        ' From here a request from the peer is handled; the four
                                        ' Case branches decide whether _Response is set, and only
                                        ' a set _Response is written back below.
                                        _Response = Nothing
                                        Select Case LastRequest.Command
                                            ' A heartbeat only refreshes the idle timer, and no
                                            ' reply is sent.
                                            Case "dex_heartbeat"
                                                _Response = Nothing
                                                _Request = Nothing
                                                _LastActionTime = Now
                                            ' An acknowledged heartbeat gets a reply with code 1
                                            ' and its standard status text.
                                            Case "dex_heartbeatack"
                                                _Response = New KsDexResponse
                                                With _Response
                                                    .ReturnCode = 1
                                                    .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                                                End With
                                                _LastActionTime = Now
                                            Case "dex_disconn"
                                                ' The disconnect request is passed to the handler,
                                                ' the loop stops, and the connection closes without
                                                ' a reply.
                                                Dim ClientAction As New KsDexClntIncomeDataEventArgs(LastRequest)
                                                RaiseEvent DataReceived(Me, ClientAction)
                                                LastAction = String.Empty
                                                _Response = Nothing
                                                _Request = Nothing
                                                _States = KsDexClntChannelStates.xClosingConn
                                                _CloseConn = True
                                            Case Else
                                                If _UseQueue Then
                                                    ' add to the end of the queue
                                                    SyncLock _DataQueue
                                                        _DataQueue.Enqueue(LastRequest.MyClone)

                                                    End SyncLock
                                                    RaiseEvent NewDataAvailable(Me, New EventArgs)
                                                    _Request = Nothing
                                                    ' On a synchronous channel in queue mode the peer
                                                    ' gets an immediate code-1 reply, sent before any
                                                    ' consumer has dequeued the request.
                                                    If _ChnnlIsAsync = False Then
                                                        _Response = New KsDexResponse
                                                        _Response.ReturnCode = 1
                                                    End If
                                                Else
                                                    Dim ClientAction As New KsDexClntIncomeDataEventArgs(LastRequest)
                                                    RaiseEvent DataReceived(Me, ClientAction)
                                                    LastAction = String.Empty
                                                    _Request = Nothing
                                                    ' On a synchronous channel in event mode, -1 closes
                                                    ' the connection and 1 sends a clone of the
                                                    ' handler's ReturnResponse if it gave one; any other
                                                    ' code sends nothing.
                                                    If _ChnnlIsAsync = False Then
                                                        Select Case ClientAction.ReturnCode
                                                            Case -1
                                                                _States = KsDexClntChannelStates.xClosingConn
                                                                _CloseConn = True
                                                            Case 1
                                                                If Not ClientAction.ReturnResponse Is Nothing Then
                                                                    _Response = ClientAction.ReturnResponse.MyClone
                                                                End If
                                                        End Select
                                                    End If
                                                End If

                                        End Select
                                        If Not _Response Is Nothing Then ' should be when sending response back
                                            ' While the reply is written the state is
                                            ' RequestSending, so AddDataToSend rejects new
                                            ' requests.
                                            _States = KsDexClntChannelStates.RequestSending
                                            _Response.SenderType = _ClientID
                                            _Response.RemoteEP = _MyRemoteEP
                                            _Response.SendDate = Now
                                            ' A reply without text gets the standard message for
                                            ' its return code.
                                            If _Response.ReturnMessage.Length = 0 Then
                                                _Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(_Response.ReturnCode)
                                            End If

                                            Dim toTransferMemStream As New MemoryStream(_Response.ToTransportData())
                                            Dim sendData(buffLen - 1) As Byte
                                            Dim SendCount As Integer = 0
                                            Dim DataSend As Long = 0
                                            ' The loop goes on while a full 1024-byte chunk was
                                            ' read. For example, 2500 bytes go out as 1024, 1024
                                            ' and 452, while 2048 bytes end with a read of 0 and a
                                            ' zero-length write.
                                            Do
                                                SendCount = toTransferMemStream.Read(sendData, 0, sendData.Length)
                                                networkStream.Write(sendData, 0, SendCount)
                                                _BytesSend += SendCount
                                                DataSend += SendCount
                                                FireProgEvent(DataSend, toTransferMemStream.Length, True, False)
                                                _LastActionTime = Now
                                            Loop While SendCount >= sendData.Length
                                            _LastActionTime = Now
                                            _States = KsDexClntChannelStates.WaitForWork
                                            _Request = Nothing
                                            _Response = Nothing
                                        End If
                                    End If

                                ' The message did not complete through a socket error, an
                                ' uninitialised parser, a stalled header read, or an unknown
                                ' state.
                                Case KsMsgReceiveState.SocketError, KsMsgReceiveState.NotInit, KsMsgReceiveState.FirstHeaderReadReady, KsMsgReceiveState.xUnknown
                                    ' Only a request being received gets a reply; a stalled
                                    ' connect response is dropped and LastAction stays
                                    ' "dex_connect", so the next incoming bytes are again parsed
                                    ' as a response.
                                    If Not LastRequest Is Nothing Then
                                        Dim ClientAction As New KsDexClntIncomeDataEventArgs(LastRequest)
                                        RaiseEvent DataReceived(Me, ClientAction)
                                        ' The handler sees the partial request, and unless it
                                        ' returns code 1 with its own ReturnResponse, a code-101
                                        ' reply is sent; with -1 that reply is still sent before
                                        ' the connection closes.
                                        _Response = New KsDexResponse
                                        _Response.ReturnCode = 101
                                        _Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(_Response.ReturnCode)
                                        _Request = Nothing
                                        Select Case ClientAction.ReturnCode
                                            Case -1
                                                _States = KsDexClntChannelStates.xClosingConn
                                                _CloseConn = True
                                            Case 1
                                                _States = KsDexClntChannelStates.RequestSending
                                                If Not ClientAction.ReturnResponse Is Nothing Then
                                                    _Response = ClientAction.ReturnResponse.MyClone
                                                End If
                                        End Select
                                        If Not _Response Is Nothing Then
                                            _Response.SenderType = _ClientID
                                            _Response.RemoteEP = _MyRemoteEP
                                            _Response.SendDate = Now
                                            Dim toTransferMemStream As New MemoryStream(_Response.ToTransportData())
                                            Dim sendData(buffLen - 1) As Byte
                                            Dim SendCount As Integer = 0
                                            Dim DataSend As Long = 0
                                            Do
                                                SendCount = toTransferMemStream.Read(sendData, 0, sendData.Length)
                                                networkStream.Write(sendData, 0, SendCount)
                                                _BytesSend += SendCount
                                                DataSend += SendCount
                                                FireProgEvent(DataSend, toTransferMemStream.Length, True, False)
                                                _LastActionTime = Now
                                            Loop While SendCount >= sendData.Length
                                            _LastActionTime = Now
                                            ' A close requested by the handler keeps the
                                            ' xClosingConn state after the reply.
                                            If _States <> KsDexClntChannelStates.xClosingConn Then
                                                _States = KsDexClntChannelStates.WaitForWork
                                            End If
                                            _Request = Nothing
                                            _Response = Nothing
                                        End If
                                    End If

                            End Select

                            _LastActionTime = Now
                            ' After every incoming message the state returns to WaitForWork
                            ' whatever the branch set; closing is carried by _CloseConn, which the
                            ' loop condition checks.
                            _States = KsDexClntChannelStates.WaitForWork

                        Else
                            ' The send path runs only when nothing is waiting to be read and no
                            ' stop or close is pending.
                            If Not _StopWork And Not _CloseConn Then
                                If Not _Request Is Nothing Then
                                    _Request.SenderType = _ClientID
                                    _Request.RemoteEP = _MyRemoteEP
                                    ' Only outgoing requests are stamped with the connection id
                                    ' given to the constructor.
                                    _Request.ConnID = _MyConnID
                                    _Request.SendDate = Now
                                    Dim toTransferMemStream As New MemoryStream(_Request.ToTransportData())
                                    Dim sendData(1024 - 1) As Byte
                                    Dim SendCount As Integer = 0
                                    Dim DataSend As Long = 0
                                    Do
                                        SendCount = toTransferMemStream.Read(sendData, 0, sendData.Length)
                                        networkStream.Write(sendData, 0, SendCount)
                                        _BytesSend += SendCount
                                        DataSend += SendCount
                                        FireProgEvent(DataSend, toTransferMemStream.Length, True, False)
                                        _LastActionTime = Now
                                    Loop While SendCount >= sendData.Length
                                    _LastActionTime = Now
                                    ' The channel now waits for an answer, and LastAction tells
                                    ' the receive path to parse the next message as a response
                                    ' when the command was dex_connect.
                                    _States = KsDexClntChannelStates.ResponseWaiting

                                    LastAction = _Request.Command
                                    ' After dex_disconn the loop ends right after writing, without
                                    ' waiting for an answer.
                                    If _Request.Command.Equals("dex_disconn") Then
                                        _States = KsDexClntChannelStates.xClosingConn
                                        _CloseConn = True
                                    End If

                                    _Request = Nothing
                                End If
                            End If
                        End If

                        ' The only pause in the loop is here, once per outer pass; the inner
                        ' receive loop polls without sleeping.
                        If LoopSleep > 0 Then
                            ThreadSleep(LoopSleep)
                        End If

                        Dim NowTime As Date = Now
                        Dim TmpTimeSpan As TimeSpan = NowTime.Subtract(_LastActionTime)

                        ' Before any connect response, the field's default of 60 s applies, and an
                        ' interval of 0 turns the check off. For example, with 30 s and 31 s since
                        ' the last read or write, the loop ends as timed out.
                        connClosed = _HeartBeatInterv > 0 AndAlso TmpTimeSpan.TotalSeconds > _HeartBeatInterv

                    Loop While (Not _StopWork And Not _CloseConn And Not connClosed)

                    If connClosed Then
                        RaiseEvent TimeOutEvent(Me, New EventArgs)

                    End If

                    CloseConn()
                Catch tae As ThreadAbortException
                    CloseConn()
                    _StopWork = True
                    _CloseConn = True
                    Throw tae
                Catch sexc As SocketException
                    ' A socket or other failure closes the connection, stops the worker and leaves
                    ' the state at xError.
                    CloseConn()
                    _StopWork = True
                    _CloseConn = True
                    _States = KsDexClntChannelStates.xError

                Catch exc As Exception
                    CloseConn()
                    _StopWork = True
                    _CloseConn = True
                    _States = KsDexClntChannelStates.xError
                End Try
            Loop

        Catch tae As ThreadAbortException
        Catch ex1 As Exception
            _States = KsDexClntChannelStates.xError
        End Try
    End Sub

    Public Overrides Sub [Stop]()
        MyBase.Stop()

    End Sub

    ''' <summary>
    ''' Sets the stop flag so DoWork can leave its loop by itself, waits up to StopTime seconds for
    ''' it, and calls the base Stop only if the thread has not completed.
    ''' </summary>
    Public Overloads Sub [Stop](ByVal StopTime As Integer)
        ' Any value below 1 becomes 2 seconds.
        If StopTime < 1 Then
            StopTime = 2
        End If
        Dim StartTime, NowTime As Date
        StartTime = Now
        _StopWork = True
        Dim TmpTimeSpan As TimeSpan

        ' Polls IsCompleted without sleeping until it is set or the time has passed.
        Do
            NowTime = Now
            TmpTimeSpan = NowTime.Subtract(StartTime)
        Loop Until (TmpTimeSpan.TotalSeconds > StopTime) Or MyBase.IsCompleted
        If Not MyBase.IsCompleted Then
            MyBase.Stop()
        End If

    End Sub

    ''' <summary>
    ''' Releases the connection and leaves the state at xClosed with _tcpChannel set to Nothing; a
    ''' second call finds Nothing and does nothing.
    ''' </summary>
    Private Sub CloseConn()
        ' The lock object is taken from a local copy because the field is set to Nothing inside
        ' the lock.
        Dim tcpLock As TcpClient = _tcpChannel
        If Not tcpLock Is Nothing Then
            SyncLock tcpLock
                Try
                    _States = KsDexClntChannelStates.xClosingConn
                    _SoftConn = False
                    If Not _tcpChannel Is Nothing Then
                        ' Each Finally runs the next step even when the previous one throws, so
                        ' Close and the final reset always run; any exception then propagates to
                        ' the caller.
                        Try
                            _tcpChannel.Client.Shutdown(SocketShutdown.Both)
                        Finally
                            Try
                                _tcpChannel.Client.Close()
                            Finally
                                Try
                                    _tcpChannel.Close()
                                Finally
                                    _States = KsDexClntChannelStates.xClosed
                                    _tcpChannel = Nothing
                                End Try
                            End Try
                        End Try
                    End If
                Finally

                End Try

            End SyncLock
        End If
    End Sub

    ' isSend False on recieve / True on send
    Private Sub FireProgEvent(ByVal Current As Long, ByVal MaxValue As Long, ByVal IsSend As Boolean, ByRef StopWork As Boolean)
        Dim GblProg As KsSvrClientProgressEventArgs
        Dim Division As Integer
        ' The check is made before any allocation, so no event arguments are created while
        ' progress for that direction is switched off.
        If IsSend Then
            If Not _FireSendProg Then
                StopWork = False
                Exit Sub
            End If
        Else
            If Not _FireRecProg Then
                StopWork = False
                Exit Sub
            End If
        End If
        ' The counts are scaled down until the maximum fits an Integer. For example, 5,000,000,000
        ' exceeds 2,147,483,647, but divided by 1024 it is 4,882,812, so Division stays 1024 and
        ' both values are passed in units of 1024 bytes.
        Division = 1
        If MaxValue > 2147483647I Then
            Division = 1024
            If MaxValue \ Division > 2147483647I Then
                Division = 1048576
                If (MaxValue \ Division > 2147483647I) Then
                    Division = 1073741824
                End If
            End If
        End If
        GblProg = New KsSvrClientProgressEventArgs(KsSvrClientProgressEventArgs.KsSvrClientProgressArgsStates.ProgressCount, CInt(Current \ Division), CInt(MaxValue \ Division), Division)
        If IsSend Then
            RaiseEvent SendProgress(Me, GblProg)
        Else
            RaiseEvent ReceiveProgress(Me, GblProg)
        End If
        ' A handler can set Abort on the arguments, and that value is written back through the
        ' ByRef parameter.
        StopWork = GblProg.Abort

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Decodes every received chunk; the matching encoding for sending is left to ToTransportData.
    ''' </summary>
    Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
    Private _LoopSleepTime As Integer = 20
    Private Property LoopSleep() As Integer
        Get
            Return _LoopSleepTime
        End Get
        Set(ByVal Value As Integer)
            ' Clamps the pause between loop passes to 0..500 ms; 0 skips the sleep altogether.
            Select Case Value
                Case Is < 0
                    _LoopSleepTime = 0
                Case Is > 500
                    _LoopSleepTime = 500
                Case Else
                    _LoopSleepTime = Value
            End Select
        End Set
    End Property

#End Region

#Region "Private Members"

    Private _Adress As String = String.Empty
    Private _Port As Integer = 0
    Private _tcpChannel As TcpClient
    Private _ChnnlIsAsync As Boolean = False
    Private _StopWork As Boolean
    Private _CloseConn As Boolean
    Private _Request As KsDexRequest
    Private _Response As KsDexResponse
    Private _ReadyForData As Boolean

    ' Specific
    Private _LastActionTime As Date ' sets and counts the inactivity time from her
    ''' <summary>
    ''' Acts as the idle timeout until a connect response replaces it; 0 turns the timeout off.
    ''' </summary>
    Private _HeartBeatInterv As Integer = 60
    Private _AckHeartBeats As Boolean = False

    Private _RemainedTime As Integer = -1
    Private _ConnCloseTime As Date

    Private _MyRemoteEP As String = String.Empty
    Private _MyConnID As String = String.Empty
    Private _UserLogedIn As Boolean = False
    Private _SoftConn As Boolean = False
    Private _UseQueue As Boolean = False
    ''' <summary>
    ''' A non-generic Queue that is locked on itself for every Enqueue, Dequeue and Count, and that
    ''' holds clones of responses and requests.
    ''' </summary>
    Private _DataQueue As New Queue()
    Private _BytesRec As Long = 0
    Private _BytesSend As Long = 0
    Private _FireSendProg As Boolean
    Private _FireRecProg As Boolean
    Private _States As KsDexClntChannelStates = KsDexClntChannelStates.Initialized
    ''' <summary>
    ''' Stamped as SenderType on every request and reply this channel sends.
    ''' </summary>
    Private _ClientID As String = GblValues.ClientVersDEX
#End Region

#Region " IDisposable Support "
    Private _disposedValue As Boolean = False        ' To detect redundant calls

    Public Property IsDisposed As Boolean
        Get
            Return _disposedValue
        End Get
        Private Set(ByVal value As Boolean)
            _disposedValue = value
        End Set
    End Property


    ''' <summary>
    ''' Sets both flags so DoWork leaves its loop, closes the socket, and stops the base thread;
    ''' later calls skip this block.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposedValue Then
            If disposing Then
                _StopWork = True
                _CloseConn = True
                CloseConn()
                MyBase.Stop()
            End If

        End If
        ' The flag is set even when disposing is False, so a later Dispose(True) does no cleanup.
        Me._disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already done the cleanup, so the finalizer is suppressed.
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
End Namespace
