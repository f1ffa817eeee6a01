''' <summary>
''' A shift as the shift dialog (frmShiftInfo_02) shows it: its lending state (BorrowState).
''' </summary>
Friend Class TmxDispFhtItem

    ''' <summary>
    ''' 0 for an own vehicle, a positive value for a vehicle lent out (ucShiftInfoSel: "Leihe" above
    ''' 0), a negative one for a replacement vehicle lent in.
    ''' </summary>
    Friend Enum TrvelListType As Integer
        Borrow_In = -1
        Normal = 0
        Borrow_Out = 1
    End Enum

End Class
