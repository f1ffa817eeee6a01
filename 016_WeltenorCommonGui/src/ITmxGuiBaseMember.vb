''' <summary>
''' Defines the contract a control implements to raise a common request event, together with the
''' enums and delegates that carry those requests, button and check display modes, and mouse-button
''' codes. Most enum members after the first block are aliases that share the numeric value of a
''' base member, so code that branches on the base value also catches every alias. For example,
''' REQUEST_MOVE_NEXT and tcNextRequest both equal StepNextRequst (2). Because aliases share values,
''' turning a value back into its name may give any of the names that share it.
''' </summary>
Public Interface ITmxGuiBaseMemberOld
    Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld
End Interface

Public Enum TmxBtnChkDisplayModes As Integer
    ''' <summary>
    ''' Unknown (-1) and UserDefined (99) lie outside the 0 to 8 range of the built-in button and
    ''' arrow modes.
    ''' </summary>
    Unknown = -1
    Button = 0
    BtnArrDwn = 1
    BtnArrUp = 2
    BtnArrLeft = 3
    BtnArrRight = 4
    ArrowUp = 5
    ArrowDwn = 6
    ArrowLeft = 7
    ArrowRight = 8
    UserDefined = 99
    ' The other names the screens give a button/check that carries its own designer images.
    Text = UserDefined
    TextOnly = UserDefined
    Standard = UserDefined
    NoCheck = UserDefined
    ImageAndText = UserDefined
    TextLeftOfImage = UserDefined
    Display_Image = UserDefined
End Enum

Public Enum TmxBtnTypeModes As Integer
    Normal = 0
    Cancel = 1
    OK = 2
    Save = 3
    Delete = 4
    Abbort = 5
    Retry = 6
    Help = 7
    Close = 8
    Maximize = 9
    Minimize = 10
    ' The other names the screens give the button modes (pairs of buttons with one name stay Normal, as only
    ' one sibling may hold another mode).
    ButtonType_Text = Normal
    Menu = Normal
    ButtonsForInitialAndActivity = Normal
    CheckBox = Normal
    Set2Default = Normal
    BTN_PUSH = Normal
    IsSaver = Save
    IsCancel = Cancel
End Enum

''' <summary>
''' This is the signature of the check-changed event; the stepper subscribes with a handler that
''' reads E.Checked and casts the sender to ucTmxCheck.
''' </summary>
Public Delegate Sub TmxCheckChangedHander(ByVal Sender As Object, ByVal E As TmxCheckChangedEventArgs)

''' <summary>
''' These are sequential codes 0 to 5, not the bit-flag values of System.Windows.Forms.MouseButtons,
''' so they need an explicit mapping rather than a cast.
''' </summary>
Public Enum TmxClickMouseButtons As Integer
    NoButton = 0
    RightButton = 1
    MiddleButton = 2
    LeftButton = 3
    xButton1 = 4
    xButton2 = 5
End Enum

Public Delegate Sub TmxGuiCommonEventHandlerOld(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgsOld)
''' <summary>
''' In this ByRef variant, a handler can replace the args object, and the raiser sees the
''' replacement after the call.
''' </summary>
Public Delegate Sub TmxGuiCommonEventHandlerROld(ByVal Sender As Object, ByRef e As TmxGuiCommonEventArgsOld)

Public Enum TmxGuiCommonEventTypesOld As Integer
    ''' <summary>
    ''' The container and the stepper act only on CloseRequest (1), StepNextRequst (2) and
    ''' StepPrevRequst (3); Normal, SaveRequset, DeleteRequest and CancelRequest, with all their
    ''' aliases, fall through their Select Case blocks unhandled.
    ''' </summary>
    Normal = 0
    CloseRequest = 1
    StepNextRequst = 2
    StepPrevRequst = 3
    SaveRequset = 4
    DeleteRequest = 5
    CancelRequest = 6
    ' The other names the screens give these requests. The manual entry's Storno button (TmxCancel) is what
    ' the booking list receives as LöschenItem; the accept request of the settings pages is their save.
    [Nothing] = Normal
    Unspecified = Normal
    LostFocuse = Normal
    QuavitoGuiCcCtrl_Click = Normal
    QuavitoGuiCcCtrl_GridMenu = Normal
    CmbClicked = Normal
    CmbSchichtClicked = Normal
    SelectedDataTyp = Normal
    SelcetionKdDta = Normal
    SelectedFahrzeug = Normal
    FahrzeugSelectet = Normal
    DataChanged_SelectionChanged = Normal
    keyDownInsert = Normal
    Close = CloseRequest
    Closing = CloseRequest
    REQUEST_CLOSE_WINDOW = CloseRequest
    QuavitoGuiCcCtrl_Close = CloseRequest
    TmxGoForward = StepNextRequst
    NextControl = StepNextRequst
    QuavitoGuiNext = StepNextRequst
    tcNextRequest = StepNextRequst
    REQUEST_MOVE_NEXT = StepNextRequst
    quavitoPress1 = StepNextRequst
    cNEXTDECISION = StepNextRequst
    Click_Left_CheckedYes = StepNextRequst
    QuavitoGuiCcCtrl_Move = StepNextRequst
    tmxGoBackward = StepPrevRequst
    PrevControl = StepPrevRequst
    QuavitoGuiPrevios = StepPrevRequst
    tcPrevRequest = StepPrevRequst
    REQUEST_MOVE_PREV = StepPrevRequst
    quavitoPress2 = StepPrevRequst
    cPREVIOUSDECISION = StepPrevRequst
    Click_Left_CheckedNo = StepPrevRequst
    QuavitoGuiCcCtrl_Resize = StepPrevRequst
    QuavitoCtrlCmdBack = StepPrevRequst
    Save = SaveRequset
    Speichern = SaveRequset
    EventRised = SaveRequset
    EventOk = SaveRequset
    ''' <summary>
    ''' Unlike the OK-style names around it, OkEntered equals StepNextRequst (2), so the stepper
    ''' treats it as a forward step.
    ''' </summary>
    OkEntered = StepNextRequst
    TmxOK = SaveRequset
    QuavitoCtrlCmdOk = SaveRequset
    REQUEST_ACCEPT_PARAMS = SaveRequset
    QuavitoEventOnClick = SaveRequset
    BookEvent = SaveRequset
    TmxAccSaveSussessful = SaveRequset
    QuavitoItemSelectionClick = SaveRequset
    QuavitoGuiCcCtrl_GetScriptObject = SaveRequset
    keyDownDelete = DeleteRequest
    CmbSchichtDeleteClicked = DeleteRequest
    Cancel = CancelRequest
    TmxCancel = CancelRequest
    tmxAccCancel = CancelRequest
    QuavitoCtrlCmdCancel = CancelRequest
    DiscardChanges = CancelRequest
    QuavitoGuiProztressBWD = CancelRequest
    LöschenItem = CancelRequest
End Enum

Public Delegate Sub TmxGuiSteppStdEventHandlerOld(ByVal Sender As Object, ByVal e As System.EventArgs)
