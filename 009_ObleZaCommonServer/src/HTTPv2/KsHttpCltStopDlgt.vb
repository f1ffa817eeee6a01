' Declares a parameterless delegate type whose target returns a Boolean result.
Namespace HTTPv2

    Public Delegate Function KsHttpCltStopDlgte() As Boolean

End Namespace
