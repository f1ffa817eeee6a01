' DataServer stand-in (not the product's server), area "Dallavel": the DALLAVEL API that 020's TmxDallavel talks
' to, over plain HTTP on 127.0.0.1 (its own port: --api-port, 25580 by default), in the same process and on the
' same data as the DEX side. A connection is kept for as long as the client keeps it open (HTTP/1.1 keep-alive).
'   GET  /Api/IsAvailable  200 and a short text.
'   POST /Api/Extern       a TmxDallavelCommand; the answer is a TmxDallavelResponse (015's classes) whose Type is
'                          the one the calling TmxDallavel method accepts; a refusal is a TmxDallavelErrorObj or a
'                          TmxDallavelDbResult with IsError, as the screens show them.
' LogIn checks user (UsrNme), customer (CltID) and password (UsrPwd) against users.txt as the DEX login does and
' opens a session (SID, UID = the user's number); every other command needs that session, LogOut ends it. The
' gross-wage commands (entry 114) are behind the tariff: refused unless DataStore.TariffGrantedForTests.
'   GetEmplGPTData, SetEmplGPTData  a driver's templates / one saved, changed or deleted (no overlapping periods)
'   GetEmplGPSel, GetEmplGPShftSel  the drivers with a template and open shifts in the month / the shifts chosen
'   GetPersBLA                      mode 0 the preview (999), 10 saved, 11 saved with its PDF (998); ID > 0 replaces
'                                   (cancels) that gross wage
'   ReadBLA, GetEmplGPList, DelGrossPaym  one to edit (mode 0) or as PDF (mode 2) / the driver's of the year / delete
' Own data files (drivers, shifts, trips and vehicles are only read):
'   wage_templates.txt  the drivers' wage templates (GetEmplGPTData / SetEmplGPTData)
'   gross_wages.txt     the gross wages made (GetPersBLA mode 10/11), with the template's rates they were made with
'                       and their figures; a changed one is cancelled (cancelledby = the new one), a deleted one
'                       has cancelledby = cancels = its own id.
' A gross wage: per shift the hours (end - start - pause, a pause under 15 minutes only with "Kurze Pausen", + the
' commute with "Arbeitsweg") and the turnover (fares + surcharges, net of the trips' VAT with "netto"); per minute the
' night percent (20-6, or 23-6 with "Nacht 23-06"; "Nacht erhöht" 0-4 after a start before that midnight; none in a
' shift with less than 2 night hours with "Nacht mind. 2 Std.") and the highest day percent that applies (Sunday,
' the nationwide holidays, 24 Dec from 14:00, 25/26 Dec and 1 May), added up with "Zuschläge addieren", else the
' higher of the two, with "Zuschläge begrenzen" at most max. %; wage = hours x hourly wage, commission = share % x
' turnover (when paid by commission), surcharges = the minutes' percents of the hourly wage, meal allowance ("MvA":
' the stored template's amount per shift of at least 8 / 14 hours), gross = wage + commission + surcharges + MvA.

Imports System.Net
Imports System.Threading
Imports ObleZa.Common.Json
Imports Weltenor.Common.DataAcc.DataTransportClasses.BLA
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api

