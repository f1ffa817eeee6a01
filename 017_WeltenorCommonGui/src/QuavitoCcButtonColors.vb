#Region "Imports"

Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing
Imports System.Math

#End Region

#Region "Enums"

''' <summary>
''' Enumeration for control status values
''' </summary>
Public Enum QuavitoCcControlStates
    ''' <summary>
    ''' Normal state (no mouse over, no action, no focus)
    ''' </summary>
    Normal
    ''' <summary>
    ''' Control has focus or executes a action
    ''' </summary>
    Active
    ''' <summary>
    ''' Mouse is over the control
    ''' </summary>
    Hoverd
    ''' <summary>
    ''' Control has focus
    ''' </summary>
    Focused
End Enum

''' <summary>
''' Enumeration for button types
''' </summary>
Public Enum QuavitoCciButtonTypes
    ''' <summary>
    ''' Button is a normal button
    ''' </summary>
    Normal
    ''' <summary>
    ''' Button is a OK/Accept button
    ''' </summary>
    OK
    ''' <summary>
    ''' Button is a Delete button
    ''' </summary>
    Delete
    ''' <summary>
    ''' Members number from 0 in declaration order: Normal 0, OK 1, Delete 2, Moving 3. Inserting a
    ''' member earlier shifts every stored numeric value after it.
    ''' </summary>
    Moving

    ' The other names the callers give the button types: save/confirm buttons take the OK colours, delete,
    ' cancel and close buttons the Delete colours (as the No button of ShowYesNo), navigation buttons Moving.
    Standard = Normal
    Std = Normal
    StdButton = Normal
    StandardButton = Normal
    BtnStandard = Normal
    BtnTypeNormal = Normal
    tbtNormal = Normal
    tmxcbtNormal = Normal
    tmxcbtNone = Normal
    cmdNormal = Normal
    quavitoButtonSTD = Normal
    ClassicButtonStandard = Normal
    PushButton = Normal
    tbtPushButton = Normal
    Action = Normal
    ActionStatic = Normal
    SingleClick = Normal
    GraphicalButton = Normal
    rectangle = Normal
    Solid = Normal
    Special1 = Normal
    OwnerDraw = Normal
    NotBorder = Normal
    DialogBtn = Normal
    CCI_bt_Text = Normal
    QuickLaunchAppButton = Normal
    ExportPDF = Normal
    Edit = Normal
    quavitoButtonOPEN = Normal
    SelectionButton = Normal
    QuavitoBtnType01 = Normal
    TmxCciRectangle = Normal
    tctImgChk = Normal
    tctImgBack = Normal
    OkButton = OK
    cciOK = OK
    BtTypeOk = OK
    CciOkBtn = OK
    TmxOkButton = OK
    tOK = OK
    MainButtonOk = OK
    QuavitoCciButtonOK = OK
    quavitoCciButtonDfltOK = OK
    QuavitoCci_BT_ok = OK
    Save = OK
    quavitoSaveButton = OK
    TmxSaveButton1 = OK
    DefaultButton = OK
    [Default] = OK
    QuavitoCciButtonNew = Normal
    Del = Delete
    DeleteButton = Delete
    CciDeleteBtn = Delete
    TmxDeleteButton1 = Delete
    cmdDelete = Delete
    BtTypeError = Delete
    QuavitoCci_BT_Warning = Delete
    TmxCciCorner = Delete
    Cancel = Delete
    CancelCancel = Delete
    CancelNo = Delete
    cciCancel = Delete
    BtTypeCancel = Delete
    CciCancelBtn = Delete
    quavitoCancelButton = Delete
    QuavitoCciButtonCancel = Delete
    quavitoCciButtonDfltCancel = Delete
    ClassicButtonCancel = Delete
    tmxcbtAbort = Delete
    QuavitoQuit = Delete
    BtnEsc = Delete
    TmxCloseButton = Delete
    CloseButton = Delete
    MainButtonClose = Delete
    Navigate = Moving
    HighLightButton = Moving
    quavitoCciMoveButton = Moving
    quavitoCciButtonMover = Moving
    Back = Moving
    Fore = Moving
    MenuButMain = OK
End Enum

#End Region

#Region "Structures"

''' <summary>
''' Structure holding all Colors for a button
''' </summary>
Public Structure QuavitoCcButtonColors
    ''' <summary>
    ''' Color for the background shadow start color when pressed
    ''' </summary>
    Public ButtonShadowStart As Color
    ''' <summary>
    ''' Color for the background shadow end color when pressed
    ''' </summary>
    Public ButtonShadowEnd As Color
    ''' <summary>
    ''' Color for the background start color on normal state
    ''' </summary>
    Public ButtonNormStart As Color
    ''' <summary>
    ''' Color for the background end color on normal state
    ''' </summary>
    Public ButtonNormEnd As Color
    ''' <summary>
    ''' Color for the background start color when hoverd
    ''' </summary>
    Public ButtonHvrdStart As Color
    ''' <summary>
    ''' Color for the background end color when hoverd
    ''' </summary>
    Public ButtonHvrdEnd As Color
    ''' <summary>
    ''' Color for the background start color when active
    ''' </summary>
    Public ButtonActvStart As Color
    ''' <summary>
    ''' Color for the background end color when active
    ''' </summary>
    Public ButtonActvEnd As Color
    ''' <summary>
    ''' Color for the background start color when disabled
    ''' </summary>
    Public ButtonDisAStart As Color
    ''' <summary>
    ''' Color for the background end color when disabled
    ''' </summary>
    Public ButtonDisAEnd As Color
    ''' <summary>
    ''' ForeColor on normal state
    ''' </summary>
    Public FontNormal As Color
    ''' <summary>
    ''' ForeColor when disabled
    ''' </summary>
    Public FontDisAbl As Color
    ''' <summary>
    ''' ForeColor when active
    ''' </summary>
    Public FontActive As Color
    ''' <summary>
    ''' ForeColor when hoverd
    ''' </summary>
    Public FontHovred As Color
End Structure

#End Region
