''' <summary>
''' Four sort modes numbered 0 to 3, each base key paired with a Struct variant.
''' </summary>
Friend Enum QuavitoPersSortMode
    SortByName = 0
    SortByNameStruct = 1
    SortByPersNr = 2
    SortByPersNrStruct = 3
End Enum
