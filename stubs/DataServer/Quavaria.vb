' DataServer stand-in (not the product's server), area "Quavaria": the cash book (Quavaria: accounts, booking texts, bookings, closing, driver accounts taken over, print).

Public Module Quavaria

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case Else : Return False
        End Select
        Return True
    End Function

End Module
