' Log handler callback; the handler can set the ByRef Abort flag, and the caller sees the change.
Imports System

Namespace Logging
Public Delegate Sub KsHandleLogEntry(ByVal Message As String, ByVal ErrorCode As Integer, ByVal Excpt As Exception, ByRef Abort As Boolean)
End Namespace
