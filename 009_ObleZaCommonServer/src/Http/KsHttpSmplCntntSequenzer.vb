' Queues content items and sends them one at a time over HTTP from a background worker thread.
' Failed items are retried or parked in a file, and server responses can be kept for callers to
' collect. AddItem wraps each content in a queue item stamped with the current method, URL and
' retry count and enqueues it. DoWork dequeues an item, calls SendDataHttp, and then records the
' response, requeues the item or appends it to the unsent file. StartSequencer must run before
' anything is sent, and StopThread sets the shared stop flag, tears down the TCP client and waits
' for the worker. On start the worker reloads pending items and kept responses from their files,
' and on exit it writes them back.
Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Threading
Imports ObleZa.Common.Server.CommonTransp


Namespace Http
''' <summary>
''' Public members marked Synchronized lock on the instance, while the queue and the response
''' collection are also locked on themselves, because the worker thread uses them without holding
''' the instance lock.
''' </summary>
Public Class KsHttpSmplCntntSequenzer

    ''' <summary>
    ''' Default HTTP method for new items; the Method setter falls back to it when given an empty or
    ''' blank value.
    ''' </summary>
    Private Const cSTDMETH As String = "POST"

#Region " Fields "

    ''' <summary>
    ''' New for every instance and only used in trace lines, so several sequencers writing to one
    ''' log can be told apart.
    ''' </summary>
    Private _InstanceID As String = System.Guid.NewGuid.ToString
    ''' <summary>
    ''' Path that given-up items are appended to; when empty, WriteUnsent writes nothing and reports
    ''' success, so such items are dropped.
    ''' </summary>
    Private _UnsentFile As String = String.Empty
    ''' <summary>
    ''' Path the pending queue is loaded from when the worker starts and saved to when it ends; an
    ''' empty path disables both.
    ''' </summary>
    Private _ContentFile As String = String.Empty
    ''' <summary>
    ''' Path the response collection is persisted to; it is read and written only while UseResponses
    ''' is on.
    ''' </summary>
    Private _ResponseFile As String = String.Empty
    Private _URL As String = String.Empty
    ''' <summary>
    ''' Stamped onto items added through AddItem(SC, InstID), and used as a fallback for queued
    ''' items whose own method is blank.
    ''' </summary>
    Private _Method As String = cSTDMETH
    Private _UserAgent As String = GblValues.ClientSequezHTTP & " / [1.0.0.0]"
    ''' <summary>
    ''' Copied into RemainTries of each item built by AddItem(SC, InstID); the ItemRetries setter
    ''' clamps it to 1..20.
    ''' </summary>
    Private _ItmRetries As Integer = 1
    ''' <summary>
    ''' Transport attempts within one SendDataHttp call for non-https URLs; attempts repeat only
    ''' while the client returns a negative code.
    ''' </summary>
    Private _HttpRetries As Integer = 3
    ''' <summary>
    ''' The same attempt count for URLs that start with "https:".
    ''' </summary>
    Private _HttpsRetries As Integer = 5
    ''' <summary>
    ''' Items waiting to be sent, locked on itself for every enqueue and dequeue. The item the
    ''' worker is currently sending is not in it.
    ''' </summary>
    Private _ItemQueue As New Queue(Of KSSimpleContentQueueItem)
    ''' <summary>
    ''' Responses kept under the item's InstanceID until GetResponse takes them; entries are added
    ''' only while UseResponses is on.
    ''' </summary>
    Private _RespColl As New Dictionary(Of String, KSSimpleContentQueueItem)
    ''' <summary>
    ''' Set by StopThread and cleared by StartSequencer; the worker loop, AddItem and the reconnect
    ''' wait all check it.
    ''' </summary>
    Private _StopWork As Boolean = False
    ''' <summary>
    ''' The worker thread; it stays referenced after a stop that timed out, so StartSequencer can
    ''' see that the thread is still alive.
    ''' </summary>
    Private _Thrd As Thread
    ''' <summary>
    ''' Default 45 seconds; only the constructors set it, through the private TimeOut property.
    ''' </summary>
    Private _TimeOut As Integer = 45
    Private _Logger As New KsTcpSvrCommLogWrapper
    ''' <summary>
    ''' Outcome of the last SendDataHttp call, read by DoWork straight after it returns; only the
    ''' worker thread writes these fields.
    ''' </summary>
    Private _ReturnCode As Integer
    Private _ReturnMsg As String = String.Empty
    Private _HttpReq As HttpWebRequest
    Private _HttpRsp As HttpWebResponse
    Private _UseResponse As Boolean
    ''' <summary>
    ''' Send counter shown in trace lines; GetNextSendCounter keeps it within 1..999999.
    ''' </summary>
    Private _SndCntr As Integer = 0
    ''' <summary>
    ''' Seconds between "items remain" trace lines while the worker dequeues; the ItemCountIntevall
    ''' setter clamps it to 10..3600.
    ''' </summary>
    Private _itmCntInterv As Integer = 120
    Private _ExceptionAsync As Exception
    Private _SndExcept As Exception
    ''' <summary>
    ''' Base64 response body and its content type. Only the POST/PUT path fills them, and they are
    ''' passed to OkSend or AddTry.
    ''' </summary>
    Private _ReturnedData As String = String.Empty
    Private _ReturnedType As String = String.Empty
    ''' <summary>
    ''' The item being sent right now. DoWork sets it to Nothing once the item is settled, so a
    ''' value still present in DoWork's Finally means an item was in flight.
    ''' </summary>
    Private _SendContent As KSSimpleContentQueueItem
    Private _IsSending As Boolean = False
    ''' <summary>
    ''' Shared connection. SendDataHttp creates it on first use, DoWork replaces it on reconnect,
    ''' and SendDataHttp or StopThread disposes it.
    ''' </summary>
    Private _TcpSender As KsHttpTcpClient
    Private _KeepAlive As Boolean
    ''' <summary>
    ''' Passed to KsHttpTcpClient.ConnectionHoldTime; a value of 0 makes SendDataHttp dispose the
    ''' client after every item.
    ''' </summary>
    Private _ConnHoldTime As Integer = 3600
    ''' <summary>
    ''' While True the worker keeps running and checking the stop flag, but takes nothing from the
    ''' queue.
    ''' </summary>
    Private _StopSendForOverload As Boolean = False
    Friend _AllDone As New ManualResetEvent(False)

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Uses the field defaults: POST, one item retry, 45 second timeout, no files and responses
    ''' off.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Every overload assigns through the properties, so the same clamping and defaults apply as
    ''' for later property sets.
    ''' </summary>
    Public Sub New(xUseResp As Boolean, xURL As String, xUsrAgent As String)
        UseResponses = xUseResp
        URL = xURL
        UserAgent = xUsrAgent
    End Sub

    ''' <summary>
    ''' Worked example: xItmRetries 0 becomes 1 and xTimeOut 300 becomes 120 through the setters.
    ''' </summary>
    Public Sub New(xUseResp As Boolean, xURL As String, xUsrAgent As String, xItmRetries As Integer, xTimeOut As Integer)
        UseResponses = xUseResp
        URL = xURL
        UserAgent = xUsrAgent
        ItemRetries = xItmRetries
        TimeOut = xTimeOut
    End Sub


    Public Sub New(xFleCnt As String, xFleUnsnt As String, xFlsResp As String, xUseResp As Boolean, xURL As String, xUsrAgent As String, xItmRetries As Integer, xTimeOut As Integer)
        FileContent = xFleCnt
        FileUnsent = xFleUnsnt
        FileResponse = xFlsResp
        UseResponses = xUseResp
        URL = xURL
        UserAgent = xUsrAgent
        ItemRetries = xItmRetries
        TimeOut = xTimeOut
    End Sub

    ''' <summary>
    ''' A Nothing logger is replaced by a new wrapper in the Logger setter, so _Logger is never
    ''' Nothing.
    ''' </summary>
    Public Sub New(LogMachine As KsTcpSvrCommLogWrapper)
        Logger = LogMachine
    End Sub


    Public Sub New(LogMachine As KsTcpSvrCommLogWrapper, xUseResp As Boolean, xURL As String, xUsrAgent As String)
        Logger = LogMachine
        UseResponses = xUseResp
        URL = xURL
        UserAgent = xUsrAgent
    End Sub

    Public Sub New(LogMachine As KsTcpSvrCommLogWrapper, xUseResp As Boolean, xURL As String, xUsrAgent As String, xItmRetries As Integer, xTimeOut As Integer)
        Logger = LogMachine
        URL = xURL
        UseResponses = xUseResp
        UserAgent = xUsrAgent
        ItemRetries = xItmRetries
        TimeOut = xTimeOut
    End Sub


    Public Sub New(LogMachine As KsTcpSvrCommLogWrapper, xFleCnt As String, xFleUnsnt As String, xFlsResp As String, xUseResp As Boolean, xURL As String, xUsrAgent As String, xItmRetries As Integer, xTimeOut As Integer)
        Logger = LogMachine
        FileContent = xFleCnt
        FileUnsent = xFleUnsnt
        FileResponse = xFlsResp
        UseResponses = xUseResp
        URL = xURL
        UserAgent = xUsrAgent
        ItemRetries = xItmRetries
        TimeOut = xTimeOut
    End Sub

