' Runs a background worker loop that watches a set of HTTP task objects and retires those that are
' disposed, too old or idle too long. Every CheckIntervall seconds the loop collects candidate
' task IDs under a lock on the task dictionary, then stops each one and waits up to StopTimeOut
' milliseconds for it to reach the Disposed state before removing it. The worker and Dispose share
' the dictionary and the _StopThrd flag. Dispose sets the flag, waits for the worker to clear
' _WorkerThrd, aborts it if needed, and then disposes or stops every remaining task.
Imports ObleZa.Common.Server.Http
Imports ObleZa.Common.Server
Imports ObleZa.Common.Request.Http

Namespace FktHdl2

    Public Class QuavitoHttpTaskHandler
        Implements IDisposable

        ''' <summary>
        ''' A default logger is used unless the constructor is given a non-null one, so _Logger is
        ''' never Nothing.
        ''' </summary>
        Private _Logger As New KsHttpLogWrapper


        ''' <summary>
        ''' Holds the tasks keyed by TaskID; both the worker loop and Dispose lock on this
        ''' dictionary itself before reading or changing it.
        ''' </summary>
        Private _MyTasks As New Dictionary(Of String, IQuavitoHttpTask)
        ''' <summary>
        ''' Polled by the worker at each stage of a check; only Dispose sets it to True.
        ''' </summary>
        Private _StopThrd As Boolean = False
        Private _WorkerThrd As System.Threading.Thread = Nothing

        ''' <summary>
        ''' Units are seconds for the lifetime, idle and check values and milliseconds for the stop
        ''' wait; the defaults match the documented defaults of the clamping properties below.
        ''' </summary>
        Private _MaxLifeTime As Integer = 900
        Private _ActnTimeOut As Integer = 60
        Private _StopTimeOut As Integer = 500
        Private _CheckInterv As Integer = 10


        Public Sub New(Logger As KsHttpLogWrapper)
            If Not Logger Is Nothing Then _Logger = Logger
        End Sub

        '------------------------------------------------------------------------------
        ' Timeout timers
        '------------------------------------------------------------------------------

        ''' <summary>
        ''' Dies ist der Gesamtzeitraum, bei dessen Überschreitung auch eine
        ''' erstellte Tx-AsyncTask, weil nicht disposed, gestoppt (beendet) wird.
        ''' Dieser Zeitwert hat Priorität vor 'ActionTimeOut'.
        ''' 900(.15 min), 10 - 86400(24 h)
        ''' </summary>
        Public Property MaxLifeTime() As Integer
            Get
                Return _MaxLifeTime
            End Get
            Set(ByVal value As Integer)
                ' Out-of-range values are clamped, not rejected: setting 5 stores 10, and setting
                ' 100000 stores 86400.
                Select Case value
                    Case Is < 10
                        value = 10
                    Case Is > 86400
                        value = 86400
                End Select

                _MaxLifeTime = value
            End Set
        End Property

        ''' <summary>
        ''' Dies ist das Zeittoleranzfenster, in dem sich eine TxAsyncTask, bei
        ''' 'Nicht_Disposed, max. befinden darf. Hierbei wird die Zeit seit
        ''' letztem Zugriff/Aktion geprüft. Sollte das Zielsystem nicht
        ''' antworten, oder das Quavito-System zu lange mit einem Timeout arbeiten,
        ''' so kann eine nicht disposte Ressource vom TxAsyncTaskHandler
        ''' eliminiert (via 'Dispose') werden.
        ''' 60 (min. 1 min), 5 - 120 sec.
        ''' DefaultValue: 60
        ''' </summary>
        Public Property ActionTimeOut() As Integer
            Get
                Return _ActnTimeOut
            End Get
            Set(ByVal value As Integer)
                ' Setting 200 stores 120 and setting 2 stores 5; the worker compares this against
                ' the seconds since the task's LastAccess.
                Select Case value
                    Case Is < 5
                        value = 5
                    Case Is > 120
                        value = 120
                End Select

                _ActnTimeOut = value
            End Set
        End Property

        ''' <summary>
        ''' Dieser Zeitwert gibt an, wie lange eine Aktion (Dispose) überwacht wird.
        ''' 500 (max. dter AsyncAction)
        ''' 100 - 2000 millisec.
        ''' </summary>
        Public Property StopTimeOut() As Integer
            Get
                Return _StopTimeOut
            End Get
            Set(ByVal value As Integer)
                ' Clamped to 100..2000 ms; this is how long the worker busy-waits for one task to
                ' become Disposed after StopTask.
                Select Case value
                    Case Is < 100
                        value = 100
                    Case Is > 2000
                        value = 2000
                End Select

                _StopTimeOut = value

            End Set
        End Property

        ''' <summary>
        ''' Während des Checks erfolgt auch gleichzeitig die Cleanup-Routine!
        ''' 10 (Serversynchon, keine Spur)
        ''' 5 - 120 sec.
        ''' </summary>
        Public Property CheckIntervall() As Integer
            Get
                Return _CheckInterv
            End Get
            Set(ByVal value As Integer)
                ' Clamped to 5..120 seconds; the worker compares this against the time since its
                ' last completed check.
                Select Case value
                    Case Is < 5
                        value = 5
                    Case Is > 120
                        value = 120
                End Select
                _CheckInterv = value
            End Set
        End Property

        '------------------------------------------------------------------------------
        ' TaskThreadWork
        '------------------------------------------------------------------------------

        Private Sub DoThreadWork()
            Try
                ' The first check runs only after one full interval has passed from thread start,
                ' not immediately.
                Dim LastChkTime As Date = Now
                Dim SpanLastCheck As TimeSpan
                Do
                    SpanLastCheck = Now.Subtract(LastChkTime)

                    If SpanLastCheck.TotalSeconds >= _CheckInterv Then
                        Try
                            ' Keys are gathered first and processed after the enumeration, because
                            ' removing entries from the dictionary while enumerating its Values
                            ' would invalidate the enumerator.
                            Dim TaskKeys As New Collection

                            SyncLock _MyTasks
                                For Each mTsk As IQuavitoHttpTask In _MyTasks.Values
                                    ' Disposed tasks are queued for removal whether or not they
                                    ' are permanent.
                                    If mTsk.SysInfo.TaskState = QuavitoHttpTaskStates.Disposed Then
                                        TaskKeys.Add(mTsk.SysInfo.TaskID)
                                    Else
                                        ' Permanent tasks are never timed out; only non-permanent
                                        ' ones are checked against lifetime and idle time.
                                        Dim IsTimeOutFromStart As Boolean = Not mTsk.IsPermTask
                                        SpanLastCheck = Now.Subtract(mTsk.SysInfo.StartTime)

                                        ' Either limit triggers a stop: with defaults 900/60, a
                                        ' task started 100 s ago but last accessed 70 s ago is
                                        ' queued because 70 > 60.
                                        If IsTimeOutFromStart And ((SpanLastCheck.TotalSeconds > _MaxLifeTime) _
                                            Or (Now.Subtract(mTsk.LastAccess).TotalSeconds > _ActnTimeOut)) _
                                            Then TaskKeys.Add(mTsk.SysInfo.TaskID)
                                    End If
                                    If _StopThrd Then Exit For
                                Next
                            End SyncLock

                            ' Leaves the polling loop entirely, so no queued task is stopped once
                            ' shutdown is requested.
                            If _StopThrd Then Exit Do

                            For Each mKey As String In TaskKeys
                                If _StopThrd Then Exit For
                                Dim mTsk As IQuavitoHttpTask = Nothing
                                ' The dictionary lock is held only for the lookup, so it is not
                                ' kept while a task is being stopped.
                                SyncLock _MyTasks
                                    mTsk = _MyTasks(mKey)
                                End SyncLock
                                If Not mTsk Is Nothing Then
                                    ' Locking the task object serializes the stop-and-wait
                                    ' sequence with any other code that locks the same task.
                                    SyncLock mTsk
                                        ' A task whose StopTask returns False stays in the
                                        ' dictionary and is examined again on the next check.
                                        If Not mTsk.StopTask() Then
                                            _Logger.AddTraceEntry("QuavitoHttpTaskHandler.DoThreadWork: (INNER LOOP) -> Can' not stop task after lifetime [TaskID: """ & mTsk.SysInfo.TaskID & """, TaskType: """ & mTsk.TaskObjType & """]")
                                        Else
                                            Dim StatTmStmp As Date = Now
                                            Dim IsTimeOut As Boolean = False
                                            ' Spins without sleeping until the task reports
                                            ' Disposed, StopTimeOut ms elapse or shutdown starts;
                                            ' with the default 500 ms, a task that never disposes
                                            ' is given up after half a second.
                                            Do
                                                IsTimeOut = (Now.Subtract(StatTmStmp).TotalMilliseconds > _StopTimeOut)
                                            Loop While Not (IsTimeOut Or (mTsk.SysInfo.TaskState = QuavitoHttpTaskStates.Disposed) Or _StopThrd)

                                            ' This Exit Do ends the outer polling loop, not the
                                            ' wait loop, which has already finished.
                                            If _StopThrd Then Exit Do

                                            If IsTimeOut Then _Logger.AddTraceEntry("QuavitoHttpTaskHandler.DoThreadWork: (INNER LOOP) -> TIMEOUT on Stop-Request [TaskID: """ & mTsk.SysInfo.TaskID & """, TaskType: """ & mTsk.TaskObjType & """]")

                                            ' A task that timed out without reaching Disposed is
                                            ' kept and retried on a later check.
                                            If mTsk.SysInfo.TaskState = QuavitoHttpTaskStates.Disposed Then
                                                SyncLock _MyTasks
                                                    _MyTasks.Remove(mKey)
                                                End SyncLock
                                            End If

                                        End If

                                    End SyncLock
                                End If

                            Next

                        Catch ex As Exception
                            ' An error in one check cycle is logged and the loop continues;
                            ' LastChkTime is still reset below.
                            _Logger.AddTraceEntry(KsSvrHelpers.GetErrMsgToLine(ex, "QuavitoHttpTaskHandler.DoThreadWork: (INNER LOOP) -> "))
                        End Try

                        ' The interval is measured from the end of a check, so a slow check pushes
                        ' back the next one.
                        LastChkTime = Now
                    End If

                    ' Task-Execution-Thread is fully CPU-DEDICATED!!!
                    ' If we don't pause the loop here the CPU load will be dramatically high!!!
                    System.Threading.Thread.Sleep(20)
                Loop While Not _StopThrd

            Catch ex As Exception
                ' Any exception escaping the loop is logged and ends the worker.
                _Logger.AddTraceEntry(KsSvrHelpers.GetErrMsgToLine(ex, "QuavitoHttpTaskHandler.DoThreadWork: "))

            End Try
            ' Clearing its own reference is the signal Dispose polls for to know the worker has
            ' exited.
            _WorkerThrd = Nothing
        End Sub

        '------------------------------------------------------------------------------
        ' IDisposable Support
        '------------------------------------------------------------------------------
        Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

        ''' <summary>
        ''' True once Dispose(Boolean) has run, whether or not it completed without errors.
        ''' </summary>
        ReadOnly Property IsDisposed() As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                Try
                    If disposing Then
                        ' Waiting only makes sense if a worker reference exists; otherwise Dispose
                        ' goes straight to releasing the tasks.
                        If Not _WorkerThrd Is Nothing Then
                            Dim prsTm As Date = Now
                            Dim TimeOut As Boolean = False

                            ' After raising the flag, Dispose polls every 10 ms for about one
                            ' second for the worker to clear _WorkerThrd.
                            _StopThrd = True
                            Do
                                TimeOut = (Now.Subtract(prsTm).TotalSeconds > 1.0)
                                System.Threading.Thread.Sleep(10)
                            Loop While Not (TimeOut Or (_WorkerThrd Is Nothing))

                            If TimeOut Then
                                If Not _WorkerThrd Is Nothing Then
                                    ' If the worker has not exited within the first second, it is
                                    ' aborted and given one more second to clear its reference.
                                    _WorkerThrd.Abort()
                                    TimeOut = False

                                    prsTm = Now
                                    Do
                                        TimeOut = (Now.Subtract(prsTm).TotalSeconds > 1.0)
                                        System.Threading.Thread.Sleep(10)
                                    Loop While Not (TimeOut Or (_WorkerThrd Is Nothing))

                                    If TimeOut Then
                                        _Logger.AddTraceEntry("QuavitoHttpTaskHandler.Dispose: Timeout on stopping of workerthread")
                                        If Not _WorkerThrd Is Nothing Then _Logger.AddTraceEntry("QuavitoHttpTaskHandler.Dispose: Workerthread not aborted")
                                    End If

                                Else
                                    _Logger.AddTraceEntry("QuavitoHttpTaskHandler.Dispose: Timeout on stopping of workerthread, but thread is stopped")
                                End If
                            Else
                                _Logger.AddTraceEntry("QuavitoHttpTaskHandler.Dispose: Workerthread is stopped")
                            End If
                        End If


                        ' Tasks that implement IDisposable are disposed; all others only get a
                        ' stop request. The dictionary is emptied afterwards either way.
                        SyncLock _MyTasks
                            For Each mTsk As IQuavitoHttpTask In _MyTasks.Values
                                If TypeOf mTsk Is IDisposable Then
                                    DirectCast(mTsk, IDisposable).Dispose()
                                    _Logger.AddTraceEntry("QuavitoHttpTaskHandler.Dispose: Task """ & mTsk.Info.TaskID & """ disposed")
                                Else
                                    mTsk.StopTask()
                                    _Logger.AddTraceEntry("QuavitoHttpTaskHandler.Dispose: Task """ & mTsk.Info.TaskID & """ [StopTask] requested")
                                End If
                            Next
                            _MyTasks.Clear()
                        End SyncLock

                    End If

                Catch ex As Exception
                    _Logger.AddTraceEntry(KsSvrHelpers.GetErrMsgToLine(ex, "QuavitoHttpTaskHandler.Dispose: "))
                End Try
            End If

            ' Set even after a caught exception or when disposing is False, so any later call does
            ' nothing.
            Me.disposedValue = True
        End Sub


        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Runs the managed cleanup path and suppresses finalization for this instance.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
