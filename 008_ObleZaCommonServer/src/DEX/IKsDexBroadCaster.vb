' Contract for a request broadcaster. Callers queue requests with AddRequest and supply the target
' control channels, keyed by string. They also set timing values, a logger and an
' IKsDexBroadCastWorker through write-only properties, and run it with StartWork and StopWork.
Imports System.Collections.Generic
Namespace DEX
    Public Interface IKsDexBroadCaster
        Function AddRequest(ByVal Request As KsDexRequest) As Boolean
        WriteOnly Property BroadCastConns As Dictionary(Of String, KsDexControlChannel)
        ReadOnly Property Count As Integer

        Function StartWork() As Boolean
        Function StopWork() As Boolean

        WriteOnly Property Logger As IKsDexLogger
        WriteOnly Property StopTime As Integer
        WriteOnly Property LoopSleepTime As Integer
        WriteOnly Property TaskSleepTime As Integer
        WriteOnly Property Worker As IKsDexBroadCastWorker
    End Interface
End Namespace
