' DataServer stand-in (not the product's server), area "Export": the data export (CSV, INSIKA, shift PDFs) and the cash export.

Public Module Export

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case Else : Return False
        End Select
        Return True
    End Function

End Module
