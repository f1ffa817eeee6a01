' Tracks progress handlers in a dictionary keyed by task ID and can run a background thread that
' discards stale entries and leftover temporary .BLOB files. Callers register handlers with
' AddTask, report progress with UpdateTask (which also refreshes the handler's LastAction time),
' and read state through the indexer, TaskIsReady or GetProgressStateClone; each of these members
' takes a SyncLock on the dictionary. StartMonitor launches DoTaskWork, which every
' TaskCheckInterv seconds removes handlers idle for LastActionSecs, and on every pass deletes blob
' files in the temp subfolder that no handler names. StopMonitor ends that thread, asks all tasks
' to abort, removes them and deletes every blob file in the folder.
Imports System.IO
Imports System.Threading
Imports System.Runtime.CompilerServices
Namespace FktHdl
    Public Class QuavitoProgressControler

        Private Const cTmpSubDir As String = "QuavitoData\"

        ''' <summary>
        ''' Caller threads and the monitor thread share this dictionary, which is also the lock
        ''' object. DoTaskWork locks individual handlers only while it already holds this lock, so
        ''' keep that order in any new code that takes both locks.
        ''' </summary>
        Private _HndlerDict As New Dictionary(Of String, QuavitoProgressHdlr)

        ''' <summary>
        ''' StartMonitor sets this field, and either the monitor thread (when it ends) or
        ''' StopMonitor clears it; StopMonitor polls it to learn whether the thread has finished.
        ''' </summary>
        Private _MyTask As Thread

        ''' <summary>
        ''' DoTaskWork checks this flag in every loop pass and inside its sweeps, so the thread
        ''' leaves within a few milliseconds after StopMonitor sets it.
        ''' </summary>
        Private _stop As Boolean = False
 
        Private _TaskCheckInterv As Integer = 15
        Private _LastActionSecs As Integer = 30

        Private _TmpFileSubDir As String = cTmpSubDir
        ''' <summary>
        ''' The value is appended directly after Path.GetTempPath, so it should end with a directory
        ''' separator like the default; null or blank input restores the default.
        ''' </summary>
        Public Property TmpFileSubDirectory() As String
            'The sub directory will be appended to the main tmp path of the user / rechner instance.
            Get
                Return _TmpFileSubDir
            End Get
            Set(ByVal Value As String)
                _TmpFileSubDir = (String.Empty + Value).Trim
                If String.IsNullOrEmpty(_TmpFileSubDir) Then _TmpFileSubDir = cTmpSubDir
            End Set
        End Property

        Public Property LastActionSecs() As Integer
            'number of seconds an task will be kept inside the dictionary without any update by his callee...
            'default: 30 seconds 
            Get
                Return _LastActionSecs
            End Get
            Set(ByVal Value As Integer)
                ' Clamped to the range 5 to 120 seconds: 3 becomes 5, 200 becomes 120, and 45
                ' stays 45.
                Select Case Value
                    Case Is < 5
                        _LastActionSecs = 5
                    Case Is > 120
                        _LastActionSecs = 120
                    Case Else
                        _LastActionSecs = Value
                End Select
            End Set
        End Property

        Public Property TaskCheckInterv() As Integer
            'number of seconds to check the progress dictionary for orphans
            Get
                Return _TaskCheckInterv
            End Get
            Set(ByVal Value As Integer)
                ' The same 5 to 120 clamp applies here; this interval only spaces the orphan
                ' sweeps, while the blob cleanup in DoTaskWork runs on every pass.
                Select Case Value
                    Case Is < 5
                        _TaskCheckInterv = 5
                    Case Is > 120
                        _TaskCheckInterv = 120
                    Case Else
                        _TaskCheckInterv = Value
                End Select
            End Set
        End Property

        Public ReadOnly Property TaskCount() As Integer
            Get
                Return _HndlerDict.Count
            End Get
        End Property
        Public Function ContainsTask(ByVal TaskID As String) As Boolean
            SyncLock _HndlerDict
                Try
                    Return _HndlerDict.ContainsKey(TaskID)
                Catch ex As Exception
                    Return False
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' An unknown ID makes the dictionary lookup throw, and the exception is caught, so it
        ''' reads as False just like a task that is not ready.
        ''' </summary>
        Public Function TaskIsReady(ByVal TaskID As String) As Boolean
            Try
                SyncLock _HndlerDict

                    Return _HndlerDict(TaskID).TaskInfo.IsReady

                End SyncLock
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns Nothing both for an unknown ID and when building the copy fails.
        ''' </summary>
        Public Function GetProgressStateClone(ByVal TaskID As String) As QuavitoProgressInfo
            Try
                SyncLock _HndlerDict
                    If _HndlerDict.ContainsKey(TaskID) Then
                        Dim x As QuavitoProgressInfo

                        ' Builds a new QuavitoProgressInfo from the data string instead of
                        ' handing out the TaskInfo held in the dictionary.
                        x = New QuavitoProgressInfo(_HndlerDict(TaskID).TaskInfo.ToDataString)
                        Return x

                    Else
                        Return Nothing
                    End If
                End SyncLock
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Returns the stored handler itself, so changes made through it affect what the monitor
        ''' and other callers see; an unknown ID gives Nothing.
        ''' </summary>
        Default Public ReadOnly Property TaskItm(ByVal TaskID As String) As QuavitoProgressHdlr
            Get
                Try
                    SyncLock _HndlerDict
                        Return _HndlerDict(TaskID)
                    End SyncLock
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns False when the ID is absent, because the function then ends without setting a
        ''' result.
        ''' </summary>
        Public Function DeleteTask(ByVal TaskId As String) As Boolean
            Try
                SyncLock _HndlerDict
                    If _HndlerDict.ContainsKey(TaskId) Then
                        _HndlerDict.Remove(TaskId)
                        Return True
                    End If
                End SyncLock

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The task ID comes from the handler. A handler whose ID is already present is rejected
        ''' with False and does not replace the existing one.
        ''' </summary>
        Public Function AddTask(ByVal Task As QuavitoProgressHdlr) As Boolean
            Try

                SyncLock _HndlerDict
                    If _HndlerDict.ContainsKey(Task.TaskID) Then
                        Return False
                    End If
                    _HndlerDict.Add(Task.TaskID, Task)
                    Return True
                End SyncLock

            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' This overload and the next two build the handler from the given progress values, then
        ''' apply the same duplicate-ID check as the overload that takes a handler.
        ''' </summary>
        Public Function AddTask(ByVal Crnt As Integer, ByVal Max As Integer) As Boolean
            Try

                SyncLock _HndlerDict
                    Dim Task As QuavitoProgressHdlr

                    Task = New QuavitoProgressHdlr(Crnt, Max)

                    If _HndlerDict.ContainsKey(Task.TaskID) Then
                        Return False
                    End If
                    _HndlerDict.Add(Task.TaskID, Task)
                    Return True
                End SyncLock

            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function AddTask(ByVal Crnt As Integer, ByVal Max As Integer, ByVal Crnt2 As Integer, ByVal Max2 As Integer) As Boolean
            Try

                SyncLock _HndlerDict
                    Dim Task As QuavitoProgressHdlr
                    Task = New QuavitoProgressHdlr(Crnt, Max, Crnt2, Max2)

                    If _HndlerDict.ContainsKey(Task.TaskID) Then
                        Return False
                    End If
                    _HndlerDict.Add(Task.TaskID, Task)
                    Return True
                End SyncLock

            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function AddTask(ByVal Min As Integer, ByVal Crnt As Integer, ByVal Max As Integer, ByVal Min2 As Integer, ByVal Crnt2 As Integer, ByVal Max2 As Integer) As Boolean
            Try

                SyncLock _HndlerDict
                    Dim Task As QuavitoProgressHdlr

                    Task = New QuavitoProgressHdlr(Min, Crnt, Max, Min2, Crnt2, Max2)

                    If _HndlerDict.ContainsKey(Task.TaskID) Then
                        Return False
                    End If
                    _HndlerDict.Add(Task.TaskID, Task)
                    Return True
                End SyncLock

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Setting LastAction to Now keeps the monitor from treating the task as orphaned, and an
        ''' update for an ID that was already swept returns False. TaskId is the last parameter here
        ''' but the first in the other overloads.
        ''' </summary>
        Public Function UpdateTask(ByVal Crnt As Integer, ByVal Max As Integer, ByVal TaskId As String) As Boolean
            Try
                SyncLock _HndlerDict
                    If _HndlerDict.ContainsKey(TaskId) Then
                        With _HndlerDict(TaskId)
                            .TaskInfo.Prg1Max = Max
                            .TaskInfo.Prg1Crt = Crnt
                            .LastAction = Now
                        End With
                        Return True
                    Else
                        Return False
                    End If
                End SyncLock

            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Changes only the current values and leaves both maximums unchanged.
        ''' </summary>
        Public Function UpdateTask(ByVal TaskId As String, ByVal Crnt As Integer, ByVal Crnt2 As Integer) As Boolean
            Try
                SyncLock _HndlerDict
                    If _HndlerDict.ContainsKey(TaskId) Then
                        With _HndlerDict(TaskId)
                            .TaskInfo.Prg1Crt = Crnt
                            .TaskInfo.Prg2Crt = Crnt2
                            .LastAction = Now
                        End With
                        Return True
                    Else
                        Return False
                    End If
                End SyncLock

            Catch ex As Exception
                Return False
            End Try
        End Function
        Public Function UpdateTask(ByVal TaskId As String, ByVal Crnt As Integer, ByVal Max As Integer, ByVal Crnt2 As Integer, ByVal Max2 As Integer) As Boolean
            Try
                SyncLock _HndlerDict
                    If _HndlerDict.ContainsKey(TaskId) Then
                        With _HndlerDict(TaskId)
                            .TaskInfo.Prg1Max = Max
                            .TaskInfo.Prg1Crt = Crnt
                            .TaskInfo.Prg2Max = Max2
                            .TaskInfo.Prg2Crt = Crnt2
                            .LastAction = Now
                        End With
                        Return True
                    Else
                        Return False
                    End If
                End SyncLock

            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function ClearTasks(ByVal LastActionSecs As Integer) As Boolean

        End Function

        ''' <summary>
        ''' Returns False while a monitor thread is still recorded, so a second call does not start
        ''' a second thread. The thread runs in the background and does not keep the process alive.
        ''' </summary>
        Public Function StartMonitor() As Boolean
            Try
                If Not _MyTask Is Nothing Then
                    Return False
                End If
                _stop = False
                _MyTask = New Thread(AddressOf DoTaskWork)
                _MyTask.IsBackground = True
                _MyTask.Start()
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' The settings go through the clamping properties even when the monitor is already
        ''' running. In that case the running thread uses them on its next pass, and this call
        ''' returns False.
        ''' </summary>
        Public Function StartMonitor(ByVal LastActSecs As Integer, ByVal CheckInterv As Integer) As Boolean
            Me.LastActionSecs = LastActSecs
            Me.TaskCheckInterv = CheckInterv
            Return Me.StartMonitor()
        End Function
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Synchronized locks on the instance, so concurrent StopMonitor calls run one after
        ''' another; the dictionary lock is separate from this one.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)> _
        Public Function StopMonitor() As Boolean
            Try
                Dim C As Microsoft.VisualBasic.Collection
                Dim Start As DateTime
                Dim itm As QuavitoProgressHdlr
                Dim TaskId As String

                '**** stoppe vordergründig den task...
                Start = Now
                _stop = True
                ' Waits up to 1.5 s for DoTaskWork to clear _MyTask itself in its Finally block;
                ' the thread is aborted only if it has not done so.
                Do
                    Thread.Sleep(2)
                Loop Until _MyTask Is Nothing Or Now.Subtract(Start).TotalMilliseconds > 1500
                Dim Thr As Thread = _MyTask
                If Not Thr Is Nothing Then
                    Thr.Abort()
                End If
                ' The result is True only when the thread ended on its own within the wait, or
                ' when no monitor was running.
                StopMonitor = _MyTask Is Nothing
                _MyTask = Nothing

                '*** dann einsammeln / setzen der Abort flags...
                Try
                    ' The lock is held through the 1 s pause, so AddTask, UpdateTask and the other
                    ' locked members block for that second.
                    SyncLock _HndlerDict
                        C = New Collection
                        For Each itm In _HndlerDict.Values
                            itm.TaskInfo.IsToAbort = True
                            C.Add(itm.TaskID)
                        Next
                        Start = Now
                        Do
                            Thread.Sleep(2)
                        Loop Until Now.Subtract(Start).TotalMilliseconds > 1000
                        '*** dann alle included die ignorierten löschen....
                        For Each TaskId In C
                            _HndlerDict.Remove(TaskId)
                        Next
                    End SyncLock
                Catch ex As Exception
                End Try

                '***** und noch alle blobs vom temp-file-path löschen...
                Dim XDir As New IO.DirectoryInfo(IO.Path.GetTempPath & _TmpFileSubDir)
                Dim XFles() As FileInfo
                Dim XFle As FileInfo
                ' Unlike the monitor's cleanup, this deletes every .BLOB file in the folder
                ' whether or not a handler still names it; any file that cannot be deleted is
                ' skipped.
                If XDir.Exists Then
                    XFles = XDir.GetFiles("*.BLOB")
                    For Each XFle In XFles
                        Try
                            XFle.Delete()
                        Catch ex As Exception
                        End Try
                    Next
                End If
                XDir = Nothing
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Loops about every 10 ms until _stop is set. Each pass may run the orphan sweep and then
        ''' always runs the blob cleanup.
        ''' </summary>
        Private Sub DoTaskWork()
            Try
                Dim PrgFldr As String = IO.Path.GetTempPath & _TmpFileSubDir
                Dim Start As DateTime = Now
                Dim blobfile As String
                Dim X As Microsoft.VisualBasic.Collection
                Dim XDir As IO.DirectoryInfo
                Do

                    ' Example: with TaskCheckInterv 15 and LastActionSecs 30, a task last updated
                    ' 40 s ago is removed at the next sweep, at most about 15 s after it passed 30
                    ' s of idle time.
                    If Now.Subtract(Start).TotalSeconds >= _TaskCheckInterv Then
                        Try
                            '****** hier jetzt die zu beseitigenden entfernen...
                            SyncLock _HndlerDict
                                ' IDs are collected first and removed in a second loop, because
                                ' changing the dictionary while enumerating its Values would
                                ' throw.
                                X = New Microsoft.VisualBasic.Collection
                                For Each itm In _HndlerDict.Values
                                    If _stop Then Exit For
                                    If itm.LastActionSeconds >= _LastActionSecs Then
                                        X.Add(itm.TaskID)
                                    End If
                                Next

                                '***** ... und hier anschließend wegräumen...
                                For Each n In X
                                    If _stop Then Exit For
                                    _HndlerDict.Remove(CStr(n))
                                Next

                            End SyncLock
                        Catch ex As Exception
                        Finally
                            ' Resetting the clock in Finally means that a failed sweep still waits
                            ' a full interval before the next attempt.
                            Start = Now
                        End Try
                    End If

                    '**** erst mal prüfen, WELCHE blob files denn zu behalten sind...
                    X = New Microsoft.VisualBasic.Collection

                    XDir = New IO.DirectoryInfo(PrgFldr)

                    blobfile = String.Empty

                    ' Collects the file names of the blobs that current handlers name. The name is
                    ' stored as the collection key so that Contains below can look it up.
                    SyncLock _HndlerDict
                        Dim itm As QuavitoProgressHdlr
                        Try
                            For Each itm In _HndlerDict.Values
                                With itm
                                    SyncLock itm
                                        blobfile = itm.BlobFile
                                    End SyncLock
                                End With
                                If Not String.IsNullOrEmpty(blobfile) Then
                                    ' Only the file name is compared, so a handler whose BlobFile
                                    ' lies in another folder still protects a file with the same
                                    ' name here.
                                    blobfile = System.IO.Path.GetFileName(blobfile)
                                    X.Add(blobfile, blobfile)
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                    End SyncLock

                    ' Leaving here on stop skips the deletion pass; StopMonitor deletes the files
                    ' itself.
                    If _stop Then Exit Do

                    '***** jetzt nur übrige blob file löschen...
                    If XDir.Exists Then
                        Try
                            Dim BF() As IO.FileInfo
                            Dim BFile As IO.FileInfo
                            BF = XDir.GetFiles("*.BLOB")
                            For Each BFile In BF
                                If _stop Then Exit For
                                If Not X.Contains(BFile.Name) Then
                                    Try
                                        BFile.Delete()
                                    Catch ex As Exception
                                    End Try
                                End If
                            Next
                        Catch ex As Exception
                        End Try
                    End If

                    Thread.Sleep(10)
                Loop Until _stop

            Catch ex As Exception
            Finally
                ' Clears _MyTask only if it still refers to this thread, which is the signal
                ' StopMonitor waits for.
                If _MyTask Is Thread.CurrentThread Then _MyTask = Nothing
            End Try
        End Sub

    End Class
End Namespace
