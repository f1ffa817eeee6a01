' A handler for attach-to-control-channel events; e is passed ByRef, so the handler may replace
' the arguments object.
Namespace DEX
Public Delegate Sub KsDexAttachToCtrlChnlEventHandler(ByVal Sender As Object, ByRef e As KsDexAttachToControlChannelEventArgs)
End Namespace
