' Creates IKsDexWorker instances, optionally picked by worker type ID. The ByRef IsOK overloads
' also return a success flag.
Namespace DEX
Public Interface IKsDexWorkerFactory

    Function CreateWorker() As IKsDexWorker
    Function CreateWorker(ByRef IsOK As Boolean) As IKsDexWorker

    Function CreateWorker(ByVal WorkerTypeID As String) As IKsDexWorker
    Function CreateWorker(ByVal WorkerTypeID As String, ByRef IsOK As Boolean) As IKsDexWorker

End Interface
End Namespace
