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
    ' The other names the screens give the plain click notification of a button (QuavitoEventOnClick).
    None = Normal
    Non = Normal
    NoEvent = Normal
    gceNone = Normal
    tctNone = Normal
    CCI_None = Normal
    quavitoEventNon = Normal
    quavitoNotSet = Normal
    quavitoUnknownEvent = Normal
    Unspecified = Normal
    QuavitoNoEvent = Normal
    TmxNoEvents = Normal
    QuavitoGuiCommonEventNone = Normal
    QuavitoGuiCcCtrl_None = Normal
    QuavitoGui01BaseNoneDefined = Normal
    EventDefault = Normal
    EvtDefault = Normal
    Click = Normal
    Std_Click = Normal
    EvClick = Normal
    CciClick = Normal
    teitClick = Normal
    MouseClick = Normal
    Click_LeftUp = Normal
    QuavitoCciOnClick = Normal
    QuavitoSingleClick = Normal
    QuavitoLeftMouseUp = Normal
    tmxetmxOnMouseClick = Normal
    QuavitoGUI_ClickCall = Normal
    QuavitoGuiCmdEvenClickExtern = Normal
    QuavitoCommand = Normal
    QuavitoEvntKeyUp = Normal
    CommonUser = Normal
    GUI_COMMON = Normal
    TmxCtrlEvent = Normal
    CcArgEventShow = Normal
    CancelOnClick = Normal
    Ok = Normal
    QuavitoOk = Normal
    BeginAsync = Normal
    quavitoGuiLastTag = Normal
End Enum
