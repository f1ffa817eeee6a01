''' <summary>
''' Handler signature taking the sender and plain EventArgs, so no extra event data arrives.
''' </summary>
Public Delegate Sub KsDexClntBrdCstNewDataAvailableEventHandler(ByVal Sender As Object, ByVal e As EventArgs)
