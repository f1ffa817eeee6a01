' DataServer stand-in (not the product's server), area "Personal": drivers (master data, additional data, appointments, RFID tags, web access).

Public Module Personal

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case Else : Return False
        End Select
        Return True
    End Function

End Module
