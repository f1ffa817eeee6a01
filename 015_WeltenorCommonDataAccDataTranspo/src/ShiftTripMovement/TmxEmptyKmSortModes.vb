Namespace ShiftTripMovement

Public Enum TmxEmptyKmSortModes
    NoSort = 0
    CarIDAndDate = 1
    CarTrfcLicAndDate = 2     'Verkehrskennzeichen
    CarLicenceAndDate = 3     'Pflicht(bindungs)-Kennzeichen
    DriverNbrAndDate = 4
    DriverNameAndDate = 5
    DriverNbrDepAndDate = 6
    DriverNameDepAndDate = 7
    EmptyKm = 8
    KonzIDAndDate = CarLicenceAndDate
    KennzAndDate = CarTrfcLicAndDate
    PersNrAndDate = DriverNbrAndDate
    PersNameAndDate = DriverNameAndDate
    PersNrAndDateStart = DriverNbrDepAndDate
    PersNameAndDateStart = DriverNameDepAndDate
    KmAsc = EmptyKm
    ' the names the empty-km sheet (019) gives them: arriving driver = the ending shift's, departing = the starting one's
    TeksmNone = NoSort
    TeksmByKonz = KonzIDAndDate
    TeksmByKennz = KennzAndDate
    TeksmByKmEmpty = KmAsc
    TeksmByArrDrv = PersNameAndDate
    TeksmByDepDrv = PersNameAndDateStart
End Enum

End Namespace
