' Contract for a server loop worker that is configured only through write-only properties: a
' config file, a config object, work and control connections, and four loggers. It offers
' SetConfigData, GetUsers and LoopFunction, reports ExitLoop and LastException read-only, and
' raises ServerNotify.
Namespace DEX
    Public Interface IKsDexServerLoopWorker
        Event ServerNotify As KsSvrWorkerEventHandler
        WriteOnly Property WorkerConfigFile As String
        WriteOnly Property ConfigObject As Object
        WriteOnly Property WorkConnections As Object
        WriteOnly Property ControlConnections As Object
        WriteOnly Property MainLogger As IKsDexLogger
        WriteOnly Property MainBrdCstLogger As IKsDexLogger
        WriteOnly Property ServerLogger As IKsDexLogger
        WriteOnly Property ServerBrdCstLogger As IKsDexLogger
        Function SetConfigData() As Boolean
        Function GetUsers() As Dictionary(Of String, IKsDexUser)
        Function LoopFunction() As Boolean
        ReadOnly Property LastException As Exception
        ReadOnly Property ExitLoop As Boolean
    End Interface
End Namespace
