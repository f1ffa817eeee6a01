''' <summary>
''' Shift navigation handler signature; e is ByRef, so a handler can replace the args object the
''' raiser holds.
''' </summary>
Friend Delegate Sub ShiftNavEventHandler(ByVal Sender As Object, ByRef e As ShiftNavEventArgs)
