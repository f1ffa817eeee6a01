' Declares the contract for a server worker that holds one task object, raises connection and
' server notifications, and keeps its last exception and statistics. Callers start, abort and
' reset it through calls that return a Boolean result.
Namespace DEX2

    ''' <summary>
    ''' Handed out by IKsDx2WorkerFactory.GetNextFreeWorker. HasExtraThread matches that call's
    ''' ThreadWorker flag.
    ''' </summary>
    Public Interface IKsDx2Worker

        Event ConnectionNotify As KsSvrWorkerEventHandler
        Event ServerNotify As KsSvrWorkerEventHandler

        ReadOnly Property WorkerID() As String

        ReadOnly Property HasException() As Boolean
        ReadOnly Property LastException() As Exception

        ''' <summary>
        ''' Logger and Settings are write-only, so a caller can hand these to the worker but can
        ''' never read them back through this interface.
        ''' </summary>
        WriteOnly Property Logger() As IKsDx2Logger

        ''' <summary>
        ''' The task can be set either as a task object or as a proxy to one.
        ''' </summary>
        Property TaskObject() As KsDx2TaskObj
        Property TaskObjectProxy() As KsDx2TaskObjProxy

        Property HasExtraThread() As Boolean
        ReadOnly Property IsWorking() As Boolean
        Function ResetWorker() As Boolean

        WriteOnly Property Settings() As Object

        ReadOnly Property EndOfLifeTime() As Boolean

        ReadOnly Property Statistics() As KsDx2Stat

        Function StartWork() As Boolean
        Function AbortWork() As Boolean

    End Interface

End Namespace
