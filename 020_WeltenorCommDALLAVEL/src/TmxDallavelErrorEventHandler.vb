''' <summary>
''' Handler signature for error events; because e is ByRef, a handler can assign a different args
''' object to it.
''' </summary>
Public Delegate Sub TmxDallavelErrorEventHandler(Sender As Object, ByRef e As TmxDallavelErrorEventArgs)
