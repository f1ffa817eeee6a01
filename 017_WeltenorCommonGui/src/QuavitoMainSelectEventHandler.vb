#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

''' <summary>
''' Handlers receive the sender and a QuavitoMainSelectEventArgs.
''' </summary>
Public Delegate Sub QuavitoMainSelectEventHandler(ByVal Sender As Object, ByVal e As QuavitoMainSelectEventArgs)
