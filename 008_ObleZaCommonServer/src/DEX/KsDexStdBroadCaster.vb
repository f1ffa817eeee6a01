' Runs a background thread that drains a queue of DEX requests and hands each one to every control
' channel in a dictionary that the caller supplies, using a pluggable broadcast worker. Producers
' call AddRequest, which enqueues while holding a lock on the queue. DoWork dequeues, takes a
' snapshot of the dictionary keys under a lock on the dictionary, looks each channel up again by
' key, and calls the worker while holding a lock on that channel. Worker should be assigned before
' Logger, because the Logger setter forwards to the worker. Stop raises a flag and waits up to
' StopTime for the thread to finish before it falls back to the base class stop.
Namespace DEX
    Public Class KsDexStdBroadCaster
        Inherits KsSvrThreadWrapperBase
        Implements IKsDexBroadCaster

#Region " Declares -------------------------------------------------------------------------------------------------- "
        ''' <summary>
        ''' Read by every loop in DoWork. Stop sets it to True and both Start overloads clear it, so
        ''' setting it ends draining, delivery and retries at their next check.
        ''' </summary>
        Private _StopWork As Boolean
        ''' <summary>
        ''' Milliseconds that Stop waits for DoWork to finish by itself before it calls the base
        ''' stop. The StopTime setter keeps it between 500 and 10000.
        ''' </summary>
        Private _StopTime As Integer = 5000
        ''' <summary>
        ''' Pause in milliseconds after the queue has been emptied, before the queue is checked
        ''' again. With 0, the outer loop polls the queue with no pause at all.
        ''' </summary>
        Private _LoopSleepTime As Integer = 10
        ''' <summary>
        ''' Pause in milliseconds after each request has been handled. The default of 0 means queued
        ''' requests are processed back to back.
        ''' </summary>
        Private _TaskSleepTime As Integer = 0
        Private _Worker As IKsDexBroadCastWorker
        ''' <summary>
        ''' This is the caller's own dictionary. Locks are taken on the dictionary instance, so they
        ''' only coordinate with other code that locks the same object. If it was never set,
        ''' SyncLock on Nothing throws on every try, and each request is dropped with the "Can't
        ''' separate keys" trace.
        ''' </summary>
        Private _Conns As Dictionary(Of String, KsDexControlChannel)
        ''' <summary>
        ''' Shared between threads that call AddRequest and the worker thread. Every Enqueue and
        ''' Dequeue locks the queue itself.
        ''' </summary>
        Private _DataQueue As New Queue(Of KsDexRequest)
        Private _Logger As New KsTcpSvrCommLogWrapper
#End Region