#End Region

#Region " Properties "

    Public ReadOnly Property InstanceID As String
        Get
            Return _InstanceID
        End Get
    End Property

    Public Property Logger As KsTcpSvrCommLogWrapper
        Get
            Return _Logger
        End Get
        Set(value As KsTcpSvrCommLogWrapper)
            ' This fallback keeps every trace call in the class free of null checks.
            If value Is Nothing Then
                _Logger = New KsTcpSvrCommLogWrapper
            Else
                _Logger = value
            End If

        End Set
    End Property

    Public Property FileUnsent As String
        Get
            Return _UnsentFile
        End Get
        Set(value As String)
            ' Concatenating with an empty string turns Nothing into "", and trimming makes a blank
            ' path count as no file.
            _UnsentFile = (String.Empty & value).Trim
        End Set
    End Property

    Public Property FileContent As String
        Get
            Return _ContentFile
        End Get
        Set(value As String)
            ' Stored exactly as given, without the trimming or Nothing handling the other two file
            ' paths get.
            _ContentFile = value
        End Set
    End Property

    Public Property FileResponse As String
        Get
            Return _ResponseFile
        End Get
        Set(value As String)
            ' The concatenation turns Nothing into "" so the Length tests in ReadResponses and
            ' WriteResponses work; the value is not trimmed.
            _ResponseFile = String.Empty & value
        End Set
    End Property

    Public Property URL As String
        Get
            Return _URL
        End Get
        Set(value As String)
            _URL = value
        End Set
    End Property

    Public Property Method As String
        Get
            Return _Method
        End Get
        Set(value As String)
            ' Trimmed but not upper-cased; SendDataHttp compares in lower case, so "Post" and
            ' "post" both select POST.
            _Method = (String.Empty & value).Trim
            If String.IsNullOrEmpty(_Method) Then
                _Method = cSTDMETH
            End If
        End Set
    End Property

    Public Property UserAgent As String
        Get
            Return _UserAgent
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                ' An empty user agent is replaced by a fixed text plus the four-part version of
                ' the assembly that contains GblValues.
                _UserAgent = "OBLEZA HTTP-SimpleContent Sequencer, Vers.: " & System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
            Else
                _UserAgent = (String.Empty & value).Trim
            End If
        End Set
    End Property

    Public Property ItemRetries As Integer
        Get
            Return _ItmRetries
        End Get
        Set(value As Integer)
            ' Clamped to 1..20, e.g. 25 becomes 20 and -3 becomes 1.
            Select Case value
                Case < 1
                    _ItmRetries = 1
                Case > 20
                    _ItmRetries = 20
                Case Else
                    _ItmRetries = value
            End Select
        End Set
    End Property

    Public Property ItemCountIntevall As Integer
        Get
            Return _itmCntInterv
        End Get
        Set(value As Integer)
            ' Clamped to 10..3600 seconds, e.g. 5 becomes 10.
            Select Case value
                Case < 10
                    _itmCntInterv = 10
                Case > 3600
                    _itmCntInterv = 3600
                Case Else
                    _itmCntInterv = value
            End Select
        End Set
    End Property

    Public Property UseResponses As Boolean
        Get
            Return _UseResponse
        End Get
        Set(value As Boolean)
            _UseResponse = value
        End Set
    End Property

    Public Property StopSendForOverload As Boolean
        Get
            Return _StopSendForOverload
        End Get
        Set(value As Boolean)
            _StopSendForOverload = value
        End Set
    End Property


    Public Property KeepAlive As Boolean
        Get
            Return _KeepAlive
        End Get
        Set(value As Boolean)
            _KeepAlive = value
        End Set
    End Property

    Public Property ConnHoldTime As Integer
        Get
            Return _ConnHoldTime
        End Get
        Set(value As Integer)
            ' Clamped to 0..7200, e.g. -1 becomes 0, which makes SendDataHttp drop the client
            ' after every item.
            Select Case value
                Case < 0
                    _ConnHoldTime = 0
                Case > 7200
                    _ConnHoldTime = 7200
                Case Else
                    _ConnHoldTime = value
            End Select
        End Set
    End Property

#End Region

