' Standard locale format selectors for dates, times, currency, distances, weights and percentages;
' 0 means unknown.
Namespace Globalisation
Public Enum KsLocStdFormats
    Unknown = 0
    DateShort = 1
    DateLong = 2
    DayMonth = 3
    TimeShort = 4
    TimeLong = 5
    TimeMS = 6 'mit MicroSekunden (ein Tomatenstück!)
    Currency = 7
    Kilometer = 8
    KilometerLong = 9
    Kilogramms = 10
    Percent = 11
End Enum
End Namespace
