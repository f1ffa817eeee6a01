''' <summary>
''' The arguments pass ByRef, so a handler may replace the argument object the raising code holds.
''' </summary>
Public Delegate Sub KsSvrClientProgressEventHandler(ByVal Sender As Object, ByRef e As KsSvrClientProgressEventArgs)
