Namespace ShiftTripMovement

    ''' <summary>
    ''' Booking types (fkDataTypeID) of the additional money bookings of a shift
    ''' (<see cref="QuavitoShiftAddBookItem">QuavitoShiftAddBookItem</see>). Sales 11xx go to the
    ''' turnover slot of their last digit; tips are 1120 to 1122 and 1140 to 1142 (_nb).
    ''' </summary>
    Public Enum TmxBkMoneyTyp As Integer
        Sales = 1101
        SalesLargeTr = 1102
        SalesDirectDebit = 1103
        SalesCC = 1104
        SalesCheque = 1105
        SalesVoucher = 1106
        TakeOutFl = 1111
        TakeOutFlLargeTr = 1112
        TakeOutFlCC = 1114
        TipsInc_ToHand = 1120
        TipsInc_VatNormal = 1121
        TipsInc_VatReduced = 1122
        TipsInc_ToHand_nb = 1140
        TipsInc_VatNormal_nb = 1141
        TipsInc_VatReduced_nb = 1142
    End Enum

End Namespace
