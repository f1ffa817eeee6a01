Namespace Http
    ''' <summary>It defines the Event for HTTP Requests Sent Completed</summary>
    ''' <param name="Resp">It contains the return value of the HTTP Request</param>
    ''' <remarks></remarks>
    Public Delegate Sub KsHttpFSsendCompl(ByRef Resp As KsHttpResponse)

End Namespace
