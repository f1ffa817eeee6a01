' Delegate signature taking Input, an Encrypt flag and a ByRef Output, returning a Boolean.
Namespace TCP
Public Delegate Function KsSvr20TcpConnDataPwdDecrptDlgt(ByVal Input As String, ByRef Output As String, ByVal Encrypt As Boolean) As Boolean
End Namespace
