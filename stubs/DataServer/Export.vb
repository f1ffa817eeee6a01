' DataServer stand-in (not the product's server), area "Export": the data export (CSV, INSIKA, shift PDFs) and the cash export.
' Every answer is made from shifts.txt and trips.txt (read only here) for the user's customer and what the request
' names; the export marks the shifts it wrote in exports.txt (customer|shift|exported|expmode), which "only new
' data" (@ToEdit) leaves out.
'   TmxFClt/0.6/Shifts/Lists/TreeData, QuavitoFClt/1.0/Shifts/Lists/ShiftData   the finished shifts of a period (Month: 1-12
'       the months, 13-16 the quarters, 17/18 the half years, else the year of WorkYear), of vehicles and drivers
'       (0 or none: all) as selection items; ValueString "fare|takings|km|km occupied|hirings|cash|card|plate|last
'       name|first name" (numbers in the stand-in's culture, as the client parses them).
'   QuavitoFClt/0.6/Shifts/Shift/Export   one shift as text (TextUTF8).
'   …/Export2Csv2, …/Export2Csv3, QuavitoFClt/1.0/Shifts/Shift/ExportTCv2   the CSV export of the finished shifts from @Start
'       to @Ende of the drivers (DataMode 0), vehicles (1), concessions (2) or all (3) in DataItems, only ShftIDs
'       where named, with separator Sep, numbers CI (1 German, 0 English), dates CID (1 German, 0 English,
'       2 general) and WithHeaders: ExpMode 0 raw row sets (Dex2RowSet), 1 TaxiCom and 10 TaxiCom V2 (CSVdataTC,
'       V2 with the break; breaks under 15 min only with KurzePause), 4 shifts and trips in two parts
'       (CSVdataQuavito), 5 the same as two named files (CSVdataQuavito2Ext).
'   quavitoFClt/…/VerifyExp (ShiftIDs), VerifyExp2 and VerifyExp3 (FzgIDs, Start, Ende: finished shifts)   the INSIKA data: one
'       line "<Base64 name>|<Base64 XML>" per shift (ShiftVerifyDataInsika).
'   TmxFClt/1.0/Pdf/Shifts/GetShift2   the finished shifts' sheets of vehicles (IDList, Start, End, ShftIDs) as PDF (Pdf.Render);
'       the break sheets (GetShiftBreak) are the Shifts area's.
'   QuavitoFClt/1.0/Shifts/Shift/ExportLexWv1   the cash export of month Monat: the cash takings per day and VAT
'       rate booked from the cash account (Konto0) to the takings accounts (Konto1 19 %, Konto2 7 %, Konto4 0 %),
'       BuchDat as booking date, BuchText as text; behind the tariff (DataStore.TariffGrantedForTests).

Imports ShiftData = DataServer.Shifts
Imports System.Globalization
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataExchange

Public Module Export

    Private ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
    Private Const cExports As String = "exports.txt"

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case "TmxFClt/0.6/Shifts/Lists/TreeData" : ShiftList(Rq, False)
            Case "QuavitoFClt/1.0/Shifts/Lists/ShiftData" : ShiftList(Rq, True)
            Case "QuavitoFClt/0.6/Shifts/Shift/Export" : ShiftText(Rq)
            Case "QuavitoFClt/0.6/Shifts/Shift/Export2Csv2", "QuavitoFClt/0.6/Shifts/Shift/Export2Csv3", "QuavitoFClt/1.0/Shifts/Shift/ExportTCv2" : Csv(Rq)
            Case "quavitoFClt/0.6/Shifts/Shift/VerifyExp", "quavitoFClt/0.6/Shifts/Shift/VerifyExp2", "quavitoFClt/1.0/Shifts/Shift/VerifyExp3" : Insika(Rq)
            Case "TmxFClt/1.0/Pdf/Shifts/GetShift2" : ShiftPdf(Rq)
            Case "QuavitoFClt/1.0/Shifts/Shift/ExportLexWv1" : Cash(Rq)
            Case Else : Return False
        End Select
        Return True
    End Function

