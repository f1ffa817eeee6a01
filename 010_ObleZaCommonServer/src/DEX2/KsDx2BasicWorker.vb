' Fallback worker that never processes a request. For both a direct and a proxied task it waits
' until the request data is complete, closes the task with a fixed "No valid taskhandler
' available" result, then marks the task and itself as no longer busy.
Imports ObleZa.Common.Server.DEX2
Namespace DEX2
Public Class KsDx2BasicWorker
    Inherits KsDx2WorkerBase

    Public Sub New()
        MyBase.New()
        _WorkerID = Guid.NewGuid.ToString
    End Sub
    Public Sub New(ByVal WrkrID As String)
        MyBase.New()
        _WorkerID = (String.Empty & WrkrID).Trim
        ' A blank or Nothing ID falls back to a new GUID string, so the worker always has a
        ' non-empty ID.
        If String.IsNullOrEmpty(_WorkerID) Then _WorkerID = Guid.NewGuid.ToString
    End Sub

    Protected Overrides Sub HandleTask()
        Dim errPrefix As String = "KsDx2BasicWorker.HandleTask [" & _WorkerID & "]: "
        Try

            Do
                ' Polls in 5 ms steps, so the task is closed only after its request data has fully
                ' arrived.
                System.Threading.Thread.Sleep(5)
            Loop While Not _TaskObj.RequestDataComplete
            SyncLock _TaskObj
                With _TaskObj
                    .TaskClose(100, 100, 1000, "No valid taskhandler available")
                End With
            End SyncLock
        Catch ex2 As Exception
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex2, errPrefix))
        End Try
        ' Sits outside the Try, so the task and the worker are released even when closing failed
        ' and was only logged.
        _TaskObj.IsInProgress = False
        _IsWorking = False
    End Sub

    Protected Overrides Sub HandleTaskProxy()
        Dim errPrefix As String = "KsDx2BasicWorker.HandleTaskProxy [" & _WorkerID & "]: "
        Try

            Do
                System.Threading.Thread.Sleep(5)
            Loop While Not _TaskObjP.RequestDataComplete
            SyncLock _TaskObjP
                With _TaskObjP
                    .TaskClose(100, 100, 1000, "No valid taskhandler available")
                End With
            End SyncLock
        Catch ex2 As Exception
            _Logger.AddTraceEntryDx2(KsDx2Helpers.GetErrMsgToLine(ex2, errPrefix))
        End Try
        _TaskObjP.IsInProgress = False
        _IsWorking = False
    End Sub

End Class
End Namespace
