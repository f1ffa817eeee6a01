' Delegate signatures for the common GUI events. The R variant passes its arguments ByRef, so a
' handler may swap the object the raiser reads back.
#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary


#End Region

''' <summary>
''' Signature of QuavitoCtrlEvent on IQuavitoGuiBaseMember.
''' </summary>
Public Delegate Sub QuavitoGuiCommonEventHandler(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs)

Public Delegate Sub QuavitoGuiCommonEventHandlerR(ByVal Sender As Object, ByRef e As QuavitoGuiCommonEventArgs)

Public Delegate Sub QuavitoGuiBaseEventHandler(ByVal Sender As Object, ByVal e As System.EventArgs)
