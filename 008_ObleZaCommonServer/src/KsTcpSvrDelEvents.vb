''' <summary>
''' Shared enums for connection sync modes and external-worker handling stages, plus event delegates
''' for connections, listeners, handler add/remove and DEX worker requests. Each delegate takes its
''' event args ByRef, so a handler can replace the args object the raiser holds.
''' </summary>
Public Enum KsSvrConnSyncMode
    Asynchron = 0
    SemiSynchon = 1
    FullSynchron = 2
    FullSynchExtLoop = 3
End Enum

Public Enum KsSvrExternWorkerHandlingStates
    NoData = 0
    WaitForWorker = 1
    WorkerHandlesData = 2
    WorkerGivesBackData = 3
    DataSending = 4
End Enum

Public Delegate Sub KsSvrRemoveAddHandlerEventHandler(ByVal Sender As Object, ByRef e As KsSvrRemoveAddHandlerEventArgs)

Public Delegate Sub KsSvrConnEventHandler(ByVal Sender As Object, ByRef e As KsSvrConnEventArgs)
Public Delegate Sub KsSvrTcpListenerEvtHandler(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs)

Namespace DEX
    Public Delegate Sub DexWorkerRequestEventHandler(ByVal Sender As Object, ByRef e As KsDexWorkerRequestEventArgs)

End Namespace
