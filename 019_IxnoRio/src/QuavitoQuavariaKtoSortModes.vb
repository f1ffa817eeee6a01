''' <summary>
''' Four sort modes for Kto entries, numbered 0 to 3, keyed by Nr, Bez, Dtv or IDx.
''' </summary>
Friend Enum QuavitoQuavariaKtoSortModes
    KtoNr = 0
    KtoBez = 1
    KtoDtv = 2
    KtoIDx = 3
End Enum
