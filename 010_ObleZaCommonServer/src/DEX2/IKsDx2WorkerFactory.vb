' Declares a worker pool. A free IKsDx2Worker comes back ByRef with a Boolean result, and busy and
' free counts sit beside a settable maximum.
Namespace DEX2

    Public Interface IKsDx2WorkerFactory

        Function GetNextFreeWorker(ByRef NewWorker As IKsDx2Worker) As Boolean
        Function GetNextFreeWorker(ByVal ThreadWorker As Boolean, ByRef NewWorker As IKsDx2Worker) As Boolean

        Function CountBussyWorkers() As Integer
        Function CountFreeWorkers() As Integer

        Property MaxWorkerCount() As Integer

        WriteOnly Property Settings() As Object

        WriteOnly Property Logger() As IKsDx2Logger

    End Interface

End Namespace
