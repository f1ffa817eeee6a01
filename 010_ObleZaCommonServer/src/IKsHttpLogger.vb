' Declares a logger for the HTTP server that records trace, error, traffic, data and user entries,
' with each call returning a Boolean.
Imports ObleZa.Common.Server.Http

''' <summary>
''' HTTP counterpart of IKsDexLogger using KsHttpRequest and KsHttpResponse. AddUserEntry takes
''' text only.
''' </summary>
Public Interface IKsHttpLogger

    Inherits IKsSvrLogger

    Function AddTraceEntry(ByVal Data As String) As Boolean
    Function AddErrorEntry(ByVal Data As String) As Boolean

    ''' <summary>
    ''' Traffic can be logged from plain text, a request, a response, or a request and response
    ''' together in one call.
    ''' </summary>
    Function AddTraficEntry(ByVal Data As String) As Boolean
    Function AddTraficEntry(ByVal Request As KsHttpRequest) As Boolean
    Function AddTraficEntry(ByVal Response As KsHttpResponse) As Boolean
    Function AddTraficEntry(ByVal Request As KsHttpRequest, ByVal Response As KsHttpResponse) As Boolean

    ''' <summary>
    ''' Data entries have no text or paired overload; they take only a request or a response.
    ''' </summary>
    Function AddDataEntry(ByVal Request As KsHttpRequest) As Boolean
    Function AddDataEntry(ByVal Response As KsHttpResponse) As Boolean

    Function AddUserEntry(ByVal Data As String) As Boolean

End Interface
