#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

''' <summary>
''' Same parameters as QuavitoGuiBaseEventHandler, but a distinct delegate type.
''' </summary>
Public Delegate Sub QuavitoGuiSteppStdEventHandler(ByVal Sender As Object, ByVal e As System.EventArgs)
