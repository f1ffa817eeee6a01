' Lists the lifecycle states of a work-handler worker, from creation through work to disposal,
' plus a main error state.
#Region " --- Imports "


Imports System

#End Region

Namespace WorkHandler

#Region " --- ENUM QuavitoWorkHandlerThreadStates "


  Public Enum QuavitoWHWorkerStates As Integer

    Created = &H0
    Idle = &H1
    Bussy = &H2
    InternalWork = &H3

    Disposing = &H63
    Disposed = &H64

    MainError = &H3E7

  End Enum

#End Region


End Namespace
