' Defines how a host drives a DEX server. StartServer accepts a config object, a config file path
' or nothing at all. StopServer takes a maximum stop time, while KillServer takes no time limit.
' Three control functions pass requests in as KsDexRequest, IKsDexCommDataInterf or plain Object.
' Status comes from the type, protocol, connection count, start time and ID properties.
Namespace DEX
Public Interface IKsSvrControl

    Event ServerInfoMessage As KsSvrInfoMessageEventHandler

    Function StartServer(ByVal ConfigFileObj As Object) As Boolean
    Function StartServer(ByVal ConfigFile As String) As Boolean
    Function StartServer() As Boolean
    Function StopServer(ByVal MaxStopTime As Integer) As Boolean
    Function KillServer() As Boolean

#Region "Control communication interface (V1.0.4)"
    Function HandleControlFunction1(ByVal Request As KsDexRequest) As KsDexResponse

    Function HandleControlFunction2(ByVal InData As IKsDexCommDataInterf) As IKsDexCommDataInterf

    Function HandleControlFunction3(ByVal InData As Object, ByRef IsOk As Boolean) As Object
#End Region

    ReadOnly Property ServerType() As String
    ReadOnly Property Protocol() As String
    ReadOnly Property CurrentConnCount() As Integer
    ReadOnly Property InitializedAt() As DateTime
    Property ServerID() As String

    Function GetSpecialObject(ByVal ObjId As String) As Object
    Function GetSpecialObject(ByVal ObjId As String, ByRef IsOk As Boolean) As Object

End Interface
End Namespace