#Region " Internal Methods ------------------------------------------------------------------------------------------ "
        ''' <summary>
        ''' Thread body. It loops until _StopWork is set and drains the whole queue on each pass.
        ''' For each request it runs the steps dequeue, key snapshot, per-key lookup and worker
        ''' call, and each step has its own bounded retry loop.
        ''' </summary>
        Protected Overrides Sub DoWork()
            Try
                Do While _StopWork = False
                    ' Count is read without the lock. This is only a hint: the Dequeue below is
                    ' the locked operation, and a failed Dequeue on an empty queue is caught by
                    ' the retry loop.
                    Do While _DataQueue.Count > 0
                        ' ------------------------------------------------------------------
                        Dim ExD As Exception
                        ' Retry protocol used throughout: success sets the counter to -1, each
                        ' failure subtracts 1, and the loop runs while the counter is above 0. If
                        ' all 10 attempts fail, the counter goes 10, 9, … 1, 0, and the 0 is what
                        ' marks failure below.
                        Dim DataRetryCount As Integer = 10
                        Dim Data As KsDexRequest = Nothing
                        Do
                            Try
                                SyncLock _DataQueue
                                    ' The result of MyClone on the dequeued request is what gets
                                    ' broadcast. The queued instance itself leaves the queue at
                                    ' this point.
                                    Data = _DataQueue.Dequeue.MyClone
                                End SyncLock
                                DataRetryCount = -1
                            Catch ExD
                                DataRetryCount -= 1
                                ThreadSleep(3)
                            End Try
                        Loop While DataRetryCount > 0
                        ' A counter of 0 means every dequeue attempt failed, so this request is
                        ' not broadcast and the loop moves on.
                        If DataRetryCount = 0 Then
                            _Logger.AddTraceEntry("Standard-Broadcaster-Workroutine: Can't dequeue request")
                        Else
                            ' ------------------------------------------------------------------
                            Try
                                ' The keys are copied into a separate collection so that the
                                ' dictionary is not enumerated while delivery runs outside its
                                ' lock.
                                Dim KeyList As New Collection
                                Dim Ex As Exception
                                Dim ConnRetryCount As Integer = 5

                                '--- Hole die Keys im einem Tieflauf
                                Do
                                    Try
                                        ' Cleared on each attempt, so a retry after an enumeration
                                        ' that failed partway does not add the same keys twice.
                                        KeyList.Clear()
                                        SyncLock _Conns
                                            For Each Key As String In _Conns.Keys
                                                KeyList.Add(Key)
                                            Next Key
                                        End SyncLock
                                        ConnRetryCount = -1
                                    Catch Ex
                                        ConnRetryCount -= 1
                                        ThreadSleep(3)
                                    End Try
                                Loop While ConnRetryCount > 0
                                If ConnRetryCount = 0 Then
                                    _Logger.AddTraceEntry("Standard-Broadcaster-Workroutine: Can't separate keys")
                                Else
                                    '--- Hole nun die Verbindungen getrennt und verteile sie
                                    Dim Conn As KsDexControlChannel = Nothing
                                    ' Each key is looked up again under the lock. A channel
                                    ' removed since the snapshot leaves Conn as Nothing and is
                                    ' skipped.
                                    For Each Key As String In KeyList
                                        If _StopWork Then Exit For
                                        ' Reset so that a key that has disappeared does not reuse
                                        ' the channel found for the previous key.
                                        Conn = Nothing
                                        ' Restores the retry budget for this key. The same counter
                                        ' is reused by the lookup and the worker call.
                                        ConnRetryCount = 5
                                        Do
                                            Try
                                                SyncLock _Conns
                                                    If _Conns.ContainsKey(Key) Then Conn = _Conns(Key)
                                                End SyncLock
                                                ConnRetryCount = -1
                                            Catch Ex
                                                ConnRetryCount -= 1
                                                ThreadSleep(2)
                                            End Try
                                        Loop While ConnRetryCount > 0
                                        ' If the lookup fails five times, only this key is
                                        ' skipped. The remaining channels still receive the
                                        ' request.
                                        If ConnRetryCount = 0 Then _Logger.AddTraceEntry("Standard-Broadcaster-Workroutine: Can't access connection with key """ & Key & """") : Continue For
                                        ' ==================================================================
                                        If Not Conn Is Nothing Then
                                            ' Locking the channel means delivery to it cannot run
                                            ' at the same time as other code that locks the same
                                            ' channel object.
                                            SyncLock Conn
                                                If Not _Worker Is Nothing Then
                                                    '--- Broadcast absenden
                                                    ConnRetryCount = 5
                                                    Do
                                                        Try
                                                            ' Each channel gets its own MyClone of Data. A False
                                                            ' result is logged but counts as done and is not
                                                            ' retried; only exceptions are retried, up to 5
                                                            ' times with 2 ms pauses.
                                                            If Not _Worker.HandleBroadCast(Data.MyClone, Conn) Then
                                                                _Logger.AddTraceEntry("Standard-Broadcaster-Workroutine: Can't broadcast to connection with key """ & Key & """. Worker returns ""false""")
                                                            End If
                                                            ConnRetryCount = -1
                                                        Catch Ex
                                                            ConnRetryCount -= 1
                                                            ThreadSleep(2)
                                                        End Try
                                                    Loop While ConnRetryCount > 0 And _StopWork = False
                                                    ' The stop flag can end the retry loop while the
                                                    ' counter is still above 0. For example, after 2
                                                    ' failures the counter is 3, so no trace is written.
                                                    If ConnRetryCount = 0 Then _Logger.AddTraceEntry("Standard-Broadcaster-Workroutine: Can't access to worker at connection with key """ & Key & """")
                                                    ' ---------------------------------------------------
                                                End If
                                            End SyncLock
                                        End If
                                    Next Key
                                End If
                            Catch ExC As Exception
                                ' Catches anything the per-request code throws outside the retry
                                ' loops. Only the rest of this request is abandoned, and the drain
                                ' loop continues.
                                _Logger.AddTraceEntry("Standard-Broadcaster-Workroutine: Exception at connection-access: " & ExC.Message)
                            End Try
                        End If
                        ' An exception that reaches the outer catch ends DoWork, so the thread
                        ' stops processing even though _StopWork was never set.
                        If _TaskSleepTime > 0 And _StopWork = False Then ThreadSleep(_TaskSleepTime)
                    Loop
                    If _LoopSleepTime > 0 And _StopWork = False Then ThreadSleep(_LoopSleepTime)
                Loop
            Catch Ex As Exception
                _Logger.AddTraceEntry("Standard-Broadcaster-Workroutine has exception: " & Ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Polls IsCompleted in a loop with no sleep until the thread finishes or _StopTime has
        ''' passed. With the default 5000, a thread still running after 5 seconds is stopped through
        ''' the base class.
        ''' </summary>
        Public Overrides Sub [Stop]()
            Dim TstartStop As DateTime = Now
            _StopWork = True
            ' =============================================================
            Dim Took As Double
            Do
                Took = Now.Subtract(TstartStop).TotalMilliseconds
            Loop Until Took > _StopTime Or IsCompleted
            ' --------------------------------------------------------
            If Not IsCompleted Then MyBase.[Stop]()
        End Sub

        ''' <summary>
        ''' Both Start overloads clear the stop flag and always start a background thread, whatever
        ''' argument is given.
        ''' </summary>
        Public Overrides Sub Start()
            _StopWork = False
            MyBase.Start(True)
        End Sub

        Public Overloads Overrides Sub Start(ByVal AsBackgroundThread As Boolean)
            _StopWork = False
            MyBase.Start(True)
        End Sub
