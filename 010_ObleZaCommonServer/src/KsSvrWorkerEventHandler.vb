''' <summary>
''' Handler signature for KsSvrWorkerEventArgs; these args pass ByVal.
''' </summary>
Public Delegate Sub KsSvrWorkerEventHandler(ByVal Sender As Object, ByVal e As KsSvrWorkerEventArgs)
