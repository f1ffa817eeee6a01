' DataServer stand-in (not the product's server), area "Shifts": the shift sheets (module Shifts: tree, shift
' data, driver and type changes, repair) and the driver accounts (module ShiftAccounts: open shifts, accounts).

Public Module Shifts

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case Else : Return False
        End Select
        Return True
    End Function

End Module

' ---------------------------------------------------------------------------------------------------------------
' Driver accounts (Fahrer / Abrechnung).
' ---------------------------------------------------------------------------------------------------------------

Public Module ShiftAccounts

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case Else : Return False
        End Select
        Return True
    End Function

End Module
