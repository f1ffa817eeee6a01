' Extends the server logger for DEX2, where requests and responses are KsDx2DataTransmissionBase
' objects.
Imports ObleZa.Common.Server.DEX2

Public Interface IKsDx2Logger

    Inherits IKsSvrLogger

    Function AddTraceEntry(ByVal Data As String) As Boolean
    Function AddErrorEntry(ByVal Data As String) As Boolean

    Function AddTraficEntry(ByVal Data As String) As Boolean
    Function AddTraficEntry(ByVal Request As KsDx2DataTransmissionBase) As Boolean
    Function AddTraficEntry(ByVal Request As KsDx2DataTransmissionBase, ByVal Response As KsDx2DataTransmissionBase) As Boolean

    Function AddDataEntry(ByVal Request As KsDx2DataTransmissionBase) As Boolean

    ''' <summary>
    ''' User entries take the user ID, a LogIn flag, an error text and the remote endpoint as
    ''' separate values.
    ''' </summary>
    Function AddUserEntry(ByVal UserID As String, ByVal LogIn As Boolean, ByVal LogErrStr As String, ByVal RemEP As String) As Boolean
    Function AddUserEntry(ByVal Data As String) As Boolean

End Interface
