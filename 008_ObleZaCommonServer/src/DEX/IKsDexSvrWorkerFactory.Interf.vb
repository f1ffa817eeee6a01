' Contract for creating IKsDexWorker instances, optionally by worker type ID and with a ByRef
' success flag.
Namespace DEX
    Public Interface IKsDexSvrWorkerFactory
        Function CreateWorker() As IKsDexWorker
        Function CreateWorker(ByRef IsOK As Boolean) As IKsDexWorker
        Function CreateWorker(ByVal WorkerTypeID As String) As IKsDexWorker
        Function CreateWorker(ByVal WorkerTypeID As String, ByRef IsOK As Boolean) As IKsDexWorker
    End Interface
End Namespace
