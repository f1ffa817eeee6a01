' Compare event handler type; its args are passed ByRef, so a handler may replace them.
Imports Microsoft.VisualBasic
Imports System

Namespace FileHandling
Public Delegate Sub KsFileCompareEventHandler(ByVal Sender As Object, ByRef e As KsFileCompareEventArgs)
End Namespace
