#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

''' <summary>
''' Handlers receive the sender and a QuavitoCcTabEventArgs.
''' </summary>
Public Delegate Sub QuavitoCcTabEventHandler(ByVal Sender As Object, ByVal e As QuavitoCcTabEventArgs)
