''' <summary>
''' The container uses this event to forward requests from any child that implements it.
''' </summary>
Public Interface ITmxGuiBaseMemberOld
    Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld
End Interface

Public Enum TmxBtnChkDisplayModes As Integer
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
End Enum

Public Delegate Sub TmxCheckChangedHander(ByVal Sender As Object, ByVal E As TmxCheckChangedEventArgs)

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
''' Because e is passed ByRef, a handler can hand a different args object back to the raiser.
''' </summary>
Public Delegate Sub TmxGuiCommonEventHandlerROld(ByVal Sender As Object, ByRef e As TmxGuiCommonEventArgsOld)

''' <summary>
''' Both CtrlHandling methods act only on CloseRequest and the two step requests, and drop the other
''' values.
''' </summary>
Public Enum TmxGuiCommonEventTypesOld As Integer
    Normal = 0
    CloseRequest = 1
    StepNextRequst = 2
    StepPrevRequst = 3
    SaveRequset = 4
    DeleteRequest = 5
    CancelRequest = 6
End Enum

Public Delegate Sub TmxGuiSteppStdEventHandlerOld(ByVal Sender As Object, ByVal e As System.EventArgs)
