''' <summary>
''' Progress handler signature; e is ByRef, so a handler can assign a different args object that the
''' raiser then sees.
''' </summary>
Friend Delegate Sub QuavitoDataPrgrsEventHandler(ByVal Sender As Object, ByRef e As QuavitoDataProgressEventArgs)
