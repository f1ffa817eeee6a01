' File-handling progress handler type; its args are passed ByVal, unlike the compare handler's
' ByRef args.
Imports Microsoft.VisualBasic
Imports System
Namespace FileHandling
Public Delegate Sub KsFileHdlEventHandler(ByVal Sender As Object, ByVal e As KsFileHandleProgressEventArgs)
End Namespace
