''' <summary>
''' Values 4 to 6 are the Ready outcomes and 7 is an abort. Keep the numbers fixed.
''' </summary>
Public Enum KsPrgrStates

    Unknown = 0
    UnknownID = 1
    Waiting = 2
    Processing = 3
    ReadyOK = 4
    ReadyProblem = 5
    ReadyError = 6
    Aborted = 7
    ''' <summary>
    ''' The progress client names the outcomes so; these names stand for the same values.
    ''' </summary>
    KsFinished = ReadyOK
    KsFinAndTrash = ReadyProblem
    KsPrgrErr = ReadyError
    KsAutoTrash = Aborted

End Enum
