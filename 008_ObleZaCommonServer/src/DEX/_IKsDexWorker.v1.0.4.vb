' Defines what a DEX request handler must offer. HandleRequest turns a KsDexRequest into a
' KsDexResponse, and the worker reports through two events. Callers read its error state from
' HasException and LastException, and MyClone copies it when CanClone is true. The host hands in
' collaborators through write-only properties, and the worker hands results back through a queue
' or a keyed dictionary.
Namespace DEX
Public Interface IKsDexWorker

    Event ConnectionNotify As KsSvrWorkerEventHandler
    Event ServerNotify As KsSvrWorkerEventHandler

    ReadOnly Property HasException() As Boolean
    ReadOnly Property LastException() As Exception
    WriteOnly Property Logger() As IKsDexLogger

    Function HandleRequest(ByVal Request As KsDexRequest) As KsDexResponse

    Function MyClone() As IKsDexWorker
    ReadOnly Property CanClone() As Boolean

#Region "Extended communication mode (V1.0.4)"
    WriteOnly Property BroadCaster() As IKsDexBroadCaster

    WriteOnly Property WorkerTaskQueue() As Queue(Of KsDexRequest)
    WriteOnly Property WorkerTaskDict() As Dictionary(Of String, KsDexRequest)

    ReadOnly Property ResultQueue() As Queue(Of KsDexResponse)
    ReadOnly Property ResultDict() As Dictionary(Of String, KsDexResponse)

    Property IsAsysnc() As Boolean
    Property UseTaskQueue As Boolean
    Property UseResultQueue As Boolean

    ''' <summary>
    ''' This is a catch-all injection point for objects that have no dedicated property. ObjID tells
    ''' the worker which object it is receiving.
    ''' </summary>
    Function SetAdditionalObjects(ByVal AddObj As Object, ByVal ObjID As String) As Boolean

#End Region

#Region "IS HERE BY ACCIDENT, just to  )  confuse"
    WriteOnly Property UserList() As Dictionary(Of String, IKsDexUser)
    WriteOnly Property UserAdminObj() As IKsDexUserAdminObject
    WriteOnly Property Settings() As KsSvrDexSvrConfig
#End Region

End Interface
End Namespace
