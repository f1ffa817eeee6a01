' Base class for a worker that takes one request task at a time from a task collection and
' processes it on its own background thread. StartWork checks for successful initialisation and a
' creator, claims a free task, clears out any previous thread through ThreadDispose and starts
' DoWork. DoWork waits until the client data is complete, asks the creator for a function object,
' runs it and reports progress and errors back as send items on the task. _WorkerState goes from
' Created or Idle to Bussy on start and back to Idle in DoWork's Finally; Dispose stops the thread
' before calling the derived DisposeMe.
Imports System.Threading

Namespace WorkHandler

    Public MustInherit Class QuavitoWHWorkerClass
        Implements IDisposable

        ''' <summary>
        ''' New GUID per instance; the string constructor replaces it only with a non-blank ID.
        ''' </summary>
        Protected _WorkerID As String = Guid.NewGuid.ToString()
        Protected _MyThread As System.Threading.Thread
        Protected _startTime As DateTime = Now

        ''' <summary>
        ''' Created or Idle lets StartWork claim a task; in Bussy, MainError, Disposing and Disposed
        ''' StartWork claims nothing.
        ''' </summary>
        Protected _WorkerState As QuavitoWHWorkerStates = QuavitoWHWorkerStates.Created
        ''' <summary>
        ''' Task being processed; DoWork reads it without a Nothing check, so StartWork sets it
        ''' before the thread starts.
        ''' </summary>
        Protected _RqstTsk As QuavitoWHReqTaskHandler = Nothing

        ''' <summary>
        ''' Function object from the creator for the current task; it stays set after DoWork ends,
        ''' so a later ThreadDispose still asks it to stop.
        ''' </summary>
        Protected _Worker As IQuavitoWHWorkFctnInterface
        Protected _Creator As IQuavitoWHWorkerCreatorInterface

        ''' <summary>
        ''' Polled by DoWork's wait loop; ThreadDispose sets it to end that loop, and StartWork
        ''' clears it again before a new thread starts.
        ''' </summary>
        Protected _StopWork As Boolean = False

        Protected _RqstStart As DateTime
        Protected _RqstEnd As DateTime
        Protected _RqstFnctn As String = String.Empty

        ''' <summary>
        ''' Nothing in this class sets it to True; StartWork refuses to run until a derived class
        ''' does.
        ''' </summary>
        Protected _InitSuccessful As Boolean = False

        ''' <summary>
        ''' Handed unchanged to each function object before WorkFunction runs.
        ''' </summary>
        Protected _Logger As Object
        Protected _DbConn As Object

        Protected MustOverride Sub WriteTraceItm(ByVal Source As String, ByVal MsgStr As String)
        Protected MustOverride Sub WriteTraceItm(ByVal Source As String, ByVal MsgStr As String, ByVal Excpt As Exception)
        Protected MustOverride Sub WriteTimeItm()
        Public MustOverride Function InitWorker(ByVal Params() As Object) As Boolean


        Public Sub New()
        End Sub

        ''' <summary>
        ''' Example: "  W7 " becomes "W7"; Nothing or whitespace falls back to a new GUID.
        ''' </summary>
        Public Sub New(ByVal xWrkID As String)
            _WorkerID = (String.Empty & xWrkID).Trim
            If String.IsNullOrEmpty(_WorkerID) Then
                _WorkerID = Guid.NewGuid.ToString()
            End If
        End Sub

        ''' <summary>
        ''' The task is claimed under this worker's ID; when none is free the worker goes back to
        ''' Idle and returns True.
        ''' </summary>
        Public Function StartWork(ByVal TaskCol As QuavitoHWReqTaskColl) As Boolean

            Try
                If _InitSuccessful = False Then
                    Call WriteTraceItm("QuavitoWHWorkerClass.StartWork", "Can't start work. Worker not initialized or initialisation failed!")
                    Return False
                End If

                If _Creator Is Nothing Then
                    Call WriteTraceItm("QuavitoWHWorkerClass.StartWork", "No creator available!")
                    Return False
                End If

                If _WorkerState = QuavitoWHWorkerStates.Created Or _WorkerState = QuavitoWHWorkerStates.Idle Then

                    _WorkerState = QuavitoWHWorkerStates.Bussy
                    _RqstTsk = TaskCol.GetNextFreeTask(WorkerID)
                    If _RqstTsk Is Nothing Then
                        ' No matching taks found
                        _WorkerState = QuavitoWHWorkerStates.Idle
                        Return True
                    Else
                        Call WriteTraceItm("QuavitoWHWorkerClass.StartWork", "Start ""ThreadDispose"" ...")
                        ' Releases any earlier thread first: sets _StopWork, asks the previous
                        ' function object to stop, and waits up to about 200 ms per step before
                        ' aborting.
                        ThreadDispose(200)

                        ' ThreadDispose normally leaves _MyThread Nothing; a remaining reference
                        ' means it was not released, so the task gets error 100 with RequestFailed
                        ' and the worker returns to Idle without starting a thread.
                        If _MyThread IsNot Nothing Then
                            ' No free thread - abort
                            Dim NoThread As New QuavitoWrkHdlrDtaError(100, "No free thread. Request aborted!")
                            NoThread.ErrSrc = "DBServer.QuavitoWHWorkerClass.StartWork"
                            NoThread.RequestFailed = True
                            _RqstTsk.AddSendItm(New QuavitoWHdataItem(_RqstTsk.RequestID, True, NoThread))
                            _WorkerState = QuavitoWHWorkerStates.Idle
                        Else
                            Dim MyMsg As New QuavitoWrkHdlrDtaMessage("Starte Verarbeitung der Anfrage...", "Db-Server.QuavitoWHWorkerClass.StartWork")
                            _RqstTsk.AddSendItm(New QuavitoWHdataItem(_RqstTsk.RequestID, False, MyMsg))
                            ' Has to follow ThreadDispose, which left it True; otherwise the new
                            ' DoWork would leave its wait loop at once and exit.
                            _StopWork = False
                            _MyThread = New System.Threading.Thread(AddressOf DoWork)
                            ' A background thread does not keep the process alive once the
                            ' foreground threads end.
                            _MyThread.IsBackground = True
                            _MyThread.Start()
                        End If

                    End If
                End If
            Catch ex As Exception
                ' Any exception here, for example from GetNextFreeTask or AddSendItm, leaves
                ' MainError, which only Dispose changes in this class.
                _WorkerState = QuavitoWHWorkerStates.MainError
                Return False
            End Try

        End Function

        Public ReadOnly Property State() As QuavitoWHWorkerStates
            Get
                Return _WorkerState
            End Get
        End Property

        Public ReadOnly Property WorkerID() As String
            Get
                Return _WorkerID
            End Get
        End Property

        ''' <summary>
        ''' Runs on the worker thread. Polls the task every 5 ms until its data is complete, the
        ''' sender counts as dead, or _StopWork is set, then asks _Creator for a function object and
        ''' runs WorkFunction on the task. Every outcome other than success adds a send item whose
        ''' second argument is True, while the progress messages pass False.
        ''' </summary>
        Private Sub DoWork()

            Try
                ' In this section the worker processes the request
                ' If the job is done and the request filled out
                ' the result will be fed back to the delegate
                _RqstStart = Now

                Dim StartWorkTime As DateTime = Now
                Dim RunWorker As Boolean = False

                Do
                    Thread.Sleep(5)

                    Dim CheckTime As DateTime = Now
                    ' After five seconds without complete data, each pass adds a progress message
                    ' with code -1, so one arrives roughly every 5 ms until the loop ends.
                    Dim TimeSpan As TimeSpan = CheckTime.Subtract(StartWorkTime)
                    If TimeSpan.TotalSeconds > 5 Then
                        Dim NoDataTS As New QuavitoWrkHdlrDtaMessage("Daten noch nicht vollständig", "Db-Server.QuavitoWHWorkerClass.DoWork", -1)
                        _RqstTsk.AddSendItm(New QuavitoWHdataItem(_RqstTsk.RequestID, False, NoDataTS))
                    End If

                Loop Until _RqstTsk.ReceiveIsReady Or _RqstTsk.IsDeadRec() Or _StopWork

                ' A stop request ends the thread without a send item; the Finally block still
                ' records the end time and returns the state to Idle.
                If _StopWork Then
                    Exit Sub
                End If

                If _RqstTsk.IsDeadRec() Then
                    Call WriteTraceItm("QuavitoWHWorkerClass.DoWork", "FAILURE: Request aborted - sender seems dead")
                    Dim NoResource As New QuavitoWrkHdlrDtaError(101, "Timeout! Clientdata not received in time", "Db-Server.QuavitoWHWorkerClass.DoWork")
                    NoResource.RequestFailed = True
                    _RqstTsk.AddSendItm(New QuavitoWHdataItem(_RqstTsk.RequestID, True, NoResource))
                    Exit Sub
                End If


                ' Get worker

                _Worker = Nothing
                ' RunWorker is read after the call as the creator's second answer. No object with
                ' True gives informational message 999, no object with False gives error 105, an
                ' object with False gives error 105, and only an object with True runs the job.
                _Worker = _Creator.GetWorker(_RqstTsk, RunWorker)
                If _Worker Is Nothing Then
                    If RunWorker = True Then
                        Dim InfoMsg As New QuavitoWrkHdlrDtaMessage("Es konnte keine passende Verarbeitungsroutine gefunden werden. Der Vorgang wird abgebrochen", "Db-Server.QuavitoWHWorkerClass.DoWork", 999)
                        _RqstTsk.AddSendItm(New QuavitoWHdataItem(_RqstTsk.RequestID, True, InfoMsg))
                    Else
                        Dim NoWorker As New QuavitoWrkHdlrDtaError(105, "Internal Error. Can't create worker", "Db-Server.QuavitoWHWorkerClass.DoWork")
                        NoWorker.RequestFailed = True
                        _RqstTsk.AddSendItm(New QuavitoWHdataItem(_RqstTsk.RequestID, True, NoWorker))
                    End If
                    Return
                Else
                    If RunWorker = False Then
                        Dim NoWorker As New QuavitoWrkHdlrDtaError(105, "Internal Error on creation of worker", "Db-Server.QuavitoWHWorkerClass.DoWork")
                        NoWorker.RequestFailed = True
                        _RqstTsk.AddSendItm(New QuavitoWHdataItem(_RqstTsk.RequestID, True, NoWorker))
                        Exit Sub
                    Else
                        ' Woker is ready start job
                        With _Worker
                            ' Set before each job, since the creator may return a different object
                            ' per task.
                            .Logger = _Logger
                            .DbConn = _DbConn

                            If .WorkFunction(_RqstTsk) Then

                                Call WriteTraceItm("QuavitoWHWorkerClass.DoWork", "Task processed successful")

                            Else

                                Dim FailWorker As QuavitoWrkHdlrDtaError
                                ' Both branches pass LastException to SetFromException; they
                                ' differ only in message text and trace entry.
                                If .HasException Then
                                    Call WriteTraceItm("QuavitoWHWorkerClass.DoWork", "Worker failed caused by exception", .LastException)
                                    FailWorker = New QuavitoWrkHdlrDtaError(999, "Die Verarbeitung wurde mit einem Fehler beendet!", "Db-Server.QuavitoWHWorkerClass.DoWork")
                                    FailWorker.SetFromException(.LastException)
                                Else
                                    Call WriteTraceItm("QuavitoWHWorkerClass.DoWork", "Worker failed, see log for more informations")
                                    FailWorker = New QuavitoWrkHdlrDtaError(999, "Die Verarbeitung wurde mit einem Fehler beendet!" & vbCrLf & "Weitere Informationen liegen nicht vor", "Db-Server.QuavitoWHWorkerClass.DoWork")
                                    FailWorker.SetFromException(.LastException)
                                End If
                                FailWorker.RequestFailed = True
                                _RqstTsk.AddSendItm(New QuavitoWHdataItem(_RqstTsk.RequestID, True, FailWorker))

                                Exit Sub

                            End If
                        End With
                    End If
                End If

            Catch ex As Exception
                ' The exception is only traced; no send item tells the client, and the Finally
                ' below still returns the worker to Idle.
                Call WriteTraceItm("QuavitoWHWorkerClass.DoWork", "Unexpected exception!", ex)
            Finally
                ' Runs on every exit path, including early exits and thread aborts. Clearing
                ' _MyThread and going back from Bussy to Idle lets the next StartWork take a new
                ' task on a new thread.
                _RqstEnd = Now
                Call WriteTimeItm()
                _MyThread = Nothing
                If _WorkerState = QuavitoWHWorkerStates.Bussy Then _WorkerState = QuavitoWHWorkerStates.Idle
            End Try

        End Sub

        ''' <summary>
        ''' Stops the current function object and then the thread, each wait bounded by
        ''' WaitTimeMilliSecs: StartWork passes 200, Dispose 500. The function object is asked
        ''' through StopWork and polled every 10 ms through IsStopped; the thread's state then picks
        ''' the handling. All exceptions are swallowed, so the caller carries on either way.
        ''' </summary>
        Private Sub ThreadDispose(ByVal WaitTimeMilliSecs As Integer)
            Try
                _StopWork = True

                If Not _Worker Is Nothing Then
                    If Not _Worker.IsStopped Then
                        Dim StartTime As DateTime = Now
                        Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Worker is running. Will stop worker")
                        _Worker.StopWork = True
                        Do
                            Thread.Sleep(10)
                        Loop Until _Worker.IsStopped Or Now.Subtract(StartTime).TotalMilliseconds > WaitTimeMilliSecs

                        If _Worker.IsStopped Then
                            Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Worker stopped after " & Now.Subtract(StartTime).TotalMilliseconds.ToString("#,##0") & " ms")
                        Else
                            Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Worker NOT stopped after " & Now.Subtract(StartTime).TotalMilliseconds.ToString("#,##0") & " ms!")
                        End If
                    Else
                        Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Worker is allready stopped")
                    End If
                Else
                    Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "No worker available")
                End If

                ' ThreadState is a bit set, so each case masks one flag. The thread runs with
                ' IsBackground, so a live thread carries the Background flag; one sleeping in
                ' DoWork's 5 ms wait shows WaitSleepJoin plus Background, matches none of the
                ' first five cases and is aborted in Case Else.
                If Not _MyThread Is Nothing Then
                    ' first check: is thread allready terminatet?
                    Select Case True
                        ' Unstarted, Stopped and Aborted need no waiting; the reference is simply
                        ' dropped.
                        Case (_MyThread.ThreadState And System.Threading.ThreadState.Unstarted) = System.Threading.ThreadState.Unstarted
                            Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread is unstarted. No further action needed")
                            _MyThread = Nothing

                        Case (_MyThread.ThreadState And System.Threading.ThreadState.Stopped) = System.Threading.ThreadState.Stopped
                            Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread is stopped. No further action needed")
                            _MyThread = Nothing

                        Case (_MyThread.ThreadState And System.Threading.ThreadState.Aborted) = System.Threading.ThreadState.Aborted
                            Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread is aborted. No further action needed")
                            _MyThread = Nothing

                        ' Polls in 10 ms steps for Stopped or Aborted, and aborts the thread if it
                        ' is still referenced once the time is up.
                        Case (_MyThread.ThreadState And System.Threading.ThreadState.StopRequested) = System.Threading.ThreadState.StopRequested
                            Dim StartTime As DateTime = Now
                            Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread is stop-requested. Will wait for " & WaitTimeMilliSecs.ToString("#,##0") & " ms")
                            Do
                                Thread.Sleep(10)
                                If (_MyThread.ThreadState And System.Threading.ThreadState.Stopped) = System.Threading.ThreadState.Stopped Or _
                                   (_MyThread.ThreadState And System.Threading.ThreadState.Aborted) = System.Threading.ThreadState.Aborted Then
                                    Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread is stopped or aborted after " & Now.Subtract(StartTime).TotalMilliseconds.ToString("#,##0") & " ms")
                                    _MyThread = Nothing
                                End If
                            Loop Until Now.Subtract(StartTime).TotalMilliseconds > WaitTimeMilliSecs
                            If Not _MyThread Is Nothing Then
                                Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread can't be stopped. Will try abort (kill) ")
                                _MyThread.Abort()
                                _MyThread = Nothing
                            End If

                        Case (_MyThread.ThreadState And System.Threading.ThreadState.AbortRequested) = System.Threading.ThreadState.AbortRequested
                            Dim StartTime As DateTime = Now
                            Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread is abort-requested. Will wait for " & WaitTimeMilliSecs.ToString("#,##0") & " ms")
                            Do
                                Thread.Sleep(10)
                                If (_MyThread.ThreadState And System.Threading.ThreadState.Stopped) = System.Threading.ThreadState.Stopped Or _
                                   (_MyThread.ThreadState And System.Threading.ThreadState.Aborted) = System.Threading.ThreadState.Aborted Then
                                    Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread is stopped or aborted after " & Now.Subtract(StartTime).TotalMilliseconds.ToString("#,##0") & " ms")
                                    _MyThread = Nothing
                                End If
                            Loop Until Now.Subtract(StartTime).TotalMilliseconds > WaitTimeMilliSecs
                            If Not _MyThread Is Nothing Then
                                Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread can't be aborted!")
                                _MyThread.Abort()
                                _MyThread = Nothing
                            End If

                        ' Any running or waiting thread: abort first, then poll for Stopped or
                        ' Aborted; when the time is up the reference is dropped either way.
                        Case Else
                            ' Abort

                            Dim StartTime As DateTime = Now
                            Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Threadstate is """ & _MyThread.ThreadState.ToString & """. Will abort and wait for " & WaitTimeMilliSecs.ToString("#,##0") & " ms")
                            _MyThread.Abort()
                            Do
                                Thread.Sleep(10)
                                If (_MyThread.ThreadState And System.Threading.ThreadState.Stopped) = System.Threading.ThreadState.Stopped Or _
                                   (_MyThread.ThreadState And System.Threading.ThreadState.Aborted) = System.Threading.ThreadState.Aborted Then
                                    Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread is stopped or aborted after " & Now.Subtract(StartTime).TotalMilliseconds.ToString("#,##0") & " ms")
                                    _MyThread = Nothing
                                End If
                            Loop Until Now.Subtract(StartTime).TotalMilliseconds > WaitTimeMilliSecs
                            If Not _MyThread Is Nothing Then
                                Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "Thread can't be aborted!")
                                _MyThread = Nothing
                            End If

                    End Select
                Else
                    Call WriteTraceItm("TmhWhWorkerClass.ThreadDispose", "No thread available")
                End If

            Catch ex As Exception
            End Try

        End Sub

#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Marks the worker Disposing while ThreadDispose and DisposeMe run, then Disposed. A
            ' second call skips the cleanup but still sets Disposed. DisposeMe runs only after the
            ' thread has stopped or an abort was attempted.
            If Not Me.disposedValue Then
                _WorkerState = QuavitoWHWorkerStates.Disposing
                If disposing Then
                    ThreadDispose(500)
                    Call DisposeMe()
                End If
            End If
            Me.disposedValue = True
            _WorkerState = QuavitoWHWorkerStates.Disposed
        End Sub

        ''' <summary>
        ''' Derived cleanup, called only from Dispose with disposing True.
        ''' </summary>
        Protected MustOverride Sub DisposeMe()

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie weiter oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
