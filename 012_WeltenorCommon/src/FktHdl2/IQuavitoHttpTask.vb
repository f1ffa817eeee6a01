' Declares the contract for a task driven over HTTP. A caller gives it parameters as a JSON object
' or a plain object, starts and stops it, and then reads the result as an object, a type name or
' JSON, plus any exception it exposes. Settings and Factory can only be written.
#Region " --- Imports "


Imports System

#End Region

Namespace FktHdl2

#Region " --- IQuavitoHttpTask, ... "

  Public Interface IQuavitoHttpTask

    Property Logger() As ObleZa.Common.Server.Http.KsHttpLogWrapper
    ReadOnly Property Info() As QuavitoHttpTaskStateInfo
    ReadOnly Property LastAccess() As DateTime

    ReadOnly Property SysInfo() As QuavitoHttpTaskStateInfo

    '''' Tasks functions ...
    Function StartTask() As Boolean

    Property ParamJsn() As ObleZa.Common.Json.KsJsnObject
    Property ParamObj() As Object

    Function StopTask() As Boolean

    ReadOnly Property FunctionExecpt() As Exception

    '''' Results ...
    ReadOnly Property ResultObj() As Object
    ReadOnly Property ResultType() As String
    ReadOnly Property ResultJsn() As ObleZa.Common.Json.KsJsnObject

    WriteOnly Property Settings() As Object
    WriteOnly Property Factory() As Object

    ReadOnly Property IsPermTask() As Boolean
    ReadOnly Property TaskObjType() As String

  End Interface

#End Region

End Namespace
