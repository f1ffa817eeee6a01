#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing

#End Region

''' <summary>
''' Enumeration of Common event types
''' </summary>
Public Enum QuavitoGuiCommonEventTypes

    ''' <summary>
    ''' A normal event notification
    ''' </summary>
    Normal
    ''' <summary>
    ''' Send a request for close
    ''' </summary>
    CloseRequest
    ''' <summary>
    ''' Send a request for next step
    ''' </summary>
    StepNextRequst
    ''' <summary>
    ''' Send a request for previous step
    ''' </summary>
    StepPrevRequst
    ''' <summary>
    ''' Send a request to save
    ''' </summary>
    SaveRequset
    ''' <summary>
    ''' Send a request to delete
    ''' </summary>
    DeleteRequest
    ''' <summary>
    ''' Send a request to Cancel
    ''' </summary>
    CancelRequest
    ''' <summary>
    ''' Send a request to open a new instance of this ui-part
    ''' </summary>
    NewRequest
End Enum
