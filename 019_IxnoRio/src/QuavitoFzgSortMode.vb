''' <summary>
''' SortByTim is zero, so an unassigned variable of this type sorts by time entries.
''' </summary>
Friend Enum QuavitoFzgSortMode
    ''' <summary>
    ''' Nach Zeiteinträgen sortieren
    ''' </summary>
    SortByTim = 0
    SortByKonzNr = 1
    SortByKonzID = 2
    SortByKennz = 3
    SortByFzgNr = 4
    SortByIntId = 5
End Enum
