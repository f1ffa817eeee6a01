' Implements the HTTP server loop-worker contract while keeping no state: every setter discards
' its value, and each getter and function returns a fixed result. Callers can therefore pass
' config, connections and loggers in any order without changing its behaviour.
Namespace Http
Friend Class KsHttpStdLoopWorker
    Implements IKsHttpServerLoopWorker
    Public WriteOnly Property ConfigObject() As Object Implements IKsHttpServerLoopWorker.ConfigObject
        Set(ByVal value As Object)

        End Set
    End Property

    Public WriteOnly Property ControlConnections() As Object Implements IKsHttpServerLoopWorker.ControlConnections
        Set(ByVal value As Object)

        End Set
    End Property

    ''' <summary>
    ''' With an empty getter, Visual Basic returns the Boolean default, so ExitLoop always reads
    ''' False.
    ''' </summary>
    Public ReadOnly Property ExitLoop() As Boolean Implements IKsHttpServerLoopWorker.ExitLoop
        Get

        End Get
    End Property

    ''' <summary>
    ''' No exception is ever recorded, so this is always Nothing.
    ''' </summary>
    Public ReadOnly Property LastException() As System.Exception Implements IKsHttpServerLoopWorker.LastException
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' With no Return statement, each call yields False, the Boolean default.
    ''' </summary>
    Public Function LoopFunction() As Boolean Implements IKsHttpServerLoopWorker.LoopFunction

    End Function

    Public WriteOnly Property MainLogger() As Common.Server.IKsDexLogger Implements IKsHttpServerLoopWorker.MainLogger
        Set(ByVal value As Common.Server.IKsDexLogger)

        End Set
    End Property

    Public WriteOnly Property ServerLogger() As Common.Server.IKsDexLogger Implements IKsHttpServerLoopWorker.ServerLogger
        Set(ByVal value As Common.Server.IKsDexLogger)

        End Set
    End Property

    ''' <summary>
    ''' Nothing in this class raises ServerNotify, so handlers attached here are never called by it.
    ''' </summary>
    Public Event ServerNotify As Common.Server.KsSvrWorkerEventHandler Implements IKsHttpServerLoopWorker.ServerNotify

    ''' <summary>
    ''' Reports success without reading anything, since WorkerConfigFile and ConfigObject store
    ''' nothing.
    ''' </summary>
    Public Function SetConfigData() As Boolean Implements IKsHttpServerLoopWorker.SetConfigData
        Return True
    End Function

    Public WriteOnly Property WorkConnections() As Object Implements IKsHttpServerLoopWorker.WorkConnections
        Set(ByVal value As Object)

        End Set
    End Property


    Public WriteOnly Property WorkerConfigFile() As String Implements IKsHttpServerLoopWorker.WorkerConfigFile
        Set(ByVal value As String)

        End Set
    End Property


    ''' <summary>
    ''' Returns Nothing rather than an empty dictionary, so callers must check for Nothing before
    ''' enumerating.
    ''' </summary>
    Public Function GetUsers() As System.Collections.Generic.Dictionary(Of String, Common.Server.IKsDexUser) Implements IKsHttpServerLoopWorker.GetUsers
        Return Nothing
    End Function
End Class
End Namespace
