''' <summary>
''' Delegate type for handlers that take a sender object and a TmxMoverClickEventArgs argument.
''' </summary>
Public Delegate Sub TmxMoverClickEventHandler(ByVal Sender As Object, ByVal E As TmxMoverClickEventArgs)
