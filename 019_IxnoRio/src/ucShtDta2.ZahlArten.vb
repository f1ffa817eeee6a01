Partial Public Class ucShtDta2

    ''' <summary>
    ''' Payment types as the trip dialogs (frmBFht, frmPFht) list them by index: 0 "bar"; the
    ''' transfer flag of a row (UB) stands for "unbar sonstiges", index 9.
    ''' </summary>
    Friend Enum ZahlArten As Integer
        BarZahlung = 0
        Ueberweisung = 9
    End Enum

End Class
