Partial Friend Class PersListItem

    ''' <summary>
    ''' Display modes of ToString (DisplMode): 0 shows "Nachname, Vorname".
    ''' </summary>
    Friend Enum DisplayMode As Integer
        PersNr1Inv = 0
    End Enum

End Class
