''' <summary>
''' Handler signature whose event args pass ByRef, so a handler may replace them.
''' </summary>
Public Delegate Sub KsSvrCatchedExceptionHandler(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs)
