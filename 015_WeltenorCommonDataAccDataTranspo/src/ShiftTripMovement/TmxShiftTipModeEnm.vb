' Numbers tip selections for owner, employee and driver, with cash and card variants. The
' TipOwnerVat names reuse the owner values, except TipOwnerVatTot, which has its own value 5.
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
    TipOwnerVatReduced = TipOwnerRed
    TipOwnerVatNormal = TipOwnerFull
    TipOwnerVatTotCash = TipOwnerTotCash
    TipOwnerVatReducedCash = TipOwnerRedCash
    TipOwnerVatNormalCash = TipOwnerFullCash
    TipOwnerVatTot = 5
    TipOwnerOnlyCash = 6
    TipTriver = 7
    TipTriverCash = 8
    TipTriverCCard = 9
    TipTriverOther = 10
End Enum

End Namespace
