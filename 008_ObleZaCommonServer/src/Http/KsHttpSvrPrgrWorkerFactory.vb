
' Runs a polling loop that gives tasks from a main task handler to a pool of workers. It reuses an
' idle worker when there is one, otherwise asks the subclass's NewWorker for a new one while the
' pool is below a capped limit, and drops idle workers when the pool grows past that limit.
' StartFactory runs the loop either on a background thread or on the caller's thread. StopFactory
' sets a stop flag and waits, and the loop's Finally block stops every pooled worker and clears
' the running state. Each chosen worker receives MainTaskHandler and Settings just before it
' starts, so both should be set before starting the factory.
Namespace Http
    Public MustInherit Class KsHttpSvrPrgrWorkerFactory
        Implements IKsHttpWorkerPrgrFactory, IDisposable

        Protected _LastException As Exception = Nothing

        ''' <summary>
        ''' Keyed by WorkerID. Within this file only FactoryWork adds and removes entries, so the
        ''' loop thread owns the pool.
        ''' </summary>
        Protected _WrkDict As New Dictionary(Of String, IKsHttpWorkerPrgr)
        Private _MaxWorkerAllowed As Integer = 100
        ''' <summary>
        ''' These three counters are rebuilt by CountWorkers on every loop pass and read without
        ''' locking, so the WorkerCount properties show the state of the last pass.
        ''' </summary>
        Private _WorkCntCrnt As Integer = 0
        Private _WorkCntBussy As Integer = 0
        Private _WorkCntFree As Integer
        Protected _Logger As New KsTcpSvrCommLogWrapper
        Protected _MainTaskHdlr As KsProgressHandler
        Protected _Settings As KsSvrHttpSvrConfig
        Private _MyThread As Threading.Thread
        ''' <summary>
        ''' True for as long as FactoryWork runs, in either start mode. StartFactory and
        ''' ThreadIsRunning use it to detect a running loop.
        ''' </summary>
        Private _Working As Boolean = False
        ''' <summary>
        ''' Checked once per pass after the sleep, so a pass already under way finishes before the
        ''' loop exits.
        ''' </summary>
        Private _StopWork As Boolean

        '''<summary>Object to store, allow working with e.g. separate logfile</summary>
        Public Property Logger As KsTcpSvrCommLogWrapper Implements IKsHttpWorkerPrgrFactory.Logger
            Get
                Return _Logger
            End Get
            Set(value As KsTcpSvrCommLogWrapper)
                ' Nothing is replaced by a fresh wrapper, so _Logger never becomes Nothing through
                ' this setter and the loop can log without checks.
                If (value Is Nothing) Then
                    _Logger = New KsTcpSvrCommLogWrapper
                Else
                    _Logger = value
                End If
            End Set
        End Property

        '''<summary>Handle to main task handler, provides task to workers</summary>
        Property MainTaskHandler As KsProgressHandler Implements IKsHttpWorkerPrgrFactory.MainTaskHandler
            Get
                Return _MainTaskHdlr
            End Get
            Set(value As KsProgressHandler)
                _MainTaskHdlr = value
            End Set
        End Property

        '''<summary>Max amout of worker allowed</summary>
        Public Property MaxWorkerAllowed As Integer Implements IKsHttpWorkerPrgrFactory.MaxWorkerAllowed
            Get
                Return _MaxWorkerAllowed
            End Get
            Set(value As Integer)
                ' Clamps to 1..1000: 0 becomes 1, 5000 becomes 1000, 250 stays 250. Lowering it
                ' while running makes the next pass drop idle workers.
                Select Case value
                    Case Is < 1
                        _MaxWorkerAllowed = 1
                    Case Is > 1000
                        _MaxWorkerAllowed = 1000
                    Case Else
                        _MaxWorkerAllowed = value
                End Select
            End Set
        End Property


        Public Function SetAdditionalObjects(AddObj As Object, ObjID As String) As Boolean Implements IKsHttpWorkerPrgrFactory.SetAdditionalObjects
            ' Returns False whatever is passed; a subclass cannot override it because it is not
            ' Overridable.
            Return False
        End Function


        '''<summary>Server settings</summary>
        Public Property Settings As KsSvrHttpSvrConfig Implements IKsHttpWorkerPrgrFactory.Settings
            Get
                Return _Settings
            End Get
            Set(value As KsSvrHttpSvrConfig)
                _Settings = value
            End Set
        End Property

        ''' <summary>
        ''' May return Nothing, and the task then stays for a later pass. The returned WorkerID is
        ''' used as a dictionary key, so a duplicate makes Add throw and ends the loop through its
        ''' Catch.
        ''' </summary>
        Public MustOverride Function NewWorker() As IKsHttpWorkerPrgr

        ''' <summary>Start server and worker</summary>
        Public Function StartFactory(AsExtraThread As Boolean) As Boolean Implements IKsHttpWorkerPrgrFactory.StartFactory
            Try
                StartFactory = True
                ' Threaded mode refuses to start while the thread is running, or while _MyThread
                ' is still set, since FactoryWork clears it only at its very end.
                If (AsExtraThread) Then
                    If (ThreadIsRunning) Then
                        _Logger.AddTraceEntry("KsHttpSvrPrgrWorkerFactory.StartFactory: Can't start factory, factory is allready working!")
                        StartFactory = False
                    Else

                        If (_MyThread IsNot Nothing) Then
                            _Logger.AddTraceEntry("KsHttpSvrPrgrWorkerFactory.StartFactory: Can't start factory, old thread not complete finished!")
                            StartFactory = False
                        Else
                            _StopWork = False
                            _MyThread = New Threading.Thread(AddressOf FactoryWork)
                            ' A background thread does not keep the process alive on shutdown.
                            _MyThread.IsBackground = True
                            _MyThread.Start()
                        End If
                    End If
                Else
                    If (_Working) Then
                        _Logger.AddTraceEntry("KsHttpSvrPrgrWorkerFactory.StartFactory: Can't start factory, factory is allready working!")
                        StartFactory = False
                    Else
                        StartFactory = True
                        _StopWork = False
                        ' Blocks the caller until the loop ends, which happens when another thread
                        ' calls StopFactory or an exception escapes. The True set above is
                        ' returned only then.
                        FactoryWork()
                    End If
                End If
            Catch ex As Exception
                _Logger.AddTraceEntry("KsHttpSvrPrgrWorkerFactory.StartFactory: ERROR on factorystart: " & KsSvrHelpers.MakeExceptTree(ex))
                StartFactory = False
                ' If the failure came after the thread was created, that thread is aborted so it
                ' does not run on unobserved.
                Try
                    If (_MyThread IsNot Nothing) Then
                        _MyThread.Abort()
                    End If
                Catch ex2 As Exception
                    _Logger.AddTraceEntry("KsHttpSvrPrgrWorkerFactory.StartFactory: ERROR on factorystart, thread-abort due ERROR: " & KsSvrHelpers.MakeExceptTree(ex))
                End Try
            End Try

        End Function

        '''<summary>Stop thread. Worker like browserbar need some seconds, so set wait parameter higher</summary>
        ''' <param name="WaitTime">In Millisec. after which the frames should be stopped. If not > 0, no check or wait at all</param>
        Public Function StopFactory(WaitTime As Integer) As Boolean Implements IKsHttpWorkerPrgrFactory.StopFactory
            Try

                ' Sets the flag, then polls every 10 ms until WaitTime has passed or the loop
                ' reports it has finished. With WaitTime 0 or less the body still runs once, so
                ' the wait is about 10 ms. In caller-thread mode _MyThread is Nothing and nothing
                ' is awaited.
                _StopWork = True
                If (_MyThread IsNot Nothing) Then
                    Dim st As DateTime = Now
                    Do
                        Threading.Thread.Sleep(10)
                    Loop Until ((Now.Subtract(st).TotalMilliseconds > WaitTime) Or (Not ThreadIsRunning))

                End If
                ' True only when the loop has actually ended, so a timeout returns False.
                Return Not ThreadIsRunning
            Catch ex As Exception
                Return False
            End Try
        End Function

        ReadOnly Property ThreadState As Threading.ThreadState Implements IKsHttpWorkerPrgrFactory.ThreadState
            Get
                If (_MyThread Is Nothing) Then
                    Return Threading.ThreadState.Unstarted
                Else
                    Return _MyThread.ThreadState
                End If
            End Get
        End Property

        ReadOnly Property ThreadIsRunning As Boolean Implements IKsHttpWorkerPrgrFactory.ThreadIsRunning
            Get
                If (_MyThread Is Nothing) Then
                    Return _Working
                Else

                    ' Running means the thread has neither the Unstarted nor the Stopped bit set,
                    ' or the loop flag is still on. A freshly started thread counts as running
                    ' even before FactoryWork sets _Working.
                    Return (((_MyThread.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped)) = 0) Or (_Working))

                End If
            End Get
        End Property

        ReadOnly Property WorkerCountBussy As Integer Implements IKsHttpWorkerPrgrFactory.WorkerCountBussy
            Get
                Return _WorkCntBussy
            End Get
        End Property

        ReadOnly Property WorkerCountCurrent As Integer Implements IKsHttpWorkerPrgrFactory.WorkerCountCurrent
            Get
                Return _WorkCntCrnt
            End Get
        End Property

        ReadOnly Property WorkerCountFree As Integer Implements IKsHttpWorkerPrgrFactory.WorkerCountFree
            Get
                Return _WorkCntFree
            End Get
        End Property

        '''<summary>Recounts the pooled workers and lists the free ones.</summary>
        Private Sub CountWorkers(ByVal FreeWorkIDs As Microsoft.VisualBasic.Collection)
            ' Counts are rebuilt from scratch each time. FreeWorkIDs is a 1-based VB Collection
            ' that is cleared and refilled with the IDs of idle workers.
            _WorkCntCrnt = _WrkDict.Count
            _WorkCntBussy = 0
            _WorkCntFree = 0
            FreeWorkIDs.Clear()
            For Each Work As IKsHttpWorkerPrgr In _WrkDict.Values
                If (Work.IsBussy) Then
                    _WorkCntBussy += 1
                Else
                    _WorkCntFree += 1
                    FreeWorkIDs.Add(Work.WorkerID)
                End If
            Next
        End Sub

        '''<summary>Thread work</summary>
        Private Sub FactoryWork()
            Try
                _Working = True
                Dim FreeWorkIDs As New Microsoft.VisualBasic.Collection
                Do
                    CountWorkers(FreeWorkIDs)
                    ' Removes every idle worker, not just the excess. For example, with a cap of
                    ' 10 and 12 workers of which 5 are idle, all 5 go and 7 busy workers remain.
                    ' The recount keeps FreeWorkIDs from naming removed keys.
                    If (_WorkCntCrnt > _MaxWorkerAllowed) Then
                        For Each WorkID As String In FreeWorkIDs
                            _WrkDict.Remove(WorkID)
                        Next
                        CountWorkers(FreeWorkIDs)
                    End If
                    If (_MainTaskHdlr IsNot Nothing) Then
                        Dim MainTask As KsPrgrTaskHdlr
                        MainTask = _MainTaskHdlr.GetOldestUnhandledTask()
                        If (MainTask IsNot Nothing) Then
                            Dim wrk As IKsHttpWorkerPrgr = Nothing
                            If (FreeWorkIDs.Count > 0) Then
                                ' Takes the first idle worker; the index is 1 because Collection
                                ' is 1-based.
                                wrk = _WrkDict.Item(FreeWorkIDs(1))
                            Else
                                ' A new worker is made only when none is idle and the pool is
                                ' under the cap. Otherwise nothing is started in this pass.
                                If (_WrkDict.Count < _MaxWorkerAllowed) Then
                                    wrk = NewWorker()
                                    If (wrk IsNot Nothing) Then
                                        _WrkDict.Add(wrk.WorkerID, wrk)
                                    End If
                                End If
                            End If
                            If (wrk IsNot Nothing) Then
                                ' Holds the task object's monitor while the worker is configured
                                ' and started, so other code that locks the same task object waits
                                ' meanwhile.
                                SyncLock MainTask
                                    wrk.MainTaskHandler = _MainTaskHdlr
                                    wrk.Settings = _Settings
                                    ' Only a successful StartWork is logged; a refused start
                                    ' leaves nothing in the log.
                                    If (wrk.StartWork(MainTask.TaskID, True)) Then
                                        _Logger.AddTraceEntry("KsHttpSvrPrgrWorkerFactory.FactoryWork: Handle new task. ID: """ & MainTask.TaskID & """")
                                    End If
                                End SyncLock
                            End If
                        End If
                    End If
                    ' At most one task is handed out per pass, and the 2 ms pause keeps the loop
                    ' from spinning a core.
                    Threading.Thread.Sleep(2)
                Loop While (Not _StopWork)
            Catch ex As Exception
                ' Any exception ends the loop for good; the factory has to be started again.
                _Logger.AddTraceEntry("KsHttpSvrPrgrWorkerFactory.FactoryWork: ERROR: " & KsSvrHelpers.MakeExceptTree(ex))
            Finally
                Try
                    ' Each worker still in the pool gets StopWork(10). Workers dropped by trimming
                    ' are no longer in the dictionary and are not reached here.
                    For Each wrk As IKsHttpWorkerPrgr In _WrkDict.Values
                        wrk.StopWork(10)
                    Next
                Catch ex As Exception
                    _Logger.AddTraceEntry("KsHttpSvrPrgrWorkerFactory.FactoryWork: ERROR on stop worker: " & KsSvrHelpers.MakeExceptTree(ex))
                End Try
                _Working = False
                ' Clearing the thread reference lets StartFactory create a new thread on the next
                ' start.
                _MyThread = Nothing
            End Try
        End Sub


#Region "IDisposable Support"
        Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

        ' Dispose-Methode zur Bereinigung aufrufen, die vom Client aufgerufen wird oder von Finalize
        Protected Overridable Overloads Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If

                ' Stops the factory with a 500 ms wait on the first Dispose only, whether
                ' disposing is True or False; later calls do nothing.
                StopFactory(500)
            End If
            Me.disposedValue = True
        End Sub

        ' Code, der von Visual Basic hinzugefügt wird, um das Dispose-Muster korrekt zu implementieren.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Stellen Sie Bereinigungscode oben in der Dispose(disposing As Boolean)-Methode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

    ''' <summary>
    ''' Carries the request given to the constructor and a ReturnCode that starts at 0 until a
    ''' handler sets it.
    ''' </summary>
    Public Class KsHttpWorkerRequestEventArgs
        Inherits EventArgs

        Private _Req As KsHttpRequest, _RetCode As Integer
        Sub New(Req As KsHttpRequest)
            _Req = Req
        End Sub
        Public Property ReturnCode As Integer
            Get
                Return _RetCode
            End Get
            Set(value As Integer)
                _RetCode = value
            End Set
        End Property

    End Class

End Namespace
