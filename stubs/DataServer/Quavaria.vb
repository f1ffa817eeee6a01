' DataServer stand-in (not the product's server), area "Quavaria": the cash book (Quavaria: accounts, booking texts, bookings, closing, driver accounts taken over, print).
' Its own data files (columns named in their first line): quavaria_accounts.txt (the cash accounts; a customer's
' cash book is its account with ID 1, as the client's booking page takes it), quavaria_texts.txt (booking texts,
' by the text number the user gives), quavaria_bookings.txt (the bookings of a cash book; shiftacc: the driver
' account taken over) and quavaria_closings.txt (the closings: debit and credit summed from the book's start, so
' that debit - credit is the balance that the booking list carries over). It reads drivers.txt and the driver
' accounts that the driver accounting saves in accounts.txt (columns id, driver, date, turnover, given, rest).
' The lists are those of the work year; the booking list starts with the carry-over of the last closing (or of
' the years before) and holds the bookings after it. A refused change gets a TmxDbAccResult with a return code
' (the edit screens show it), a refused take-over the gateway error.

Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc

Public Module Quavaria

    Private Const cAccounts As String = "quavaria_accounts.txt"
    Private Const cTexts As String = "quavaria_texts.txt"
    Private Const cBookings As String = "quavaria_bookings.txt"
    Private Const cClosings As String = "quavaria_closings.txt"

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case "QuavitoFClt/1.0/Quavaria/Accounts/GetList" : AccountList(Rq)
            Case "QuavitoFClt/1.0/Quavaria/Accounts/EditAccount" : EditAccount(Rq)
            Case "QuavitoFClt/1.0/Quavaria/Accounts/GetBkTxtList" : TextList(Rq)
            Case "QuavitoFClt/1.0/Quavaria/Accounts/EditBkTxt" : EditText(Rq)
            Case "QuavitoFClt/1.0/Quavaria/Accounts/GetBookingList" : BookingList(Rq)
            Case "QuavitoFClt/1.0/Quavaria/Accounts/EditBook" : EditBooking(Rq)
            Case "QuavitoFClt/1.0/Quavaria/Accounts/GetBookPrnList" : ClosingList(Rq)
            Case "QuavitoFClt/1.0/Quavaria/Accounts/GetShftAccList" : DriverAccountList(Rq)
            Case "TmxFClt/1.0/Quavaria/Accounts/ImportShftAcc" : ImportDriverAccounts(Rq)
            Case "TmxFClt/1.0/Quavaria/Accounts/MakeAccClose" : MakeClosing(Rq)
            Case "TmxFClt/1.0/Quavaria/Accounts/PrnCashBook" : PrintCashBook(Rq)
            Case Else : Return False
        End Select
        Return True
    End Function

#Region " Helpers "

    Private Function Prm(ByVal Rq As DataRequest, ByVal Name As String) As QuavitoParamItem
        Return If(Rq.Params.ContainsKey(Name), Rq.Params(Name), New QuavitoParamItem(Name, String.Empty))
    End Function

    Private Function WorkYear(ByVal Rq As DataRequest) As Integer
        Return Prm(Rq, "WorkYear").Int32
    End Function

    ''' <summary>A serialized transport object (its MyCloneStrB64) as the binary answer of that type.</summary>
    Private Sub AnswerObject(ByVal Rq As DataRequest, ByVal DataType As String, ByVal B64 As String)
        Rq.AnswerBinary(DataType, Convert.FromBase64String(B64))
    End Sub

    ''' <summary>The answer that the edit methods read as the server's result: a refusal with its code.</summary>
    Private Sub Result(ByVal Rq As DataRequest, ByVal Code As Integer, ByVal Msg As String, Optional ByVal DataStr As String = "", Optional ByVal DataType As String = "")
        Dim Res As New TmxDbAccResult With {.RetCode = Code, .RetMsg = Msg, .DataStr = DataStr, .DataType = DataType}
        Rq.Answer(Res.DexDataType, Res.MakeTransportData)
    End Sub

    Private Function Account(ByVal Cust As String, ByVal ID As Integer) As DataRecord
        Return If(ID > 0, DataStore.Table(cAccounts).Find(Cust, ID), Nothing)
    End Function

    ''' <summary>The customer's cash book (an account marked as a book) of this ID, or Nothing.</summary>
    Private Function Book(ByVal Rq As DataRequest, ByVal ID As Integer) As DataRecord
        Dim R As DataRecord = Account(Rq.Customer, ID)
        Return If(R IsNot Nothing AndAlso R.Bool("book"), R, Nothing)
    End Function

    Private Function Bookings(ByVal Cust As String, ByVal BookID As Integer) As IEnumerable(Of DataRecord)
        Return DataStore.Table(cBookings).OfCustomer(Cust).Where(Function(r) r.Int("book") = BookID).OrderBy(Function(r) r.Dat("date")).ThenBy(Function(r) r.ID)
    End Function

    ''' <summary>Debit and credit of the book's bookings (cancelled ones left out) up to and including a day.</summary>
    Private Function Sums(ByVal Cust As String, ByVal BookID As Integer, ByVal UpTo As Date) As Decimal()
        Dim L = Bookings(Cust, BookID).Where(Function(r) Not r.Bool("deleted") AndAlso r.Dat("date") <= UpTo).ToList
        Return {L.Sum(Function(r) r.Dec("debit")), L.Sum(Function(r) r.Dec("credit"))}
    End Function

    ''' <summary>The book's last closing before a day, or Nothing.</summary>
    Private Function LastClosing(ByVal Cust As String, ByVal BookID As Integer, ByVal Before As Date) As DataRecord
        Return DataStore.Table(cClosings).OfCustomer(Cust).Where(Function(r) r.Int("book") = BookID AndAlso r.Dat("date") < Before).
            OrderBy(Function(r) r.Dat("date")).LastOrDefault
    End Function

    ''' <summary>The day up to which the book is closed (Date.MinValue when it has no closing).</summary>
    Private Function ClosedUpTo(ByVal Cust As String, ByVal BookID As Integer) As Date
        Dim L As DataRecord = LastClosing(Cust, BookID, Date.MaxValue)
        Return If(L Is Nothing, Date.MinValue, L.Dat("date"))
    End Function

    Private Function Konto(ByVal R As DataRecord) As TmxQuavariaKonto
        Return New TmxQuavariaKonto With {.ID = R.ID, .KtoNr = R.Int("number"), .DatevKto = R.Int("datev"), .KtoBez = R("name"),
            .IsBook = R.Bool("book"), .IsSystem = R.Bool("system"), .IsDeAct = R.Bool("inactive"), .EingSoll = R.Bool("incomedebit"),
            .Deleted = R.Bool("deleted"), .IsUsed = DataStore.Table(cBookings).OfCustomer(R.Customer).Any(
                Function(b) b.Int("debitacc") = R.ID OrElse b.Int("creditacc") = R.ID)}
    End Function

    ''' <summary>A booking as the client lists it; a cancelled one keeps its texts but no amount.</summary>
    Private Function BookItem(ByVal R As DataRecord) As TmxQuavariaBookItem
        Dim B As New TmxQuavariaBookItem With {.ID = R.ID, .DatBuch = R.Dat("date"), .Beleg = R("receipt"), .BText = R("text"),
            .KtoIdS = R.Int("debitacc"), .KtoIdH = R.Int("creditacc"), .MwStSatz = R.Dec("vat"), .MwStIdX = R.Int("vatidx"),
            .QuellFeld = R.Int("source"), .IsDel = R.Bool("deleted"), .RefAbrID = R.Int("shiftacc"), .RefJahr = R.Dat("date").Year}
        If Not B.IsDel Then
            B.SollB = R.Dec("debit") : B.HabenB = R.Dec("credit") : B.USt = R.Dec("ust") : B.VSt = R.Dec("vst")
        End If
        Dim S As DataRecord = Account(R.Customer, B.KtoIdS), H As DataRecord = Account(R.Customer, B.KtoIdH)
        If S IsNot Nothing Then B.KtoNrS = S.Int("number") : B.KtoDtvS = S.Int("datev") : B.KtoBezS = S("name")
        If H IsNot Nothing Then B.KtoNrH = H.Int("number") : B.KtoDtvH = H.Int("datev") : B.KtoBezH = H("name")
        Return B
    End Function

    ''' <summary>A carry-over or closing row (no booking: SatzArt 99 and above) with the sums it carries.</summary>
    Private Function SumItem(ByVal SatzArt As Integer, ByVal Day As Date, ByVal BookID As Integer, ByVal Debit As Decimal, ByVal Credit As Decimal) As TmxQuavariaBookItem
        Return New TmxQuavariaBookItem With {.SatzArt = SatzArt, .DatBuch = Day, .KtoIdS = BookID, .SollB = Debit, .HabenB = Credit, .RefJahr = Day.Year}
    End Function

    Private Function Money(ByVal Value As Decimal) As String
        Return Value.ToString("#,##0.00", Globalization.CultureInfo.GetCultureInfo("de-DE"))
    End Function

#End Region

#Region " Accounts and booking texts "

    ''' <summary>GetList: the customer's accounts, deactivated, other than books and deleted ones as asked, sorted as asked.</summary>
    Private Sub AccountList(ByVal Rq As DataRequest)
        Dim L = DataStore.Table(cAccounts).OfCustomer(Rq.Customer).Where(Function(r) (Prm(Rq, "WithDeAct").Boolean OrElse Not r.Bool("inactive")) AndAlso
            (Not Prm(Rq, "OnlyBooks").Boolean OrElse r.Bool("book")) AndAlso (Prm(Rq, "ShowDeleted").Boolean OrElse Not r.Bool("deleted")))
        Select Case Prm(Rq, "SortMode").Int32
            Case 1 : L = L.OrderBy(Function(r) r("name"))
            Case 2 : L = L.OrderBy(Function(r) r.Int("datev"))
            Case 3 : L = L.OrderBy(Function(r) r.ID)
            Case Else : L = L.OrderBy(Function(r) r.Int("number"))
        End Select
        Dim Col As New TmxQuavariaKontenCol
        For Each R As DataRecord In L
            Col.Add(Konto(R))
        Next
        AnswerObject(Rq, "CashAccountListBin", Col.MyCloneStrB64)
    End Sub

    ''' <summary>EditAccount: a new account (ID below 1), a changed or a deleted one; account numbers are unique.</summary>
    Private Sub EditAccount(ByVal Rq As DataRequest)
        Dim K As TmxQuavariaKonto = TmxQuavariaKonto.Deserial(Prm(Rq, "KtoItm").String)
        Dim Accs As DataFile = DataStore.Table(cAccounts)
        Dim R As DataRecord = If(K Is Nothing, Nothing, Account(Rq.Customer, K.ID))
        If K Is Nothing OrElse (K.ID > 0 AndAlso R Is Nothing) Then Result(Rq, 150404, "Das Konto ist nicht bekannt.") : Return
        If K.Deleted Then
            If R Is Nothing OrElse R.Bool("system") Then Result(Rq, 150202, "Systemkonten und nicht gespeicherte Konten können nicht gelöscht werden.") : Return
            R("deleted") = "1"
        Else
            If K.KtoNr < 1 OrElse K.KtoBez.Length = 0 Then Result(Rq, 150201, "Kontonummer und Kontobezeichnung sind anzugeben.") : Return
            If Accs.OfCustomer(Rq.Customer).Any(Function(x) x IsNot R AndAlso Not x.Bool("deleted") AndAlso x.Int("number") = K.KtoNr) Then
                Result(Rq, 150200, "Die Kontonummer " & K.KtoNr.ToString & " ist bereits vergeben.") : Return
            End If
            If R Is Nothing Then
                R = Accs.AddNew(Rq.Customer)
                For Each C As String In {"book", "system", "incomedebit", "deleted"}
                    R(C) = "0"
                Next
            End If
            R.SetValue("number", K.KtoNr) : R.SetValue("datev", K.DatevKto) : R("name") = K.KtoBez : R.SetValue("inactive", K.IsDeAct)
        End If
        Accs.Save()
        Rq.Answer("TmxOk", "ok")
    End Sub

    Private Sub TextList(ByVal Rq As DataRequest)
        Dim Col As New TmxQuavariaBtxtItemCol
        For Each R As DataRecord In DataStore.Table(cTexts).OfCustomer(Rq.Customer).OrderBy(Function(x) x.ID)
            Dim T As New TmxQuavariaBtxtItem With {.ID = R.ID, .BText = R("text"), .Eingang = R.Dec("income"), .Ausgang = R.Dec("expense"),
                .MwStSatz = R.Dec("vat"), .KtoID = R.Int("account"), .FokusFeld = R.Int("focus")}
            Dim A As DataRecord = Account(Rq.Customer, T.KtoID)
            If A IsNot Nothing Then T.KtoNr = A.Int("number") : T.KtoBez = A("name")
            Col.Add(T)
        Next
        AnswerObject(Rq, "CashBkTextListBin", Col.MyCloneStrB64)
    End Sub

    ''' <summary>EditBkTxt: saves a text under its number (a new number without one), or deletes it.</summary>
    Private Sub EditText(ByVal Rq As DataRequest)
        Dim T As TmxQuavariaBtxtItem = TmxQuavariaBtxtItem.Deserial(Prm(Rq, "BTxtItem").String)
        Dim Texts As DataFile = DataStore.Table(cTexts)
        Dim R As DataRecord = If(T Is Nothing, Nothing, Texts.Find(Rq.Customer, T.ID))
        If T Is Nothing OrElse (T.IsToDel AndAlso R Is Nothing) Then Result(Rq, 150404, "Der Buchungstext ist nicht bekannt.") : Return
        If T.IsToDel Then
            Texts.Rows.Remove(R)
        ElseIf T.BText.Trim.Length = 0 OrElse (T.KtoID > 0 AndAlso Account(Rq.Customer, T.KtoID) Is Nothing) Then
            Result(Rq, 150301, "Ein Buchungstext braucht einen Text und ein bekanntes Gegenkonto.") : Return
        Else
            If R Is Nothing Then
                Dim NewID As Integer = If(T.ID > 0, T.ID, Texts.OfCustomer(Rq.Customer).Select(Function(x) x.ID).DefaultIfEmpty(0).Max + 1)
                R = Texts.AddNew(Rq.Customer) : R.SetValue("id", NewID)
            End If
            R("text") = T.BText : R.SetValue("income", T.Eingang) : R.SetValue("expense", T.Ausgang) : R.SetValue("vat", T.MwStSatz)
            R.SetValue("account", T.KtoID) : R.SetValue("focus", T.FokusFeld)
        End If
        Texts.Save()
        Rq.Answer("TmxOk", "ok")
    End Sub

#End Region

#Region " Bookings and closings "

    ''' <summary>
    ''' GetBookingList: the book's bookings of the work year after its last closing, that closing first (or, without
    ''' one in the year, the carry-over of the years before) with the sums whose difference is the balance.
    ''' </summary>
    Private Sub BookingList(ByVal Rq As DataRequest)
        Dim B As DataRecord = Book(Rq, Prm(Rq, "BookAcc").Int32)
        If B Is Nothing Then Rq.Fail(1404, "Unbekanntes Kassenbuch", "Dieses Kassenbuch ist nicht bekannt.") : Return
        Dim YearStart As New Date(WorkYear(Rq), 1, 1)
        Dim Col As New TmxQuavariaBookItemCol
        Dim Last As DataRecord = LastClosing(Rq.Customer, B.ID, YearStart.AddYears(1))
        Dim From As Date = YearStart
        If Last IsNot Nothing AndAlso Last.Dat("date") >= YearStart Then
            Col.Add(SumItem(Last.Int("type"), Last.Dat("date"), B.ID, Last.Dec("debit"), Last.Dec("credit")))
            From = Last.Dat("date").AddDays(1)
        ElseIf Bookings(Rq.Customer, B.ID).Any(Function(r) r.Dat("date") < YearStart) Then
            Dim S As Decimal() = Sums(Rq.Customer, B.ID, YearStart.AddDays(-1))
            Col.Add(SumItem(101, YearStart, B.ID, S(0), S(1)))
        End If
        For Each R As DataRecord In Bookings(Rq.Customer, B.ID).Where(Function(x) x.Dat("date") >= From AndAlso x.Dat("date") < YearStart.AddYears(1))
            Col.Add(BookItem(R))
        Next
        AnswerObject(Rq, "CashAccBookListBin", Col.MyCloneStrB64)
    End Sub

    ''' <summary>
    ''' EditBook: a new booking (ID below 1), a changed or a cancelled one (IsDel). Refused: an unknown booking, a day
    ''' outside the work year or in a closed period, accounts that are unknown or leave out the book, no amount.
    ''' </summary>
    Private Sub EditBooking(ByVal Rq As DataRequest)
        Dim B As DataRecord = Book(Rq, Prm(Rq, "BookID").Int32)
        Dim Itm As TmxQuavariaBookItem = TmxQuavariaBookItem.Deserial(Prm(Rq, "BookItem").String)
        Dim Table As DataFile = DataStore.Table(cBookings)
        Dim R As DataRecord = If(Itm Is Nothing OrElse Itm.ID < 1, Nothing, Table.Find(Rq.Customer, Itm.ID))
        If B Is Nothing OrElse Itm Is Nothing OrElse (Itm.ID > 0 AndAlso (R Is Nothing OrElse R.Int("book") <> B.ID)) OrElse (Itm.ID < 1 AndAlso Itm.IsDel) Then
            Result(Rq, 150404, "Die Buchung ist nicht bekannt.") : Return
        End If
        Dim Closed As Date = ClosedUpTo(Rq.Customer, B.ID)
        If R IsNot Nothing AndAlso R.Bool("deleted") Then Result(Rq, 150105, "Die Buchung ist bereits storniert.") : Return
        If Itm.DatBuch.Date <= Closed OrElse (R IsNot Nothing AndAlso R.Dat("date") <= Closed) Then
            Result(Rq, 150100, "Der Zeitraum bis zum " & Closed.ToString("dd.MM.yyyy") & " ist abgeschlossen.") : Return
        End If
        If Itm.DatBuch.Year <> WorkYear(Rq) Then Result(Rq, 150101, "Das Buchungsdatum liegt nicht im Arbeitsjahr " & WorkYear(Rq).ToString & ".") : Return
        If Itm.IsDel Then
            R("deleted") = "1"
        Else
            If Account(Rq.Customer, Itm.KtoIdS) Is Nothing OrElse Account(Rq.Customer, Itm.KtoIdH) Is Nothing OrElse (Itm.KtoIdS <> B.ID AndAlso Itm.KtoIdH <> B.ID) Then
                Result(Rq, 150102, "Das Gegenkonto ist nicht bekannt.") : Return
            End If
            If Itm.SollB = 0D AndAlso Itm.HabenB = 0D Then Result(Rq, 150103, "Buchungen ohne Betrag sind nicht zulässig.") : Return
            If R Is Nothing Then R = Table.AddNew(Rq.Customer) : R.SetValue("book", B.ID) : R("deleted") = "0" : R("shiftacc") = "0"
            R.SetValue("date", Itm.DatBuch.Date) : R("receipt") = Itm.Beleg : R("text") = Itm.BText
            R.SetValue("debitacc", Itm.KtoIdS) : R.SetValue("creditacc", Itm.KtoIdH) : R.SetValue("debit", Itm.SollB) : R.SetValue("credit", Itm.HabenB)
            R.SetValue("vat", Itm.MwStSatz) : R.SetValue("vatidx", Itm.MwStIdX) : R.SetValue("ust", Itm.USt) : R.SetValue("vst", Itm.VSt) : R.SetValue("source", Itm.QuellFeld)
        End If
        Table.Save()
        Rq.Answer("TmxOk", "ok")
    End Sub

    ''' <summary>
    ''' MakeAccClose: closes the book up to the day (a month closing on a month's last day, else a day closing) with
    ''' the sums up to it. Refused: a day not after the last closing, no open booking up to it, a negative balance.
    ''' </summary>
    Private Sub MakeClosing(ByVal Rq As DataRequest)
        Dim B As DataRecord = Book(Rq, Prm(Rq, "BookID").Int32)
        Dim Day As Date = Prm(Rq, "Date").Date.Date
        If B Is Nothing Then Result(Rq, 150404, "Das Kassenbuch ist nicht bekannt.") : Return
        Dim Closed As Date = ClosedUpTo(Rq.Customer, B.ID)
        If Day <= Closed Then Result(Rq, 150110, "Bis zum " & Closed.ToString("dd.MM.yyyy") & " ist bereits abgeschlossen.") : Return
        If Not Bookings(Rq.Customer, B.ID).Any(Function(x) Not x.Bool("deleted") AndAlso x.Dat("date") > Closed AndAlso x.Dat("date") <= Day) Then
            Result(Rq, 150111, "Bis zum " & Day.ToString("dd.MM.yyyy") & " liegen keine offenen Buchungen vor.") : Return
        End If
        Dim S As Decimal() = Sums(Rq.Customer, B.ID, Day)
        Dim Balance As Decimal = If(Prm(Rq, "EingSoll").Boolean, S(0) - S(1), S(1) - S(0))
        If Balance < 0D AndAlso Not Prm(Rq, "AllowNegVal").Boolean Then
            Result(Rq, 150112, "Der Kassenbestand zum " & Day.ToString("dd.MM.yyyy") & " wäre negativ: " & Money(Balance)) : Return
        End If
        Dim Closings As DataFile = DataStore.Table(cClosings)
        Dim R As DataRecord = Closings.AddNew(Rq.Customer)
        Dim Kind As Integer = If(Day.AddDays(1).Day = 1, 2100 + Day.Month, 1000 + Day.DayOfYear)
        R.SetValue("book", B.ID) : R.SetValue("date", Day) : R.SetValue("type", Kind) : R.SetValue("debit", S(0)) : R.SetValue("credit", S(1))
        Closings.Save()
        Dim Col As New TmxQuavariaBookItemCol
        Col.Add(SumItem(Kind, Day, B.ID, S(0), S(1)))
        Result(Rq, 1, "Abschluss erstellt", Col.MyCloneStrB64, "CashAccBookListBin")
    End Sub

    ''' <summary>GetBookPrnList: the book's closings of the work year, the periods the cash book is printed for.</summary>
    Private Sub ClosingList(ByVal Rq As DataRequest)
        Dim B As DataRecord = Book(Rq, Prm(Rq, "BookAcc").Int32)
        If B Is Nothing Then Rq.Fail(1404, "Unbekanntes Kassenbuch", "Dieses Kassenbuch ist nicht bekannt.") : Return
        Dim Col As New TmxQuavariaBookItemCol
        For Each R As DataRecord In DataStore.Table(cClosings).OfCustomer(Rq.Customer).Where(Function(x) x.Int("book") = B.ID AndAlso x.Dat("date").Year = WorkYear(Rq)).OrderBy(Function(x) x.Dat("date"))
            Col.Add(SumItem(R.Int("type"), R.Dat("date"), B.ID, R.Dec("debit"), R.Dec("credit")))
        Next
        AnswerObject(Rq, "CashAccBookListBin", Col.MyCloneStrB64)
    End Sub

    ''' <summary>
    ''' PrnCashBook: the cash book of the period that the interval code names in the work year (a day or month closing
    ''' as its SatzArt, a quarter 2201-2204, a half-year 2301-2302, else the whole year): opening balance, each booking
    ''' with its balance, the sums and the closing balance, through the shared PDF writer.
    ''' </summary>
    Private Sub PrintCashBook(ByVal Rq As DataRequest)
        Dim B As DataRecord = Book(Rq, Prm(Rq, "BookID").Int32)
        If B Is Nothing Then Rq.Fail(1404, "Unbekanntes Kassenbuch", "Dieses Kassenbuch ist nicht bekannt.") : Return
        Dim Code As Integer = Prm(Rq, "IntervCode").Int32, Yr As Integer = WorkYear(Rq)
        Dim From As New Date(Yr, 1, 1), Months As Integer = 12
        Select Case Code
            Case 1001 To 1366 : From = From.AddDays(Code - 1001) : Months = 0
            Case 2101 To 2112 : From = New Date(Yr, Code - 2100, 1) : Months = 1
            Case 2201 To 2204 : From = New Date(Yr, (Code - 2201) * 3 + 1, 1) : Months = 3
            Case 2301, 2302 : From = New Date(Yr, (Code - 2301) * 6 + 1, 1) : Months = 6
        End Select
        Dim UpTo As Date = If(Months = 0, From, From.AddMonths(Months).AddDays(-1))
        Dim EingSoll As Boolean = Prm(Rq, "EingSoll").Boolean
        Dim S As Decimal() = Sums(Rq.Customer, B.ID, From.AddDays(-1))
        Dim Balance As Decimal = If(EingSoll, S(0) - S(1), S(1) - S(0)), SumIn As Decimal = 0D, SumOut As Decimal = 0D
        Dim Lines As New List(Of String) From {
            "Kassenbuch " & B("number") & " " & B("name") & "   " & From.ToString("dd.MM.yyyy") & " - " & UpTo.ToString("dd.MM.yyyy"), "",
            "Datum       Beleg    Buchungstext                     Einnahme     Ausgabe     Bestand", "Anfangsbestand " & Money(Balance)}
        For Each R As DataRecord In Bookings(Rq.Customer, B.ID).Where(Function(x) Not x.Bool("deleted") AndAlso x.Dat("date") >= From AndAlso x.Dat("date") <= UpTo)
            Dim [In] As Decimal = If(EingSoll, R.Dec("debit"), R.Dec("credit")), Out As Decimal = If(EingSoll, R.Dec("credit"), R.Dec("debit"))
            SumIn += [In] : SumOut += Out : Balance += [In] - Out
            Lines.Add(String.Join("  ", R.Dat("date").ToString("dd.MM.yyyy"), R("receipt").PadRight(7), R("text").PadRight(30), Money([In]).PadLeft(10), Money(Out).PadLeft(10), Money(Balance).PadLeft(10)))
        Next
        Lines.AddRange({"", "Summe Einnahmen " & Money(SumIn), "Summe Ausgaben " & Money(SumOut), "Endbestand " & Money(Balance)})
        Rq.AnswerBinary("PDF", Pdf.Render(Lines))
    End Sub

#End Region

#Region " Driver accounts taken over "

    ''' <summary>The driver accounts that the driver accounting saved (accounts.txt, read by column name): the
    ''' turnover, the cash the driver handed over (given) and what is left open of the account (rest).</summary>
    Private Function DriverAccounts() As DataFile
        Return DataStore.Table("accounts.txt", "customer|id|driver|date|turnover|given|rest")
    End Function

    ''' <summary>The driver accounts that bookings (not cancelled) have taken over.</summary>
    Private Function TakenOver(ByVal Cust As String) As HashSet(Of Integer)
        Return New HashSet(Of Integer)(DataStore.Table(cBookings).OfCustomer(Cust).Where(Function(r) Not r.Bool("deleted")).Select(Function(r) r.Int("shiftacc")))
    End Function

    ''' <summary>GetShftAccList: the driver accounts of the work year (up to UpToDate where sent) not yet taken over.</summary>
    Private Sub DriverAccountList(ByVal Rq As DataRequest)
        Dim UpTo As Date = If(Rq.Params.ContainsKey("UpToDate"), Prm(Rq, "UpToDate").Date, Date.MaxValue)
        Dim Done As HashSet(Of Integer) = TakenOver(Rq.Customer)
        Dim Col As New QuavitoQuavariaShtAccItmCol
        For Each R As DataRecord In DriverAccounts().OfCustomer(Rq.Customer).Where(Function(x) x.Dat("date").Year = WorkYear(Rq) AndAlso x.Dat("date") <= UpTo AndAlso Not Done.Contains(x.ID)).OrderBy(Function(x) x.Dat("date"))
            Dim D As DataRecord = DataStore.Table("drivers.txt").Find(Rq.Customer, R.Int("driver"))
            Col.Add(New QuavitoQuavariaShtAccItm With {.ID = R.ID, .BuchDat = R.Dat("date"), .UmsKmpl = R.Dec("turnover"), .RestBetr = R.Dec("rest"),
                .FreeForEdit = True, .PersID = R.Int("driver"), .PersNr = If(D Is Nothing, 0, D.Int("number")), .PersName = If(D Is Nothing, String.Empty, D("lastname") & ", " & D("firstname"))})
        Next
        AnswerObject(Rq, "CashShiftAccListBin", Col.MyCloneStrB64)
    End Sub

    ''' <summary>
    ''' ImportShftAcc: each driver account of the list ("12;15") becomes a booking of the cash handed over into the book, against
    ''' the customer's first system account that is no book, once. Refused as a whole: an unknown account, one already
    ''' taken over or in a closed period.
    ''' </summary>
    Private Sub ImportDriverAccounts(ByVal Rq As DataRequest)
        Dim B As DataRecord = Book(Rq, Prm(Rq, "BookID").Int32)
        Dim Contra As DataRecord = DataStore.Table(cAccounts).OfCustomer(Rq.Customer).FirstOrDefault(Function(r) r.Bool("system") AndAlso Not r.Bool("book") AndAlso Not r.Bool("deleted"))
        If B Is Nothing OrElse Contra Is Nothing Then Rq.Fail(1404, "Unbekanntes Kassenbuch", "Dieses Kassenbuch oder sein Erlöskonto ist nicht bekannt.") : Return
        Dim Done As HashSet(Of Integer) = TakenOver(Rq.Customer), Closed As Date = ClosedUpTo(Rq.Customer, B.ID)
        Dim Accs As New List(Of DataRecord)
        For Each Id As String In Prm(Rq, "AbrData").String.Split(";"c).Where(Function(x) x.Trim.Length > 0)
            Dim A As DataRecord = DriverAccounts().Find(Rq.Customer, CInt(Val(Id)))
            If A Is Nothing OrElse Done.Contains(A.ID) OrElse A.Dat("date") <= Closed Then
                Rq.Fail(1409, "Datenübernahme abgelehnt", "Die Abrechnung " & Id.Trim & " ist nicht bekannt, bereits übernommen oder liegt im abgeschlossenen Zeitraum.") : Return
            End If
            Accs.Add(A)
        Next
        Dim Table As DataFile = DataStore.Table(cBookings)
        Dim EingSoll As Boolean = B.Bool("incomedebit")
        For Each A As DataRecord In Accs
            Dim D As DataRecord = DataStore.Table("drivers.txt").Find(Rq.Customer, A.Int("driver"))
            Dim R As DataRecord = Table.AddNew(Rq.Customer)
            R.SetValue("book", B.ID) : R.SetValue("date", A.Dat("date").Date) : R("receipt") = "FA-" & A("id")
            R("text") = "Fahrerabrechnung " & If(D Is Nothing, A("driver"), D("lastname") & ", " & D("firstname"))
            R.SetValue("debitacc", If(EingSoll, B.ID, Contra.ID)) : R.SetValue("creditacc", If(EingSoll, Contra.ID, B.ID))
            R.SetValue("debit", If(EingSoll, A.Dec("given"), 0D)) : R.SetValue("credit", If(EingSoll, 0D, A.Dec("given")))
            For Each C As String In {"vat", "vatidx", "ust", "vst", "deleted"}
                R(C) = "0"
            Next
            R.SetValue("source", If(EingSoll, 1, 3)) : R("shiftacc") = A("id")
        Next
        Table.Save()
        Result(Rq, 1, Accs.Count.ToString & " Abrechnungen übernommen")
    End Sub

#End Region

End Module
