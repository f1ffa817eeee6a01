Namespace Http
Public Interface IKsHttpWorkerPrgrFactory

    ''' <summary>
    ''' These three are read-write here, so the factory can hand them on to the workers it creates.
    ''' </summary>
    Property Settings() As ObleZa.Common.Server.KsSvrHttpSvrConfig
    Property Logger() As ObleZa.Common.Server.KsTcpSvrCommLogWrapper
    Property MainTaskHandler() As KsProgressHandler

    ' if MaxWorkerAllowed is smaller than 2, the number is set to 2 as the minimum number of HTTP worker
    Property MaxWorkerAllowed() As Integer

    ReadOnly Property WorkerCountCurrent() As Integer
    ReadOnly Property WorkerCountBussy() As Integer
    ReadOnly Property WorkerCountFree() As Integer

    ''' <summary>
    ''' ThreadState and ThreadIsRunning describe the factory's own thread.
    ''' </summary>
    ReadOnly Property ThreadState() As System.Threading.ThreadState
    ReadOnly Property ThreadIsRunning() As Boolean

    ''' <summary>
    ''' AsExtraThread and WaitTime play the same roles as in the worker's StartWork and StopWork.
    ''' </summary>
    Function StartFactory(ByVal AsExtraThread As Boolean) As Boolean
    Function StopFactory(ByVal WaitTime As Integer) As Boolean

    Function SetAdditionalObjects(ByVal AddObj As Object, ByVal ObjID As String) As Boolean
End Interface
End Namespace
