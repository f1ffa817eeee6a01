#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

''' <summary>
''' Handlers receive the sender and a QuavitoCcNavMarkEventArgs.
''' </summary>
Public Delegate Sub QuavitoCcNavMarkEventHandler(ByVal Sender As Object, ByVal e As QuavitoCcNavMarkEventArgs)
