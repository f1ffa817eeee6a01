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
    ''' <summary>
    ''' The loggers and KsSvrHelpers name the intervals so; these names stand for the same values.
    ''' </summary>
    None = NoChange
    Daily = Hours24
    _12Hours = Hours12
    _08Hours = Hours08
    _06Hours = Hours06
    _04Hours = Hours04
    _03Hours = Hours03
    _02Hours = Hours02
    Hourly = Hours01
    Halfyearly = HalfHour
    QuarterHourly = QuarterHour

End Enum
