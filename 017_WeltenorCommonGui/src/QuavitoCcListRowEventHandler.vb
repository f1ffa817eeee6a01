' Delegate signatures for list row, header, footer and key events. Header, footer and key handlers
' get their arguments ByRef, so they may replace the object the raiser reads back.
#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

Public Delegate Sub QuavitoCcListRowEventHandler(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs)

Public Delegate Sub QuavitoCcListHeaderEventHandler(ByVal Sender As Object, ByRef e As QuavitoCcListHdrEventArgs)

Public Delegate Sub QuavitoCcListFooterEventHandler(ByVal Sender As Object, ByRef e As QuavitoCcListHdrEventArgs)

Public Delegate Sub QuavitoCcCtrlKeyEventHandler(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs)
