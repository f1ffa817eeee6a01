' DataServer stand-in (not the product's server), area "Shifts": the shift sheets (module Shifts: tree, shift
' data, driver and type changes, repair) and the driver accounts (module ShiftAccounts: open shifts, accounts).
' shifts.txt: one record per shift; "closed" = the taximeter closed the shift (its end is there; else it is
' unfinished and waits for a repair), "type" = bits 1 Werkstattfahrt, 2 Taxameterwechsel, "locked" = its sheet
' was printed (Schichtabschluss: no more changes). Turnover = price + surcharge; km total = kmend - kmstart.
' trips.txt: the trips of a shift (its id in "shift"), numbered by "nr"; a trip's id is shift * 100 + nr.

Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.TimTlv

Imports STM = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Public Module Shifts

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case "QuavitoFClt/1.0/Shifts/Lists/TreeData3" : TreeData(Rq)
            Case "QuavitoFClt/0.6/Shifts/Info/ShowInfoData" : ShowInfoData(Rq)
            Case "QuavitoFClt/0.6/Shifts/Shift/Edit/Vehicle" : EditShift(Rq)
            Case "TmxFClt/1.0/Shifts/Shift/SetShiftChangeDriver" : ChangeDriver(Rq)
            Case "QuavitoFClt/1.0/Shifts/Shift/GetShiftToRepair" : GetRepair(Rq)
            Case "TmxFClt/1.0/Shifts/Shift/SetShiftRepairData" : SetRepair(Rq)
            Case "TmxFClt/0.6/Pdf/Shifts/GetShift" : ShiftPdf(Rq)
            Case "TmxFClt/1.0/Pdf/Shifts/GetShiftBreak" : BreakPdf(Rq)
            Case Else : Return False
        End Select
        Return True
    End Function

#Region " Reading the shifts (also for other areas) "

    Public ReadOnly DE As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("de-DE")

    ''' <summary>The customer's shifts, by start.</summary>
    Public Function ShiftsOf(ByVal Customer As String) As List(Of DataRecord)
        Return DataStore.Table("shifts.txt").OfCustomer(Customer).OrderBy(Function(s) s.Dat("start")).ToList
    End Function

    ''' <summary>The customer's shifts that start from From up to UpTo, of the given vehicles and drivers (Nothing: all);
    ''' with FinishedOnly only the finished (closed) ones.</summary>
    Public Function ShiftsIn(ByVal Customer As String, ByVal From As Date, ByVal UpTo As Date, Optional ByVal Vehicles As ICollection(Of Integer) = Nothing, Optional ByVal Drivers As ICollection(Of Integer) = Nothing,
                             Optional ByVal FinishedOnly As Boolean = False) As List(Of DataRecord)
        Return ShiftsOf(Customer).Where(Function(s) s.Dat("start") >= From AndAlso s.Dat("start") <= UpTo AndAlso (Not FinishedOnly OrElse s.Bool("closed")) AndAlso
            (Vehicles Is Nothing OrElse Vehicles.Contains(s.Int("vehicle"))) AndAlso (Drivers Is Nothing OrElse Drivers.Contains(s.Int("driver")))).ToList
    End Function

    ''' <summary>The customer's shift with this id, or Nothing.</summary>
    Public Function FindShift(ByVal Customer As String, ByVal ID As Integer) As DataRecord
        Return DataStore.Table("shifts.txt").Find(Customer, ID)
    End Function

    ''' <summary>The trips of a shift, by number.</summary>
    Public Function TripsOf(ByVal Shift As DataRecord) As List(Of DataRecord)
        Return DataStore.Table("trips.txt").OfCustomer(Shift.Customer).Where(Function(t) t.Int("shift") = Shift.ID).OrderBy(Function(t) t.Int("nr")).ToList
    End Function

    ''' <summary>The first and last moment of a period of a work year as the client numbers them (ucMonSel): 1 to 12
    ''' the months, 13 to 16 the quarters, 17 and 18 the half years, any other number the whole year.</summary>
    Public Sub Period(ByVal Year As Integer, ByVal Nr As Integer, ByRef From As Date, ByRef UpTo As Date)
        Dim Months As Integer = 12
        From = New Date(Year, 1, 1)
        Select Case Nr
            Case 1 To 12 : From = New Date(Year, Nr, 1) : Months = 1
            Case 13 To 16 : From = New Date(Year, (Nr - 13) * 3 + 1, 1) : Months = 3
            Case 17, 18 : From = New Date(Year, (Nr - 17) * 6 + 1, 1) : Months = 6
        End Select
        UpTo = From.AddMonths(Months).AddSeconds(-1)
    End Sub

    ''' <summary>The ids of a list as the client sends them ("1;2;3", "101,205,"); an empty list gives Nothing (all).</summary>
    Public Function IdList(ByVal Text As String) As List(Of Integer)
        Dim Ids As List(Of Integer) = (String.Empty & Text).Split(";"c, ","c).Where(Function(p) p.Trim.Length > 0).Select(Function(p) CInt(Val(p))).ToList
        Return If(Ids.Count = 0, Nothing, Ids)
    End Function

    Public Function VehicleRecord(ByVal Customer As String, ByVal ID As Integer) As DataRecord
        Return DataStore.Table("vehicles.txt").Find(Customer, ID)
    End Function

    Public Function DriverRecord(ByVal Customer As String, ByVal ID As Integer) As DataRecord
        Return DataStore.Table("drivers.txt").Find(Customer, ID)
    End Function

    ''' <summary>"Becker, Anna" ("?" for an unknown driver).</summary>
    Public Function DriverText(ByVal Customer As String, ByVal ID As Integer) As String
        Dim d As DataRecord = DriverRecord(Customer, ID)
        Return If(d Is Nothing, "?", Common.DriverName(d))
    End Function

    ''' <summary>The vehicle as the shift screens show it: "plate / number".</summary>
    Public Function VehicleInfo(ByVal Customer As String, ByVal ID As Integer) As String
        Dim v As DataRecord = VehicleRecord(Customer, ID)
        Return If(v Is Nothing, "?", v("plate") & " / " & v("number"))
    End Function

    ''' <summary>The taximeter turnover of a shift: fares plus surcharges.</summary>
    Public Function Turnover(ByVal Shift As DataRecord) As Decimal
        Return Shift.Dec("price") + Shift.Dec("surcharge")
    End Function

    ''' <summary>The kilometres of a shift: odometer at its end minus at its start (0 while unfinished).</summary>
    Public Function KmTotal(ByVal Shift As DataRecord) As Decimal
        Return If(Shift.Bool("closed"), Shift.Dec("kmend") - Shift.Dec("kmstart"), 0D)
    End Function

    ''' <summary>The minutes of a shift's pause taken off its working time: a pause under 15 minutes only with "Kurze Pausen" (ShortBreaks).</summary>
    Public Function Pause(ByVal Shift As DataRecord, ByVal ShortBreaks As Boolean) As Integer
        Return If(Shift.Int("pause") < 15 AndAlso Not ShortBreaks, 0, Shift.Int("pause"))
    End Function

    ''' <summary>Can the shift still be changed (driver, type)? Not once its sheet is printed, nor while unfinished.</summary>
    Public Function Editable(ByVal Shift As DataRecord) As Boolean
        Return Shift.Bool("closed") AndAlso Not Shift.Bool("locked")
    End Function

    ''' <summary>A shifts.txt record with its trips as the project's shift transport object (QuavitoShiftItem): the
    ''' counters from the record, one trip item (type 120, taximeter trip) per trips.txt record.</summary>
    Public Function ShiftItem(ByVal Shift As DataRecord) As QuavitoShiftItem
        Dim Itm As New QuavitoShiftItem
        Dim Closed As Boolean = Shift.Bool("closed")
        With Itm
            .IDint32 = Shift.ID
            .fkTaxiID = Shift.Int("vehicle")
            .fkPersID = Shift.Int("driver")
            ' The start, end and sums records: the shift's own id where the record is there.
            .fkRDStart = Shift.ID
            .fkRDEnd = If(Closed, Shift.ID, -1)
            .fkRDSums = .fkRDEnd
            .InfoDriverName = DriverText(Shift.Customer, .fkPersID)
            .VehicleInfo = VehicleInfo(Shift.Customer, .fkTaxiID)
            .StartDate.Date = Shift.Dat("start")
            .EndDate.Date = If(Closed, Shift.Dat("end"), Shift.Dat("start"))
            .Lasting = CInt((.EndDate.Date - .StartDate.Date).TotalMinutes)
            .KmTot.Start = Shift.Dec("kmstart")
            .KmTot.End = Shift.Dec("kmstart") + KmTotal(Shift)
            .KmTot.Difference = KmTotal(Shift)
            .KmBes.Difference = Shift.Dec("kmocc")
            .Hirings.Difference = Shift.Int("hirings")
            .Price.Difference = Shift.Dec("price")
            .SurCharge.Difference = Shift.Dec("surcharge")
            ' The turnover counters by VAT index (1 full, 2 reduced, 4 none): each trip's fare and surcharge in its rate's.
            Dim Counters As TmxShiftDiffMoneyItem() = {.UmsU1, .UmsU2, .UmsU3, .UmsU4}
            For Each t As DataRecord In TripsOf(Shift)
                Counters(ShiftAccounts.VatIndex(t.Dec("vatrate")) - 1).End += t.Dec("price") + t.Dec("surcharge")
            Next
            .IsService = (Shift.Int("type") And 1) <> 0
            .IsTmChange = (Shift.Int("type") And 2) <> 0
            .ShiftClosed = Shift.Bool("locked")
            .FreeForEdit = Editable(Shift)
            For Each t As DataRecord In TripsOf(Shift)
                .TripCol.Add(New QuavitoTripItem With {.IDint32 = Shift.ID * 100 + t.Int("nr"), .fkIdShift = Shift.ID, .fkIdTaxiID = Itm.fkTaxiID,
                    .fkPersID = Itm.fkPersID, .Start = t.Dat("start"), .End = t.Dat("end"), .kmOcc = t.Dec("kmocc"), .kmEmpty = t.Dec("kmempty"),
                    .Price = t.Dec("price"), .ScChrge = t.Dec("surcharge"), .VatRate = t.Dec("vatrate"), .RdType = 120, .Comment = t("payment")})
            Next
        End With
        Return Itm
    End Function

    ''' <summary>Money and kilometres as the German reports write them.</summary>
    Public Function Money(ByVal Value As Decimal) As String
        Return Value.ToString("#,##0.00", DE)
    End Function

    Public Function Km(ByVal Value As Decimal) As String
        Return Value.ToString("#,##0.0", DE)
    End Function

    ''' <summary>A PDF of text lines, answered as a progress task (result type PDF).</summary>
    Public Sub AnswerPdfTask(ByVal Rq As DataRequest, ByVal Lines As IEnumerable(Of String))
        Rq.AnswerAsTask("PDF", Pdf.Render(Lines), QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
    End Sub

    ''' <summary>Refuses a request for an unknown shift (gateway error); True when the shift is there.</summary>
    Private Function Known(ByVal Rq As DataRequest, ByVal Shift As DataRecord) As Boolean
        If Shift Is Nothing Then Rq.Fail(1404, "Schicht nicht gefunden", "Diese Schicht gibt es beim Kunden nicht.")
        Return Shift IsNot Nothing
    End Function

    ''' <summary>Refuses a change of a shift that can no longer be changed (gateway error); True when it can.</summary>
    Private Function Changeable(ByVal Rq As DataRequest, ByVal Shift As DataRecord) As Boolean
        If Not Known(Rq, Shift) Then Return False
        If Not Editable(Shift) Then Rq.Fail(1409, "Änderung abgelehnt", "Die Schicht ist abgeschlossen oder unvollständig und kann so nicht geändert werden.")
        Return Editable(Shift)
    End Function

    ''' <summary>The "ok" of a write that the client sends as a progress task (TmxOk).</summary>
    Private Sub AnswerOk(ByVal Rq As DataRequest)
        Rq.AnswerAsTask("TmxOk", Encoding.ASCII.GetBytes("ok"), QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
    End Sub

#End Region

#Region " Shift sheets "

    ''' <summary>
    ''' TreeData3: the shifts of a month of the work year (0: the whole year) of one vehicle (fkTaxiID) or one driver
    ''' (fkPersID; 0: all), one row per shift with the fields that ucShiftInfoSel and ShiftListDataDecoder read, as a
    ''' row-set file (BLOB!QuavitoSelItmLstBIN).
    ''' </summary>
    Private Sub TreeData(ByVal Rq As DataRequest)
        Dim From, UpTo As Date
        Dim Month As Integer = Rq.Params.ParamByName("Month").Int32
        Period(Rq.Params.ParamByName("WorkYear").Int32, If(Month = 0, 19, Month), From, UpTo)
        Dim Fzg As Integer = Rq.Params.ParamByName("fkTaxiID").Int32
        Dim Pers As Integer = Rq.Params.ParamByName("fkPersID").Int32
        Dim rs As New KsDataRowSet
        For Each s As DataRecord In ShiftsIn(Rq.Customer, From, UpTo, If(Fzg = 0, Nothing, {Fzg}), If(Pers = 0, Nothing, {Pers}))
            Dim v As DataRecord = VehicleRecord(Rq.Customer, s.Int("vehicle"))
            Dim row As New KsDataRow(rs.RowCount + 1)
            With row
                .AddField("ShiftID", s.ID)
                .AddField("ChildOfInt32", s.Int("vehicle"))
                .AddField("PersID", s.Int("driver"))
                .AddField("PersName", DriverText(Rq.Customer, s.Int("driver")))
                .AddField("Kennz", If(v Is Nothing, "?", v("plate")))
                .AddField("KonzID", If(v Is Nothing, "?", v("number")))
                .AddField("ShiftStart", s.Dat("start"))
                .AddField("SortDate", s.Dat("start"))
                .AddField("UmsTaxam", Turnover(s))
                .AddField("UmsGesamt", Turnover(s))
                .AddField("KmTot", KmTotal(s))
                .AddField("KmBes", s.Dec("kmocc"))
                .AddField("AbrID", 0)
                .AddField("WerkSt", (s.Int("type") And 1) <> 0)
                .AddField("TaxamProb", (s.Int("type") And 2) <> 0)
                .AddField("ToEdit", Editable(s))
                .AddField("Closed", s.Bool("locked"))
                .AddField("Unfertig", Not s.Bool("closed"))
                .AddField("ShiftTyp", 0)
                .AddField("Leihe", 0)
                .AddField("IsDeleted", False)
            End With
            rs.AddRow(row)
        Next
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(rs)
        Rq.AnswerAsTask("QuavitoSelItmLstBIN", DataRequest.RowSetBytes(Lists))
    End Sub

    ''' <summary>ShowInfoData: one shift with its trips, a TmxDbAccResult holding the serialised QuavitoShiftItem.</summary>
    Private Sub ShowInfoData(ByVal Rq As DataRequest)
        Dim s As DataRecord = FindShift(Rq.Customer, Rq.Params.ParamByName("ID").Int32)
        If Not Known(Rq, s) Then Return
        Dim Res As New TmxDbAccResult With {.RetCode = 0, .DataStr = ShiftItem(s).MyCloneStrB64, .DataType = "QuavitoShiftItem"}
        Rq.Answer("QuavitoDbAccResultQuavitoTLV", Res.MakeTransportData)
    End Sub

    ''' <summary>Edit/Vehicle: with TypeChange the shift's type (Werkst, TmWechsel), else its vehicle (fkTaxiID).</summary>
    Private Sub EditShift(ByVal Rq As DataRequest)
        Dim s As DataRecord = FindShift(Rq.Customer, Rq.Params.ParamByName("ID").Int32)
        If Not Changeable(Rq, s) Then Return
        With Rq.Params
            If .ParamByName("TypeChange").Boolean Then
                s.SetValue("type", If(.ParamByName("Werkst").Boolean, 1, 0) Or If(.ParamByName("TmWechsel").Boolean, 2, 0))
            ElseIf VehicleRecord(Rq.Customer, .ParamByName("fkTaxiID").Int32) IsNot Nothing Then
                s.SetValue("vehicle", .ParamByName("fkTaxiID").Int32)
            Else
                Rq.Fail(1404, "Fahrzeug nicht gefunden", "Dieses Fahrzeug gibt es beim Kunden nicht.")
                Return
            End If
        End With
        s.File.Save()
        Rq.Answer("QuavitoDbAccResultQuavitoTLV", New TmxDbAccResult With {.RetCode = 0, .RetMsg = "OK"}.MakeTransportData)
    End Sub

    ''' <summary>SetShiftChangeDriver: the shift gets the driver NewDriverID, who must be employed over the whole shift.</summary>
    Private Sub ChangeDriver(ByVal Rq As DataRequest)
        Dim s As DataRecord = FindShift(Rq.Customer, Rq.Params.ParamByName("ShiftID").Int32)
        If Not Changeable(Rq, s) Then Return
        Dim d As DataRecord = DriverRecord(Rq.Customer, Rq.Params.ParamByName("NewDriverID").Int32)
        If d Is Nothing OrElse d.Dat("from") > s.Dat("start").Date OrElse d.Dat("upto") < s.Dat("end").Date Then
            Rq.Fail(1409, "Fahrerwechsel abgelehnt", "Der Fahrer ist unbekannt oder zur Zeit der Schicht nicht beschäftigt.")
            Return
        End If
        s.SetValue("driver", d.ID)
        s.File.Save()
        AnswerOk(Rq)
    End Sub

    ''' <summary>GetShift (0.6): the sheet of one shift as a PDF. Printing it closes the shift for changes.</summary>
    Private Sub ShiftPdf(ByVal Rq As DataRequest)
        Dim s As DataRecord = FindShift(Rq.Customer, Rq.Params.ParamByName("ID").Int32)
        If Not Known(Rq, s) Then Return
        Dim L As New List(Of String) From {
            "Schichtzettel Nr. " & s.ID.ToString & "   Fahrzeug: " & VehicleInfo(s.Customer, s.Int("vehicle")) & "   Fahrer: " & DriverText(s.Customer, s.Int("driver")),
            "Beginn: " & s.Dat("start").ToString("dd.MM.yyyy HH:mm") & "   Ende: " & If(s.Bool("closed"), s.Dat("end").ToString("dd.MM.yyyy HH:mm"), "-"),
            "km-Stand: " & Km(s.Dec("kmstart")) & " - " & Km(s.Dec("kmstart") + KmTotal(s)) & "   km gesamt: " & Km(KmTotal(s)) & "   km besetzt: " & Km(s.Dec("kmocc")),
            String.Empty, "Nr   Beginn   Ende   km besetzt   km leer   Fahrpreis   Zuschlag   Zahlart"}
        For Each t As DataRecord In TripsOf(s)
            L.Add(String.Join("   ", t("nr"), t.Dat("start").ToString("HH:mm"), t.Dat("end").ToString("HH:mm"), Km(t.Dec("kmocc")), Km(t.Dec("kmempty")),
                  Money(t.Dec("price")), Money(t.Dec("surcharge")), t("payment")))
        Next
        L.Add(String.Empty)
        L.Add("Touren: " & s("hirings") & "   Fahrpreis: " & Money(s.Dec("price")) & "   Zuschläge: " & Money(s.Dec("surcharge")) & "   Umsatz: " & Money(Turnover(s)))
        L.Add("bar: " & Money(s.Dec("cash")) & "   Karte: " & Money(s.Dec("card")) & "   Pause: " & s("pause") & " min")
        s("locked") = "1"
        s.File.Save()
        Rq.AnswerBinary("PDF", Pdf.Render(L))
    End Sub

    ''' <summary>GetShiftBreak: the break sheets (Pausenzettel) of the shifts of IDList, one block per finished shift.</summary>
    Private Sub BreakPdf(ByVal Rq As DataRequest)
        Dim L As New List(Of String)
        For Each id As Integer In If(IdList(Rq.Params.ParamByName("IDList").String), New List(Of Integer))
            Dim s As DataRecord = FindShift(Rq.Customer, id)
            If s Is Nothing OrElse Not s.Bool("closed") Then Continue For
            Dim Work As TimeSpan = s.Dat("end") - s.Dat("start")
            L.AddRange({"Pausenzettel Schicht " & s.ID.ToString & "   " & DriverText(s.Customer, s.Int("driver")) & "   " & VehicleInfo(s.Customer, s.Int("vehicle")),
                "Schicht: " & s.Dat("start").ToString("dd.MM.yyyy HH:mm") & " - " & s.Dat("end").ToString("dd.MM.yyyy HH:mm") & "   Dauer: " & Work.ToString("hh\:mm"),
                "Pausen: " & s("pause") & " min   Arbeitszeit: " & (Work - TimeSpan.FromMinutes(s.Int("pause"))).ToString("hh\:mm"), String.Empty})
        Next
        If L.Count = 0 Then
            Rq.Fail(1404, "Keine Pausenzettel", "Für die gewählten Schichten gibt es keine Pausenzettel.")
            Return
        End If
        AnswerPdfTask(Rq, L)
    End Sub

#End Region

#Region " Repair "

    ''' <summary>The customer's unfinished shift of the id, or Nothing after the gateway error for any other.</summary>
    Private Function Unfinished(ByVal Rq As DataRequest, ByVal ID As Integer) As DataRecord
        Dim s As DataRecord = FindShift(Rq.Customer, ID)
        If Not Known(Rq, s) Then Return Nothing
        If Not s.Bool("closed") Then Return s
        Rq.Fail(1409, "Keine Reparatur nötig", "Die Schicht ist vollständig und braucht keine Reparatur.")
        Return Nothing
    End Function

    ''' <summary>The taximeter's running totals of a vehicle at the start of one of its shifts: the odometer (the
    ''' shift's kmstart) and the sums of the vehicle's shifts before it (occupied km, hirings, fares, supplements),
    ''' the turnover of their trips by VAT index (the TIM's containers 1 to 4), the number of reports (one at each
    ''' shift's start, one at each end that is there) and of transactions (trips) so far.</summary>
    Private Class Totals
        Public Km, KmOcc, Fare, Supplements As Decimal
        Public Hirings, Reports, Transactions As Integer
        Public ReadOnly ByVat(4) As Decimal, CountByVat(4) As Integer

        Public Sub New(ByVal Shift As DataRecord)
            Km = Shift.Dec("kmstart")
            For Each s As DataRecord In ShiftsOf(Shift.Customer).Where(Function(x) x.Int("vehicle") = Shift.Int("vehicle") AndAlso x.Dat("start") < Shift.Dat("start"))
                KmOcc += s.Dec("kmocc") : Hirings += s.Int("hirings") : Fare += s.Dec("price") : Supplements += s.Dec("surcharge")
                Reports += If(s.Bool("closed"), 2, 1)
                For Each t As DataRecord In TripsOf(s)
                    Dim i As Integer = ShiftAccounts.VatIndex(t.Dec("vatrate"))
                    ByVat(i) += t.Dec("price") + t.Dec("surcharge")
                    CountByVat(i) += 1
                    Transactions += 1
                Next
            Next
            Reports += 1
        End Sub
    End Class

    ''' <summary>
    ''' The taximeter's report at the start of a shift as 019's quavitoXmlAnalyst and 021's QuavitoTimReport read it:
    ''' an XML reportEncoded with reportRequest (the turnover containers 0xE1-0xE4 with turnover 0xD8 and count 0xDC,
    ''' report number 0xCC, last transaction 0xD3, date 0xCD and time 0xCE, TP-ID 0xC4, TIM number 0xC5),
    ''' reportResponse (TP-ID, TIM number, report number) and ItemListEncoded profile="taxi" (vehicle 0xA0, driver
    ''' 0xA1, km and occupied km in metres 0xA5/0xA6, hirings 0xA7, supplements 0xA8, fares 0xA9, the shift's start
    ''' date 0xAD and time 0xAE), each Base64 of the TLV items that the project's IxlaLin classes write.
    ''' </summary>
    Private Function StartReport(ByVal Shift As DataRecord, ByVal T As Totals) As String
        Dim v As DataRecord = VehicleRecord(Shift.Customer, Shift.Int("vehicle"))
        Dim d As DataRecord = DriverRecord(Shift.Customer, Shift.Int("driver"))
        Dim At As Date = Shift.Dat("start")
        Dim Req As New List(Of QuavitoTimBaseObject)
        For i As Integer = 1 To 4
            Dim Cont As Byte() = New IxlaLinBcdSigned(&HD8, T.ByVat(i)).ToTlv.Concat(New IxlaLinBcdUnsigned(&HDC, CDec(T.CountByVat(i))).ToTlv).ToArray
            Req.Add(New QuavitoTimBaseObject(&HE0 + i, Cont))
        Next
        Dim Tim As QuavitoTimBaseObject() = {New IxlaLinAscii(&HC4, v("timtp")), New IxlaLinInteger(&HC5, v.Int("tim")), New IxlaLinInteger(&HCC, T.Reports)}
        Req.AddRange({New IxlaLinInteger(&HD3, T.Transactions), New IxlaLinBcdUnsigned(&HCD, CDec(At.ToString("yyyyMMdd"))), New IxlaLinBcdUnsigned(&HCE, CDec(At.ToString("HHmmss")))})
        Req.AddRange(Tim)
        Dim Items As QuavitoTimBaseObject() = {New IxlaLinAscii(&HA0, v("number")), New IxlaLinAscii(&HA1, If(d Is Nothing, "0", d("number"))),
            New IxlaLinInteger(&HA5, CInt(T.Km * 1000)), New IxlaLinInteger(&HA6, CInt(T.KmOcc * 1000)), New IxlaLinInteger(&HA7, T.Hirings),
            New IxlaLinBcdSigned(&HA8, T.Supplements), New IxlaLinBcdSigned(&HA9, T.Fare),
            New IxlaLinBcdUnsigned(&HAD, CDec(At.ToString("yyyyMMdd"))), New IxlaLinBcdUnsigned(&HAE, CDec(At.ToString("HHmm")))}
        Dim B64 As Func(Of IEnumerable(Of QuavitoTimBaseObject), String) = Function(L) Convert.ToBase64String(L.SelectMany(Function(x) x.ToTlv).ToArray)
        Return New XElement("insika", New XElement("reportEncoded", New XElement("itemListEncoded", New XAttribute("profile", "taxi"), B64(Items)),
            New XElement("reportRequest", B64(Req)), New XElement("reportResponse", B64(Tim)))).ToString
    End Function

    ''' <summary>
    ''' GetShiftToRepair: the start of an unfinished shift (frmShiftRepair, ucShiftRepS) as a row-set file: its
    ''' running totals (the fixed start side) with the taximeter's report at its start (RawData) and the report at the
    ''' start of the vehicle's next shift (AddRawData, its report number AddSeqNr, the shift AddRdID), from which the
    ''' screen takes the end. Without a next shift both stay empty (0), and the screen says that the data are missing.
    ''' </summary>
    Private Sub GetRepair(ByVal Rq As DataRequest)
        Dim s As DataRecord = Unfinished(Rq, Rq.Params.ParamByName("ShiftID").Int32)
        If s Is Nothing Then Return
        Dim NextShift As DataRecord = ShiftsOf(Rq.Customer).FirstOrDefault(Function(x) x.Int("vehicle") = s.Int("vehicle") AndAlso x.Dat("start") > s.Dat("start"))
        Dim d As DataRecord = DriverRecord(Rq.Customer, s.Int("driver"))
        Dim T As New Totals(s), N As Totals = If(NextShift Is Nothing, Nothing, New Totals(NextShift))
        Dim row As New KsDataRow(1)
        With row
            .AddField("ID", s.ID) : .AddField("fkPersID", s.Int("driver")) : .AddField("fkTarifID", 0) : .AddField("fkFzgID", s.Int("vehicle"))
            .AddField("fkRdStart", s.ID) : .AddField("fkRdEnde", 0) : .AddField("OrgDriver", If(d Is Nothing, String.Empty, d("number")))
            .AddField("StartDate", s.Dat("start")) : .AddField("AddAsStart", False) : .AddField("Datum", s.Dat("start"))
            .AddField("KmTot", T.Km) : .AddField("KmBes", T.KmOcc) : .AddField("Tour", T.Hirings) : .AddField("Fahrpreis", T.Fare) : .AddField("Zuschlag", T.Supplements)
            For i As Integer = 1 To 4
                .AddField("Umsatz" & i.ToString, T.ByVat(i))
            Next
            .AddField("RawData", StartReport(s, T)) : .AddField("AddRawData", If(N Is Nothing, String.Empty, StartReport(NextShift, N)))
            .AddField("AddSeqNr", If(N Is Nothing, 0L, CLng(N.Reports)))
            .AddField("AddRdID", If(NextShift Is Nothing, 0, NextShift.ID))
        End With
        Dim rs As New KsDataRowSet
        rs.AddRow(row)
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(rs)
        Rq.AnswerAsTask("QuavitoSelItmLstBIN", DataRequest.RowSetBytes(Lists))
    End Sub

    ''' <summary>The difference of a taximeter counter from Start to End; a counter that passed its limit (Overflow)
    ''' counts on from 0, as the repair screen reckons it.</summary>
    Private Function Counted(ByVal EndValue As Decimal, ByVal StartValue As Decimal, ByVal Overflow As Decimal) As Decimal
        Return If(EndValue < StartValue, EndValue + Overflow, EndValue) - StartValue
    End Function

    ''' <summary>SetShiftRepairData: the end of an unfinished shift from the repair item (WriteData, Base64 of its data
    ''' string): end time and odometer, and the shift's own figures (occupied km, hirings, fares, supplements) as the
    ''' end's running totals less those at its start; the shift is then finished. An end not after the start, or an
    ''' odometer below the start's, is refused with a message in the task (TmxMsg).</summary>
    Private Sub SetRepair(ByVal Rq As DataRequest)
        Dim Rep As New TmxShiftRepairItem
        Rep.FromDataString(Encoding.UTF8.GetString(Convert.FromBase64String(Rq.Params.ParamByName("WriteData").String)))
        Dim s As DataRecord = Unfinished(Rq, Rep.ShiftDbID)
        If s Is Nothing Then Return
        If Rep.EventDate <= s.Dat("start") OrElse Rep.KmTotal < s.Dec("kmstart") Then
            Dim Msg As New TmxMsgBoxData("Das Schichtende muss nach dem Beginn und der km-Stand nicht unter dem des Beginns liegen.", "Reparatur abgelehnt", 0, False)
            Rq.AnswerAsTask("TmxMsg", Encoding.UTF8.GetBytes(Msg.ToDataString), QuavitoProgressHdlr.QuavitoPrgHdrNativeType.UTF8String)
            Return
        End If
        Dim T As New Totals(s)
        s.SetValue("end", Rep.EventDate)
        s.SetValue("kmend", Rep.KmTotal)
        s.SetValue("kmocc", Counted(Rep.KmBesetzt, T.KmOcc, Rep.KmBesetztOverfl))
        s.SetValue("hirings", CInt(Counted(Rep.Touren, T.Hirings, Rep.TourenOverfl)))
        s.SetValue("price", Counted(Rep.FahrPreis, T.Fare, Rep.FahrPreisOverfl))
        s.SetValue("surcharge", Counted(Rep.Zuschlag, T.Supplements, Rep.ZuschlagOverfl))
        s("closed") = "1"
        s.File.Save()
        AnswerOk(Rq)
    End Sub

#End Region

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
    Friend Function VatIndex(ByVal Rate As Decimal) As Integer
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
        For Each T As DataRecord In TripsOf(S)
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
                B.SetValue("date", Weltenor.Common.QuavitoGlobalConsts.DateConditioning(Bk.Date))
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
