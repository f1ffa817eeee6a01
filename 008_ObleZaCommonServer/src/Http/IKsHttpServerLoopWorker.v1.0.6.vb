' Defines a server loop worker that the host sets up through write-only properties for config,
' connection holders and two loggers. The host then calls SetConfigData and LoopFunction. The
' Boolean results, ExitLoop and LastException carry the outcome back to the host.
Namespace Http
Public Interface IKsHttpServerLoopWorker

    WriteOnly Property WorkerConfigFile() As String
    WriteOnly Property ConfigObject() As Object
    WriteOnly Property WorkConnections() As Object
    WriteOnly Property ControlConnections() As Object
    WriteOnly Property MainLogger() As IKsDexLogger

    WriteOnly Property ServerLogger() As IKsDexLogger

    Event ServerNotify As KsSvrWorkerEventHandler

    Function SetConfigData() As Boolean
    Function LoopFunction() As Boolean

    ReadOnly Property LastException() As Exception
    ReadOnly Property ExitLoop() As Boolean

    Function GetUsers() As Dictionary(Of String, IKsDexUser)

End Interface
End Namespace
