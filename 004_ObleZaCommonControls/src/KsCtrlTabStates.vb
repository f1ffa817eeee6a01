''' <summary>
''' Position in the parent's tab order, written by ClassifyKsControls.
''' </summary>
Public Enum KsCtrlTabStates
    FirstElement = 0
    MiddleElement = 1
    LastElement = 2
End Enum
