' Defines an HTTP request handler: a KsHttpRequest goes in and a KsHttpResponse comes out. It has
' the same event, error-state and clone members as the DEX worker. It also takes users, an admin
' object, settings, a host dictionary and a web base directory through write-only properties.
Namespace Http
Public Interface IKsHttpWorker

#Region "Common interface members version 1.0.4"
    Event ConnectionNotify As KsSvrWorkerEventHandler
    Event ServerNotify As KsSvrWorkerEventHandler
    ReadOnly Property HasException() As Boolean
    ReadOnly Property LastException() As Exception
    WriteOnly Property Logger() As IKsHttpLogger

    Function HandleRequest(ByVal Request As KsHttpRequest) As KsHttpResponse

    Function MyClone() As IKsHttpWorker
    ReadOnly Property CanClone() As Boolean
#End Region

    WriteOnly Property UserList() As Dictionary(Of String, IKsDexUser)
    WriteOnly Property UserAdminObj() As IKsDexUserAdminObject
    WriteOnly Property Settings() As KsSvrHttpSvrConfig

    WriteOnly Property HostDict() As KsHttpHosts
    WriteOnly Property WebBaseDir() As String


    Function SetAdditionalObjects(ByVal AddObj As Object, ByVal ObjID As String) As Boolean

End Interface
End Namespace