#Region "Selection"
    ''' <summary>The ids of a list such as "1;2;" or "5,6," (0 and what is no number left out).</summary>
    Private Function Ids(ByVal List As String) As HashSet(Of Integer)
        Dim Res As New HashSet(Of Integer)
        For Each P As String In (String.Empty & List).Split(";"c, ","c)
            Dim V As Integer
            If Integer.TryParse(P.Trim, V) AndAlso V > 0 Then Res.Add(V)
        Next
        Return Res
    End Function

    Private Function Par(ByVal Rq As DataRequest, ByVal Name As String) As QuavitoParamItem
        Return Rq.Params.ParamByName(Name)
    End Function

    Private Function Vehicle(ByVal S As DataRecord) As DataRecord
        Return If(DataStore.Table("vehicles.txt").Find(S.Customer, S.Int("vehicle")), New DataRecord(DataStore.Table("vehicles.txt"), {S.Customer}))
    End Function

    Private Function Driver(ByVal S As DataRecord) As DataRecord
        Return If(DataStore.Table("drivers.txt").Find(S.Customer, S.Int("driver")), New DataRecord(DataStore.Table("drivers.txt"), {S.Customer}))
    End Function

    ''' <summary>The shifts of a list of ids; Nothing (after the error answer) when one is not the customer's.</summary>
    Private Function ShiftsByID(ByVal Rq As DataRequest, ByVal List As String) As List(Of DataRecord)
        Dim Res As New List(Of DataRecord)
        For Each Id As Integer In Ids(List)
            Dim S As DataRecord = DataStore.Table("shifts.txt").Find(Rq.Customer, Id)
            If S Is Nothing Then
                Rq.Fail(1404, "Unbekannte Schicht", "Die Schicht " & Id.ToString & " ist nicht vorhanden.")
                Return Nothing
            End If
            Res.Add(S)
        Next
        Return Res.OrderBy(Function(s) s.Dat("start")).ToList
    End Function
#End Region