#End Region

#Region " Public Interface --------------------------------------------------------------------------------------------- "
        ''' <summary>
        ''' Enqueues the request object passed in, trying up to 10 times with 5 ms pauses. It
        ''' returns True only when the counter ended at -1, which is the success marker; 0 means
        ''' every attempt failed.
        ''' </summary>
        Public Function AddRequest(ByVal Request As KsDexRequest) As Boolean Implements IKsDexBroadCaster.AddRequest
            Try
                '--- Versuche, die Daten in die Queue zu stellen
                Dim RetryCount As Integer = 10
                Do
                    Try
                        SyncLock _DataQueue
                            _DataQueue.Enqueue(Request)
                        End SyncLock
                        RetryCount = -1
                    Catch Ex As Exception
                        RetryCount -= 1
                        Threading.Thread.Sleep(5)
                    End Try
                Loop While RetryCount > 0
                ' --------------------------------------------------
                Return (RetryCount = -1)
            Catch Ex As Exception
                _Logger.AddTraceEntry("Standard-Broadcaster: Execption in ""AddRequest"": " & Ex.Message)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Stores a reference to the caller's dictionary, so channels the caller adds or removes
        ''' later are seen in the next key snapshot.
        ''' </summary>
        Public WriteOnly Property BroadCastConns() As System.Collections.Generic.Dictionary(Of String, KsDexControlChannel) Implements IKsDexBroadCaster.BroadCastConns
            Set(ByVal value As System.Collections.Generic.Dictionary(Of String, KsDexControlChannel))
                _Conns = value
            End Set
        End Property

        '--- Anzahl DEX-Requests in der internen Queue
        Public ReadOnly Property Count() As Integer Implements IKsDexBroadCaster.Count
            Get
                ' Read without the queue lock, so the value is only a snapshot and may change
                ' while it is being read.
                Return _DataQueue.Count
            End Get
        End Property

        Public WriteOnly Property Logger() As IKsDexLogger Implements IKsDexBroadCaster.Logger
            Set(ByVal value As IKsDexLogger)
                ' Only a KsTcpSvrCommonLogger reaches this class's own trace log. Any logger is
                ' forwarded to the worker, which throws NullReferenceException here if Worker has
                ' not been set yet.
                If TypeOf value Is KsTcpSvrCommonLogger Then _Logger.Logger = CType(value, KsTcpSvrCommonLogger)
                _Worker.Logger = value
            End Set
        End Property

        ''' <summary>
        ''' Clamped to 0–10000 ms. For example, -5 becomes 0 and 20000 becomes 10000.
        ''' </summary>
        Public WriteOnly Property LoopSleepTime() As Integer Implements IKsDexBroadCaster.LoopSleepTime
            Set(ByVal value As Integer)
                If value < 0 Then
                    value = 0
                ElseIf value > 10000 Then
                    value = 10000
                End If
                _LoopSleepTime = value
            End Set
        End Property

        ''' <summary>
        ''' Returns True whether or not the thread actually started.
        ''' </summary>
        Public Function StartWork() As Boolean Implements IKsDexBroadCaster.StartWork
            Start()
            Return True
        End Function

        ''' <summary>
        ''' Clamped to 500–10000 ms. For example, 100 becomes 500, so Stop always waits at least
        ''' half a second before forcing the stop.
        ''' </summary>
        Public WriteOnly Property StopTime() As Integer Implements IKsDexBroadCaster.StopTime
            Set(ByVal value As Integer)
                If value < 500 Then
                    value = 500
                ElseIf value > 10000 Then
                    value = 10000
                End If
                _StopTime = value
            End Set
        End Property

        ''' <summary>
        ''' Returns False when the thread was still running after the wait in Stop.
        ''' </summary>
        Public Function StopWork() As Boolean Implements IKsDexBroadCaster.StopWork
            [Stop]()
            Return IsCompleted
        End Function

        ''' <summary>
        ''' Clamped to 0–10000 ms, in the same way as LoopSleepTime.
        ''' </summary>
        Public WriteOnly Property TaskSleepTime() As Integer Implements IKsDexBroadCaster.TaskSleepTime
            Set(ByVal value As Integer)
                If value < 0 Then
                    value = 0
                ElseIf value > 10000 Then
                    value = 10000
                End If
                _TaskSleepTime = value
            End Set
        End Property

        ''' <summary>
        ''' Setting Nothing makes DoWork skip delivery for every channel without logging, while
        ''' requests are still dequeued.
        ''' </summary>
        Public WriteOnly Property Worker() As IKsDexBroadCastWorker Implements IKsDexBroadCaster.Worker
            Set(ByVal value As IKsDexBroadCastWorker)
                _Worker = value
            End Set
        End Property
#End Region

        Public Sub New()
            ' Passes an empty string to the base constructor.
            MyBase.New("")
        End Sub
    End Class
End Namespace
