Namespace ShiftTripMovement

Public Enum TmxShiftTipModeEnm
    AllTips = 0
    TipOwnerTot = 1
    TipOwnerRed = 2
    TipOwnerFull = 3
    TipEmpl = 4
    TipOwnerTotCash = 11
    TipOwnerRedCash = 12
    TipOwnerFullCash = 13
End Enum

End Namespace
