''' <summary>
''' NoChange is 0, the default for an unset interval. The others run from 24 hours down to a
''' quarter hour.
''' </summary>
Public Enum KshsLoggerFileChangeInterv

    NoChange
    Hours24
    Hours12
    Hours08
    Hours06
    Hours04
    Hours03
    Hours02
    Hours01
    HalfHour
    QuarterHour

End Enum
