' Base for workers that run one assigned task, given either as a KsDx2TaskObj or a
' KsDx2TaskObjProxy, through the subclass's HandleTask or HandleTaskProxy. The caller sets Logger
' and Settings, assigns TaskObject or TaskObjectProxy, and calls StartWork. StartWork runs the
' handler inline or, when HasExtraThread is set, on a background thread. Busy state is kept in
' _IsWorking together with paired ToggleState calls on Statistics, and no new work starts once
' EndOfLifeTime is reached. AbortWork and ResetWorker raise the shared _AbortWork flag and abort a
' running background thread.
Namespace DEX2
Public MustInherit Class KsDx2WorkerBase
    Implements IKsDx2Worker

    Public Event ConnectionNotify As KsSvrWorkerEventHandler Implements IKsDx2Worker.ConnectionNotify
    Public Event ServerNotify As KsSvrWorkerEventHandler Implements IKsDx2Worker.ServerNotify

    ''' <summary>
    ''' Without an ID the worker gets a new GUID string.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _WorkerID = Guid.NewGuid.ToString
    End Sub

    ''' <summary>
    ''' String.Empty &amp; WrkrID turns Nothing into an empty string before Trim, so Nothing, "" or
    ''' "   " all fall back to a new GUID, while "  w1 " becomes "w1".
    ''' </summary>
    Public Sub New(ByVal WrkrID As String)
        MyBase.New()
        _WorkerID = (String.Empty & WrkrID).Trim
        If _WorkerID = String.Empty Then _WorkerID = Guid.NewGuid.ToString
    End Sub

    Protected _WorkerID As String = String.Empty
    Protected _AbortWork As Boolean
    ''' <summary>
    ''' Set when the instance is created and read only by EndOfLifeTime as the start of the worker's
    ''' lifetime.
    ''' </summary>
    Private _Start As DateTime = Now
    Protected _LastException As Exception
    ''' <summary>
    ''' Holds the background thread of the last StartWork in extra-thread mode; KillThreadObj and a
    ''' successful AbortWork drop it once it has ended.
    ''' </summary>
    Private _MyThread As Threading.Thread
    Private _ExtraThread As Boolean
    Protected _IsWorking As Boolean
    Protected _Logger As New KsTcpSvrCommLogWrapper
    Protected _Statistics As New KsDx2Stat
    Protected _TaskObj As KsDx2TaskObj
    Protected _TaskObjP As KsDx2TaskObjProxy
    Protected _ObjSettings As Object

    Public Function AbortWork() As Boolean Implements IKsDx2Worker.AbortWork
        Dim _LogID As String = "KsDx2WorkerBase.AbortWork [" & _WorkerID & "]: "
        _Logger.AddTraceEntry(_LogID & "Abort work started")

        ' Raised before any other check, so the protected flag is set even when the worker is idle
        ' or runs inline.
        _AbortWork = True
        If Not IsWorking Then
            _Logger.AddTraceEntry(_LogID & "Abort work successful (worker allready free)")
            Return True
        End If

        ' With no background thread the handler runs on its caller's thread, so only the flag can
        ' reach it and the call reports success.
        If Not (_MyThread Is Nothing) Then
            Try
                If _MyThread.IsAlive Then
                    Try
                        _MyThread.Abort()
                    Catch ex As Exception
                        ' Nop
                    End Try

                    ' Polls every 5 ms for up to 5 seconds until the Stopped bit of the
                    ' flags-valued ThreadState is set.
                    Dim _waitStart As DateTime = Now
                    Do
                        Threading.Thread.Sleep(5)
                    Loop Until Now.Subtract(_waitStart).TotalSeconds > 5 Or _
                        (_MyThread.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped

                    ' On success the thread reference, _IsWorking and the busy statistics state
                    ' are reset, so StartWork can accept a new task.
                    If (_MyThread.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped Then
                        _MyThread = Nothing
                        _IsWorking = False
                        If _Statistics.IsBussy Then _Statistics.ToggleState()

                        _Logger.AddTraceEntry(_LogID & "Abort work successful (thread stopped)")
                        Return True
                    Else
                        _Logger.AddTraceEntry(_LogID & "Abort work FAILED! Thread not stopped within 5 sec.")
                        Return False
                    End If
                End If
            Catch ex As Exception
                _Logger.AddTraceEntry(_LogID & "Abort work FAILED " & KsDx2Helpers.GetErrMsgToLine(ex))
                Return False
            End Try
        Else
            _Logger.AddTraceEntry(_LogID & "Abort work successful (no extra thread)")
            Return True
        End If
    End Function

    Public ReadOnly Property WorkerID() As String Implements IKsDx2Worker.WorkerID
        Get
            Return _WorkerID
        End Get
    End Property

    Public ReadOnly Property EndOfLifeTime() As Boolean Implements IKsDx2Worker.EndOfLifeTime
        Get
            ' 84400 seconds is about 23.4 hours after construction; from then on StartWork refuses
            ' to start.
            Return Now.Subtract(_Start).TotalSeconds >= 84400
        End Get
    End Property

    Public ReadOnly Property HasException() As Boolean Implements IKsDx2Worker.HasException
        Get
            Return Not (_LastException Is Nothing)
        End Get
    End Property

    Public Property HasExtraThread() As Boolean Implements IKsDx2Worker.HasExtraThread
        Get
            Return _ExtraThread
        End Get
        Set(ByVal value As Boolean)
            _ExtraThread = value
        End Set
    End Property

    Public ReadOnly Property IsWorking() As Boolean Implements IKsDx2Worker.IsWorking
        Get
            Return _IsWorking
        End Get
    End Property

    Public ReadOnly Property LastException() As Exception Implements IKsDx2Worker.LastException
        Get
            Return _LastException
        End Get
    End Property

    Public WriteOnly Property Logger() As IKsDx2Logger Implements IKsDx2Worker.Logger
        Set(ByVal value As IKsDx2Logger)
            ' Passes the logger on to the wrapper; the wrapper field itself stays the same
            ' instance.
            _Logger.LoggerDx2 = value
        End Set
    End Property

    ''' <summary>
    ''' Subclasses may override this; the base only delegates to AbortWork and returns its result.
    ''' </summary>
    Public Overridable Function ResetWorker() As Boolean Implements IKsDx2Worker.ResetWorker
        Dim _LogID As String = "KsDx2WorkerBase.ResetWorker [" & _WorkerID & "]: "
        _Logger.AddTraceEntryDx2(_LogID & "Reset worker by calling ""AbortWork""")

        Return AbortWork()
    End Function

    Public Overridable WriteOnly Property Settings() As Object Implements IKsDx2Worker.Settings
        Set(ByVal value As Object)
            _ObjSettings = value
        End Set
    End Property

    Public Function StartWork() As Boolean Implements IKsDx2Worker.StartWork
        Dim _LogID As String = "KsDx2WorkerBase.StartWork [" & _WorkerID & "]: "
        Try
            ' Guards run in this order, and the first that fails logs its reason and returns
            ' False: busy, end of lifetime, a leftover thread KillThreadObj cannot release, no
            ' task object, task already ready.
            If IsWorking Then
                _Logger.AddTraceEntryDx2(_LogID & "Can't start work. Worker is allready busy")
                Return False
            ElseIf EndOfLifeTime Then
                _Logger.AddTraceEntryDx2(_LogID & "Can't start work. Worker reached end of lifetime")
                Return False
            ElseIf Not _MyThread Is Nothing AndAlso Not KillThreadObj() Then
                _Logger.AddTraceEntryDx2(_LogID & "Can't start work. Threadobject is still exsisting and can't be killed")
                Return False
            ElseIf _TaskObj Is Nothing And _TaskObjP Is Nothing Then
                _Logger.AddTraceEntryDx2(_LogID & "Can't start work. No taskobject available")
                Return False
            ElseIf (If(_TaskObj Is Nothing OrElse Not _TaskObj.TaskInfo.TaskIsReady, 0, 1) Or _
                If(_TaskObjP Is Nothing OrElse Not _TaskObjP.TaskInfo.TaskIsReady, 0, 1)) <> 0 Then
                ' Reached when either If above yields 1, meaning that object is assigned and
                ' reports TaskIsReady; since the setters keep only one of the two assigned, this
                ' tests the current task.
                _Logger.AddTraceEntryDx2(_LogID & "Can't start work. Task is allready completed")
                Return False
            ElseIf _ExtraThread Then
                _Logger.AddTraceEntry(_LogID & "Will start work with extra thread")

                ' Busy state is switched on before the thread starts, so IsWorking is already True
                ' when StartWork returns; if the thread cannot be started, the Catch switches it
                ' back.
                _Statistics.ToggleState()
                _IsWorking = True
                Try
                    ' The proxy handler is chosen whenever a proxy is assigned, otherwise the
                    ' plain task handler.
                    If _TaskObjP Is Nothing Then
                        _MyThread = New System.Threading.Thread(AddressOf HandleTask)
                    Else
                        _MyThread = New System.Threading.Thread(AddressOf HandleTaskProxy)
                    End If
                    With _MyThread
                        .IsBackground = True
                        .Start()
                    End With
                    _Logger.AddTraceEntryDx2(_LogID & "Work started in an extra thread")
                    Return True
                Catch ex As Exception
                    _Logger.AddTraceEntryDx2(_LogID & "Start work (extra thread) FAILED: " & KsDx2Helpers.GetErrMsgToLine(ex))
                    If _Statistics.IsBussy Then _Statistics.ToggleState()
                    _IsWorking = False
                    Return False
                End Try

            Else
                Try
                    _Logger.AddTraceEntryDx2(_LogID & "Will start work. NO extra thread created")

                    _Statistics.ToggleState()
                    _IsWorking = True

                    If _TaskObjP Is Nothing Then
                        ' Runs synchronously on the caller's thread, so StartWork returns only
                        ' after the handler has finished.
                        HandleTask()
                    Else
                        HandleTaskProxy()
                    End If
                Catch ex As Exception
                    ' A handler exception is logged and swallowed, so this path still returns
                    ' True.
                    _Logger.AddTraceEntryDx2(_LogID & "Start work FAILED (2): " & KsDx2Helpers.GetErrMsgToLine(ex))
                Finally
                    ' Resets busy state only if Statistics is still busy, so the state is not
                    ' flipped back to busy when something reset it during the handler.
                    If _Statistics.IsBussy Then
                        _IsWorking = False
                        _Statistics.ToggleState()
                    End If
                End Try
            End If
            Return True
        Catch ex As Exception
            _Logger.AddTraceEntry(_LogID & "Start work FAILED (main except.handler): " & KsDx2Helpers.GetErrMsgToLine(ex))
            Return False
        End Try
    End Function

    Public ReadOnly Property Statistics() As KsDx2Stat Implements IKsDx2Worker.Statistics
        Get
            Return _Statistics
        End Get
    End Property

    Public Property TaskObject() As KsDx2TaskObj Implements IKsDx2Worker.TaskObject
        Get
            Return _TaskObj
        End Get
        Set(ByVal value As KsDx2TaskObj)
            ' Assigning a plain task clears the proxy and the proxy setter does the reverse, so at
            ' most one of them is set at a time.
            _TaskObj = value
            _TaskObjP = Nothing
        End Set
    End Property

    Public Property TaskObjectProxy() As KsDx2TaskObjProxy Implements IKsDx2Worker.TaskObjectProxy
        Get
            Return _TaskObjP
        End Get
        Set(ByVal value As KsDx2TaskObjProxy)
            _TaskObj = Nothing
            _TaskObjP = value
        End Set
    End Property

    Protected Function KillThreadObj() As Boolean
        Dim _LogID As String = "KsDx2WorkerBase.KillThreadObj [" & _WorkerID & "]: "

        Try
            ' Returns True and drops the reference when there is no thread or it is Stopped,
            ' Aborted or Unstarted; ThreadState is a flags value, so each state is tested by
            ' masking, and any other state, such as running or waiting, returns False.
            If _MyThread Is Nothing Then
                Return True

            ElseIf (_MyThread.ThreadState And Threading.ThreadState.Stopped) = Threading.ThreadState.Stopped Or _
                (_MyThread.ThreadState And Threading.ThreadState.Aborted) = Threading.ThreadState.Aborted Or _
                (_MyThread.ThreadState And Threading.ThreadState.Unstarted) = Threading.ThreadState.Unstarted Then
                _MyThread = Nothing
                Return True
            End If
            Return False
        Catch ex As Exception
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex, _LogID))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Subclasses supply the work itself; StartWork calls HandleTask for a plain task object and
    ''' HandleTaskProxy for a proxy, either inline or as the start routine of the background thread.
    ''' </summary>
    Protected MustOverride Sub HandleTask()
    Protected MustOverride Sub HandleTaskProxy()
End Class
End Namespace
