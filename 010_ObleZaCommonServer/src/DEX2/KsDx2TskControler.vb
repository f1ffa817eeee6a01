' Keeps a lock-guarded registry of KsDx2TaskObj instances keyed by TaskInfo.TaskID and can run a
' background monitor over it. Callers add tasks, query their state and pull the next task that is
' neither ready, flagged for abort nor aborted, optionally filtered by ProcessName. StartMonitor
' launches DoTaskWork, which every TaskCheckInterv seconds drops tasks whose RemainValidSeconds
' fell below 1 and sweeps .BLOB files in the temp ObleZaData folder. StopMonitor signals that loop
' through the shared _stop flag and waits for DoTaskWork to clear _MyTask. It then flags and
' removes every registered task and empties the TmxData temp folder.
Namespace DEX2
Public Class KsDx2TskControler

    ''' <summary>
    ''' Shared between caller threads and the monitor thread; every access except TaskCount happens
    ''' inside SyncLock on this dictionary itself.
    ''' </summary>
    Private _HndlerDict As New Dictionary(Of String, KsDx2TaskObj)
    ''' <summary>
    ''' Set while a monitor thread is believed to run; DoTaskWork sets it back to Nothing on exit,
    ''' and StartMonitor refuses to start a second thread while it is set.
    ''' </summary>
    Private _MyTask As System.Threading.Thread
    ''' <summary>
    ''' Written by StartMonitor and StopMonitor and polled by DoTaskWork between steps to end its
    ''' loop.
    ''' </summary>
    Private _stop As Boolean = False
    Private _TaskCheckInterv As Integer = 15
    Private _LastActionSecs As Integer = 30

    Public Property LastActionSecs() As Integer
        Get
            Return _LastActionSecs
        End Get
        Set(ByVal value As Integer)
            ' Clamps to the range 5 to 120 seconds, e.g. 3 becomes 5, 200 becomes 120 and 60 stays
            ' 60.
            Select Case value
                Case Is < 5 : _LastActionSecs = 5
                Case Is > 120 : _LastActionSecs = 120
                Case Else : _LastActionSecs = value
            End Select
        End Set
    End Property

    Public Property TaskCheckInterv() As Integer
        Get
            Return _TaskCheckInterv
        End Get
        Set(ByVal value As Integer)
            ' Same 5 to 120 clamp; DoTaskWork reads the field on every pass, so a change also
            ' takes effect on a monitor that is already running.
            Select Case value
                Case Is < 5 : _TaskCheckInterv = 5
                Case Is > 120 : _TaskCheckInterv = 120
                Case Else : _TaskCheckInterv = value
            End Select
        End Set
    End Property

    Public ReadOnly Property TaskCount() As Integer
        Get
            ' Read without taking the dictionary lock.
            Return _HndlerDict.Count
        End Get
    End Property

    Public Function ContainsTask(ByVal TaskID As String) As Boolean
        SyncLock _HndlerDict
            Try
                ' A Nothing TaskID makes ContainsKey throw, which is reported as False.
                Return _HndlerDict.ContainsKey(TaskID)
            Catch ex As Exception
                Return False
            End Try
        End SyncLock
    End Function

    Public Function TaskIsReady(ByVal TaskID As String) As Boolean
        Try
            SyncLock _HndlerDict
                ' An unknown TaskID throws KeyNotFoundException, so False means either not ready
                ' or not registered.
                Return _HndlerDict(TaskID).TaskInfo.TaskIsReady
            End SyncLock
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DeleteTask(ByVal TaskId As String) As Boolean
        Try
            SyncLock _HndlerDict
                ' When the ID is absent no Return runs, and the function yields the Boolean
                ' default False.
                If _HndlerDict.ContainsKey(TaskId) Then
                    _HndlerDict.Remove(TaskId)
                    Return True
                End If
            End SyncLock
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function AddTask(ByVal Task As KsDx2TaskObj) As Boolean
        Try
            SyncLock _HndlerDict
                ' A duplicate ID is rejected without replacing the stored task; a Nothing task or
                ' TaskID throws and is also reported as False.
                If _HndlerDict.ContainsKey(Task.TaskInfo.TaskID) Then
                    Return False
                Else
                    _HndlerDict.Add(Task.TaskInfo.TaskID, Task)
                    Return True
                End If
            End SyncLock
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetNextUnhandledTask() As KsDx2TaskObj
        Try
            Dim _ReturnObj As KsDx2TaskObj = Nothing
            SyncLock _HndlerDict
                ' Returns the first match in the dictionary's enumeration order, which is not a
                ' guaranteed order; Nothing when no task qualifies.
                For Each _task As KsDx2TaskObj In _HndlerDict.Values
                    If Not (_task.TaskInfo.TaskIsReady Or _
                        _task.TaskInfo.AbortTask Or _
                        _task.TaskInfo.TaskAborted) Then
                        _ReturnObj = _task
                        Exit For
                    End If
                Next
            End SyncLock
            Return _ReturnObj
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetNextUnhandledTask(ByVal ProcessName As String) As KsDx2TaskObj
        Try
            Dim _ReturnObj As KsDx2TaskObj = Nothing
            SyncLock _HndlerDict
                For Each _task As KsDx2TaskObj In _HndlerDict.Values
                    ' The ProcessName test is an ordinal, case-sensitive Equals; a Nothing
                    ' ProcessName argument throws, and the Catch turns the whole search into
                    ' Nothing.
                    If Not (_task.TaskInfo.TaskIsReady Or _
                        _task.TaskInfo.AbortTask Or _
                        _task.TaskInfo.TaskAborted) AndAlso _
                        ProcessName.Equals(_task.ProcessName) Then
                        _ReturnObj = _task
                        Exit For
                    End If
                Next
            End SyncLock
            Return _ReturnObj
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function GetNextUnhandledTask(ByVal ProcessName As String, ByVal CaseSensitive As Boolean) As KsDx2TaskObj
        Try
            Dim _ReturnObj As KsDx2TaskObj = Nothing
            SyncLock _HndlerDict
                For Each _task As KsDx2TaskObj In _HndlerDict.Values
                    If Not (_task.TaskInfo.TaskIsReady Or _
                        _task.TaskInfo.AbortTask Or _
                        _task.TaskInfo.TaskAborted) Then
                        If CaseSensitive AndAlso ProcessName.Equals(_task.ProcessName) Then
                            _ReturnObj = _task
                            Exit For
                        ElseIf Not CaseSensitive AndAlso ProcessName.ToLower.Equals(_task.ProcessName.ToLower) Then
                            _ReturnObj = _task
                            Exit For
                        End If
                    End If
                Next
            End SyncLock
            Return _ReturnObj
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function StartMonitor() As Boolean
        Try
            ' A second call while the thread reference is still set returns False instead of
            ' starting another monitor.
            If Not (_MyTask Is Nothing) Then Return False
            _stop = False
            _MyTask = New System.Threading.Thread(AddressOf DoTaskWork)
            ' A background thread does not keep the process alive on shutdown.
            _MyTask.IsBackground = True
            _MyTask.Start()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function StartMonitor(ByVal LastActSecs As Integer, ByVal CheckInterv As Integer) As Boolean
        ' The clamped values are stored even when StartMonitor then returns False because a
        ' monitor already runs.
        Me.LastActionSecs = LastActSecs
        Me.TaskCheckInterv = CheckInterv
        Return StartMonitor()
    End Function

    ''' <summary>
    ''' Synchronized locks on this instance, so concurrent StopMonitor calls run one after another.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Function StopMonitor() As Boolean
        Try
            ' Polls every 2 ms for up to 1500 ms, waiting for DoTaskWork to leave its loop and
            ' clear _MyTask.
            Dim _sdt As DateTime = Now
            _stop = True
            Do
                System.Threading.Thread.Sleep(2)
            Loop Until _MyTask Is Nothing Or _
                Now.Subtract(_sdt).TotalMilliseconds > 1500

            Dim _thr As System.Threading.Thread = _MyTask
            If _thr IsNot Nothing Then _thr.Abort()
            ' Taken before _MyTask is cleared, so the result tells whether the monitor thread had
            ' already cleared it itself.
            Dim _ret As Boolean = _MyTask Is Nothing
            _MyTask = Nothing
            Try
                SyncLock _HndlerDict
                    Dim _lstrem As New Collection
                    ' Every task is flagged AbortTask, then the lock is held for about one second,
                    ' so no other caller can add, query or fetch tasks, before the collected IDs
                    ' are removed.
                    For Each _task As KsDx2TaskObj In _HndlerDict.Values
                        _task.TaskInfo.AbortTask = True
                        _lstrem.Add(_task.TaskInfo.TaskID)
                    Next
                    _sdt = Now
                    Do
                        Threading.Thread.Sleep(2)
                    Loop While Now.Subtract(_sdt).TotalMilliseconds <= 1000

                    ' Removal uses the separate ID list because a Dictionary cannot be changed
                    ' while its Values are enumerated.
                    For Each _id As String In _lstrem
                        _HndlerDict.Remove(_id)
                    Next
                End SyncLock
            Catch ex As Exception
                ' NOP
            End Try

            ' This clears the TmxData folder, while the monitor sweeps ObleZaData.
            Dim _tmpPath As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(System.IO.Path.GetTempPath & "TmxData\")
            ' A failed deletion is ignored so the remaining files are still tried.
            If _tmpPath.Exists Then
                For Each _fil As System.IO.FileInfo In _tmpPath.GetFiles("*.BLOB")
                    Try
                        _fil.Delete()
                    Catch ex As Exception

                    End Try
                Next
            End If
            _tmpPath = Nothing
            Return _ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Sub DoTaskWork()
        Try
            Dim _tmpPath As String = System.IO.Path.GetTempPath & "ObleZaData\"
            Dim _lastact As DateTime = Now
            Do
                ' With the default of 15 seconds the loop spins about every 10 ms but checks
                ' expiry only on passes at least 15 s after the previous check.
                If Now.Subtract(_lastact).TotalSeconds >= _TaskCheckInterv Then
                    Try
                        SyncLock _HndlerDict
                            Dim _lstrem As New Collection
                            For Each _task As KsDx2TaskObj In _HndlerDict.Values
                                ' Exit Do leaves the SyncLock, which releases the lock, and the
                                ' Finally still resets _lastact.
                                If _stop Then Exit Do
                                ' IDs are collected first and removed in a second pass because the
                                ' dictionary cannot be changed while its Values are enumerated.
                                If _task.RemainValidSeconds < 1 Then
                                    _lstrem.Add(_task.TaskInfo.TaskID)
                                End If
                            Next

                            For Each _id As String In _lstrem
                                If _stop Then Exit Do
                                _HndlerDict.Remove(_id)
                            Next
                        End SyncLock
                    Catch ex As Exception
                        ' NOP 
                    Finally
                        ' In Finally, so a failed check also waits a full interval before the next
                        ' try.
                        _lastact = Now
                    End Try
                End If

                Dim _UsedBlobNames As New Collection
                Dim _tmpDir As New System.IO.DirectoryInfo(_tmpPath)
                Dim _fkey As String = String.Empty
                SyncLock _HndlerDict
                    Try
                        For Each _jn As KsDx2TaskObj In _HndlerDict.Values

                        Next
                    Catch ex As Exception
                        ' NOP, collection changed;
                    End Try
                End SyncLock

                ' When _stop is set, the loop ends before touching any files.
                If _stop Then
                    Exit Do
                ElseIf _tmpDir.Exists Then
                    Try
                        ' Deletes .BLOB files in ObleZaData whose names are not in _UsedBlobNames,
                        ' checking _stop per file; single delete failures are ignored and a failed
                        ' listing is retried on the next pass.
                        For Each _fil As System.IO.FileInfo In _tmpDir.GetFiles("*.BLOB")
                            If _stop Then
                                Exit For
                            ElseIf Not _UsedBlobNames.Contains(_fil.Name) Then
                                Try : _fil.Delete() : Catch ex As Exception : : End Try
                            End If
                        Next
                    Catch ex As Exception
                        ' NOP, directory may be removed // Dir.CHANGED. Try agin next time
                    End Try
                End If

                ' The 10 ms pause keeps the loop from spinning without rest between passes.
                Threading.Thread.Sleep(10)
            Loop While Not _stop
        Catch ex As Exception
            ' Task stopped
        End Try
        ' Reached after a normal exit or a caught exception; StopMonitor polls for this Nothing to
        ' see that the monitor finished.
        _MyTask = Nothing
    End Sub
End Class
End Namespace
