''' <summary>
''' Signature of the NextControl event; e.NextControl gives the direction.
''' </summary>
Public Delegate Sub NextControlEventHander(Sender As Object, e As NextControlEventArgs)
