''' <summary>
''' Handler signature passing the sender and a KsSvrClientConnStateChangeEventArgs by value.
''' </summary>
Public Delegate Sub KsSvrClientConnStateChangeEventHandler(ByVal Sender As Object, ByVal e As KsSvrClientConnStateChangeEventArgs)
