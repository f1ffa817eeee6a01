' Extends the server logger with entry methods for the DEX request and response types. Entries are
' split into trace, error, traffic, data and user logs, and each call returns a Boolean.
Imports ObleZa.Common.Server.DEX

Public Interface IKsDexLogger

    Inherits IKsSvrLogger

#Region "Interfaces for Log with Text"

    Function AddTraceEntry(ByVal Data As String) As Boolean
    Function AddErrorEntry(ByVal Data As String) As Boolean

    Function AddTraficEntry(ByVal Data As String) As Boolean
    ''' <summary>
    ''' Traffic entries take plain text, a request, a response, or a request and response together.
    ''' </summary>
    Function AddTraficEntry(ByVal Request As KsDexRequest) As Boolean
    Function AddTraficEntry(ByVal Response As KsDexResponse) As Boolean
    Function AddTraficEntry(ByVal Request As KsDexRequest, ByVal Response As KsDexResponse) As Boolean

    Function AddDataEntry(ByVal Request As KsDexRequest) As Boolean
    Function AddDataEntry(ByVal Response As KsDexResponse) As Boolean

    Function AddUserEntry(ByVal Request As KsDexRequest, ByVal Response As KsDexResponse) As Boolean
    Function AddUserEntry(ByVal Data As String) As Boolean

#End Region

End Interface
