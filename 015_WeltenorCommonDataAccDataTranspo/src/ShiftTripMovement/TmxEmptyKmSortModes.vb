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
End Enum

End Namespace
