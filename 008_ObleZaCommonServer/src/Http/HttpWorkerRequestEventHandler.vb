' A handler for HTTP worker request events; e is passed ByRef, so the handler may replace the
' arguments object.
Namespace Http
Public Delegate Sub HttpWorkerRequestEventHandler(ByVal Sender As Object, ByRef e As KsHttpWorkerRequestEventArgs)
End Namespace
