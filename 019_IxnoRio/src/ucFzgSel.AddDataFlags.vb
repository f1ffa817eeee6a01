Partial Public Class ucFzgSel

    ''' <summary>
    ''' Flags of the additional vehicle data that ucStdFzg hands to FillAddData: 1 the vehicle has a
    ''' downtime (Betriebspause), 2 a message, 4 a message of control type 1.
    ''' </summary>
    <Flags()> Friend Enum AddDataIdx As Integer
        BP = 1
        FzgMsg = 2
        IsInvalid = 4
    End Enum

End Class
