' DataServer stand-in (not the product's server), area "Common": the lists after the login (InitLists, a progress
' task), the general lists the client refreshes, the password, the communication data and the appointments.

Imports ObleZa.Common.Server.Data
Imports Weltenor.Common
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataExchange

Public Module Common

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case "TmxFClt/1.0/Common/Misc/InitLists" : InitLists(Rq)
            Case Else : Return False
        End Select
        Return True
    End Function

    ''' <summary>InitLists: the row sets of GetInitialLists in one row-set file "InitData", handed out as a task.</summary>
    Private Sub InitLists(ByVal Rq As DataRequest)
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(RightsRowSet(Rq.Usr))
        Rq.AnswerAsTask("InitData", DataRequest.RowSetBytes(Lists))
    End Sub

    ''' <summary>
    ''' The row set "Rights": one TmxRightCmpUsrItem row per right of the user (UserID set). No row carries a
    ''' customer number (ClientDbID): those are the tariff's rights, which the stand-in does not grant.
    ''' </summary>
    Public Function RightsRowSet(ByVal Usr As DataUser) As KsDataRowSet
        Dim rs As New KsDataRowSet With {.RowSetName = "Rights"}
        Dim nr As Integer = 0
        For Each r As DataRecord In DataStore.Table("rights.txt").OfCustomer(Usr.Customer)
            If Not r("user").Equals(Usr.Name, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim itm As New TmxRightCmpUsrItem
            Dim sep As Integer = r("right").LastIndexOf("\"c)
            itm.RightPath = If(sep < 0, String.Empty, r("right").Substring(0, sep))
            itm.RightName = r("right").Substring(sep + 1)
            itm.From = New DateTime(1900, 1, 1)
            itm.UpTo = New DateTime(2100, 1, 1)
            itm.IsGranted = True
            itm.UserID = Usr.Number
            itm.UserName = Usr.Name
            nr += 1
            Dim row As New KsDataRow(nr)
            itm.ToKsData(row)
            rs.AddRow(row)
        Next
        Return rs
    End Function

End Module
