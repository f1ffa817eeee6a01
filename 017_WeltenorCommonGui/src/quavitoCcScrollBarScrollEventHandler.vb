' Delegate signatures for the custom scroll bar's scroll and value-changed events, sharing one
' argument type.
#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

#End Region

Public Delegate Sub quavitoCcScrollBarScrollEventHandler(ByVal Sender As Object, ByVal e As quavitoCcScrollBarEventArgs)

Public Delegate Sub QuavitoCcScrollBarValueChangedEventHandler(ByVal Sender As Object, ByVal e As quavitoCcScrollBarEventArgs)
