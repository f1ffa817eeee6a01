' DataServer stand-in (not the product's server), area "Personal": drivers (master data, additional data, appointments, RFID tags, web access).
' Screens: "Fahrer / Stammdaten" (104, ucStdPers2 and its tabs) and "Fahrer-Webzugang" (115, ucPersWebAcc).
' Data files (customer first; see the README):
'   drivers.txt          the drivers (master data: Person/Read, Person/Edit)
'   driver_adddata.txt   additional (wage) data of a driver, periods from/upto (PersAddList, SetPersAddData)
'   appointments.txt     the appointments (Common's file; SetPersTermin adds and changes the driver's records)
'   rfid.txt             RFID chips assigned to drivers for a period (GetRfidList, EditRfid)
'   webaccess.txt        the drivers' web access: user name, password hash (SHA-1 of UTF-16, Base64), lock
' Unknown drivers and records get the gateway error (Rq.Fail); entries the server refuses get the answer the
' screen shows (a row "Return"/"RetMsg" for RFID and web access).

Imports System.Security.Cryptography
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal

Public Module Personal

    Private ReadOnly DateMax As Date = New Date(2100, 1, 1)

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case "QuavitoFClt/0.6/Personal/Person/Read" : Read(Rq)
            Case "TmxFClt/0.6/Personal/Person/Edit" : Edit(Rq)
            Case "QuavitoFClt/1.0/Personal/Lists/PersAddList" : AddList(Rq)
            Case "QuavitoFClt/1.0/Personal/Person/SetPersAddData" : SetAddData(Rq)
            Case "QuavitoFClt/1.0/Personal/Person/SetPersTermin" : SetTermin(Rq)
            Case "QuavitoFClt/1.0/Personal/RFID/GetRfidList" : RfidList(Rq)
            Case "QuavitoFClt/1.0/Personal/RFID/EditRfid" : EditRfid(Rq)
            Case "QuavitoFClt/1.0/Personal/AppAcc/GetAccData" : GetAcc(Rq)
            Case "QuavitoFClt/1.0/Personal/AppAcc/SetAccData" : SetAcc(Rq)
            Case Else : Return False
        End Select
        Return True
    End Function

    Private Function Drivers() As DataFile
        Return DataStore.Table("drivers.txt")
    End Function

    ''' <summary>The customer's driver with this id; Nothing after answering the gateway error.</summary>
    Private Function Driver(ByVal Rq As DataRequest, ByVal ID As Integer) As DataRecord
        Dim r As DataRecord = Drivers().Find(Rq.Customer, ID)
        If r Is Nothing Then Rq.Fail(2404, "Fahrer unbekannt", "Den Fahrer mit der ID " & ID & " gibt es für diesen Kunden nicht.")
        Return r
    End Function

    Private Function P(ByVal Rq As DataRequest, ByVal Name As String) As QuavitoParamItem
        Return Rq.Params.ParamByName(Name)
    End Function

    Private Function Bytes(ByVal B64 As String) As Byte()
        Return Convert.FromBase64String(B64)
    End Function

    ' ---- master data -------------------------------------------------------------------------------------------

    Private Sub Read(ByVal Rq As DataRequest)
        Dim r As DataRecord = Driver(Rq, P(Rq, "ID").Int32)
        If r Is Nothing Then Return
        Dim Itm As New TmxPersonItem With {.IDint32 = r.ID, .PersNr = r.Int("number"), .PersID = r("number"),
            .Nachname = r("lastname"), .Vornamen = r("firstname"), .Eintritt = r.Dat("from"), .Austritt = r.Dat("upto"),
            .GebDat = r.Dat("birth"), .Sex = r.Int("sex"), .Titel = r("title"), .Rufname = r("callname"),
            .GebOrt = r("birthplace"), .GebName = r("birthname"), .fkNat = r.Int("nation"), .StPflID = r("taxid"),
            .SvNr = r("socialsec"), .Bem = r("remark")}
        Rq.AnswerBinary("QuavitoPersonBIN", Bytes(Itm.MyCloneStrB64))
    End Sub

    ''' <summary>Stores a driver (a new one when its ID is 0 or less); the personal number must be unique.</summary>
    Private Sub Edit(ByVal Rq As DataRequest)
        Dim Itm As TmxPersonItem = TmxPersonItem.Deserial(P(Rq, "WriteData").String)
        If Itm Is Nothing OrElse Itm.PersNr <= 0 OrElse Itm.Nachname.Trim.Length = 0 Then
            Rq.Fail(2409, "Personaldaten abgelehnt", "Personal-Nr. und Nachname sind erforderlich.") : Return
        End If
        Dim r As DataRecord = Nothing
        If Itm.IDint32 > 0 Then
            r = Driver(Rq, Itm.IDint32)
            If r Is Nothing Then Return
        End If
        If Drivers().OfCustomer(Rq.Customer).Any(Function(x) x IsNot r AndAlso x.Int("number") = Itm.PersNr) Then
            Rq.Fail(2409, "Personaldaten abgelehnt", "Die Personal-Nr. " & Itm.PersNr & " ist bereits vergeben.") : Return
        End If
        If r Is Nothing Then r = Drivers().AddNew(Rq.Customer)
        r.SetValue("number", Itm.PersNr)
        r("lastname") = Itm.Nachname : r("firstname") = Itm.Vornamen
        r.SetValue("from", Itm.Eintritt.Date) : r.SetValue("upto", Itm.Austritt.Date)
        r("birth") = If(Itm.GebDat.Year > 1900, DataStore.Fmt(Itm.GebDat.Date), "")
        r.SetValue("sex", Itm.Sex) : r("title") = Itm.Titel : r("callname") = Itm.Rufname : r("birthplace") = Itm.GebOrt
        r("birthname") = Itm.GebName : r.SetValue("nation", Itm.fkNat) : r("taxid") = Itm.StPflID
        r("socialsec") = Itm.SvNr : r("remark") = Itm.Bem
        Drivers().Save()
        Itm.IDint32 = r.ID
        Rq.AnswerBinary("QuavitoPersonBIN", Bytes(Itm.MyCloneStrB64))
    End Sub

    ' ---- additional (wage) data --------------------------------------------------------------------------------

    Private Function AddData() As DataFile
        Return DataStore.Table("driver_adddata.txt", "customer|id|driver|from|upto|advance|advancetype|advancenet|wage|wagetype|wagenet|entrepreneur|minor|taxfree|meals|minkm|deleted")
    End Function

    Private Sub AddList(ByVal Rq As DataRequest)
        Dim Drv As DataRecord = Driver(Rq, P(Rq, "PersID").Int32)
        If Drv Is Nothing Then Return
        Dim Col As New TmxPersonAddData01Col With {.PersDbID = Drv.ID}
        For Each r As DataRecord In AddData().OfCustomer(Rq.Customer).Where(Function(x) x.Int("driver") = Drv.ID)
            If r.Bool("deleted") AndAlso Not P(Rq, "ShowDeleted").Boolean Then Continue For
            Col.Add(New QuavitoPersonAddData01 With {.IDint32 = r.ID, .FkPers = Drv.ID, .DteVon = r.Dat("from"), .DteBis = r.Dat("upto"),
                .Abschlag = r.Dec("advance"), .AbschlagTyp = r.Int("advancetype"), .IsAbschlgNetto = r.Bool("advancenet"),
                .LohnBetrag = r.Dec("wage"), .LohnTyp = r.Int("wagetype"), .IsLohnNetto = r.Bool("wagenet"),
                .IsUntern = r.Bool("entrepreneur"), .IsGering = r.Bool("minor"), .IsStfrZul = r.Bool("taxfree"),
                .IsMehrVerpfl = r.Bool("meals"), .MinKmSchn = r.Dec("minkm"), .IsDeleted = r.Bool("deleted"),
                .PersNummer = Drv.Int("number"), .PersName = Drv("lastname") & ", " & Drv("firstname")})
        Next
        Rq.AnswerBinary("QuavitoPersonBIN", Bytes(Col.MyCloneStrB64))
    End Sub

    ''' <summary>Writes the driver's whole list back: entries with an ID are changed, the others added.</summary>
    Private Sub SetAddData(ByVal Rq As DataRequest)
        Dim Col As TmxPersonAddData01Col = TmxPersonAddData01Col.Deserial(P(Rq, "WriteData").String)
        If Col Is Nothing Then Rq.Fail(2409, "Lohndaten abgelehnt", "Die Daten sind nicht lesbar.") : Return
        Dim DrvID As Integer = If(Col.PersDbID > 0, Col.PersDbID, Col.Select(Function(x) x.FkPers).FirstOrDefault)
        If Driver(Rq, DrvID) Is Nothing Then Return
        For Each Itm As QuavitoPersonAddData01 In Col
            Dim r As DataRecord = Nothing
            If Itm.IDint32 > 0 Then
                r = AddData().Find(Rq.Customer, Itm.IDint32)
                If r Is Nothing OrElse r.Int("driver") <> DrvID Then Rq.Fail(2404, "Lohndaten unbekannt", "Den Eintrag " & Itm.IDint32 & " gibt es nicht.") : Return
            End If
        Next
        For Each Itm As QuavitoPersonAddData01 In Col
            Dim r As DataRecord = If(Itm.IDint32 > 0, AddData().Find(Rq.Customer, Itm.IDint32), AddData().AddNew(Rq.Customer))
            r.SetValue("driver", DrvID) : r.SetValue("from", Itm.DteVon.Date) : r.SetValue("upto", Itm.DteBis.Date)
            r.SetValue("advance", Itm.Abschlag) : r.SetValue("advancetype", Itm.AbschlagTyp) : r.SetValue("advancenet", Itm.IsAbschlgNetto)
            r.SetValue("wage", Itm.LohnBetrag) : r.SetValue("wagetype", Itm.LohnTyp) : r.SetValue("wagenet", Itm.IsLohnNetto)
            r.SetValue("entrepreneur", Itm.IsUntern) : r.SetValue("minor", Itm.IsGering) : r.SetValue("taxfree", Itm.IsStfrZul)
            r.SetValue("meals", Itm.IsMehrVerpfl) : r.SetValue("minkm", Itm.MinKmSchn) : r.SetValue("deleted", Itm.IsDeleted)
        Next
        AddData().Save()
        Rq.Answer("QuavitoOk", "ok")
    End Sub

    ' ---- appointments ------------------------------------------------------------------------------------------

    ''' <summary>
    ''' The driver's appointment slots (rows ID, PersID, TermIDX, Bez, Ablauf, WarnGelb, WarnRot) into
    ''' appointments.txt: a slot with an ID or an existing record of its kind is changed, a new slot with a date
    ''' is added, a new or changed due date is to handle (toedit 1), a slot whose date was cleared (2100) removes its
    ''' record. Answered as a task ("ok").
    ''' </summary>
    Private Sub SetTermin(ByVal Rq As DataRequest)
        Dim RS As New KsDataRowSet
        Dim Err As Boolean = False
        If Not RS.FromDataLine(P(Rq, "WriteData").String, True, Err) OrElse Err Then Rq.Fail(2409, "Termine abgelehnt", "Die Termine sind nicht lesbar.") : Return
        Dim Terms As DataFile = DataStore.Table("appointments.txt")
        For i As Integer = 1 To RS.RowCount
            If Driver(Rq, RS.Row(i).Field("PersID").GetInt32) Is Nothing Then Return
        Next
        For i As Integer = 1 To RS.RowCount
            Dim Row As KsDataRow = RS.Row(i)
            Dim Drv As DataRecord = Drivers().Find(Rq.Customer, Row.Field("PersID").GetInt32)
            Dim ID As Integer = Row.Field("ID").GetInt32, Idx As Integer = Row.Field("TermIDX").GetInt32
            Dim r As DataRecord = Terms.OfCustomer(Rq.Customer).FirstOrDefault(Function(x) x.Int("driver") = Drv.ID AndAlso
                If(ID > 0, x.ID = ID, x.Int("typeidx") = Idx))
            Dim Due As Date = Row.Field("Ablauf").GetDateTime
            If Due >= DateMax Then
                If r IsNot Nothing Then Terms.Rows.Remove(r)
                Continue For
            End If
            Dim Renewed As Boolean = r Is Nothing OrElse r.Dat("due") <> Due.Date
            If r Is Nothing Then r = Terms.AddNew(Rq.Customer)
            r.SetValue("driver", Drv.ID) : r.SetValue("vehicle", 0) : r("target") = Drv("lastname") & ", " & Drv("firstname")
            r.SetValue("typeidx", Idx) : r("name") = Row.Field("Bez").GetString : r.SetValue("due", Due.Date)
            r.SetValue("warnyellow", Row.Field("WarnGelb").GetDateTime.Date) : r.SetValue("warnred", Row.Field("WarnRot").GetDateTime.Date)
            If Renewed Then r.SetValue("toedit", True)
        Next
        Terms.Save()
        Rq.AnswerAsTask("QuavitoOk", Encoding.ASCII.GetBytes("ok"), QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
    End Sub

    ' ---- RFID chips --------------------------------------------------------------------------------------------

    Private Function Rfids() As DataFile
        Return DataStore.Table("rfid.txt", "customer|id|driver|chip|from|upto|deleted")
    End Function

    ''' <summary>One row set (a task's "InitData" file) of rows made by Fill.</summary>
    Private Sub AnswerRows(ByVal Rq As DataRequest, ByVal Name As String, ByVal Rows As IEnumerable(Of KsDataRow))
        Dim RS As New KsDataRowSet With {.RowSetName = Name}
        For Each Row As KsDataRow In Rows
            RS.AddRow(Row)
        Next
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(RS)
        Rq.AnswerAsTask("InitData", DataRequest.RowSetBytes(Lists))
    End Sub

    ''' <summary>The answer row of a change: its return code (0: done), message and date.</summary>
    Private Sub AnswerResult(ByVal Rq As DataRequest, ByVal Code As Integer, ByVal Msg As String, ByVal Dte As Date)
        Dim Row As New KsDataRow(1)
        Row.AddField("Return", Code) : Row.AddField("RetMsg", Msg) : Row.AddField("RetDte", Dte)
        AnswerRows(Rq, String.Empty, {Row})
    End Sub

    ''' <summary>The chips of a driver (PersIdx) and/or of one chip (RFID), the latest assignment first.</summary>
    Private Sub RfidList(ByVal Rq As DataRequest)
        Dim DrvID As Integer = P(Rq, "PersIdx").Int32, Chip As String = P(Rq, "RFID").String.Trim.ToUpperInvariant
        Dim Rows As New List(Of KsDataRow)
        For Each r As DataRecord In Rfids().OfCustomer(Rq.Customer).Where(Function(x) (DrvID <= 0 OrElse x.Int("driver") = DrvID) AndAlso
                                                                          (Chip.Length = 0 OrElse x("chip") = Chip)).OrderByDescending(Function(x) x.Dat("from"))
            Dim Drv As DataRecord = Drivers().Find(Rq.Customer, r.Int("driver"))
            Dim Row As New KsDataRow(Rows.Count + 1)
            Row.AddField("ID", r.ID) : Row.AddField("PersID", r.Int("driver")) : Row.AddField("OpID", "R" & r("chip"))
            Row.AddField("von", r.Dat("from")) : Row.AddField("bis", r.Dat("upto")) : Row.AddField("Del", r.Bool("deleted"))
            Row.AddField("Nname", If(Drv Is Nothing, "./.", Drv("lastname"))) : Row.AddField("Vname", If(Drv Is Nothing, "./.", Drv("firstname")))
            Rows.Add(Row)
        Next
        AnswerRows(Rq, "RFID", Rows)
    End Sub

    ''' <summary>
    ''' Assigns a chip to a driver from Von to Bis. The driver's assignment of this chip that overlaps is changed,
    ''' else a new one is added; the driver's other open chip ends at Von. A chip that another driver holds in
    ''' that period is asked back (-2001) and, confirmed (IgnPers), taken from him at Von.
    ''' </summary>
    Private Sub EditRfid(ByVal Rq As DataRequest)
        Dim Drv As DataRecord = Driver(Rq, P(Rq, "fkPersID").Int32)
        If Drv Is Nothing Then Return
        Dim Chip As String = P(Rq, "RawOpID").String.Trim.ToUpperInvariant
        Dim Von As Date = P(Rq, "Von").Date, Bis As Date = P(Rq, "Bis").Date, ID As Integer = P(Rq, "ID").Int32
        If Bis <= Von Then AnswerResult(Rq, -1001, "Das Ende der Zuordnung muss nach ihrem Beginn liegen.", Von) : Return
        Dim Mine As List(Of DataRecord) = Rfids().OfCustomer(Rq.Customer).Where(Function(x) Not x.Bool("deleted") AndAlso
            x.Dat("from") < Bis AndAlso x.Dat("upto") > Von).ToList
        Dim r As DataRecord = Nothing
        If ID > 0 Then
            r = Rfids().Find(Rq.Customer, ID)
            If r Is Nothing Then Rq.Fail(2404, "RFID unbekannt", "Den RFID-Eintrag " & ID & " gibt es nicht.") : Return
        Else
            r = Mine.FirstOrDefault(Function(x) x.Int("driver") = Drv.ID AndAlso x("chip") = Chip)
        End If
        Dim Other As DataRecord = Mine.FirstOrDefault(Function(x) x IsNot r AndAlso x("chip") = Chip AndAlso x.Int("driver") <> Drv.ID)
        If Other IsNot Nothing AndAlso Not P(Rq, "IgnPers").Boolean Then
            Dim OD As DataRecord = Drivers().Find(Rq.Customer, Other.Int("driver"))
            AnswerResult(Rq, -2001, "Der Chip " & Chip & " ist ab " & Other.Dat("from").ToString("dd.MM.yyyy HH:mm") & " dem Fahrer " &
                         If(OD Is Nothing, "./.", OD("lastname") & ", " & OD("firstname")) & " zugeordnet." & vbCrLf & vbCrLf &
                         "Soll diese Zuordnung beendet und der Chip neu zugeordnet werden?", Von) : Return
        End If
        For Each x As DataRecord In Mine.Where(Function(m) m IsNot r AndAlso (m("chip") = Chip OrElse m.Int("driver") = Drv.ID))
            If x.Dat("from") >= Von Then x.SetValue("deleted", True) Else x.SetValue("upto", Von)
        Next
        If r Is Nothing Then r = Rfids().AddNew(Rq.Customer)
        r.SetValue("driver", Drv.ID) : r("chip") = Chip : r.SetValue("from", Von) : r.SetValue("upto", Bis)
        r.SetValue("deleted", P(Rq, "Deleted").Boolean)
        Rfids().Save()
        AnswerResult(Rq, 0, "ok", Now)
    End Sub

    ' ---- web access --------------------------------------------------------------------------------------------

    Private Function WebAcc() As DataFile
        Return DataStore.Table("webaccess.txt", "customer|id|driver|user|pwdhash|pwdchange|pwdupto|locked")
    End Function

    Private Function AccOf(ByVal Rq As DataRequest, ByVal DrvID As Integer) As DataRecord
        Return WebAcc().OfCustomer(Rq.Customer).FirstOrDefault(Function(x) x.Int("driver") = DrvID)
    End Function

    ''' <summary>The driver's access as a named row set "AppAcc" (no row: none yet).</summary>
    Private Sub GetAcc(ByVal Rq As DataRequest)
        Dim Drv As DataRecord = Driver(Rq, P(Rq, "fkPersID").Int32)
        If Drv Is Nothing Then Return
        Dim Rows As New List(Of KsDataRow)
        Dim r As DataRecord = AccOf(Rq, Drv.ID)
        If r IsNot Nothing Then
            Dim Acc As New TmxPersonWebAccess1 With {.ID = r.ID, .UserName = r("user"), .UserPwd = r("pwdhash"), .PwdIsHash = True,
                .PwdIsToChange = r.Bool("pwdchange"), .PwdUpTo = r.Dat("pwdupto"), .UserLock = r.Bool("locked")}
            Dim Row As New KsDataRow(1)
            Acc.ToKsData(Row)
            Rows.Add(Row)
        End If
        AnswerRows(Rq, "AppAcc", Rows)
    End Sub

    ''' <summary>Stores the access; the user name must be given and unique, a new password at least 6 characters.</summary>
    Private Sub SetAcc(ByVal Rq As DataRequest)
        Dim Drv As DataRecord = Driver(Rq, P(Rq, "fkPersID").Int32)
        If Drv Is Nothing Then Return
        Dim Usr As String = P(Rq, "BenName").String.Trim, Pwd As String = P(Rq, "BenPwd").String.Trim
        Dim IsNew As Boolean = P(Rq, "PwdIsNew").Boolean
        Dim r As DataRecord = AccOf(Rq, Drv.ID)
        Dim Msg As String = Nothing
        If Usr.Length = 0 Then
            Msg = "Bitte geben Sie einen Benutzernamen an."
        ElseIf WebAcc().OfCustomer(Rq.Customer).Any(Function(x) x IsNot r AndAlso x("user").Equals(Usr, StringComparison.OrdinalIgnoreCase)) Then
            Msg = "Der Benutzername """ & Usr & """ ist bereits vergeben."
        ElseIf (IsNew OrElse r Is Nothing) AndAlso Pwd.Length < 6 Then
            Msg = "Das Passwort muss mindestens 6 Zeichen haben."
        End If
        If Msg IsNot Nothing Then AnswerResult(Rq, -1010, Msg, Now) : Return
        If r Is Nothing Then r = WebAcc().AddNew(Rq.Customer) : r.SetValue("driver", Drv.ID)
        r("user") = Usr
        If IsNew Then
            Using Sha As SHA1 = SHA1.Create
                r("pwdhash") = Convert.ToBase64String(Sha.ComputeHash(Encoding.Unicode.GetBytes(Pwd)))
            End Using
        End If
        r.SetValue("pwdchange", P(Rq, "PwdChge").Boolean) : r.SetValue("pwdupto", P(Rq, "PwdUpTo").Date.Date)
        r.SetValue("locked", P(Rq, "BenLock").Boolean)
        WebAcc().Save()
        AnswerResult(Rq, 0, "ok", Now)
    End Sub

End Module
