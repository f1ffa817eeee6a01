' Defines the HTTP server control surface. StartServer accepts a config object, a file path or
' nothing at all. StopServer takes a maximum time, and KillServer has no time limit. Requests
' reach the server as a KsHttpRequest or a plain Object through two control functions.
' GetSpecialObject fetches named objects, optionally returning a ByRef success flag.
Namespace Http
Public Interface IKsSvrControl


    Event ServerInfoMessage As KsSvrInfoMessageEventHandler

    Function StartServer(ByVal ConfigFileObj As Object) As Boolean
    Function StartServer(ByVal ConfigFile As String) As Boolean
    Function StartServer() As Boolean
    Function StopServer(ByVal MaxStopTime As Integer) As Boolean
    Function KillServer() As Boolean

    Function HandleControlFunction1(ByVal Request As KsHttpRequest) As KsHttpResponse

    Function HandleControlFunction2(ByVal InData As Object, ByRef IsOk As Boolean) As Object

    ReadOnly Property ServerType() As String

    ReadOnly Property Protocol() As String

    ReadOnly Property CurrentConnCount() As Integer

    ReadOnly Property InitializedAt() As DateTime

    Property ServerID() As String

    Function GetSpecialObject(ByVal ObjId As String) As Object
    Function GetSpecialObject(ByVal ObjId As String, ByRef IsOk As Boolean) As Object
End Interface
End Namespace
