''' <summary>
''' Two modes only: base data alone, or everything including shifts.
''' </summary>
Friend Enum QuavitoSelTreeShowMode
    ''' <summary>
    ''' Nur Konzessionsdaten anzeigen;
    ''' jeweils aktueller Konzessionsstand
    ''' </summary>
    SelBaseOnly = 0
    ''' <summary>
    ''' Alle Daten anzeigen;
    ''' Konzessionsverwaltung, Stand, Schichten
    ''' </summary>
    Shifts = 1
End Enum
