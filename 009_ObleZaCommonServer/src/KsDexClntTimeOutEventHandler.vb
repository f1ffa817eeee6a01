''' <summary>
''' Handler signature with sender and plain EventArgs; handlers get no further data through the
''' arguments.
''' </summary>
Public Delegate Sub KsDexClntTimeOutEventHandler(ByVal Sender As Object, ByVal e As EventArgs)
