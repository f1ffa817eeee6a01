' Creates IKsHttpWorker instances, optionally picked by type ID and with a ByRef success flag. The
' host writes in the current connection count and an overload flag.
Namespace Http
Public Interface IKsHttpWorkerFactory

    Function CreateWorker() As IKsHttpWorker
    Function CreateWorker(ByRef IsOK As Boolean) As IKsHttpWorker

    Function CreateWorker(ByVal WorkerTypeID As String) As IKsHttpWorker
    Function CreateWorker(ByVal WorkerTypeID As String, ByRef IsOK As Boolean) As IKsHttpWorker

    WriteOnly Property CrntConnCount() As Integer
    WriteOnly Property OverLoadDetected() As Boolean

End Interface
End Namespace
