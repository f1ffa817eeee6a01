' Holds the thread-interchange handler delegate, whose event arguments are passed ByRef.
Namespace Threading
    Public Delegate Sub QuavitoThrdInterchangeEventHandler(ByVal sender As Object, ByRef e As QuavitoThreadInterchangeEventArgs)
End Namespace
