' DataServer stand-in (not the product's server), area "Shifts": the shift sheets (module Shifts: tree, shift
' data, driver and type changes, repair) and the driver accounts (module ShiftAccounts: open shifts, accounts).

Imports STM = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Public Module Shifts

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case Else : Return False
        End Select
        Return True
    End Function

End Module

' ---------------------------------------------------------------------------------------------------------------
' Driver accounts (Fahrer / Abrechnung, entry 1, behind the tariff). shifts.txt, trips.txt, drivers.txt and
' vehicles.txt are only read here; what the accounting adds is kept in two files of its own:
'   accounts.txt      customer|id|year|driver|date|turnover|costs|payment|compensation|openold|total|given|rest|
'                     comment|closed|locked|user|shifts
'                     one saved account: the work year it was saved in, the driver, the accounting date, the sums
'                     worked out here from the shifts and their bookings (turnover, costs, payment, compensation;
'                     total = what the shifts come to + openold, the amount still open from before; rest = total
'                     - given), closed (1: nothing left to pay), locked (1: no more changes), the user who saved
'                     it and its shift ids (";" between them). A shift in an account is no longer open.
'   accountbooks.txt  customer|account|shift|id|type|date|label|baseprice|baseunit|quantity|quantityunit|amount|
'                     vat|vatrate|vatidx|multiplier|storno|stornoid|relation|adddatafmt|adddata
'                     the bookings entered for the account's shifts (QuavitoShiftAddBookItem; type is its
'                     fkDataTypeID, adddata its extra-data lines, URI-escaped as they hold | and line breaks).
' Commands: AccountDataExt01v2 (a driver's open shifts, a progress task), Accnt/List/Account (the driver's
' accounts of the work year), Accnt/Edit/GetAccount2 (one account with its shifts and bookings, a progress task),
' Accnt/Edit/Account2 (save, a progress task that answers "ok"). Without the tariff they are refused.
' ---------------------------------------------------------------------------------------------------------------

Public Module ShiftAccounts

    Private Const AccCols As String = "customer|id|year|driver|date|turnover|costs|payment|compensation|openold|total|given|rest|comment|closed|locked|user|shifts"
    Private Const BookCols As String = "customer|account|shift|id|type|date|label|baseprice|baseunit|quantity|quantityunit|amount|vat|vatrate|vatidx|multiplier|storno|stornoid|relation|adddatafmt|adddata"

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case "QuavitoFClt/1.0/Shifts/Lists/AccountDataExt01v2", "TmxFClt/0.6/Shifts/Accnt/List/Account",
                 "TmxFClt/1.0/Shifts/Accnt/Edit/GetAccount2", "TmxFClt/1.0/Shifts/Accnt/Edit/Account2"
            Case Else : Return False
        End Select
        If Not DataStore.TariffGrantedForTests Then
            Rq.Fail(1403, "Keine Berechtigung", "Ihr Tarif beinhaltet diese Funktion nicht.")
            Return True
        End If
        Select Case Rq.Command
            Case "QuavitoFClt/1.0/Shifts/Lists/AccountDataExt01v2" : OpenShifts(Rq)
            Case "TmxFClt/0.6/Shifts/Accnt/List/Account" : AccountList(Rq)
            Case "TmxFClt/1.0/Shifts/Accnt/Edit/GetAccount2" : GetAccount(Rq)
            Case Else : SaveAccount(Rq)
        End Select
        Return True
    End Function

    Private Function Accounts() As DataFile
        Return DataStore.Table("accounts.txt", AccCols)
    End Function

    Private Function Books() As DataFile
        Return DataStore.Table("accountbooks.txt", BookCols)
    End Function

    Private Function ShiftIDs(ByVal Acc As DataRecord) As List(Of Integer)
        Return Acc("shifts").Split(";"c).Where(Function(x) x.Trim.Length > 0).Select(Function(x) Integer.Parse(x)).ToList
    End Function

    ''' <summary>The ids of the customer's shifts that stand in an account other than AccID.</summary>
    Private Function AccountedShifts(ByVal Customer As String, ByVal AccID As Integer) As HashSet(Of Integer)
        Return New HashSet(Of Integer)(Accounts.OfCustomer(Customer).Where(Function(a) a.ID <> AccID).SelectMany(Function(a) ShiftIDs(a)))
    End Function

    ''' <summary>The VAT index of a rate as the client books it: 1 full (19 %), 2 reduced (7 %), 4 none.</summary>
    Private Function VatIndex(ByVal Rate As Decimal) As Integer
        Return If(Rate >= 19D, 1, If(Rate > 0D, 2, 4))
    End Function

    ''' <summary>
    ''' A shift of shifts.txt as the account pages take it: its figures, its turnover by VAT index (fares and
    ''' surcharges of its trips) and its trips (id = shift id * 100 + trip number).
    ''' </summary>
    Private Function ShiftItem(ByVal Customer As String, ByVal S As DataRecord) As STM.TmxShiftAccountItemExt01
        Dim Drv As DataRecord = DataStore.Table("drivers.txt").Find(Customer, S.Int("driver"))
        Dim Veh As DataRecord = DataStore.Table("vehicles.txt").Find(Customer, S.Int("vehicle"))
        Dim Sht As New STM.TmxShiftAccountItemExt01
        With Sht
            .IDint32 = S.ID
            .fkTaxiID = S.Int("vehicle")
            .fkPersID = S.Int("driver")
            .StartDate = S.Dat("start")
            .EndDate = S.Dat("end")
            .VehicleStringID = If(Veh Is Nothing, S("vehicle"), Veh("plate"))
            .PersonalStringID = If(Drv Is Nothing, S("driver"), Drv("lastname") & ", " & Drv("firstname"))
            .TaxamTurnOver = S.Dec("price")
            .TaxamSurCharge = S.Dec("surcharge")
            .ShiftKmTotal = S.Dec("kmend") - S.Dec("kmstart")
            .ShiftKmOccupied = S.Dec("kmocc")
            .TaxamTripCount = S.Int("hirings")
            .TaxamTotalKM = New STM.TmxShiftDiffMoneyItem With {.Start = S.Dec("kmstart"), .End = S.Dec("kmend")}
        End With
        For Each T As DataRecord In DataStore.Table("trips.txt").OfCustomer(Customer).Where(Function(r) r.Int("shift") = S.ID).OrderBy(Function(r) r.Int("nr"))
            Dim Trp As New STM.QuavitoTripItem
            With Trp
                .IDint32 = S.ID * 100 + T.Int("nr")
                .fkIdShift = S.ID
                .fkIdTaxiID = Sht.fkTaxiID
                .fkPersID = Sht.fkPersID
                .Start = T.Dat("start")
                .End = T.Dat("end")
                .kmOcc = T.Dec("kmocc")
                .kmEmpty = T.Dec("kmempty")
                .Price = T.Dec("price")
                .ScChrge = T.Dec("surcharge")
                .VatRate = T.Dec("vatrate")
                .VatIDX = VatIndex(.VatRate)
                Sht(.VatIDX) += .Price + .ScChrge
            End With
            Sht.Trips.Add(Trp)
        Next
        Return Sht
    End Function

    ''' <summary>The open shifts of a driver (fkPersID) in the work year: closed sheets in no account; Month and fkTaxiID narrow them when not 0.</summary>
    Private Sub OpenShifts(ByVal Rq As DataRequest)
        Dim Year As Integer = Rq.Params.ParamByName("WorkYear").Int32
        Dim Month As Integer = Rq.Params.ParamByName("Month").Int32
        Dim Taxi As Integer = Rq.Params.ParamByName("fkTaxiID").Int32
        Dim Pers As Integer = Rq.Params.ParamByName("fkPersID").Int32
        Dim Taken As HashSet(Of Integer) = AccountedShifts(Rq.Customer, 0)
        Dim Lst As New STM.TmxShiftAccountListExt01
        For Each S As DataRecord In DataStore.Table("shifts.txt").OfCustomer(Rq.Customer).OrderBy(Function(r) r.Dat("start"))
            If S.Int("driver") <> Pers OrElse S.Dat("start").Year <> Year OrElse Not S.Bool("closed") OrElse Taken.Contains(S.ID) Then Continue For
            If (Month > 0 AndAlso S.Dat("start").Month <> Month) OrElse (Taxi > 0 AndAlso S.Int("vehicle") <> Taxi) Then Continue For
            Lst.Add(ShiftItem(Rq.Customer, S))
        Next
        Rq.AnswerAsTask("QuavitoShftAccItmListBin", Convert.FromBase64String(Lst.MyCloneStrB64), Weltenor.Common.FktHdl.QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
    End Sub

    ''' <summary>An account of accounts.txt; WithShifts adds its shifts with their bookings.</summary>
    Private Function AccountItem(ByVal Customer As String, ByVal A As DataRecord, ByVal WithShifts As Boolean) As STM.TmxAccountItemExt01
        Dim Drv As DataRecord = DataStore.Table("drivers.txt").Find(Customer, A.Int("driver"))
        Dim Acc As New STM.TmxAccountItemExt01
        With Acc
            .IDint32 = A.ID
            .fkPersID = A.Int("driver")
            .PersName = If(Drv Is Nothing, String.Empty, Drv("lastname") & ", " & Drv("firstname"))
            .AccountingDate = A.Dat("date")
            .TotalTurnover = A.Dec("turnover")
            .Costs = A.Dec("costs")
            .Payment = A.Dec("payment")
            .Compensation = A.Dec("compensation")
            .OpenOld = A.Dec("openold")
            .TotalAmount = A.Dec("total")
            .GivenAmount = A.Dec("given")
            .RemainingAmount = A.Dec("rest")
            .Comment = A("comment")
            .IsClosed = A.Bool("closed")
            .EditLock = A.Bool("locked")
            .RowUserName = A("user")
            .InfoShiftCount = ShiftIDs(A).Count
        End With
        If WithShifts Then
            Dim BookRows As List(Of DataRecord) = Books.OfCustomer(Customer).Where(Function(b) b.Int("account") = A.ID).ToList
            For Each ID As Integer In ShiftIDs(A)
                Dim S As DataRecord = DataStore.Table("shifts.txt").Find(Customer, ID)
                If S Is Nothing Then Continue For
                Dim Sht As STM.TmxShiftAccountItemExt01 = ShiftItem(Customer, S)
                For Each B As DataRecord In BookRows.Where(Function(r) r.Int("shift") = ID)
                    Sht.BookItemCol.Add(BookItem(B))
                Next
                Acc.Shifts.Add(Sht)
            Next
        End If
        Return Acc
    End Function

    Private Function BookItem(ByVal B As DataRecord) As STM.QuavitoShiftAddBookItem
        Dim Itm As New STM.QuavitoShiftAddBookItem(B.Int("shift"), B.Int("account"))
        With Itm
            .IDint32 = B.ID
            .fkDataTypeID = B.Int("type")
            .Date = B.Dat("date")
            .Labelling = B("label")
            .BasePrice = B.Dec("baseprice")
            .BaseUnit = B("baseunit")
            .Quantity = B.Dec("quantity")
            .QuantityUnit = B("quantityunit")
            .Amount = B.Dec("amount")
            .VAT = B.Dec("vat")
            .VATRate = B.Dec("vatrate")
            .VatIDX = B.Int("vatidx")
            .Multiplier = B.Dec("multiplier")
            .IsStorno = B.Bool("storno")
            .fkStornoID = B.Int("stornoid")
            .RelationID = B("relation")
            .AddDataFmt = B("adddatafmt")
            .AddData = Uri.UnescapeDataString(B("adddata"))
        End With
        Return Itm
    End Function

    ''' <summary>The driver's (fkPersID) accounts of the work year; Month narrows them to that month when not 0.</summary>
    Private Sub AccountList(ByVal Rq As DataRequest)
        Dim Year As Integer = Rq.Params.ParamByName("WorkYear").Int32
        Dim Month As Integer = Rq.Params.ParamByName("Month").Int32
        Dim Pers As Integer = Rq.Params.ParamByName("fkPersID").Int32
        Dim Lst As New STM.TmxAccountItemList
        For Each A As DataRecord In Accounts.OfCustomer(Rq.Customer)
            If A.Int("driver") <> Pers OrElse A.Int("year") <> Year OrElse (Month > 0 AndAlso A.Dat("date").Month <> Month) Then Continue For
            Lst.Add(AccountItem(Rq.Customer, A, False))
        Next
        Rq.AnswerBinary("TmxAccountingItmListBin", Convert.FromBase64String(Lst.MyCloneStrB64))
    End Sub

    Private Sub GetAccount(ByVal Rq As DataRequest)
        Dim ID As Integer = Rq.Params.ParamByName("ID").Int32
        Dim A As DataRecord = Accounts.Find(Rq.Customer, ID)
        If A Is Nothing Then
            Rq.Fail(1404, "Abrechnung nicht gefunden", "Die Abrechnung " & ID.ToString & " gibt es nicht.")
            Return
        End If
        Rq.AnswerAsTask("TmxAccountingItmExt01Bin", AccountItem(Rq.Customer, A, True).Serial)
    End Sub

    ''' <summary>
    ''' Saves an account (a new one has id 0). Its shifts must be shifts of its driver in no other account, and a
    ''' locked account keeps what it has. The sums are worked out again from the shifts of shifts.txt with the
    ''' bookings entered for them; bookings with a temporary id (not positive) get the next free id.
    ''' </summary>
    Private Sub SaveAccount(ByVal Rq As DataRequest)
        Dim Acc As STM.TmxAccountItemExt01 = TryCast(STM.TmxAccountItem.Deserial(Rq.Params.ParamByName("WriteData").String), STM.TmxAccountItemExt01)
        If Acc Is Nothing OrElse Acc.Shifts.Count = 0 Then
            Rq.Fail(1400, "Abrechnung abgelehnt", "Die Abrechnung enthält keine Schichten.")
            Return
        End If
        Dim A As DataRecord = Nothing
        If Acc.IDint32 > 0 Then
            A = Accounts.Find(Rq.Customer, Acc.IDint32)
            If A Is Nothing OrElse A.Bool("locked") Then
                Rq.Fail(1409, "Abrechnung abgelehnt", "Die Abrechnung " & Acc.IDint32.ToString & If(A Is Nothing, " gibt es nicht.", " ist gesperrt."))
                Return
            End If
        End If
        Dim Taken As HashSet(Of Integer) = AccountedShifts(Rq.Customer, Acc.IDint32)
        Dim Shifts As New STM.TmxShiftAccountListExt01
        For Each Sent As STM.TmxShiftAccountItem In Acc.Shifts
            Dim S As DataRecord = DataStore.Table("shifts.txt").Find(Rq.Customer, Sent.IDint32)
            If S Is Nothing OrElse S.Int("driver") <> Acc.fkPersID OrElse Taken.Contains(S.ID) Then
                Rq.Fail(1409, "Abrechnung abgelehnt", "Die Schicht " & Sent.IDint32.ToString & " ist keine offene Schicht dieses Fahrers.")
                Return
            End If
            Dim Sht As STM.TmxShiftAccountItemExt01 = ShiftItem(Rq.Customer, S)
            For Each Bk As STM.QuavitoShiftAddBookItem In Sent.BookItemCol
                Sht.BookItemCol.Add(Bk)
            Next
            Shifts.Add(Sht)
        Next
        Shifts.RecalcShifts()

        If A Is Nothing Then
            A = Accounts.AddNew(Rq.Customer)
            A("year") = Rq.Params.ParamByName("WorkYear").Int32.ToString
            A("locked") = "0"
        End If
        Dim Total As Decimal = Shifts.TmxGetTotalSum + Acc.OpenOld
        A("driver") = Acc.fkPersID.ToString
        A.SetValue("date", Acc.AccountingDate)
        A.SetValue("turnover", Shifts.TmxGetTotalTurnover)
        A.SetValue("costs", Shifts.TmxGetCosts)
        A.SetValue("payment", Shifts.TmxGetPayment)
        A.SetValue("compensation", Shifts.TmxGetCompensation)
        A.SetValue("openold", Acc.OpenOld)
        A.SetValue("total", Total)
        A.SetValue("given", Acc.GivenAmount)
        A.SetValue("rest", Total - Acc.GivenAmount)
        A("comment") = Acc.Comment
        A.SetValue("closed", Total = Acc.GivenAmount)
        A("user") = Rq.Usr.Name
        A("shifts") = String.Join(";", Shifts.Select(Function(x) x.IDint32))

        ' The account's bookings are written anew; those with a temporary id get the next free id.
        Dim BookFile As DataFile = Books()
        Dim NextID As Integer = If(BookFile.Rows.Count = 0, 0, BookFile.Rows.Max(Function(b) b.ID))
        BookFile.Rows.RemoveAll(Function(b) b.Customer.Equals(Rq.Customer, StringComparison.OrdinalIgnoreCase) AndAlso b.Int("account") = A.ID)
        For Each Sht As STM.TmxShiftAccountItemExt01 In Shifts
            For Each Bk As STM.QuavitoShiftAddBookItem In Sht.BookItemCol
                Dim B As DataRecord = BookFile.AddNew(Rq.Customer)
                If Bk.IDint32 <= 0 Then NextID += 1
                B("account") = A("id")
                B("shift") = Sht.IDint32.ToString
                B("id") = If(Bk.IDint32 <= 0, NextID, Bk.IDint32).ToString
                B("type") = Bk.fkDataTypeID.ToString
                B.SetValue("date", Bk.Date)
                B("label") = Bk.Labelling
                B.SetValue("baseprice", Bk.BasePrice)
                B("baseunit") = Bk.BaseUnit
                B.SetValue("quantity", Bk.Quantity)
                B("quantityunit") = Bk.QuantityUnit
                B.SetValue("amount", Bk.Amount)
                B.SetValue("vat", Bk.VAT)
                B.SetValue("vatrate", Bk.VATRate)
                B("vatidx") = Bk.VatIDX.ToString
                B.SetValue("multiplier", Bk.Multiplier)
                B.SetValue("storno", Bk.IsStorno)
                B("stornoid") = Bk.fkStornoID.ToString
                B("relation") = Bk.RelationID
                B("adddatafmt") = Bk.AddDataFmt
                B("adddata") = Uri.EscapeDataString(Bk.AddData)
            Next
        Next
        Accounts.Save()
        BookFile.Save()
        Rq.AnswerAsTask("TmxOk", Encoding.ASCII.GetBytes("ok"), Weltenor.Common.FktHdl.QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
    End Sub

End Module