#Region " Public functions "

    ''' <summary>
    ''' Add a content into queue for later sending data
    ''' </summary>
    ''' <param name="SC">The KsSimpleContent for later send request</param>
    ''' <returns>True, if the content was queued</returns>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function AddItem(SC As KSSimpleContent) As Boolean
        ' Delegates to the overload below and discards the identifier of the queued item.
        Dim InstID As String = String.Empty
        Return AddItem(SC, InstID)
    End Function

    ''' <summary>
    ''' Add a content into queue for later sending data
    ''' </summary>
    ''' <param name="SC">The KsSimpleContent for later send request</param>
    ''' <param name="InstID">Receives the instance identifier of the queued item</param>
    ''' <returns>True, if the content was queued</returns>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function AddItem(SC As KSSimpleContent, ByRef InstID As String) As Boolean
        Try
            ' Cleared first, so the identifier stays empty when the sequencer is stopped or the
            ' content can't be copied.
            InstID = String.Empty
            If _StopWork Then
                Return False
            End If

            Dim sCln As New KSSimpleContent
            ' The content passes through MakeDataClone and FromDataClone into a new object; if
            ' FromDataClone reports failure, nothing is queued.
            If Not sCln.FromDataClone(SC.MakeDataClone) Then
                Return False
            End If

            ' The item is stamped with the Method, URL and ItemRetries values current at this
            ' moment.
            Dim itm As New KSSimpleContentQueueItem
            InstID = itm.InstanceID
            With itm
                .Method = Method
                .RemainTries = ItemRetries
                .URL = URL
                .Content = sCln
            End With

            ' Queues through the item overload, which makes one more data-string copy before
            ' enqueueing.
            Return AddItem(itm)

        Catch ex As Exception
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.AddItem[1]: UNEXPECTED ERROR! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Add a queue item into queue for later sending data
    ''' </summary>
    ''' <param name="xItm">The queue item for later send request</param>
    ''' <returns>False, if the sequencer is stopped or on error, otherwise true</returns>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function AddItem(xItm As KSSimpleContentQueueItem) As Boolean
        Try
            AddItem = True
            If _StopWork Then
                Return False
            End If

            Dim sCln As New KSSimpleContentQueueItem
            ' The queued object is built from xItm's data string, so the caller's object itself
            ' never enters the queue.
            If sCln.FromDataString(xItm.ToDataString) Then
                ' A blank method or URL on the item falls back to the sequencer's current values.
                If String.IsNullOrEmpty(sCln.Method) Then sCln.Method = Method
                If String.IsNullOrEmpty(sCln.URL) Then sCln.URL = URL

                ' Locked on the queue because the worker dequeues under this lock without holding
                ' the instance lock that Synchronized takes.
                SyncLock _ItemQueue
                    _ItemQueue.Enqueue(sCln)
                End SyncLock

            Else
                _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.AddItem[2]: Can't clone item!")
            End If


        Catch ex As Exception
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.AddItem[2]: UNEXPECTED ERROR! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            Return False
        End Try

    End Function

    Public ReadOnly Property SendItems As Integer
        Get
            Try
                ' Counts only waiting items; the one the worker is currently sending is not
                ' included.
                Return _ItemQueue.Count
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Are the response with the given identifier in the collection
    ''' </summary>
    ''' <param name="Id">Identifier to check</param>
    ''' <returns>true if available, otherwise false</returns>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function ContainsResponse(Id As String) As Boolean
        Try
            ' With UseResponses off this reports False, even though GetResponse would still look
            ' in the collection.
            If _UseResponse = False Then
                Return False
            End If

            SyncLock _RespColl
                Return _RespColl.ContainsKey(Id)
            End SyncLock

        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Gets the specified response and remove from collection if exists
    ''' </summary>
    ''' <param name="Id">The identifier of the response</param>
    ''' <returns>The response or nothing if it not exists</returns>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function GetResponse(Id As String) As KSSimpleContentQueueItem
        Try
            ' Checking and removing happen under one lock, so two callers can't both take the same
            ' response.
            SyncLock _RespColl
                If Not _RespColl.ContainsKey(Id) Then
                    Return Nothing
                End If

                Dim res As New KSSimpleContentQueueItem

                ' Hands out an object rebuilt from the stored item's data string and then removes
                ' the entry, so each response can be fetched once. If rebuilding fails, the entry
                ' stays and Nothing is returned.
                If res.FromDataString(_RespColl.Item(Id).ToDataString) Then
                    GetResponse = res
                    _RespColl.Remove(Id)
                Else
                    Return Nothing
                End If

            End SyncLock

        Catch ex As Exception
            GetResponse = Nothing
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.ContainsResponse: UNEXPECTED ERROR! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        End Try

    End Function

    ''' <summary>
    ''' Start a sequencer thread for work on the items in the queue
    ''' </summary>
    ''' <returns>True, if the thread started, else false</returns>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function StartSequencer() As Boolean
        Try
            ' A worker is created only when none exists or the last one has stopped; a running or
            ' still-stopping worker makes this return False.
            If _Thrd Is Nothing Then
                ' _StopWork is cleared, so a worker started after StopThread sends again and
                ' AddItem accepts items again.
                _StopWork = False
                _Thrd = New Thread(AddressOf DoWork)
                _Thrd.Start()
                Return True
            Else
                ' ThreadState is a set of flags, so the Stopped bit is tested by masking.
                If (_Thrd.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Then
                    _StopWork = False
                    _Thrd = Nothing
                    _Thrd = New Thread(AddressOf DoWork)
                    _Thrd.Start()
                    Return True
                Else
                    _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.StartSequencer: Thread can't start. State is -> " & CType(_Thrd.ThreadState, ThreadState).ToString)
                    Return False
                End If
            End If

        Catch ex As Exception
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.StartSequencer: UNEXPECTED ERROR! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Stop the working thraed
    ''' </summary>
    ''' <returns>True, is all right, false on error or wait-timeout</returns>
    ''' <remarks>Wait max. 2 seconds for shutdown</remarks>
    Public Function StopThread() As Boolean
        ' Passes 2 seconds to the overload. Its fixed 2 second pause comes on top, so one call can
        ' take about 4 seconds.
        Return StopThread(2)
    End Function

    ''' <summary>
    ''' Stop the working thraed
    ''' </summary>
    ''' <param name="WaitTime">Time in seconds to wait for shutdown</param>
    ''' <returns>True, is all right, false on error or wait-timeout</returns>
    <Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function StopThread(WaitTime As Integer) As Boolean

        Try
            StopThread = True
            ' The flag is set first. The 2 second sleep gives the worker, which checks the flag
            ' every 100 ms between items, a chance to leave its loop on its own before anything is
            ' torn down.
            _StopWork = True

            Thread.Sleep(2000)

            Try
                If Not _HttpReq Is Nothing Then
                    _HttpReq.Abort()
                End If
            Catch ex As Exception
            End Try

            Try
                ' Once the client is disposed and cleared, a worker that is still running builds a
                ' new one on its next send.
                If Not _TcpSender Is Nothing Then
                    _TcpSender.Dispose()
                    _TcpSender = Nothing
                End If
            Catch ex1 As Exception
            End Try

            If Not _Thrd Is Nothing Then
                ' A wait below 1 second becomes 5 seconds, e.g. StopThread(0) polls for up to 5
                ' seconds.
                If WaitTime < 1 Then
                    WaitTime = 5
                End If

                ' If the worker is sleeping in DoWork, the ThreadInterruptedException ends its
                ' loop through DoWork's Catch, and its Finally still saves the queue and
                ' responses.
                If (_Thrd.ThreadState And System.Threading.ThreadState.WaitSleepJoin) = ThreadState.WaitSleepJoin Then
                    _Thrd.Interrupt()
                End If

                ' Abort is issued only when the worker has neither finished nor is already being
                ' stopped or aborted. Finally blocks still run under a ThreadAbortException, so
                ' DoWork writes the pending items out.
                If (Not ((_Thrd.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Or (_Thrd.ThreadState And ThreadState.Aborted) = ThreadState.Aborted)) Then
                    If (Not ((_Thrd.ThreadState And ThreadState.StopRequested) = ThreadState.StopRequested Or (_Thrd.ThreadState And ThreadState.AbortRequested) = ThreadState.AbortRequested)) Then
                        Dim tmTemp = _TimeOut
                        _Thrd.Abort()
                        _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.StopThread: Thread must aborted")
                    End If
                End If

                Dim dt1 As Date = Now

                ' Polls every 10 ms until the worker reports Stopped or Aborted, or until WaitTime
                ' seconds have passed.
                While Not (Now.Subtract(dt1).TotalSeconds > WaitTime)

                    Thread.Sleep(10)

                    If ((_Thrd.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Or (_Thrd.ThreadState And ThreadState.Aborted) = ThreadState.Aborted) Then
                        Exit While
                    End If
                End While

                ' Only a finished worker is released. Otherwise _Thrd is kept and False is
                ' returned, and StartSequencer keeps refusing until that thread ends.
                If ((_Thrd.ThreadState And ThreadState.Stopped) = ThreadState.Stopped Or (_Thrd.ThreadState And ThreadState.Aborted) = ThreadState.Aborted) = True Then
                    _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.StopThread: Thread stopped or aborted")
                    _Thrd = Nothing
                Else
                    StopThread = False
                End If
            End If

        Catch ex As Exception
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.StopThread: UNEXPECTED ERROR! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            Return False
        End Try
    End Function

    Public ReadOnly Property SequencerState As ThreadState
        Get
            ' Reports Unstarted both before the first start and after a successful StopThread has
            ' released the thread.
            If _Thrd Is Nothing Then
                Return ThreadState.Unstarted
            Else
                Return _Thrd.ThreadState
            End If
        End Get
    End Property

#End Region

#Region " Worker thread "

    ''' <summary>
    ''' Runs on the worker thread. It loads saved state, then loops until _StopWork, handling at
    ''' most one item per pass with a 100 ms sleep after each pass.
    ''' </summary>
    Private Sub DoWork()
        Dim lastWork As Date = Now
        Dim Snds As ULong = 0
        Dim Fails As ULong = 0
        Try
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork: Start Thread [" & InstanceID & "]")

            ' Loading replaces the queue only when the content file opens. A missing file makes
            ' the open fail; that is logged, and the worker carries on with the items already
            ' queued.
            If ReadContent() Then
                _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork: Data read. " & _ItemQueue.Count.ToString("#,##0") & " items to send")
                lastWork = Now
            Else
                _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork: Data-read returns false")
            End If

            ' Responses from an earlier run are restored before any new one is kept, because
            ' ReadResponses clears the collection first.
            ReadResponses()

            While Not _StopWork
                ' _StopSendForOverload only pauses dequeuing; the loop keeps sleeping and checking
                ' the stop flag.
                If _ItemQueue.Count > 0 And Not _StopSendForOverload Then
                    Dim c As String
                    SyncLock _ItemQueue
                        ' The item is taken out as a data string and rebuilt below as a new
                        ' object, which becomes _SendContent.
                        c = _ItemQueue.Dequeue.ToDataString

                        Dim ts As TimeSpan = Now.Subtract(lastWork)
                        ' Progress is logged at most once per ItemCountIntevall seconds. With 120
                        ' and the last log 121 seconds ago, the remaining count is logged and the
                        ' clock restarts.
                        If ts.TotalSeconds > _itmCntInterv Then
                            lastWork = Now
                            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork:  [" & _InstanceID & "] " & _ItemQueue.Count.ToString("#,##0") & " items remain to send")
                        End If
                    End SyncLock

                    _SendContent = New KSSimpleContentQueueItem
                    ' An item whose data string won't parse is logged and left out: it is neither
                    ' requeued nor written to the unsent file.
                    If _SendContent.FromDataString(c) = False Then
                        _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork:  [" & _InstanceID & "]: Convert from Datastring failed!!!")
                    Else
                        Snds += 1

                        SendDataHttp()

                        ' Only 200 to 205 count as delivered. For example, 206 goes through the
                        ' failure handling below, where Case Else treats it as a connection
                        ' problem.
                        If _ReturnCode >= 200 And _ReturnCode <= 205 Then
                            If _UseResponse Then
                                ' With responses on, status, message, body type and Base64 body
                                ' are stored on the item, and the item is kept under its
                                ' InstanceID for GetResponse.
                                _SendContent.OkSend(_ReturnCode, _ReturnMsg, _ReturnedType, _ReturnedData)
                                KeepResponse()
                            Else
                                _SendContent.OkSend(_ReturnCode, _ReturnMsg)
                            End If
                        Else
                            Fails += 1

                            Dim exitSend As Boolean = False
                            Dim reConnect As Boolean = False

                            ' Decides whether to give up at once (exitSend) or retry, and whether
                            ' to rebuild the TCP client first. Negative codes are not HTTP
                            ' statuses; they come from the client when no response object was
                            ' produced.
                            Select Case _ReturnCode
                                Case -9 To -1
                                    exitSend = False
                                    reConnect = True

                                ' These negative codes retry on the existing client without a
                                ' reconnect.
                                Case -11, -12, -13, -16, -17, -18, -22, -23, -25
                                    exitSend = False

                                ' Informational, redirect and most client-error statuses, plus
                                ' 501, 502 and 505, give up at once whatever RemainTries holds;
                                ' e.g. a 401 goes straight to the unsent file.
                                Case 100, 101, 300 To 399, 400 To 403, 405, 406, 407, 410 To 499, 501, 502, 505
                                    exitSend = True

                                ' These statuses are retried while the item still has tries left,
                                ' e.g. a 503.
                                Case 404, 408, 409, 500, 503, 504
                                    exitSend = False

                                ' Everything else reconnects and retries, including 0, negative
                                ' codes outside -1..-9 that are not listed above, and 2xx codes
                                ' above 205.
                                Case Else
                                    exitSend = False
                                    reConnect = True
                            End Select

                            ' 1: Connection problems
                            If reConnect Then
                                _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork:  [" & _InstanceID & "]: Connection-problems detected. Try to reconnect")
                                Dim ExceptOnReconnect As Boolean = False
                                Dim I As Integer = 3
                                Dim R As Integer = 0

                                Do
                                    Try
                                        I -= 1

                                        _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork:  [" & _InstanceID & "]: Reconnect - close old connection, try " & (3 - I).ToString)

                                        If Not _TcpSender Is Nothing Then
                                            ' R records how far the close got (1 disconnect, 2
                                            ' dispose, 3 cleared), so the error trace shows which
                                            ' call threw.
                                            R = 1
                                            _TcpSender.TcpDisConn(False)
                                            R = 2
                                            _TcpSender.Dispose()
                                        End If
                                        R = 3
                                        _TcpSender = Nothing

                                        I = -1

                                        ExceptOnReconnect = False

                                    Catch ex As Exception
                                        _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork: UNEXPECTED ERROR WHILE CLOSING CONNECTION (" & R.ToString & ")! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                                        ExceptOnReconnect = True

                                        ' After a failed close the worker waits 5 seconds, polling
                                        ' every 50 ms, so a stop request ends the wait early.
                                        Dim dtw1 = Now
                                        Dim dtw2 As Date
                                        Dim ts As TimeSpan
                                        Do
                                            Thread.Sleep(50)

                                            dtw2 = Now
                                            ts = dtw2.Subtract(dtw1)
                                        Loop While Not (ts.TotalSeconds > 5.0 Or _StopWork)

                                    End Try
                                Loop While I >= 1

                                ' If the last close attempt threw, no new client is built and the
                                ' item is given up instead of resent.
                                If ExceptOnReconnect Then
                                    exitSend = True
                                Else
                                    Try
                                        ' The new client uses the current TimeOut and
                                        ' ConnHoldTime, e.g. 45 seconds becomes 45000 ms for both
                                        ' timeouts.
                                        _TcpSender = New KsHttpTcpClient(_TimeOut * 1000, _TimeOut * 1000, 2000)
                                        _TcpSender.ConnectionHoldTime = ConnHoldTime
                                    Catch ex As Exception
                                        _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork: UNEXPECTED ERROR ON RECONNECTION! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                                        exitSend = True
                                    End Try
                                End If
                            End If

                            ' RemainTries is read here, before AddTry records this attempt.
                            If exitSend Or _SendContent.RemainTries = 0 Then
                                ' A given-up item keeps the full response details, is kept as a
                                ' response when enabled, and its data string is appended to the
                                ' unsent file.
                                _SendContent.AddTry(_ReturnCode, _ReturnMsg, _ReturnedType, _ReturnedData)
                                If UseResponses Then
                                    KeepResponse()
                                End If

                                WriteUnsent(_SendContent.ToDataString)

                            Else
                                ' A retried item goes to the back of the queue, so every item
                                ' already waiting is sent before it is tried again.
                                _SendContent.AddTry(_ReturnCode, _ReturnMsg)
                                SyncLock _ItemQueue
                                    _ItemQueue.Enqueue(_SendContent)
                                End SyncLock
                            End If
                            ' Cleared so DoWork's Finally doesn't write an item that is already
                            ' settled to the unsent file.
                            _SendContent = Nothing
                        End If
                    End If

                End If
                ' The pause also follows every send, so the worker sends at most about ten items
                ' per second.
                Thread.Sleep(100)
            End While

        Catch ex As Exception
            ' Any exception ends the worker, including the abort or interrupt raised by
            ' StopThread.
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.DoWork: UNEXPECTED ERROR. STOP THREAD! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        Finally
            Try
                ' A dequeued item that wasn't delivered is no longer in the queue, so it goes to
                ' the unsent file here rather than into the content file.
                If Not _SendContent Is Nothing Then
                    If Not _SendContent.SentSuccessfull Then
                        WriteUnsent(_SendContent.ToDataString)
                    End If
                End If
            Catch ex As Exception
            End Try

            ' WriteContent empties the queue into the content file, so the next start resumes with
            ' the same items; WriteResponses saves the kept responses.
            WriteContent()
            WriteResponses()
        End Try
    End Sub

#End Region

#Region " Sender functions "

    ''' <summary>
    ''' Private, so only the constructors set it; a change affects clients created afterwards, not
    ''' the current one.
    ''' </summary>
    Private Property TimeOut As Integer
        Get
            Return _TimeOut
        End Get
        Set(value As Integer)
            ' Seconds, clamped to 5..120. Used in milliseconds for both client timeouts.
            Select Case value
                Case < 5
                    _TimeOut = 5
                Case > 120
                    _TimeOut = 120
                Case Else
                    _TimeOut = value
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Sends _SendContent, repeating on negative codes, and leaves the outcome in _ReturnCode and
    ''' _ReturnMsg, plus _ReturnedData and _ReturnedType on the body path. It has no Catch, so an
    ''' exception here reaches DoWork and ends the worker.
    ''' </summary>
    Private Sub SendDataHttp()
        Dim StepNr As Integer = 0
        Try
            _IsSending = True

            StepNr = 1
            ' The item's own URL wins; the sequencer URL is only a fallback for items queued
            ' without one.
            Dim U As String = _SendContent.URL
            If String.IsNullOrEmpty(U) Then
                U = _URL
            End If


            StepNr = 2
            ' The client is reused across items while it is held open; otherwise it is built here
            ' on first use or after a dispose.
            If _TcpSender Is Nothing Then
                _TcpSender = New KsHttpTcpClient(_TimeOut * 1000, _TimeOut * 1000, 2000)
                _TcpSender.ConnectionHoldTime = ConnHoldTime
            End If

            StepNr = 3
            ' Case-insensitive prefix test. Every other URL, including one without a scheme,
            ' counts as plain http and gets 3 attempts.
            Dim IsSsl As Boolean = U.ToLower.StartsWith("https:")
            Dim Trys As Integer = 1
            If IsSsl Then
                Trys = _HttpsRetries
            Else
                Trys = _HttpRetries
            End If

            ' Attempts repeat only for negative codes. An https URL answered -1 four times and
            ' then 503 takes 5 sends and ends with 503, which DoWork then handles.
            Do
                StepNr = 4
                Dim cRtn As KsHttpResponse = Nothing
                ' Cleared on every attempt so a failed attempt doesn't carry over a body from an
                ' earlier item.
                _ReturnedData = String.Empty
                _ReturnedType = String.Empty

                ' A body request is built for POST, and for PUT when the item has content; every
                ' other method, including a PUT without content, uses the URL-only SendRequest
                ' overload.
                If _SendContent.Method.ToLower.Equals("post") Or (_SendContent.Method.ToLower.Equals("put") And Not _SendContent.Content Is Nothing) Then
                    Dim BodyRqst = New KsHttpRequest
                    With BodyRqst
                        StepNr = 5
                        .TotalRequestURL = U
                        .Headers(KsHttpHeaderFields.User_Agent) = _UserAgent
                        ' The request's KeepAlive follows the property; the client itself is
                        ' disposed in Finally unless KeepAlive is on and ConnHoldTime is above 0.
                        .KeepAlive = KeepAlive

                        StepNr = 6
                        If _SendContent.Method.ToLower.Equals("post") Then
                            .Method = KsHttpMethods.POST
                        Else
                            .Method = KsHttpMethods.PUT
                        End If

                        StepNr = 7
                        ' The body is the content's string form set as ISO-8859-1 text, sent with
                        ' the content's own HTTP content type.
                        .ContentISO8859_1 = _SendContent.Content.ToContentString
                        .ContentType = _SendContent.Content.HttpContentType

                    End With

                    StepNr = 8
                    ' When SendRequest fails, or succeeds without a response object, the client's
                    ' own code and message become the result.
                    If _TcpSender.SendRequest(BodyRqst, cRtn) Then
                        If Not cRtn Is Nothing Then
                            StepNr = 9
                            _ReturnCode = cRtn.StatusCode
                            _ReturnMsg = cRtn.StatusMsg
                            StepNr = 10
                            ' Base64 keeps the body in ASCII, which the data strings need for the
                            ' ASCII-encoded response file.
                            _ReturnedData = Convert.ToBase64String(cRtn.ContentBinary)
                            _ReturnedType = cRtn.ContentType
                        Else
                            StepNr = 11
                            _ReturnCode = _TcpSender.ReturnCode
                            _ReturnMsg = _TcpSender.ReturnMessage
                        End If
                    Else
                        StepNr = 12
                        _ReturnCode = _TcpSender.ReturnCode
                        _ReturnMsg = _TcpSender.ReturnMessage
                    End If

                Else
                    ' This path does not fill _ReturnedData and _ReturnedType.
                    If _TcpSender.SendRequest(U, cRtn) Then
                        If Not cRtn Is Nothing Then
                            StepNr = 13
                            _ReturnCode = cRtn.StatusCode
                            _ReturnMsg = cRtn.StatusMsg
                        Else
                            StepNr = 14
                            _ReturnCode = _TcpSender.ReturnCode
                            _ReturnMsg = _TcpSender.ReturnMessage
                        End If
                    Else
                        StepNr = 15
                        _ReturnCode = _TcpSender.ReturnCode
                        _ReturnMsg = _TcpSender.ReturnMessage
                    End If
                End If

                StepNr = 16
                ' Each attempt is traced with the next value of the send counter.
                _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.SendDataHttp: Sendresult@[" & _InstanceID & "](" & GetNextSendCounter.ToString & ") : " & _ReturnCode.ToString & " - " & KsSvrHelpers.ExceptMsgToLineFormat(_ReturnMsg))

                ' Only negative codes use up attempts; any HTTP status, good or bad, ends the loop
                ' and is left to DoWork.
                If _ReturnCode < 0 Then
                    Trys -= 1
                Else
                    Trys = -1
                End If
            Loop While Trys >= 1

        Finally
            Try
                ' The client is dropped after each item unless KeepAlive is on and ConnHoldTime is
                ' above 0; e.g. KeepAlive True with ConnHoldTime 0 still reconnects for every
                ' item.
                If (Not KeepAlive Or ConnHoldTime = 0) Then
                    If Not _TcpSender Is Nothing Then
                        _TcpSender.Dispose()
                        _TcpSender = Nothing
                    End If
                End If
            Catch ex As Exception

            End Try

            _IsSending = False
        End Try
    End Sub

    Private Function TcpSenderIsConnected() As Boolean
        Dim who As String = "KsHttpSmplCntntSequenzerTcpSenderIsConnected. :"

        Try
            If _TcpSender Is Nothing Then
                Return False
            End If

        Catch ex As Exception
            _Logger.AddErrorEntry(who, ex)
            Return False
        End Try

    End Function


    Private Sub ReqstPostPutCallBack(AsyncRes As IAsyncResult)
        Try
            _ExceptionAsync = Nothing
            Dim WebRqst = CType(AsyncRes.AsyncState, HttpWebRequest)
            Dim RqstStream As IO.Stream = WebRqst.EndGetRequestStream(AsyncRes)

            Try
                Dim ContentStream As New MemoryStream(New ASCIIEncoding().GetBytes(_SendContent.Content.ToContentString))

                Dim buff(8191) As Byte
                Dim temp As Integer = 0
                Do
                    temp = ContentStream.Read(buff, 0, buff.Length)
                    RqstStream.Write(buff, 0, temp)
                Loop While temp >= buff.Length

                ContentStream.Close()
                RqstStream.Close()
            Catch ex As Exception
                _ExceptionAsync = ex
                _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.ReqstPostPutCallBack: UNEXPECTED ERROR (1)! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            End Try

        Catch ex As Exception
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.ReqstPostPutCallBack: UNEXPECTED ERROR (2)! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            _ExceptionAsync = ex
        Finally
            Try
                _AllDone.Set()
            Catch ex As Exception
                _ExceptionAsync = ex
            End Try
        End Try

    End Sub

    Private Function GetRespData(HttpRsp As HttpWebResponse, ByRef ResExcpt As Exception) As Boolean
        Dim receivedBytes As Integer = -1
        Dim bts As Integer = -1
        Dim memStream As MemoryStream = Nothing
        Dim xRespStrm As IO.Stream = Nothing

        GetRespData = True
        Try
            Dim ByteReadBuffer(8191) As Byte

            xRespStrm = HttpRsp.GetResponseStream()

            bts = CInt(HttpRsp.ContentLength)

            memStream = New MemoryStream()

            Dim btsRead As Integer = 0
            Dim IsTo As Boolean = False
            Dim letzt As Date = Now
            receivedBytes = 0
            Do
                btsRead = xRespStrm.Read(ByteReadBuffer, 0, ByteReadBuffer.Length)
                receivedBytes += btsRead

                If btsRead > 0 Then
                    letzt = Now
                End If

                memStream.Write(ByteReadBuffer, 0, btsRead)

                Dim dtw2 As Date = Now
                Dim ts As TimeSpan = dtw2.Subtract(letzt)
                If ts.TotalMilliseconds > _HttpReq.Timeout Then
                    ResExcpt = New WebException("Receive-TimeOut after " & (Now.Subtract(letzt).TotalSeconds.ToString("#,##0")))
                    IsTo = True
                    Exit Do
                End If

            Loop While ((receivedBytes < bts) And Not _StopWork)

            If (Not _StopWork) And Not IsTo Then
                _ReturnedData = Convert.ToBase64String(memStream.ToArray)
                Try
                    _ReturnedType = (String.Empty & HttpRsp.ContentType).Trim
                Catch ex As Exception
                    _ReturnedType = String.Empty
                End Try
            End If

            xRespStrm.Close()
            xRespStrm.Dispose()
            xRespStrm = Nothing

        Catch ex As Exception
            ResExcpt = ex
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.GetRespData: UNEXPECTED ERROR! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            GetRespData = False

        Finally
            If Not xRespStrm Is Nothing Then
                Try
                    xRespStrm.Close()
                    xRespStrm.Dispose()
                    xRespStrm = Nothing

                Catch
                End Try
            End If

        End Try

    End Function


#End Region

#Region " Private helper (general) "

    Private Function GetNextSendCounter() As Integer
        Try
            ' Wraps back to 1 after 999999, e.g. 999999 is followed by 1, so trace values stay
            ' within six digits.
            _SndCntr += 1
            If _SndCntr > 999999 Then
                _SndCntr = 1
            End If
            Return _SndCntr

        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Puts _SendContent into the response collection under its lock. An earlier entry with the
    ''' same InstanceID is replaced.
    ''' </summary>
    Private Sub KeepResponse()
        ' Locked because the worker adds entries here while callers may be taking them through
        ' GetResponse.
        SyncLock _RespColl
            If _RespColl.ContainsKey(_SendContent.InstanceID) Then
                _RespColl(_SendContent.InstanceID) = _SendContent
            Else
                _RespColl.Add(_SendContent.InstanceID, _SendContent)
            End If
        End SyncLock
    End Sub

#End Region

#Region " Helper functions "

    ''' <summary>
    ''' Overwrites the response file with one data-string line per kept response. It does nothing
    ''' and returns True when no file is set or responses are off.
    ''' </summary>
    Private Function WriteResponses() As Boolean
        Dim fs As FileStream = Nothing
        Dim Rtn As Boolean = True
        Dim sw As StreamWriter = Nothing

        Try
            If FileResponse.Length = 0 Or Not UseResponses Then
                Return True
            End If

            ' Only the parent directory is created here; FileMode.Create then creates or truncates
            ' the file.
            Dim fInf As New FileInfo(FileResponse)
            If Not fInf.Exists Then
                If Not fInf.Directory.Exists Then
                    fInf.Directory.Create()
                End If
            End If

            fs = New System.IO.FileStream(FileResponse, IO.FileMode.Create)
            ' ASCIIEncoding replaces every non-ASCII character with '?', so data strings must stay
            ' ASCII to reload intact.
            sw = New StreamWriter(fs, New ASCIIEncoding)

            ' Enumerated under the lock so GetResponse can't remove an entry during the loop.
            SyncLock _RespColl
                Dim itm As KSSimpleContentQueueItem = Nothing
                For Each itm In _RespColl.Values
                    sw.WriteLine(itm.ToDataString)
                Next
            End SyncLock

        Catch ex As Exception
            Rtn = False
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.WriteResponses: Write-Response-Error -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        Finally
            If Not sw Is Nothing Then
                Try
                    sw.Flush()
                    sw.Close()
                Catch ex As Exception

                End Try
                Try
                    sw.Dispose()
                Catch ex As Exception

                End Try
            End If

            If Not fs Is Nothing Then
                Try
                    If fs.CanWrite Then
                        fs.Flush()
                        fs.Close()
                    End If
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Try

        If Rtn Then
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.WriteResponses: Content wrote successful")
        End If
        Return Rtn
    End Function

    ''' <summary>
    ''' Restores kept responses at worker start. Clear runs only after the file opened, so a missing
    ''' file leaves the collection unchanged and returns False.
    ''' </summary>
    Private Function ReadResponses() As Boolean
        Dim fs As FileStream = Nothing
        Dim Rtn As Boolean = True
        Dim sr As StreamReader = Nothing

        Try
            If FileResponse.Length = 0 Or Not UseResponses Then
                Return True
            End If

            Dim fInf As New FileInfo(FileResponse)
            If Not fInf.Exists Then
                If Not fInf.Directory.Exists Then
                    fInf.Directory.Create()
                End If
            End If

            fs = New System.IO.FileStream(FileResponse, IO.FileMode.Open)
            sr = New StreamReader(fs, New ASCIIEncoding)

            SyncLock _RespColl
                _RespColl.Clear()
                Dim itm As KSSimpleContentQueueItem = Nothing
                Dim ln As String = Nothing
                ' Blank lines and lines that don't parse are skipped, and a later line with the
                ' same InstanceID replaces an earlier one. The loop ends when ReadLine returns
                ' Nothing at end of file.
                Do
                    ln = sr.ReadLine
                    Try
                        If Not String.IsNullOrEmpty(ln) Then
                            itm = New KSSimpleContentQueueItem
                            If itm.FromDataString(ln) Then
                                If _RespColl.ContainsKey(itm.InstanceID) Then
                                    _RespColl(itm.InstanceID) = itm
                                Else
                                    _RespColl.Add(itm.InstanceID, itm)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        itm = Nothing
                    End Try

                Loop While Not ln Is Nothing
            End SyncLock

        Catch ex As Exception
            Rtn = False
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.ReadResponses: Read-Content-Error -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        Finally
            If Not sr Is Nothing Then
                Try
                    sr.Close()
                Catch ex As Exception

                End Try
                Try
                    sr.Dispose()
                Catch ex As Exception

                End Try
            End If

            If Not fs Is Nothing Then
                Try
                    If fs.CanRead Then
                        fs.Close()
                    End If
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Try

        If Rtn Then
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.ReadResponses: Content read successful")
        End If
        Return Rtn

    End Function

    ''' <summary>
    ''' Saves every waiting item to the content file in queue order and empties the queue; DoWork
    ''' calls it from its Finally.
    ''' </summary>
    Private Function WriteContent() As Boolean
        Dim fs As FileStream = Nothing
        Dim Rtn As Boolean = True
        Dim sw As StreamWriter = Nothing

        Try
            If FileContent.Length = 0 Then
                Return True
            End If

            Dim fInf As New FileInfo(FileContent)
            If Not fInf.Exists Then
                If Not fInf.Directory.Exists Then
                    fInf.Directory.Create()
                End If
            End If

            fs = New System.IO.FileStream(FileContent, IO.FileMode.Create)
            sw = New StreamWriter(fs, New ASCIIEncoding)

            SyncLock _ItemQueue
                Dim itm As KSSimpleContentQueueItem = Nothing
                ' Dequeue on an empty queue throws, and the Catch sets itm to Nothing, which ends
                ' the loop. With 3 items, the fourth Dequeue throws and 3 lines have been written.
                Do
                    Try
                        itm = _ItemQueue.Dequeue
                        sw.WriteLine(itm.ToDataString)
                    Catch ex As Exception
                        itm = Nothing
                    End Try

                Loop While Not itm Is Nothing
            End SyncLock

        Catch ex As Exception
            Rtn = False
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.WriteContent: Write-Content-Error -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        Finally
            If Not sw Is Nothing Then
                Try
                    sw.Flush()
                    sw.Close()
                Catch ex As Exception

                End Try
                Try
                    sw.Dispose()
                Catch ex As Exception

                End Try
            End If

            If Not fs Is Nothing Then
                Try
                    If fs.CanWrite Then
                        fs.Flush()
                        fs.Close()
                    End If
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Try

        If Rtn Then
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.WriteContent: Content wrote successful")
        End If
        Return Rtn

    End Function

    ''' <summary>
    ''' Counterpart of WriteContent, run once when the worker starts; it reads the same line format
    ''' back.
    ''' </summary>
    Private Function ReadContent() As Boolean
        Dim fs As FileStream = Nothing
        Dim Rtn As Boolean = True
        Dim sr As StreamReader = Nothing

        Try
            If FileContent.Length = 0 Then
                Return True
            End If

            Dim fInf As New FileInfo(FileContent)
            If Not fInf.Exists Then
                If Not fInf.Directory.Exists Then
                    fInf.Directory.Create()
                End If
            End If

            fs = New System.IO.FileStream(FileContent, IO.FileMode.Open)
            sr = New StreamReader(fs, New ASCIIEncoding)

            ' Clear runs only after the file opened, and the queue then holds just the file's
            ' items in file order, so items added before the worker started are dropped whenever
            ' the file is read.
            SyncLock _ItemQueue
                _ItemQueue.Clear()
                Dim itm As KSSimpleContentQueueItem = Nothing
                Dim ln As String = Nothing
                Do
                    ln = sr.ReadLine
                    Try
                        ' Blank lines and lines that fail FromDataString are skipped without a
                        ' trace entry.
                        If Not String.IsNullOrEmpty(ln) Then
                            itm = New KSSimpleContentQueueItem
                            If itm.FromDataString(ln) Then
                                _ItemQueue.Enqueue(itm)
                            End If
                        End If
                    Catch ex As Exception
                        itm = Nothing
                    End Try

                Loop While Not ln Is Nothing
            End SyncLock

        Catch ex As Exception
            Rtn = False
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.ReadContent: Read-Content-Error -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        Finally
            If Not sr Is Nothing Then
                Try
                    sr.Close()
                Catch ex As Exception

                End Try
                Try
                    sr.Dispose()
                Catch ex As Exception

                End Try
            End If

            If Not fs Is Nothing Then
                Try
                    If fs.CanRead Then
                        fs.Close()
                    End If
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Try

        If Rtn Then
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.ReadContent: Content read successful")
        End If
        Return Rtn

    End Function

    ''' <summary>
    ''' Appends one data-string line per given-up item, so the file grows across runs.
    ''' </summary>
    Private Function WriteUnsent(Data As String) As Boolean
        Dim fs As FileStream = Nothing
        Dim Rtn As Boolean = True
        Dim sw As StreamWriter = Nothing

        Try
            ' With no path set this reports success without writing; an empty data string is
            ' refused with False.
            If FileUnsent.Length = 0 Then
                Return True
            End If

            If String.IsNullOrEmpty(Data) Then
                _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.WriteUnsent: No data in parameter")
                Return False
            End If

            Dim fInf As New FileInfo(FileUnsent)
            ' A missing file is created, after its directory; an existing one is opened for
            ' append.
            If Not fInf.Exists Then
                If Not fInf.Directory.Exists Then
                    fInf.Directory.Create()
                End If

                fs = New System.IO.FileStream(FileUnsent, IO.FileMode.Create)
            Else
                fs = New System.IO.FileStream(FileUnsent, IO.FileMode.Append)
            End If

            sw = New StreamWriter(fs, New ASCIIEncoding)
            sw.WriteLine(Data)

        Catch ex As Exception
            Rtn = False
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.WriteUnsent: Write-Unsent-Error -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
        Finally
            If Not sw Is Nothing Then
                Try
                    sw.Flush()
                    sw.Close()
                Catch ex As Exception

                End Try
                Try
                    sw.Dispose()
                Catch ex As Exception

                End Try
            End If

            If Not fs Is Nothing Then
                Try
                    If fs.CanWrite Then
                        fs.Flush()
                        fs.Close()
                    End If
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Try

        If Rtn Then
            _Logger.AddTraceEntryHTTP("KsHttpSmplCntntSequenzer.WriteUnsent: Content wrote successful")
        End If
        Return Rtn

    End Function


#End Region

#Region " Public helper functions"

    ''' <summary>
    ''' Reads a file of data-string lines into a new queue without touching the sequencer's own
    ''' state. IsOk is False for an empty name, a missing file or a read error, and the returned
    ''' queue is then empty.
    ''' </summary>
    Public Function ReadUnsent(FileName As String, ByRef IsOk As Boolean) As Queue(Of KSSimpleContentQueueItem)
        Dim fs As FileStream = Nothing
        Dim Rtn As New Queue(Of KSSimpleContentQueueItem)
        Dim sr As StreamReader = Nothing

        Try
            If String.IsNullOrEmpty(FileName) Then
                IsOk = False
                Return Rtn
            End If

            Dim fInf As New FileInfo(FileName)
            If Not fInf.Exists Then
                IsOk = False
                Return Rtn
            End If

            fs = New System.IO.FileStream(FileName, IO.FileMode.Open)
            sr = New StreamReader(fs, New ASCIIEncoding)

            Dim itm As KSSimpleContentQueueItem = Nothing
            Dim ln As String = Nothing
            Do
                ln = sr.ReadLine
                Try
                    ' Blank lines and lines that don't parse are skipped, while the remaining
                    ' items keep their file order.
                    If Not String.IsNullOrEmpty(ln) Then
                        itm = New KSSimpleContentQueueItem
                        If itm.FromDataString(ln) Then
                            Rtn.Enqueue(itm)
                        End If
                    End If
                Catch ex As Exception
                    itm = Nothing
                End Try

            Loop While Not ln Is Nothing

            ' Set only after the whole file was read, so a read error part-way through yields an
            ' empty queue rather than a partial one.
            IsOk = True

        Catch ex As Exception
            Rtn = New Queue(Of KSSimpleContentQueueItem)
            IsOk = False
        Finally
            If Not sr Is Nothing Then
                Try
                    sr.Close()
                Catch ex As Exception

                End Try
                Try
                    sr.Dispose()
                Catch ex As Exception

                End Try
            End If

            If Not fs Is Nothing Then
                Try
                    If fs.CanRead Then
                        fs.Close()
                    End If
                Catch ex As Exception

                End Try
                Try
                    fs.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Try

        Return Rtn
    End Function

#End Region


End Class
End Namespace
