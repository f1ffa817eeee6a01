Imports ObleZa.Common.Server.Http


Namespace Http2w

' This interface is a 2-nd version of internal worker interface
' it was created 2013-12-03
' It is not really implemented and ws only added to show a schedule for future extensions
' as proposed in the version 1.0.6.1

' A more correct definition will be defined in later versions

Friend Interface I2wWorker
    ' The following two properties are used to catch exceptions during the [work of the objects instance
    ReadOnly Property HasException() As Boolean
    ReadOnly Property LastException() As Exception

    ' The following property of the system [work will provide the logging interface to the instance
    WriteOnly Property Logger() As IKsHttpLogger

    ' The following property hold the processing information
    Property QueueRequestItem() As KsHttp2wRequestItem

    ''' <summary>
    ''' The worker handles one request and returns one response. The queue item it works from is
    ''' held in QueueRequestItem.
    ''' </summary>
    Function HandleRequest(ByVal Request As KsHttpRequest) As KsHttpResponse


    ' The following two properties are used if the object should be cloned - copies old configuration withour creating a new instance
    Function MyClone() As I2wWorker
    ReadOnly Property CanClone() As Boolean


    ' The following peroperty will keep information about the current state of the worker
    Enum I2wWorkerState
        Initialized
        Ready4Work  'Ready for connection
        Idle ' Ready for request
        Processing
        Shutdown
        Disposed
    End Enum


    ReadOnly Property MyState() As I2wWorkerState

    ''' <summary>
    ''' Together these identify the request and the connection currently being handled.
    ''' </summary>
    ReadOnly Property CurrentRequestKey() As String
    ReadOnly Property CurrentConnID() As String

    ' The following peroperty will give the state of the internal thread object
    ReadOnly Property MyThreadState() As Threading.ThreadState


    WriteOnly Property Settings() As KsSvrHttpSvrConfig

#Region "Process control"
    ''' <summary>
    ''' ObjID keys the extra object, and the Boolean reports the outcome of the call.
    ''' </summary>
    Function SetAdditionalObjects(ByVal AddObj As Object, ByVal ObjID As String) As Boolean

    ''' <summary>
    ''' Start and stop each return whether that step succeeded.
    ''' </summary>
    Function StartProcessing() As Boolean
    Function StopProcessing() As Boolean

    ' Please note that the function carries an (a little) negative name
    ' If the instance returns successfully from this function, it most not be used anymore
    ' Except for reading error status and last exception
    Function KillMe() As Boolean

#End Region

End Interface



''' <summary>
''' With no access modifier this interface is Friend, the same as I2wWorker.
''' </summary>
Interface I2wWorkerFactory
    ''' <summary>
    ''' The IsOK overloads report success through the ByRef flag, not only through the returned
    ''' worker.
    ''' </summary>
    Function GetNextFreeWorker() As I2wWorker
    Function GetNextFreeWorker(ByRef IsOK As Boolean) As I2wWorker
    Function GetNextFreeWorker(ByVal WorkerTypeID As String) As I2wWorker
    Function GetNextFreeWorker(ByVal WorkerTypeID As String, ByRef IsOK As Boolean) As I2wWorker

    ''' <summary>
    ''' MaxNbrOfWorkers can be set, while WorkerCount only reports how many workers exist now.
    ''' </summary>
    Property MaxNbrOfWorkers() As Integer
    ReadOnly Property WorkerCount() As Integer


    Property Logger() As IKsHttpLogger
    Property Settings() As KsSvrHttpSvrConfig


    ''' <summary>
    ''' The host pushes these values in, and they cannot be read back.
    ''' </summary>
    WriteOnly Property CrntConnCount() As Integer
    WriteOnly Property OverLoadDetected() As Boolean

End Interface
End Namespace
