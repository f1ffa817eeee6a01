' DataServer stand-in (not the product's server), area "Reports": the PDF reports of the shifts, vehicles and
' drivers. Where the server renders a PDF, the stand-in is a plain renderer (Pdf below): one page per 50 lines,
' Helvetica, plain text lines that are the report's rows and totals computed from the data.
' The vehicle and driver reports (Fahrzeuge / Fahrer - Auswertung) sum the shifts (shifts.txt, see Shifts.vb) that
' start in the chosen period of the work year; the empty-kilometre checks compare the odometer readings of a
' vehicle's consecutive shifts and the empty kilometres of the trips (trips.txt).

Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Public Module Reports

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case "QuavitoFClt/1.0/Pdf/Report/VehicleTot2" : Shifts.AnswerPdfTask(Rq, Totals(Rq, "Fahrzeug-Gesamtumsätze", True, False))
            Case "QuavitoFClt/1.0/Pdf/Report/VehicleSingle2" : Shifts.AnswerPdfTask(Rq, Totals(Rq, "Fahrzeug-Schichtumsätze", True, True))
            Case "QuavitoFClt/1.0/Pdf/Report/VehicleDay2" : Shifts.AnswerPdfTask(Rq, Days(Rq))
            Case "TmxFClt/1.0/Pdf/Report/PersonalSingle2" : Shifts.AnswerPdfTask(Rq, Totals(Rq, "Personal-Schichtumsätze", False, True))
            Case "QuavitoFClt/0.6/Pdf/Report/PersonalTot" : Rq.AnswerBinary("PDF", Pdf.Render(Totals(Rq, "Personal-Gesamtumsätze", False, False)))
            Case "TmxFClt/1.0/Pdf/Report/PersonalAzNw" : Shifts.AnswerPdfTask(Rq, WorkingTimes(Rq))
            Case "QuavitoFClt/1.0/Vehicle/Check/KmBtwnShifts" : KmBetweenShifts(Rq)
            Case "QuavitoFClt/1.0/Vehicle/Check/KmInShifts" : KmInShifts(Rq)
            Case Else : Return False
        End Select
        Return True
    End Function

    ''' <summary>The period's shifts of the request (work year, Month as ucMonSel numbers it; the Vehicles or
    ''' Personal list, empty: all), and the period's name as the report's title shows it.</summary>
    Private Function Selected(ByVal Rq As DataRequest, ByVal ByVehicle As Boolean, ByRef Title As String) As List(Of DataRecord)
        Dim From, UpTo As Date
        Dim Nr As Integer = Rq.Params.ParamByName("Month").Int32
        Shifts.Period(Rq.Params.ParamByName("WorkYear").Int32, Nr, From, UpTo)
        Title = If(Nr <= 12, From.ToString("MMMM yyyy", Shifts.DE), From.ToString("dd.MM.yyyy") & " - " & UpTo.ToString("dd.MM.yyyy"))
        Dim Ids As List(Of Integer) = Shifts.IdList(Rq.Params.ParamByName(If(ByVehicle, "Vehicles", "Personal")).String)
        Return Shifts.ShiftsIn(Rq.Customer, From, UpTo, If(ByVehicle, Ids, Nothing), If(ByVehicle, Nothing, Ids), FinishedOnly:=True)
    End Function

    ''' <summary>A line of sums over shifts: count, kilometres, hirings, fares, surcharges, turnover.</summary>
    Private Function Sums(ByVal Label As String, ByVal List As IEnumerable(Of DataRecord)) As String
        Return String.Join("   ", Label, "Schichten " & List.Count.ToString, "km " & Shifts.Km(List.Sum(Function(s) Shifts.KmTotal(s))),
            "besetzt " & Shifts.Km(List.Sum(Function(s) s.Dec("kmocc"))), "Touren " & List.Sum(Function(s) s.Int("hirings")).ToString,
            "Fahrpreis " & Shifts.Money(List.Sum(Function(s) s.Dec("price"))), "Zuschläge " & Shifts.Money(List.Sum(Function(s) s.Dec("surcharge"))),
            "Umsatz " & Shifts.Money(List.Sum(Function(s) Shifts.Turnover(s))))
    End Function

    ''' <summary>The turnover reports per vehicle (ByVehicle) or per driver: one sum line for each, with each shift's
    ''' line before it when PerShift, and the total.</summary>
    Private Function Totals(ByVal Rq As DataRequest, ByVal Name As String, ByVal ByVehicle As Boolean, ByVal PerShift As Boolean) As List(Of String)
        Dim Title As String = Nothing
        Dim List As List(Of DataRecord) = Selected(Rq, ByVehicle, Title)
        Dim L As New List(Of String) From {Name & " " & Title, String.Empty}
        If List.Count = 0 Then L.Add("Keine Schichten im gewählten Zeitraum.")
        For Each g In List.GroupBy(Function(s) s.Int(If(ByVehicle, "vehicle", "driver"))).OrderBy(Function(x) x.Key)
            Dim Who As String = If(ByVehicle, Shifts.VehicleInfo(Rq.Customer, g.Key), Shifts.DriverText(Rq.Customer, g.Key))
            If PerShift Then
                L.Add(Who)
                For Each s As DataRecord In g
                    L.Add(String.Join("   ", "  " & s.Dat("start").ToString("dd.MM.yyyy HH:mm") & " - " & s.Dat("end").ToString("HH:mm"),
                        If(ByVehicle, Shifts.DriverText(Rq.Customer, s.Int("driver")), Shifts.VehicleInfo(Rq.Customer, s.Int("vehicle"))),
                        "km " & Shifts.Km(Shifts.KmTotal(s)), "besetzt " & Shifts.Km(s.Dec("kmocc")), "Touren " & s("hirings"), "Umsatz " & Shifts.Money(Shifts.Turnover(s))))
                Next
            End If
            L.Add(Sums(If(PerShift, "  Summe " & Who, Who), g))
        Next
        L.Add(String.Empty)
        L.Add(Sums("Gesamt", List))
        Return L
    End Function

    ''' <summary>The day turnover of all vehicles in the month: one sum line per day with shifts, and the total.</summary>
    Private Function Days(ByVal Rq As DataRequest) As List(Of String)
        Dim Title As String = Nothing
        Dim List As List(Of DataRecord) = Selected(Rq, True, Title)
        Dim L As New List(Of String) From {"Fahrzeug-Tagesumsätze " & Title, String.Empty}
        If List.Count = 0 Then L.Add("Keine Schichten im gewählten Zeitraum.")
        For Each g In List.GroupBy(Function(s) s.Dat("start").Date)
            L.Add(Sums(g.Key.ToString("ddd dd.MM.yyyy", Shifts.DE), g))
        Next
        L.Add(String.Empty)
        L.Add(Sums("Gesamt", List))
        Return L
    End Function

    ''' <summary>The working-time records (Arbeitszeitnachweis) of the drivers in the month: each shift with its
    ''' breaks and working time, the sum per driver.</summary>
    Private Function WorkingTimes(ByVal Rq As DataRequest) As List(Of String)
        Dim Title As String = Nothing
        Dim List As List(Of DataRecord) = Selected(Rq, False, Title)
        Dim Work As Func(Of DataRecord, TimeSpan) = Function(s) s.Dat("end") - s.Dat("start") - TimeSpan.FromMinutes(s.Int("pause"))
        Dim Hours As Func(Of TimeSpan, String) = Function(t) CInt(Math.Floor(t.TotalHours)).ToString & ":" & t.Minutes.ToString("00")
        Dim L As New List(Of String) From {"Arbeitszeitnachweis " & Title, "Kurze Pausen (unter 15 Minuten): " & If(Rq.Params.ParamByName("KurzePausen").Boolean, "berücksichtigt", "nicht berücksichtigt"), String.Empty}
        If List.Count = 0 Then L.Add("Keine Schichten im gewählten Zeitraum.")
        For Each g In List.GroupBy(Function(s) s.Int("driver")).OrderBy(Function(x) x.Key)
            L.Add(Shifts.DriverText(Rq.Customer, g.Key))
            For Each s As DataRecord In g
                L.Add(String.Join("   ", "  " & s.Dat("start").ToString("dd.MM.yyyy"), "Beginn " & s.Dat("start").ToString("HH:mm"), "Ende " & s.Dat("end").ToString("HH:mm"),
                    "Pause " & s("pause") & " min", "Arbeitszeit " & Hours(Work(s))))
            Next
            L.Add("  Summe Arbeitszeit " & Hours(TimeSpan.FromTicks(g.Sum(Function(s) Work(s).Ticks))) & " h in " & g.Count.ToString & " Schichten")
        Next
        Return L
    End Function

    ''' <summary>The vehicles of the check (Fzg: "1;2"), the period (Start, Ende) and the answer as a PDF (AsPdf) or
    ''' as rows of the project's check classes (BLOB!KsRowSet).</summary>
    Private Sub AnswerCheck(ByVal Rq As DataRequest, ByVal Title As String, ByVal Items As IEnumerable(Of IKsDataAccess), ByVal Lines As IEnumerable(Of String))
        If Rq.Params.ParamByName("AsPdf").Boolean Then
            Dim L As New List(Of String) From {Title & " " & Rq.Params.ParamByName("Start").Date.ToString("dd.MM.yyyy") & " - " & Rq.Params.ParamByName("Ende").Date.ToString("dd.MM.yyyy"), String.Empty}
            L.AddRange(Lines)
            If L.Count = 2 Then L.Add("Keine Auffälligkeiten im gewählten Zeitraum.")
            Shifts.AnswerPdfTask(Rq, L)
            Return
        End If
        Dim rs As New KsDataRowSet
        For Each Itm As IKsDataAccess In Items
            Dim row As New KsDataRow(rs.RowCount + 1)
            Itm.ToKsData(row)
            rs.AddRow(row)
        Next
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(rs)
        Rq.AnswerAsTask("KsRowSet", DataRequest.RowSetBytes(Lists))
    End Sub

    ''' <summary>The finished shifts of the check's vehicles in its period.</summary>
    Private Function CheckShifts(ByVal Rq As DataRequest) As List(Of DataRecord)
        Return Shifts.ShiftsIn(Rq.Customer, Rq.Params.ParamByName("Start").Date, Rq.Params.ParamByName("Ende").Date,
            Shifts.IdList(Rq.Params.ParamByName("Fzg").String), FinishedOnly:=True)
    End Function

    ''' <summary>KmBtwnShifts: the kilometres a vehicle was driven between two consecutive shifts (the next shift's
    ''' odometer at its start minus the last one's at its end) where they reach Diff.</summary>
    Private Sub KmBetweenShifts(ByVal Rq As DataRequest)
        Dim Items As New List(Of TmxShiftEmptyKmBtwnShiftsData)
        For Each g In CheckShifts(Rq).GroupBy(Function(s) s.Int("vehicle")).OrderBy(Function(x) x.Key)
            Dim v As DataRecord = Shifts.VehicleRecord(Rq.Customer, g.Key)
            Dim List As List(Of DataRecord) = g.ToList
            For i As Integer = 1 To List.Count - 1
                Dim a As DataRecord = List(i - 1), b As DataRecord = List(i)
                If b.Dec("kmstart") - a.Dec("kmend") < Rq.Params.ParamByName("Diff").Decimal Then Continue For
                Items.Add(New TmxShiftEmptyKmBtwnShiftsData With {.FzgID = g.Key, .Kennz = v("plate"), .KonzID = v("number"), .KonzNr = v.Int("number"),
                    .ShiftIDEnd = a.ID, .ShiftDateEnd = a.Dat("end"), .PersIDEnd = a.Int("driver"), .PersNameEnd = Shifts.DriverText(Rq.Customer, a.Int("driver")),
                    .ShiftIDStart = b.ID, .ShiftDateStart = b.Dat("start"), .PersIDStart = b.Int("driver"), .PersNameStart = Shifts.DriverText(Rq.Customer, b.Int("driver")),
                    .KmDiff = b.Dec("kmstart") - a.Dec("kmend")})
            Next
        Next
        AnswerCheck(Rq, "Zwischenschicht-Kilometer", Items, Items.Select(Function(x) String.Join("   ", x.Kennz, "km " & Shifts.Km(x.KmDiff),
            "Ende " & x.ShiftDateEnd.ToString("dd.MM.yyyy HH:mm") & " " & x.PersNameEnd, "Beginn " & x.ShiftDateStart.ToString("dd.MM.yyyy HH:mm") & " " & x.PersNameStart)))
    End Sub

    ''' <summary>KmInShifts: the trips whose empty kilometres (the drive to the passenger) reach MinKm.</summary>
    Private Sub KmInShifts(ByVal Rq As DataRequest)
        Dim Items As New List(Of TmxTripEmptyKmData)
        For Each s As DataRecord In CheckShifts(Rq)
            Dim v As DataRecord = Shifts.VehicleRecord(Rq.Customer, s.Int("vehicle"))
            For Each t As DataRecord In Shifts.TripsOf(s).Where(Function(x) x.Dec("kmempty") >= Rq.Params.ParamByName("MinKm").Decimal)
                Items.Add(New TmxTripEmptyKmData With {.ID = s.ID * 100 + t.Int("nr"), .SID = s.ID, .FzgID = s.Int("vehicle"), .PersID = s.Int("driver"),
                    .Start = t.Dat("start"), .Ende = t.Dat("end"), .SStart = s.Dat("start"), .SEnde = s.Dat("end"), .KmEmpty = t.Dec("kmempty"),
                    .KmOcc = t.Dec("kmocc"), .Price = t.Dec("price"), .Kennz = v("plate"), .KonzID = v("number"), .KonzNr = v.Int("number"),
                    .PersName = Shifts.DriverText(Rq.Customer, s.Int("driver"))})
            Next
        Next
        AnswerCheck(Rq, "Schicht-Leerkilometer", Items, Items.Select(Function(x) String.Join("   ", x.Kennz, "leer " & Shifts.Km(x.KmEmpty),
            x.Start.ToString("dd.MM.yyyy HH:mm") & " - " & x.Ende.ToString("HH:mm"), "Fahrpreis " & Shifts.Money(x.Price), x.PersName)))
    End Sub

End Module

''' <summary>The shared plain PDF writer of the stand-in: text lines, 50 to a page, Helvetica 10 pt on A4.</summary>
Public Module Pdf

    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Public Function Render(ByVal Lines As IEnumerable(Of String)) As Byte()
        Dim All As List(Of String) = Lines.ToList
        If All.Count = 0 Then All.Add(String.Empty)
        Dim Pages As New List(Of List(Of String))
        For i As Integer = 0 To All.Count - 1 Step 50
            Pages.Add(All.Skip(i).Take(50).ToList)
        Next
        ' Objects: 1 catalog, 2 page tree, 3 font, then a page and its content stream for each page.
        Dim Objs As New List(Of String)
        Objs.Add("<< /Type /Catalog /Pages 2 0 R >>")
        Objs.Add("<< /Type /Pages /Kids [" & String.Join(" ", Enumerable.Range(0, Pages.Count).Select(Function(p) (4 + 2 * p).ToString & " 0 R")) & "] /Count " & Pages.Count.ToString & " >>")
        Objs.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
        For p As Integer = 0 To Pages.Count - 1
            Dim Text As New StringBuilder("BT /F1 10 Tf 14 TL 50 800 Td")
            For Each l As String In Pages(p)
                Text.Append(" (" & l.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")
            Next
            Text.Append(" ET")
            Objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * p).ToString & " 0 R >>")
            Objs.Add("<< /Length " & Latin1.GetByteCount(Text.ToString).ToString & " >>" & vbLf & "stream" & vbLf & Text.ToString & vbLf & "endstream")
        Next
        Dim Out As New StringBuilder("%PDF-1.4" & vbLf)
        Dim Offsets As New List(Of Integer)
        For i As Integer = 0 To Objs.Count - 1
            Offsets.Add(Latin1.GetByteCount(Out.ToString))
            Out.Append((i + 1).ToString & " 0 obj" & vbLf & Objs(i) & vbLf & "endobj" & vbLf)
        Next
        Dim XRef As Integer = Latin1.GetByteCount(Out.ToString)
        Out.Append("xref" & vbLf & "0 " & (Objs.Count + 1).ToString & vbLf & "0000000000 65535 f " & vbLf)
        For Each o As Integer In Offsets
            Out.Append(o.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        Out.Append("trailer" & vbLf & "<< /Size " & (Objs.Count + 1).ToString & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & XRef.ToString & vbLf & "%%EOF" & vbLf)
        Return Latin1.GetBytes(Out.ToString)
    End Function

End Module