Public Module Dallavel

    Private _Http As Sockets.TcpListener
    Private ReadOnly _Conns As New List(Of Sockets.TcpClient)
    Private ReadOnly _Sessions As New Dictionary(Of String, DataUser)
    Private ReadOnly De As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo("de-DE")
    Private Const TmplCols As String = "from|upto|hourly|feepercent|feepaym|feenet|night|nightplus|sunday|holiday|xmas|maxpercent|mva|mva08|mva14|percentuse|night2306|nightmin2|dutystroke|dutysec|addonadd|shortbreak"

    ''' <summary>Starts the API's listener on 127.0.0.1:Port.</summary>
    Public Sub Start(ByVal Port As Integer)
        Dim Http As New Sockets.TcpListener(IPAddress.Loopback, Port)
        Http.Start()
        _Http = Http
        Dim T As New Thread(Sub() Listen(Http)) With {.IsBackground = True}
        T.Start()
    End Sub

    ''' <summary>Stops the listener and closes the open connections.</summary>
    Public Sub [Stop]()
        If _Http IsNot Nothing Then _Http.Stop()
        _Http = Nothing
        SyncLock _Conns
            For Each C As Sockets.TcpClient In _Conns
                C.Close()
            Next
            _Conns.Clear()
        End SyncLock
        SyncLock DataStore.Lock
            _Sessions.Clear()
        End SyncLock
    End Sub

    ''' <summary>Each connection is served on a thread of its own for as long as the client keeps it open: the client
    ''' (006's KsHttpClient2) holds its keep-alive connection between calls, however long, and sends its next request
    ''' on it (Mono's HttpListener closed it after 15 s without a request, so that request was lost).</summary>
    Private Sub Listen(ByVal Http As Sockets.TcpListener)
        Do
            Dim Conn As Sockets.TcpClient
            Try
                Conn = Http.AcceptTcpClient()
            Catch ex As Exception
                Exit Do ' stopped
            End Try
            SyncLock _Conns
                _Conns.Add(Conn)
            End SyncLock
            Dim T As New Thread(Sub() Serve(Conn)) With {.IsBackground = True}
            T.Start()
        Loop
    End Sub

    ''' <summary>The HTTP/1.1 requests of one connection, one after the other, until the client closes it or asks to
    ''' ("Connection: close").</summary>
    Private Sub Serve(ByVal Conn As Sockets.TcpClient)
        Try
            Dim Stm As Sockets.NetworkStream = Conn.GetStream
            Dim Close As Boolean
            Do
                ' The request line and the header lines, up to the empty line; then the body of Content-Length bytes.
                Dim Head As New List(Of Byte)
                Do Until Head.Count >= 4 AndAlso Head(Head.Count - 4) = 13 AndAlso Head(Head.Count - 3) = 10 AndAlso Head(Head.Count - 2) = 13 AndAlso Head(Head.Count - 1) = 10
                    Dim B As Integer = Stm.ReadByte
                    If B < 0 Then Exit Try ' closed by the client
                    Head.Add(CByte(B))
                Loop
                Dim Lines As String() = Encoding.ASCII.GetString(Head.ToArray).Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim Hdr As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each L As String In Lines.Skip(1).Where(Function(x) x.Contains(":"))
                    Hdr(L.Substring(0, L.IndexOf(":"c)).Trim) = L.Substring(L.IndexOf(":"c) + 1).Trim
                Next
                Dim Len As Integer = 0
                If Hdr.ContainsKey("Content-Length") Then Len = Integer.Parse(Hdr("Content-Length"))
                Dim Body(Len - 1) As Byte
                Dim Got As Integer = 0
                Do While Got < Len
                    Dim N As Integer = Stm.Read(Body, Got, Len - Got)
                    If N = 0 Then Exit Try
                    Got += N
                Loop
                Close = Hdr.ContainsKey("Connection") AndAlso Hdr("Connection").Equals("close", StringComparison.OrdinalIgnoreCase)
                Dim Status As String = "200 OK", Type As String = "text/plain; charset=utf-8"
                Dim Text As Byte() = Encoding.UTF8.GetBytes(Reply(Lines(0).Split(" "c)(1), Body, Status, Type))
                Dim Answer As Byte() = Encoding.ASCII.GetBytes("HTTP/1.1 " & Status & vbCrLf & "Content-Type: " & Type & vbCrLf & "Content-Length: " & Text.Length.ToString &
                    vbCrLf & If(Close, "Connection: close" & vbCrLf, "") & vbCrLf)
                Stm.Write(Answer, 0, Answer.Length)
                Stm.Write(Text, 0, Text.Length)
            Loop Until Close
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
            ' the connection is gone
        Catch ex As Exception
            Console.Error.WriteLine("DALLAVEL-API: " & ex.Message)
        Finally
            Conn.Close()
            SyncLock _Conns
                _Conns.Remove(Conn)
            End SyncLock
        End Try
    End Sub

    ''' <summary>The answer to a request of the path: /Api/Extern the command's answer (JSON), /Api/IsAvailable a short
    ''' text, else 404.</summary>
    Private Function Reply(ByVal Target As String, ByVal Request As Byte(), ByRef Status As String, ByRef Type As String) As String
        Dim Body As String = "DALLAVEL-API (Stand-in)"
        If Target.EndsWith("/Api/Extern", StringComparison.OrdinalIgnoreCase) Then
            Dim Cmd As New TmxDallavelCommand
            Cmd.FromJsonText(Encoding.UTF8.GetString(Request))
            Dim Resp As TmxDallavelResponse
            SyncLock DataStore.Lock
                Try
                    Resp = Handle(Cmd)
                Catch ex As Exception
                    Resp = Fail(1500, "Serverfehler", ex.Message)
                End Try
            End SyncLock
            Resp.Command = Cmd.Command
            Resp.ToJsonText(Body, False)
            Type = "application/json; charset=utf-8"
            Console.WriteLine(Now.ToString("HH:mm:ss") & "  API " & Cmd.Command & "  -> " & Resp.Type)
            Console.Out.Flush()
        ElseIf Not Target.EndsWith("/Api/IsAvailable", StringComparison.OrdinalIgnoreCase) Then
            Status = "404 Not Found"
        End If
        Return Body
    End Function

    Private Function Handle(ByVal Cmd As TmxDallavelCommand) As TmxDallavelResponse
        If Cmd.Command = TmxApiCmds.cCmdLogIn Then Return LogIn(Cmd)
        Dim Usr As DataUser = Nothing
        If Not _Sessions.TryGetValue(Cmd.SessionID, Usr) OrElse Usr.Number <> Cmd.UserId Then
            Return Fail(1401, "Keine Sitzung", "Bitte melden Sie sich zuerst an.")
        End If
        Dim Cst As String = Usr.Customer
        Select Case Cmd.Command
            Case TmxApiCmds.cCmdLogOut
                _Sessions.Remove(Cmd.SessionID)
                Return Answer(TmxDallavelRespLogOut.MyType, New TmxDallavelRespLogOut With {.SID = Cmd.SessionID, .UID = Usr.Number})
            Case TmxApiCmds.cCmdGetPersBLVdata
                Return AnswerList("TmxEmplGPTList", TemplateRecs(Cst, P(Cmd, "PersID").GetInt32).Select(Function(r) ToTmpl(r, New QuavitoBlaTmplData With {.ID = r.ID, .fkPersID = r.Int("driver"), .DataTimeUTC = r.Dat("edited")})))
            Case TmxApiCmds.cCmdSetPersBLVdata : Return SaveTemplate(Cst, Cmd)
            Case TmxApiCmds.cCmdGetPersBLAausw, TmxApiCmds.cCmdGetPersBLAShtAusw, TmxApiCmds.cCmdGetPersBLA, TmxApiCmds.cCmdReadBLA,
                 TmxApiCmds.cCmdGetPersBlaSelList, TmxApiCmds.cCmdDelBLA
                If Not DataStore.TariffGrantedForTests Then Return Fail(1403, "Fehlende Berechtigung", "Ihr Tarif beinhaltet diese Funktion nicht.")
                Return GrossWage(Cst, Cmd)
        End Select
        Return Fail(1404, "Unbekannter Befehl", "Diesen Befehl kennt der Server nicht: " & Cmd.Command)
    End Function

    Private Function LogIn(ByVal Cmd As TmxDallavelCommand) As TmxDallavelResponse
        Dim Usr As DataUser = DataStore.FindUser(P(Cmd, "UsrNme").GetString & "@" & P(Cmd, "CltID").GetString)
        If Usr Is Nothing Then Return Fail(1013, "Anmeldung abgelehnt", "Der Benutzer ist für diese Kundennummer nicht bekannt.")
        Dim Hash As New Weltenor.Common.Tools.Security.QuavitoHashCodes With {.DataToHashUCString = P(Cmd, "UsrPwd").GetString}
        If Not Hash.ComputeSHA1 OrElse Hash.HashAsBase64 <> Usr.PwdHash Then Return Fail(1009, "Anmeldung abgelehnt", "Das Passwort ist falsch.")
        Dim Lgn As New TmxDallavelRespLogIn With {.SID = Guid.NewGuid.ToString("N"), .UID = Usr.Number, .UpTo = Now.AddHours(12), .Language = "de"}
        _Sessions(Lgn.SID) = Usr
        Return Answer(TmxDallavelRespLogIn.MyType, Lgn)
    End Function

#Region "Wage templates (104)"

    Private Function Tmpls() As DataFile
        Return DataStore.Table("wage_templates.txt", "customer|id|driver|edited|" & TmplCols & "|deleted")
    End Function

    ''' <summary>The driver's templates that are not deleted, oldest first (the screen lists the last one on top).</summary>
    Private Function TemplateRecs(ByVal Cst As String, ByVal Driver As Integer) As List(Of DataRecord)
        Return Tmpls().OfCustomer(Cst).Where(Function(r) r.Int("driver") = Driver AndAlso Not r.Bool("deleted")).OrderBy(Function(r) r.Dat("from")).ToList
    End Function

    ''' <summary>SetEmplGPTData: a new template (ID 0), a changed or a deleted one; its period must not overlap another.</summary>
    Private Function SaveTemplate(ByVal Cst As String, ByVal Cmd As TmxDallavelCommand) As TmxDallavelResponse
        Dim T As QuavitoBlaTmplData = TmplOf(Cmd)
        T.fkPersID = P(Cmd, "fkPersID").GetInt32
        Dim ID As Integer = P(Cmd, "ID").GetInt32
        Dim Del As Boolean = P(Cmd, "Deleted").GetBoolean
        Dim R As DataRecord = If(ID = 0, Nothing, Tmpls().Find(Cst, ID))
        If Driver(Cst, T.fkPersID) Is Nothing OrElse ((ID <> 0 OrElse Del) AndAlso (R Is Nothing OrElse R.Int("driver") <> T.fkPersID)) Then
            Return DbError(1, "Lohnvorlage", "Fahrer oder Lohnvorlage unbekannt.")
        End If
        If Del Then
            R("deleted") = "1"
        Else
            If T.Von > T.Bis Then Return DbError(2, "Lohnvorlage", "Der Beginn (" & T.Von.ToString("d", De) & ") liegt nach dem Ende (" & T.Bis.ToString("d", De) & ").")
            Dim Other As DataRecord = TemplateRecs(Cst, T.fkPersID).FirstOrDefault(Function(o) o.ID <> ID AndAlso o.Dat("from") <= T.Bis AndAlso o.Dat("upto") >= T.Von)
            If Other IsNot Nothing Then Return DbError(3, "Lohnvorlage", "Der Zeitraum überschneidet sich mit der Vorlage vom " & Other.Dat("from").ToString("d", De) & " bis " & Other.Dat("upto").ToString("d", De) & ".")
            If R Is Nothing Then R = Tmpls().AddNew(Cst) : R("driver") = T.fkPersID.ToString : R("deleted") = "0"
            FromTmpl(T, R)
        End If
        R.SetValue("edited", Date.UtcNow)
        Tmpls().Save()
        Return Answer(New TmxDbAccResult(0, "Die Lohnvorlage wurde gespeichert.", R.ID))
    End Function

    ''' <summary>The template's rates of a command (SetEmplGPTData, GetPersBLA: the same parameter names).</summary>
    Private Function TmplOf(ByVal Cmd As TmxDallavelCommand) As QuavitoBlaTmplData
        Return New QuavitoBlaTmplData With {
            .Von = P(Cmd, "From").GetDateTime, .Bis = P(Cmd, "UpTo").GetDateTime, .StdLohn = P(Cmd, "PaymPerHour").GetDecimal,
            .ProvisionPrz = P(Cmd, "FeePercent").GetDecimal, .ZhlgPerProv = P(Cmd, "IsFeePaym").GetBoolean, .ZhlgProvNetto = P(Cmd, "IsPaymNet").GetBoolean,
            .ZschlgNacht = P(Cmd, "AddNight").GetDecimal, .ZschlgNachtErh = P(Cmd, "AddNightPlus").GetDecimal, .ZschlgSonntag = P(Cmd, "AddSunday").GetDecimal,
            .ZschlgFeiertag = P(Cmd, "AddHoliday").GetDecimal, .ZschlgWeihn = P(Cmd, "AddXmax").GetDecimal, .MaxProzent = P(Cmd, "AddPrcSum").GetDecimal,
            .MvA = P(Cmd, "UseMVA").GetBoolean, .MvABetrg08 = P(Cmd, "AmountMVA08").GetDecimal, .MvABetrg14 = P(Cmd, "AmountMVA14").GetDecimal,
            .ProzentNutzen = P(Cmd, "PercentUse").GetBoolean, .Nacht2306 = P(Cmd, "AddNight2306").GetBoolean, .NachtMin2Std = P(Cmd, "AddNightMin2").GetBoolean,
            .ArbWegNutzen = P(Cmd, "CalcDutyStroke").GetBoolean, .ArbWegSek = P(Cmd, "DutyStrokeSec").GetInt32, .ZschlgAddieren = P(Cmd, "PrcAddition").GetBoolean,
            .KurzePause = P(Cmd, "KurzePause").GetBoolean}
    End Function

    ''' <summary>Writes the template's rates into the record's template columns (TmplCols, in that order).</summary>
    Private Sub FromTmpl(ByVal T As QuavitoBlaTmplData, ByVal R As DataRecord)
        Dim V As Object() = {T.Von, T.Bis, T.StdLohn, T.ProvisionPrz, T.ZhlgPerProv, T.ZhlgProvNetto, T.ZschlgNacht, T.ZschlgNachtErh, T.ZschlgSonntag,
            T.ZschlgFeiertag, T.ZschlgWeihn, T.MaxProzent, T.MvA, T.MvABetrg08, T.MvABetrg14, T.ProzentNutzen, T.Nacht2306, T.NachtMin2Std,
            T.ArbWegNutzen, T.ArbWegSek, T.ZschlgAddieren, T.KurzePause}
        Dim C As String() = TmplCols.Split("|"c)
        For i As Integer = 0 To C.Length - 1
            R.SetValue(C(i), V(i))
        Next
    End Sub

    ''' <summary>Reads the record's template columns into T.</summary>
    Private Function ToTmpl(Of T As QuavitoBlaTmplData)(ByVal R As DataRecord, ByVal Tmpl As T) As T
        With Tmpl
            .Von = R.Dat("from") : .Bis = R.Dat("upto") : .StdLohn = R.Dec("hourly") : .ProvisionPrz = R.Dec("feepercent")
            .ZhlgPerProv = R.Bool("feepaym") : .ZhlgProvNetto = R.Bool("feenet") : .ZschlgNacht = R.Dec("night") : .ZschlgNachtErh = R.Dec("nightplus")
            .ZschlgSonntag = R.Dec("sunday") : .ZschlgFeiertag = R.Dec("holiday") : .ZschlgWeihn = R.Dec("xmas") : .MaxProzent = R.Dec("maxpercent")
            .MvA = R.Bool("mva") : .MvABetrg08 = R.Dec("mva08") : .MvABetrg14 = R.Dec("mva14") : .ProzentNutzen = R.Bool("percentuse")
            .Nacht2306 = R.Bool("night2306") : .NachtMin2Std = R.Bool("nightmin2") : .ArbWegNutzen = R.Bool("dutystroke") : .ArbWegSek = R.Int("dutysec")
            .ZschlgAddieren = R.Bool("addonadd") : .KurzePause = R.Bool("shortbreak")
        End With
        Return Tmpl
    End Function

#End Region

#Region "Gross wage (114)"

    Private Function GrossWage(ByVal Cst As String, ByVal Cmd As TmxDallavelCommand) As TmxDallavelResponse
        Dim Bla As DataFile = Blas()
        Dim Month As Integer = P(Cmd, "Month").GetInt32, Year As Integer = P(Cmd, "Year").GetInt32
        Select Case Cmd.Command
            Case TmxApiCmds.cCmdGetPersBLAausw
                ' The drivers (or the one of PersID) with a template and shifts of the month that no gross wage holds yet.
                Dim MStart As New Date(Year, Month, 1), Only As Integer = P(Cmd, "PersID").GetInt32
                Dim Items As New List(Of IKsJsnItem)
                For Each D As DataRecord In DataStore.Table("drivers.txt").OfCustomer(Cst).Where(Function(x) Only = 0 OrElse x.ID = Only)
                    Dim T As DataRecord = TemplateRecs(Cst, D.ID).LastOrDefault(Function(x) x.Dat("from") < MStart.AddMonths(1) AndAlso x.Dat("upto") >= MStart)
                    If T Is Nothing Then Continue For
                    Dim Itm As TmxBlaPersSelItem = ToTmpl(T, New TmxBlaPersSelItem With {.PersID = D("number"), .PersNr = D.Int("number"), .Nachname = D("lastname"), .Vorname = D("firstname")})
                    Itm.fkPersID = D.ID
                    If D.Dat("from") > Itm.Von Then Itm.Von = D.Dat("from")
                    If D.Dat("upto") < Itm.Bis Then Itm.Bis = D.Dat("upto")
                    Itm.ShiftIDs.AddRange(FreeShifts(Cst, D.ID, 0).Where(Function(s) s.Dat("start").Year = Year AndAlso s.Dat("start").Month = Month).Select(Function(s) s.ID))
                    If Itm.ShiftIDs.Count > 0 Then Items.Add(Itm)
                Next
                Return AnswerList("TmxGPEmplSelList", Items)
            Case TmxApiCmds.cCmdGetPersBLAShtAusw
                Dim IDs As List(Of Integer) = IdList(P(Cmd, "Shifts").GetString)
                Return AnswerList("TmxGPShftSelList", Shifts(Cst, P(Cmd, "PersID").GetInt32).Where(Function(s) IDs.Contains(s.ID)).Select(Function(s) ShiftItem(Cst, s)))
            Case TmxApiCmds.cCmdGetPersBLA : Return MakeGrossWage(Cst, Cmd, Bla)
            Case TmxApiCmds.cCmdGetPersBlaSelList
                Dim Items As New KsJsnArray
                For Each R As DataRecord In Bla.OfCustomer(Cst).Where(Function(x) x.Int("driver") = P(Cmd, "PersID").GetInt32 AndAlso x.Int("year") = Year)
                    Dim O As New KsJsnObject, H As New KsJsnObjHandler
                    H.SetValOfObjInt32(O, "ID", R.ID) : H.SetValOfObjInt32(O, "fkStornoVon", R.Int("cancelledby")) : H.SetValOfObjInt32(O, "fkStornoAn", R.Int("cancels"))
                    H.SetValOfObjInt32(O, "fkTypID", 0) : H.SetValOfObjInt32(O, "fkPersID", R.Int("driver")) : H.SetValOfObjDate(O, "EditDate", "o", DateTime.SpecifyKind(R.Dat("edited"), DateTimeKind.Utc))
                    H.SetValOfObjDate(O, "Von", "o", R.Dat("from")) : H.SetValOfObjDate(O, "Bis", "o", R.Dat("upto")) : H.SetValOfObjDecimal(O, "BetrGes", R.Dec("total"))
                    Items.Add(O)
                Next
                Return New TmxDallavelResponse With {.Type = "TmxGPSelList", .RespValue = Items}
        End Select
        ' ReadBLA, DelGrossPaym: one gross wage by its id.
        Dim G As DataRecord = Bla.Find(Cst, P(Cmd, "BlaID").GetInt32)
        Dim Drv As DataRecord = If(G Is Nothing, Nothing, Driver(Cst, G.Int("driver")))
        If Drv Is Nothing Then Return DbError(1, "Bruttolohnabrechnung", "Diese Bruttolohnabrechnung ist nicht bekannt.")
        If Cmd.Command = TmxApiCmds.cCmdDelBLA Then
            If G.Int("cancelledby") <> 0 Then Return DbError(2, "Bruttolohnabrechnung", "Diese Bruttolohnabrechnung ist bereits storniert oder gelöscht.")
            G("cancelledby") = G("id") : G("cancels") = G("id")
            G.SetValue("edited", Date.UtcNow)
            Bla.Save()
            Return Answer(New TmxDbAccResult(0, "Die Bruttolohnabrechnung wurde gelöscht.", G.ID))
        End If
        If P(Cmd, "Mode").GetInt32 = 2 Then Return PdfAnswer(Cst, ToTmpl(G, New QuavitoBlaTmplData), Drv, ShiftRecs(Cst, G("shifts")), New DataRecord(Bla, G.Values))
        ' ReadBLA mode 0: the gross wage to edit, with its shifts and the driver's free shifts of its period.
        Dim E As TmxBlaPersBlaEditItem = ToTmpl(G, New TmxBlaPersBlaEditItem With {.BlaID = G.ID, .PersID = Drv("number"), .PersNr = Drv.Int("number"), .Nachname = Drv("lastname"), .Vorname = Drv("firstname")})
        E.ID = G.ID : E.fkPersID = G.Int("driver")
        E.UsedShiftIDs.AddRange(IdList(G("shifts")).OrderBy(Function(i) i))
        E.ShiftIDs.AddRange(E.UsedShiftIDs)
        For Each S As DataRecord In FreeShifts(Cst, Drv.ID, G.ID).Where(Function(x) x.Dat("start") >= E.Von AndAlso x.Dat("start") < E.Bis.AddDays(1))
            E.AddShift(ShiftItem(Cst, S))
        Next
        Return Answer("TmxGPEmplBLAedt", CType(E, IKsJsnConvert))
    End Function

    ''' <summary>GetPersBLA: mode 0 the preview (999 and its text), 10 stores it, 11 stores it and hands out its PDF (998).</summary>
    Private Function MakeGrossWage(ByVal Cst As String, ByVal Cmd As TmxDallavelCommand, ByVal Bla As DataFile) As TmxDallavelResponse
        Dim T As QuavitoBlaTmplData = TmplOf(Cmd)
        T.fkPersID = P(Cmd, "fkPersID").GetInt32
        Dim ID As Integer = P(Cmd, "ID").GetInt32
        Dim IDs As List(Of Integer) = IdList(P(Cmd, "Shifts").GetString)
        ' A new gross wage (ucChldBL2erst) comes without fkPersID: it is the driver of the shifts.
        Dim First As DataRecord = DataStore.Table("shifts.txt").Find(Cst, IDs.FirstOrDefault)
        Dim Drv As DataRecord = Driver(Cst, If(T.fkPersID = 0 AndAlso First IsNot Nothing, First.Int("driver"), T.fkPersID))
        Dim Old As DataRecord = If(ID = 0, Nothing, Bla.Find(Cst, ID))
        If Drv Is Nothing OrElse (ID <> 0 AndAlso (Old Is Nothing OrElse Old.Int("cancelledby") <> 0)) Then
            Return DbError(1, "Bruttolohnabrechnung", "Fahrer oder Bruttolohnabrechnung unbekannt oder bereits storniert.")
        End If
        Dim Free As List(Of DataRecord) = FreeShifts(Cst, Drv.ID, ID)
        Dim Sel As List(Of DataRecord) = Free.Where(Function(s) IDs.Contains(s.ID)).OrderBy(Function(s) s.Dat("start")).ToList
        If IDs.Count = 0 OrElse Sel.Count < IDs.Count OrElse Sel.Any(Function(s) s.Dat("start") < T.Von OrElse s.Dat("start") >= T.Bis.AddDays(1)) Then
            Return DbError(2, "Bruttolohnabrechnung", "Die gewählten Schichten gehören nicht zum Fahrer und Zeitraum oder sind bereits abgerechnet.")
        End If
        Dim G As DataRecord = Bla.AddNew(Cst)
        G("driver") = Drv("id") : G("year") = T.Von.Year.ToString : G("shifts") = String.Join(",", Sel.Select(Function(s) s.ID))
        G("cancelledby") = "0" : G("cancels") = If(Old Is Nothing, "0", Old("id"))
        G.SetValue("edited", Date.UtcNow)
        ' Mehrverpflegung: the amounts are the driver's stored template's for the period (the screens send only the tick).
        Dim Stored As DataRecord = TemplateRecs(Cst, Drv.ID).LastOrDefault(Function(x) x.Dat("from") <= T.Bis AndAlso x.Dat("upto") >= T.Von)
        If Stored IsNot Nothing Then T.MvABetrg08 = Stored.Dec("mva08") : T.MvABetrg14 = Stored.Dec("mva14")
        FromTmpl(T, G)
        Dim Lines As List(Of String) = Figures(Cst, T, Drv, Sel, G)
        Select Case P(Cmd, "Mode").GetInt32
            Case 0
                Bla.Rows.Remove(G)
                Return Answer(New TmxDbAccResult(999, String.Join(vbCrLf, Lines), 0))
            Case Else
                If Old IsNot Nothing Then Old("cancelledby") = G("id") : Old.SetValue("edited", Date.UtcNow)
                Bla.Save()
                If P(Cmd, "Mode").GetInt32 = 11 Then Return PdfAnswer(Cst, T, Drv, Sel, G)
                Dim Res As New TmxDbAccResult(0, "Die Bruttolohnabrechnung Nr. " & G("id") & " über " & G.Dec("total").ToString("N2", De) & " € wurde gespeichert.", G.ID)
                Res.ErrTitle = "Bruttolohnabrechnung"
                Return Answer(Res)
        End Select
    End Function

    ''' <summary>Computes the gross wage of the shifts with the template's rates into G; the lines of its statement.</summary>
    Private Function Figures(ByVal Cst As String, ByVal T As QuavitoBlaTmplData, ByVal Drv As DataRecord, ByVal Sel As List(Of DataRecord), ByVal G As DataRecord) As List(Of String)
        Dim L As New List(Of String) From {"Bruttolohnabrechnung " & Drv("lastname") & ", " & Drv("firstname") & " (" & Drv("number") & ")",
            "Zeitraum " & T.Von.ToString("d", De) & " bis " & T.Bis.ToString("d", De), ""}
        ' The kinds of surcharge: their names, percents and minutes (night, raised night; Sunday, holiday, Christmas / 1 May).
        Dim Kinds As String() = {"Nacht", "Nacht erhöht", "Sonntag", "Feiertag", "Weihnachten/1. Mai"}
        Dim Pct As Decimal() = {T.ZschlgNacht, T.ZschlgNachtErh, T.ZschlgSonntag, T.ZschlgFeiertag, T.ZschlgWeihn}
        Dim Mins(4) As Integer, PctMin As Decimal, N8, N14 As Integer
        Dim Hours, Turn As Decimal
        Dim IsNight As Func(Of Date, Boolean) = Function(M) M.Hour < 6 OrElse M.Hour >= If(T.Nacht2306, 23, 20)
        For Each S As DataRecord In Sel
            Dim Night As Integer = 0, Sun As Integer = 0, Span As TimeSpan = S.Dat("end") - S.Dat("start")
            ' Nacht mind. 2 Std.: the night minutes earn only when at least 2 hours of the shift lie in the night time.
            Dim Earn As Boolean = Not T.NachtMin2Std OrElse Enumerable.Range(0, CInt(Math.Max(0, Span.TotalMinutes))).Count(Function(i) IsNight(S.Dat("start").AddMinutes(i))) >= 120
            Dim M As Date = S.Dat("start")
            Do While M < S.Dat("end")
                ' The minute's night kind (raised 0-4 after a start before that midnight) and its day kind: the highest
                ' percent of Sunday, holiday and Christmas / 1 May (24 Dec from 14:00, 25 and 26 Dec, 1 May) that applies.
                Dim Ni As Integer = If(Not Earn OrElse Not IsNight(M), -1, If(M.Hour < 4 AndAlso S.Dat("start") < M.Date, 1, 0))
                Dim Di As Integer = {If(M.DayOfWeek = DayOfWeek.Sunday, 2, -1), If(IsHoliday(M.Date), 3, -1),
                    If((M.Month = 12 AndAlso (M.Day = 25 OrElse M.Day = 26 OrElse (M.Day = 24 AndAlso M.Hour >= 14))) OrElse (M.Month = 5 AndAlso M.Day = 1), 4, -1)}.
                    Where(Function(k) k >= 0).OrderBy(Function(k) Pct(k)).DefaultIfEmpty(-1).Last
                Dim NP As Decimal = If(Ni < 0, 0D, Pct(Ni)), DP As Decimal = If(Di < 0, 0D, Pct(Di))
                ' Zuschläge addieren: night and day percents add up, else the higher counts; Zuschläge begrenzen: at most max. %.
                Dim X As Decimal = If(T.ZschlgAddieren, NP + DP, Math.Max(NP, DP))
                PctMin += If(T.ProzentNutzen, Math.Min(X, T.MaxProzent), X)
                If Ni >= 0 Then Night += 1 : Mins(Ni) += 1
                If Di >= 0 Then Sun += 1 : Mins(Di) += 1
                M = M.AddMinutes(1)
            Loop
            ' Arbeitsweg: the commute counts once per shift as working time; a pause under 15 minutes is taken off only with "Kurze Pausen".
            Dim H As Decimal = Math.Round(CDec(Span.TotalMinutes - DataServer.Shifts.Pause(S, T.KurzePause) + If(T.ArbWegNutzen, T.ArbWegSek / 60, 0)) / 60D, 2)
            ' Mehrverpflegung: a shift of at least 8 hours (start to end) earns the 8-hour amount, of at least 14 hours the 14-hour one.
            If Span.TotalHours >= 14 Then N14 += 1 Else If Span.TotalHours >= 8 Then N8 += 1
            Dim U As Decimal = S.Dec("price") + S.Dec("surcharge")
            If T.ZhlgProvNetto Then U = Math.Round(DataServer.Shifts.TripsOf(S).
                Sum(Function(x) (x.Dec("price") + x.Dec("surcharge")) / (1D + x.Dec("vatrate") / 100D)), 2)
            Hours += H : Turn += U
            L.Add("Schicht " & S("id") & "  " & S.Dat("start").ToString("g", De) & " - " & S.Dat("end").ToString("t", De) & "  " & H.ToString("N2", De) &
                  " Std. (Nacht " & (Night / 60D).ToString("N2", De) & ", Sonn-/Feiertag " & (Sun / 60D).ToString("N2", De) & ")  Umsatz " & U.ToString("N2", De))
        Next
        Dim Wage As Decimal = Math.Round(Hours * T.StdLohn, 2)
        Dim Comm As Decimal = If(T.ZhlgPerProv, Math.Round(Turn * T.ProvisionPrz / 100D, 2), 0D)
        Dim Sur As Decimal = Math.Round(PctMin * T.StdLohn / 6000D, 2)
        Dim Mva As Decimal = If(T.MvA, N8 * T.MvABetrg08 + N14 * T.MvABetrg14, 0D)
        Dim V As Object() = {Hours, Math.Round((Mins(0) + Mins(1)) / 60D, 2), Math.Round((Mins(2) + Mins(3) + Mins(4)) / 60D, 2), Turn, Wage, Comm, Sur, Wage + Comm + Sur + Mva}
        Dim C As String() = {"hours", "nighthours", "sundayhours", "turnover", "wage", "commission", "surcharges", "total"}
        For i As Integer = 0 To C.Length - 1
            G.SetValue(C(i), V(i))
        Next
        Dim Occurred As String = String.Join(", ", Enumerable.Range(0, 5).Where(Function(k) Mins(k) > 0).Select(Function(k) Kinds(k) & " " & (Mins(k) / 60D).ToString("N2", De) & " Std. x " & Pct(k).ToString("N0", De) & " %"))
        L.AddRange({"", "Stundenlohn: " & Hours.ToString("N2", De) & " Std." & If(T.ArbWegNutzen, " (inkl. Arbeitsweg " & Sel.Count & " x " & (T.ArbWegSek / 3600D).ToString("N2", De) & " Std.)", "") & " x " & T.StdLohn.ToString("N2", De) & " € = " & Wage.ToString("N2", De) & " €",
            "Provision: " & If(T.ZhlgPerProv, T.ProvisionPrz.ToString("N2", De) & " % von " & Turn.ToString("N2", De) & " € = ", "") & Comm.ToString("N2", De) & " €",
            "Zuschläge: " & If(Occurred = "", "keine", Occurred) & If(T.ProzentNutzen, ", begrenzt auf " & T.MaxProzent.ToString("N0", De) & " %", "") & " = " & Sur.ToString("N2", De) & " €"})
        If T.MvA Then L.Add("Mehrverpflegung: " & N8 & " x " & T.MvABetrg08.ToString("N2", De) & " € (ab 8 Std.) + " & N14 & " x " & T.MvABetrg14.ToString("N2", De) & " € (ab 14 Std.) = " & Mva.ToString("N2", De) & " €")
        L.Add("Bruttolohn: " & G.Dec("total").ToString("N2", De) & " €")
        Return L
    End Function

    ''' <summary>A nationwide public holiday: 1 Jan, Good Friday, Easter Monday, Ascension Day, Whit Monday, 3 Oct (Easter
    ''' Sunday by the anonymous Gregorian computus).</summary>
    Private Function IsHoliday(ByVal D As Date) As Boolean
        Dim A As Integer = D.Year Mod 19, B As Integer = D.Year \ 100, C As Integer = D.Year Mod 100
        Dim H As Integer = (19 * A + B - B \ 4 - (B - (B + 8) \ 25 + 1) \ 3 + 15) Mod 30
        Dim L As Integer = (32 + 2 * (B Mod 4) + 2 * (C \ 4) - H - C Mod 4) Mod 7
        Dim N As Integer = H + L - 7 * ((A + 11 * H + 22 * L) \ 451) + 114
        Dim Easter As New Date(D.Year, N \ 31, N Mod 31 + 1)
        Return (D.Month = 1 AndAlso D.Day = 1) OrElse (D.Month = 10 AndAlso D.Day = 3) OrElse {-2, 1, 39, 50}.Contains((D - Easter).Days)
    End Function

    ''' <summary>The gross wage's statement as a PDF: a TmxDbAccResult 998 with the PDF in Base64.</summary>
    Private Function PdfAnswer(ByVal Cst As String, ByVal T As QuavitoBlaTmplData, ByVal Drv As DataRecord, ByVal Sel As List(Of DataRecord), ByVal G As DataRecord) As TmxDallavelResponse
        Dim Lines As List(Of String) = Figures(Cst, T, Drv, Sel, G)
        Lines.Insert(0, "Nr. " & G("id") & If(G.Int("cancelledby") = G.ID, " (gelöscht)", If(G.Int("cancelledby") <> 0, " (storniert durch Nr. " & G("cancelledby") & ")", "")))
        Return Answer(New TmxDbAccResult(998, Convert.ToBase64String(Pdf.Render(Lines)), G.ID))
    End Function

    Private Function Blas() As DataFile
        Return DataStore.Table("gross_wages.txt", "customer|id|driver|year|edited|shifts|hours|nighthours|sundayhours|turnover|wage|commission|surcharges|total|cancelledby|cancels|" & TmplCols)
    End Function

    Private Function Driver(ByVal Cst As String, ByVal ID As Integer) As DataRecord
        Return DataStore.Table("drivers.txt").Find(Cst, ID)
    End Function

    Private Function Shifts(ByVal Cst As String, ByVal Driver As Integer) As IEnumerable(Of DataRecord)
        Return DataStore.Table("shifts.txt").OfCustomer(Cst).Where(Function(s) s.Int("driver") = Driver)
    End Function

    Private Function ShiftRecs(ByVal Cst As String, ByVal IDs As String) As List(Of DataRecord)
        Return IdList(IDs).Select(Function(i) DataStore.Table("shifts.txt").Find(Cst, i)).Where(Function(s) s IsNot Nothing).ToList
    End Function

    ''' <summary>The driver's shifts that no gross wage holds that is in force (but the one with the id Except).</summary>
    Private Function FreeShifts(ByVal Cst As String, ByVal Driver As Integer, ByVal Except As Integer) As List(Of DataRecord)
        Dim Used As New HashSet(Of Integer)
        For Each G As DataRecord In Blas().OfCustomer(Cst).Where(Function(x) x.Int("cancelledby") = 0 AndAlso x.ID <> Except)
            Used.UnionWith(IdList(G("shifts")))
        Next
        Return Shifts(Cst, Driver).Where(Function(s) Not Used.Contains(s.ID)).ToList
    End Function

    Private Function ShiftItem(ByVal Cst As String, ByVal S As DataRecord) As TmxBlaShiftItem
        Dim V As DataRecord = DataStore.Table("vehicles.txt").Find(Cst, S.Int("vehicle"))
        Return New TmxBlaShiftItem With {.ID = S.ID, .Start = S.Dat("start"), .Ende = S.Dat("end"), .SortDate = S.Dat("start"),
            .Unvollstdg = Not S.Bool("closed") OrElse S.Dat("end") = Date.MinValue, .UmsatzTax = S.Dec("price"), .UmsatzTotal = S.Dec("price") + S.Dec("surcharge"),
            .KmTotal = S.Dec("kmend") - S.Dec("kmstart"), .KmBesetzt = S.Dec("kmocc"), .Kennzeichen = If(V Is Nothing, "", V("plate")),
            .KonzID = If(V Is Nothing, "", V("number")), .KonzNr = If(V Is Nothing, 0, V.Int("number"))}
    End Function