#Region "Lists"
    ''' <summary>TreeData (Month, fkTaxiID, fkPersID) and ShiftData (Month, FzgIDs, PersIDs, a progress task).</summary>
    Private Sub ShiftList(ByVal Rq As DataRequest, ByVal AsTask As Boolean)
        Dim Start, Upto As Date
        ShiftData.Period(Par(Rq, "WorkYear").Int32, Par(Rq, "Month").Int32, Start, Upto)
        Dim Cars As HashSet(Of Integer) = Ids(If(AsTask, Par(Rq, "FzgIDs").String, Par(Rq, "fkTaxiID").Int32.ToString))
        Dim Drvs As HashSet(Of Integer) = Ids(If(AsTask, Par(Rq, "PersIDs").String, Par(Rq, "fkPersID").Int32.ToString))
        Dim Col As New TmxSelectionItemCollection
        For Each S As DataRecord In ShiftData.ShiftsIn(Rq.Customer, Start, Upto, FinishedOnly:=True)
            If Cars.Count > 0 AndAlso Not Cars.Contains(S.Int("vehicle")) Then Continue For
            If Drvs.Count > 0 AndAlso Not Drvs.Contains(S.Int("driver")) Then Continue For
            Dim V As DataRecord = Vehicle(S), D As DataRecord = Driver(S)
            Dim Itm As New QuavitoSelectionItem
            Itm.IDint32 = S.ID
            Itm.ValueNumeric = S.Int("vehicle")
            Itm.ValueDate = S.Dat("start")
            Itm.ListLabel = S.Dat("start").ToString("yyyy-MM-dd HH:mm", Inv)
            Itm.Label = V("plate")
            Itm.ValueString = String.Join("|", {S.Dec("price"), S.Dec("price") + S.Dec("surcharge"), S.Dec("kmend") - S.Dec("kmstart"), S.Dec("kmocc"),
                S.Dec("hirings"), S.Dec("cash"), S.Dec("card")}.Select(Function(n) n.ToString("0.00", CultureInfo.CurrentCulture))) &
                "|" & V("plate") & "|" & D("lastname") & "|" & D("firstname")
            Col.Add(Itm)
        Next
        Dim Bytes As Byte() = Convert.FromBase64String(Col.MyCloneStrB64)
        If AsTask Then
            Rq.AnswerAsTask("QuavitoSelItmLstBIN", Bytes, QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
        Else
            Rq.AnswerBinary("TmxSelItmLstBIN", Bytes)
        End If
    End Sub

    ''' <summary>The lines of one shift: vehicle, driver, times, kilometres, takings and its trips.</summary>
    Private Function ShiftLines(ByVal S As DataRecord) As List(Of String)
        Dim V As DataRecord = Vehicle(S), D As DataRecord = Driver(S)
        Dim L As New List(Of String) From {
            "Schicht " & S.ID.ToString & "   Fahrzeug " & V("number") & " " & V("plate") & "   Fahrer " & D("number") & " " & D("lastname") & ", " & D("firstname"),
            "Beginn " & S.Dat("start").ToString("dd.MM.yyyy HH:mm", Inv) & "   Ende " & S.Dat("end").ToString("dd.MM.yyyy HH:mm", Inv) & "   Pause " & S("pause") & " min",
            "km " & S("kmstart") & " - " & S("kmend") & " (" & (S.Int("kmend") - S.Int("kmstart")).ToString & " km, besetzt " & S("kmocc") & ")   Touren " & S("hirings"),
            "Fahrpreis " & S("price") & "   Zuschlag " & S("surcharge") & "   bar " & S("cash") & "   Karte " & S("card")}
        For Each T As DataRecord In ShiftData.TripsOf(S)
            L.Add("  Tour " & T("nr") & "  " & T.Dat("start").ToString("HH:mm", Inv) & "-" & T.Dat("end").ToString("HH:mm", Inv) & "  " & T("kmocc") & " km  " &
                  T("price") & " + " & T("surcharge") & "  " & T("vatrate") & " %  " & T("payment"))
        Next
        Return L
    End Function

    ''' <summary>Export: one shift (ID) as text.</summary>
    Private Sub ShiftText(ByVal Rq As DataRequest)
        Dim S As List(Of DataRecord) = ShiftsByID(Rq, Par(Rq, "ID").Int32.ToString)
        If S Is Nothing Then Return
        Rq.AnswerBinary("TextUTF8", Encoding.UTF8.GetBytes(String.Join(vbCrLf, S.SelectMany(Function(x) ShiftLines(x)))))
    End Sub
#End Region

#Region "CSV"
    ''' <summary>Export2Csv2, Export2Csv3, ExportTCv2: the chosen shifts in the format that ExpMode names.</summary>
    Private Sub Csv(ByVal Rq As DataRequest)
        Dim Items As HashSet(Of Integer) = Ids(Par(Rq, "DataItems").String)
        Dim Only As HashSet(Of Integer) = Ids(Par(Rq, "ShftIDs").String)
        Dim Mode As Integer = Par(Rq, "ExpMode").Int32
        Dim Marks As DataFile = DataStore.Table(cExports, "customer|shift|exported|expmode")
        Dim Done As New HashSet(Of Integer)(Marks.OfCustomer(Rq.Customer).Select(Function(m) m.Int("shift")))
        Dim Shifts As List(Of DataRecord) = ShiftData.ShiftsIn(Rq.Customer, Par(Rq, "@Start").Date, Par(Rq, "@Ende").Date, FinishedOnly:=True).Where(Function(s)
                Select Case Par(Rq, "DataMode").Int32
                    Case 0 : If Not Items.Contains(s.Int("driver")) Then Return False
                    Case 1 : If Not Items.Contains(s.Int("vehicle")) Then Return False
                    Case 2 : If Not Items.Contains(Vehicle(s).Int("number")) Then Return False
                End Select
                If Only.Count > 0 AndAlso Not Only.Contains(s.ID) Then Return False
                Return Not (Par(Rq, "@ToEdit").Boolean AndAlso Done.Contains(s.ID))
            End Function).ToList

        Dim Bytes As Byte()
        Dim DataType As String
        If Mode = 0 Then
            DataType = "Dex2RowSet"
            Bytes = RawRowSets(Shifts)
        Else
            Dim Sep As String = Par(Rq, "Sep").String
            Dim De As Boolean = Par(Rq, "CI").Int32 = 1
            Dim DtFmt As String = {"MM/dd/yyyy HH:mm", "dd.MM.yyyy HH:mm", "yyyy-MM-dd HH:mm"}(Math.Max(0, Math.Min(2, Par(Rq, "CID").Int32)))
            Dim Num As Func(Of Decimal, String) = Function(n) If(De, n.ToString("0.00", Inv).Replace(".", ","), n.ToString("0.00", Inv))
            Dim Hdr As Boolean = Par(Rq, "WithHeaders").Boolean
            Dim ShtLines As New List(Of String)
            If Hdr Then ShtLines.Add(String.Join(Sep, {"Schicht", "Beginn", "Ende", "Konzession", "Kennzeichen", "Personalnr", "Fahrer", "km gesamt", "km besetzt",
                                                       "Touren", "Fahrpreis", "Zuschlag", "Umsatz", "bar", "Karte"}) & If(Mode = 10, Sep & "Pause", ""))
            Dim TrpLines As New List(Of String)
            If Hdr Then TrpLines.Add(String.Join(Sep, {"Schicht", "Tour", "Beginn", "Ende", "km besetzt", "km leer", "Fahrpreis", "Zuschlag", "MwSt", "Zahlart"}))
            For Each S As DataRecord In Shifts
                Dim V As DataRecord = Vehicle(S), D As DataRecord = Driver(S)
                Dim Pause As Integer = ShiftData.Pause(S, Par(Rq, "KurzePause").Boolean)
                ShtLines.Add(String.Join(Sep, {S.ID.ToString, S.Dat("start").ToString(DtFmt, Inv), S.Dat("end").ToString(DtFmt, Inv), V("number"), V("plate"),
                    D("number"), D("lastname") & " " & D("firstname"), Num(S.Dec("kmend") - S.Dec("kmstart")), Num(S.Dec("kmocc")), S("hirings"),
                    Num(S.Dec("price")), Num(S.Dec("surcharge")), Num(S.Dec("price") + S.Dec("surcharge")), Num(S.Dec("cash")), Num(S.Dec("card"))}) &
                    If(Mode = 10, Sep & Pause.ToString, ""))
                For Each T As DataRecord In ShiftData.TripsOf(S)
                    TrpLines.Add(String.Join(Sep, {S.ID.ToString, T("nr"), T.Dat("start").ToString(DtFmt, Inv), T.Dat("end").ToString(DtFmt, Inv),
                        Num(T.Dec("kmocc")), Num(T.Dec("kmempty")), Num(T.Dec("price")), Num(T.Dec("surcharge")), T("vatrate"), T("payment")}))
                Next
            Next
            Dim Out As New List(Of String)
            Select Case Mode
                Case 4
                    DataType = "CSVdataQuavito"
                    Out.AddRange(ShtLines) : Out.Add("<--- QUAVITO-FILE-SEPARATOR--->") : Out.AddRange(TrpLines)
                Case 5
                    DataType = "CSVdataQuavito2Ext"
                    Out.Add("<--- TMX-FILE-SEPARATOR--->Schichten.CSV") : Out.AddRange(ShtLines)
                    Out.Add("<--- TMX-FILE-SEPARATOR--->Touren.CSV") : Out.AddRange(TrpLines)
                Case Else
                    DataType = "CSVdataTC"
                    Out.AddRange(ShtLines)
            End Select
            Bytes = Encoding.UTF8.GetBytes(String.Join(vbCrLf, Out) & vbCrLf)
        End If

        ' The export closes the shifts: they are marked as exported.
        For Each S As DataRecord In Shifts.Where(Function(x) Not Done.Contains(x.ID))
            Dim M As DataRecord = Marks.AddNew(Rq.Customer)
            M("shift") = S.ID.ToString
            M.SetValue("exported", Now)
            M("expmode") = Mode.ToString
        Next
        Marks.Save()
        Rq.AnswerAsTask(DataType, Bytes)
    End Sub

    ''' <summary>The raw data: the row sets "Schichten" and "Touren" with the records' fields.</summary>
    Private Function RawRowSets(ByVal Shifts As List(Of DataRecord)) As Byte()
        Dim Lists As New KsMultiRowSetHandler
        Dim Sht As New KsDataRowSet With {.RowSetName = "Schichten"}
        Dim Trp As New KsDataRowSet With {.RowSetName = "Touren"}
        For Each S As DataRecord In Shifts
            Sht.AddRow(RowOf(S, Sht.RowCount + 1))
            For Each T As DataRecord In ShiftData.TripsOf(S)
                Trp.AddRow(RowOf(T, Trp.RowCount + 1))
            Next
        Next
        Lists.Add(Sht)
        Lists.Add(Trp)
        Return DataRequest.RowSetBytes(Lists)
    End Function

    Private Function RowOf(ByVal R As DataRecord, ByVal Nr As Integer) As KsDataRow
        Dim Row As New KsDataRow(Nr)
        For i As Integer = 1 To R.File.Columns.Length - 1
            Row.AddField(R.File.Columns(i), R.Values(i))
        Next
        Return Row
    End Function
#End Region

#Region "INSIKA and PDF"
    ''' <summary>VerifyExp (ShiftIDs) and VerifyExp2/3 (FzgIDs, Start, Ende): a line "name|XML" (both Base64) per shift.</summary>
    Private Sub Insika(ByVal Rq As DataRequest)
        Dim Shifts As List(Of DataRecord)
        If Rq.Command.EndsWith("VerifyExp") Then
            Shifts = ShiftsByID(Rq, Par(Rq, "ShiftIDs").String)
            If Shifts Is Nothing Then Return
        Else
            Dim Cars As HashSet(Of Integer) = Ids(Par(Rq, "FzgIDs").String)
            Shifts = ShiftData.ShiftsIn(Rq.Customer, Par(Rq, "Start").Date, Par(Rq, "Ende").Date, Cars, FinishedOnly:=True)
        End If
        Dim Out As New StringBuilder
        For Each S As DataRecord In Shifts
            Dim V As DataRecord = Vehicle(S), D As DataRecord = Driver(S)
            Dim X As New XElement("Shift", New XAttribute("ID", S.ID), New XAttribute("Vehicle", V("number")), New XAttribute("Plate", V("plate")),
                New XAttribute("Driver", D("number")), New XAttribute("Start", S.Dat("start").ToString("s", Inv)), New XAttribute("End", S.Dat("end").ToString("s", Inv)),
                New XAttribute("KmStart", S("kmstart")), New XAttribute("KmEnd", S("kmend")), New XAttribute("KmOcc", S("kmocc")), New XAttribute("Hirings", S("hirings")),
                New XAttribute("Price", S("price")), New XAttribute("Surcharge", S("surcharge")), New XAttribute("Cash", S("cash")), New XAttribute("Card", S("card")))
            For Each T As DataRecord In ShiftData.TripsOf(S)
                X.Add(New XElement("Trip", New XAttribute("Nr", T("nr")), New XAttribute("Start", T.Dat("start").ToString("s", Inv)),
                    New XAttribute("End", T.Dat("end").ToString("s", Inv)), New XAttribute("KmOcc", T("kmocc")), New XAttribute("KmEmpty", T("kmempty")),
                    New XAttribute("Price", T("price")), New XAttribute("Surcharge", T("surcharge")), New XAttribute("Vat", T("vatrate")), New XAttribute("Payment", T("payment"))))
            Next
            Dim Name As String = "INSIKA_" & V("number") & "_" & S.Dat("start").ToString("yyyyMMdd_HHmm", Inv) & "_" & S.ID.ToString
            Out.Append(Convert.ToBase64String(Encoding.ASCII.GetBytes(Name)) & "|" &
                       Convert.ToBase64String(Encoding.UTF8.GetBytes(New XDocument(New XDeclaration("1.0", "utf-8", Nothing), X).Declaration.ToString & vbCrLf & X.ToString)) & vbCrLf)
        Next
        Dim Bytes As Byte() = Encoding.ASCII.GetBytes(Out.ToString)
        If Rq.Command.EndsWith("VerifyExp3") Then
            Rq.AnswerAsTask("ShiftVerifyDataInsika", Bytes, QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
        Else
            Rq.AnswerBinary("ShiftVerifyDataInsika", Bytes)
        End If
    End Sub

    ''' <summary>GetShift2: the shift sheets of the vehicles in IDList from Start to End (only ShftIDs where named).</summary>
    Private Sub ShiftPdf(ByVal Rq As DataRequest)
        Dim Cars As HashSet(Of Integer) = Ids(Par(Rq, "IDList").String)
        Dim Only As HashSet(Of Integer) = Ids(Par(Rq, "ShftIDs").String)
        Dim Lines As New List(Of String) From {"Schichtzettel " & Par(Rq, "Start").Date.ToString("dd.MM.yyyy", Inv) & " - " & Par(Rq, "End").Date.ToString("dd.MM.yyyy", Inv), ""}
        Dim Shifts As List(Of DataRecord) = ShiftData.ShiftsIn(Rq.Customer, Par(Rq, "Start").Date, Par(Rq, "End").Date.AddSeconds(-1), Cars, FinishedOnly:=True).
            Where(Function(s) Only.Count = 0 OrElse Only.Contains(s.ID)).ToList
        For Each S As DataRecord In Shifts
            Lines.AddRange(ShiftLines(S))
            Lines.Add("")
        Next
        Lines.Add("Schichten: " & Shifts.Count.ToString & "   Fahrpreis gesamt: " & Shifts.Sum(Function(s) s.Dec("price")).ToString("0.00", Inv) &
                  "   Zuschlag gesamt: " & Shifts.Sum(Function(s) s.Dec("surcharge")).ToString("0.00", Inv))
        Rq.AnswerAsTask("PDF", Pdf.Render(Lines))
    End Sub
#End Region

#Region "Cash export"
    ''' <summary>ExportLexWv1: the month's cash takings per day and VAT rate as booking lines (CSV, Windows-1252).</summary>
    Private Sub Cash(ByVal Rq As DataRequest)
        If Not DataStore.TariffGrantedForTests Then
            Rq.Fail(1403, "Fehlende Berechtigungen!", "Ihr Tarif beinhaltet diese Funktion nicht.")
            Return
        End If
        Dim Start, Upto As Date
        ShiftData.Period(Par(Rq, "WorkYear").Int32, Math.Max(1, Math.Min(12, Par(Rq, "Monat").Int32)), Start, Upto)
        Dim Text As String = Par(Rq, "BuchText").String
        If Text.Length = 0 Then Text = "Kasseneinnahmen"
        Dim Acc As New Dictionary(Of Integer, Integer) From {{19, Par(Rq, "Konto1").Int32}, {7, Par(Rq, "Konto2").Int32}, {0, Par(Rq, "Konto4").Int32}}
        Dim Lines As New List(Of String) From {"Belegdatum;Buchungsdatum;Belegnummer;Buchungstext;Betrag;Sollkonto;Habenkonto"}
        Dim Bookings = ShiftData.ShiftsIn(Rq.Customer, Start, Upto).SelectMany(Function(s) ShiftData.TripsOf(s)).Where(Function(t) t("payment").Equals("Bar", StringComparison.OrdinalIgnoreCase)).
            GroupBy(Function(t) New With {Key .Day = t.Dat("start").Date, Key .Vat = t.Int("vatrate")}).OrderBy(Function(g) g.Key.Day).ThenBy(Function(g) g.Key.Vat)
        For Each G In Bookings
            Dim Haben As Integer = 0
            Acc.TryGetValue(G.Key.Vat, Haben)
            Lines.Add(String.Join(";", {G.Key.Day.ToString("dd.MM.yyyy", Inv), Par(Rq, "BuchDat").Date.ToString("dd.MM.yyyy", Inv), Lines.Count.ToString,
                Text & " " & G.Key.Vat.ToString & " %", G.Sum(Function(t) t.Dec("price") + t.Dec("surcharge")).ToString("0.00", Inv).Replace(".", ","),
                Par(Rq, "Konto0").Int32.ToString, Haben.ToString}))
        Next
        Rq.AnswerAsTask("KassenExport", Encoding.GetEncoding(1252).GetBytes(String.Join(vbCrLf, Lines) & vbCrLf))
    End Sub
#End Region

End Module
