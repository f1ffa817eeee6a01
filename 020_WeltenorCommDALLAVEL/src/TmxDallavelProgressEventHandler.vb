''' <summary>
''' Handler signature for download progress; because e is ByRef, a handler can replace the args
''' object as well as set Abort.
''' </summary>
Public Delegate Sub TmxDallavelProgressEventHandler(Sender As Object, ByRef e As TmxDallavelProgressEventArgs)
