Imports System

Namespace Logging
''' <summary>
''' Values count log files per day, for example Quarter 96 = 24 × 4 and Hour04 6; NoChange is 0.
''' </summary>
Public Enum KsLogFileChangeInverv
    NoChange = 0
    Quarter = 96
    HalfHour = 48
    Hour01 = 24
    Hour02 = 12
    Hour03 = 8
    Hour04 = 6
    Hour06 = 4
    Hour08 = 3
    Hour12 = 2
    Daily = 1
    ' one file per month, fewer than one a day (TmxDallavel's connection log)
    Monthly = -1

End Enum
End Namespace
