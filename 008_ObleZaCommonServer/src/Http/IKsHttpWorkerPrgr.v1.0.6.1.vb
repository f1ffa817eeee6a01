Namespace Http

Public Interface IKsHttpWorkerPrgr
    ReadOnly Property WorkerID() As String
    ReadOnly Property HasException() As Boolean
    ReadOnly Property LastException() As Exception
    ''' <summary>
    ''' Settings, HostDict and WebBaseDir are write-only inputs. MainTaskHandler and Logger below
    ''' are read-write.
    ''' </summary>
    WriteOnly Property Settings() As KsSvrHttpSvrConfig
    WriteOnly Property HostDict() As KsHttpHosts
    WriteOnly Property WebBaseDir() As String


    ' This property MUST be set before the worker is started its processing
    ' it is the responsibility of the MainTaskHandler to start sending progress information
    ' within five seconds of being started.
    ' if it does not, the worker will be rated as Lost and it will be taken off line
    Property MainTaskHandler() As KsProgressHandler

    ' Only one (1) logger is allowed as a global propery
    ' We cannot have different loggers per concurrent requests
    ' this add to many complications
    Property Logger() As KsTcpSvrCommLogWrapper

    ReadOnly Property IsBussy() As Boolean

    ''' <summary>
    ''' TaskID names the work. AsExtraThread picks whether it runs on a separate thread, whose state
    ''' ThreadState reports.
    ''' </summary>
    Function StartWork(ByVal TaskID As String, ByVal AsExtraThread As Boolean) As Boolean
    ReadOnly Property ThreadState() As System.Threading.ThreadState
    ''' <summary>
    ''' WaitTime limits how long StopWork waits for the work to end.
    ''' </summary>
    Function StopWork(ByVal WaitTime As Integer) As Boolean
    Function SetAdditionalObjects(ByVal AddObj As Object, ByVal ObjID As String) As Boolean

End Interface
End Namespace
