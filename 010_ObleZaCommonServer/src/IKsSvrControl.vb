' Declares a server's control surface: start from a config object, from a config file path or with
' no argument, stop within a time limit, or kill. The server reports its type, protocol,
' connection count and start time. Control requests come in three forms: DEX request and response,
' the transfer-string contract, or an untyped object with its success returned through ByRef IsOk.
Imports ObleZa.Common.Server.DEX

Public Interface IKsSvrControl

    Event ServerInfoMessage As KsSvrInfoMessageEventHandler

    Function StartServer(ByVal ConfigFileObj As Object) As Boolean
    Function StartServer(ByVal ConfigFile As String) As Boolean
    Function StartServer() As Boolean
    Function StopServer(ByVal MaxStopTime As Integer) As Boolean
    Function KillServer() As Boolean

    ' Control Function handling
    Function HandleControlFunction1(ByVal Request As KsDexRequest) As KsDexResponse
    Function HandleControlFunction2(ByVal InData As IKsDexCommDataInterf) As IKsDexCommDataInterf
    Function HandleControlFunction3(ByVal InData As Object, ByRef IsOk As Boolean) As Object

    ReadOnly Property ServerType() As String
    ReadOnly Property Protocol() As String
    ReadOnly Property CurrentConnCount() As Integer
    ReadOnly Property InitializedAt() As Date
    Property ServerID() As String

End Interface
