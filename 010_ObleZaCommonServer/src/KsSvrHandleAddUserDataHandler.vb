''' <summary>
''' Handler signature for KsSvrHandleAddUserDataEventArgs; the args pass ByRef.
''' </summary>
Public Delegate Sub KsSvrHandleAddUserDataHandler(ByVal Sender As Object, ByRef e As KsSvrHandleAddUserDataEventArgs)