#End Region

#Region "Answers"

    Private Function P(ByVal Cmd As TmxDallavelCommand, ByVal Name As String) As TmxDallavelParameter
        Return If(Cmd.GetParameterByName(Name, False), New TmxDallavelParameter)
    End Function

    Private Function IdList(ByVal Text As String) As List(Of Integer)
        Dim IDs As New List(Of Integer)
        For Each s As String In (String.Empty & Text).Split(","c)
            Dim i As Integer
            If Integer.TryParse(s.Trim, i) Then IDs.Add(i)
        Next
        Return IDs
    End Function

    Private Function Answer(ByVal Type As String, ByVal Value As IKsJsnConvert) As TmxDallavelResponse
        Dim R As New TmxDallavelResponse With {.Type = Type}
        R.SetValue(Value)
        Return R
    End Function

    ''' <summary>An answer whose value is an array of the items' JSON objects.</summary>
    Private Function AnswerList(ByVal Type As String, ByVal Items As IEnumerable(Of IKsJsnItem)) As TmxDallavelResponse
        Dim A As New KsJsnArray
        For Each I As IKsJsnItem In Items
            Dim O As IKsJsnConvert = Nothing
            If I.SetJsnObjFromItemData(O) Then A.Add(O)
        Next
        Return New TmxDallavelResponse With {.Type = Type, .RespValue = A}
    End Function

    Private Function Answer(ByVal Res As TmxDbAccResult) As TmxDallavelResponse
        Return Answer(Res.DallavelType, CType(Res, IKsJsnConvert))
    End Function

    Private Function DbError(ByVal Code As Integer, ByVal Title As String, ByVal Text As String) As TmxDallavelResponse
        Return Answer(New TmxDbAccResult(Code, Text, True, Title))
    End Function

    Private Function Fail(ByVal Code As Integer, ByVal Title As String, ByVal Text As String) As TmxDallavelResponse
        Return Answer(TmxDallavelErrorObj.MyType, CType(New TmxDallavelErrorObj(Code, Text, Title), IKsJsnConvert))
    End Function

#End Region

End Module
