' DataServer stand-in (not the product's server), area "Vehicle": vehicles (master data, messages, breaks, activity).

Public Module Vehicle

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case Else : Return False
        End Select
        Return True
    End Function

End Module
