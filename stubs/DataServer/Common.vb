' DataServer stand-in (not the product's server), area "Common": the lists after the login (InitLists, a progress
' task), the general lists the client refreshes, the password, the communication data and the appointments.
' Every list is computed for the user's customer and the work year the request names (the gateway's "WorkYear"
' parameter, GetNewParams: the year chosen in frmLogIn or frmYearChnge). Drivers and vehicles count for a year
' when their validity (from .. upto) touches it. The row-set builders are Public: other areas use them.

Imports ObleZa.Common.Server.Data
Imports Weltenor.Common
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses

Public Module Common

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Dim C As String = Rq.Customer
        Dim P As TmxParameters = Rq.Params
        Select Case Rq.Command
            Case "TmxFClt/1.0/Common/Misc/InitLists" : InitLists(Rq)
            Case "TmxFClt/0.6/Personal/Lists/PersList"
                Dim Items As TmxSelectionItemCollection = DriverItems(C, WorkYear(Rq), P.ParamByName("StartsWith").String, P.ParamByName("SortByName").Boolean)
                Rq.AnswerBinary("TmxSelItmLstBIN", ItemBytes(Items))
            Case "QuavitoFClt/0.6/Vehicle/Lists/VehicleList"
                Rq.AnswerBinary("QuavitoSelItmLstBIN", ItemBytes(VehicleItems(C, WorkYear(Rq), P.ParamByName("SortMode").Int32 = 3)))
            Case "TmxFClt/0.6/Common/Lists/SvNat"
                Rq.AnswerBinary("TmxSelItmLstBIN", ItemBytes(NationItems(C, P.ParamByName("ShowDeleted").Boolean, P.ParamByName("SortByName").Boolean)))
            Case "TmxCtrl/1.0/System/Listings/General/CommTypes"
                Rq.AnswerBinary("TmxSelItmLstBIN", ItemBytes(CommTypeItems(C, P.ParamByName("ShowDeleted").Boolean)))
            Case "TmxFClt/0.6/Common/Lists/VatItems"
                Dim Res As New Misc.TmxDbAccResult With {.RetCode = 1, .DataType = "TmxVatDataItemColBin",
                    .DataStr = VatItems(C, WorkYear(Rq), P.ParamByName("CountryID").Int32).MyCloneStrB64}
                Rq.AnswerBinary("TmxDbAccResultBIN", Convert.FromBase64String(Res.MyCloneStrB64))
            Case "TmxFClt/1.0/Common/Misc/TerminLists"
                Dim Rs As KsDataRowSet = AppointmentsRowSet(C, WorkYear(Rq), P.ParamByName("PersID").Int32, P.ParamByName("FzgID").Int32,
                    P.ParamByName("StartDate").Date, P.ParamByName("WithEmpty").Boolean, P.ParamByName("WithBirth").Boolean)
                Rq.AnswerAsTask("TmxSelItmLstBIN", RowSetBytes(Rs))
            Case "TmxFClt/1.0/Client/Data/CommList" : Rq.AnswerAsTask("TmxSelItmLstBIN", RowSetBytes(CommsRowSet(C)))
            Case "TmxFClt/1.0/Client/Data/SetCommData" : SetCommData(Rq)
            Case "TmxFClt/1.0/Personal/User/NewPwd" : NewPwd(Rq)
            Case Else : Return False
        End Select
        Return True
    End Function

    ''' <summary>The work year the request names (the gateway's "WorkYear" parameter); this year when it names none.</summary>
    Public Function WorkYear(ByVal Rq As DataRequest) As Integer
        Dim Y As Integer = Rq.Params.ParamByName("WorkYear").Int32
        Return If(Y < 2000, Now.Year, Y)
    End Function

    ''' <summary>True when the record's validity (its from and upto columns; upto empty: open) touches the year.</summary>
    Public Function ValidIn(ByVal R As DataRecord, ByVal Year As Integer) As Boolean
        Return R.Dat("from") <= New Date(Year, 12, 31) AndAlso (R("upto").Length = 0 OrElse R.Dat("upto") >= New Date(Year, 1, 1))
    End Function

    ''' <summary>The records of a list that all customers share ("*") and those of the customer.</summary>
    Public Function SharedRows(ByVal FileName As String, ByVal Customer As String) As List(Of DataRecord)
        Return DataStore.Table(FileName).Rows.Where(Function(r) r.Customer = "*" OrElse r.Customer.Equals(Customer, StringComparison.OrdinalIgnoreCase)).ToList
    End Function

    ''' <summary>The customer's drivers valid in the year, by personnel number.</summary>
    Public Function Drivers(ByVal Customer As String, ByVal Year As Integer) As List(Of DataRecord)
        Return DataStore.Table("drivers.txt").OfCustomer(Customer).Where(Function(r) ValidIn(r, Year)).OrderBy(Function(r) r.Int("number")).ToList
    End Function

    ''' <summary>The customer's vehicles valid in the year, by number.</summary>
    Public Function Vehicles(ByVal Customer As String, ByVal Year As Integer) As List(Of DataRecord)
        Return DataStore.Table("vehicles.txt").OfCustomer(Customer).Where(Function(r) ValidIn(r, Year)).OrderBy(Function(r) r.Int("number")).ToList
    End Function

    ''' <summary>The customer's internal number (customers.txt), which the rights handler takes as the company.</summary>
    Public Function CustomerRecord(ByVal Customer As String) As DataRecord
        Return DataStore.Table("customers.txt").OfCustomer(Customer).FirstOrDefault
    End Function

#Region " InitLists "

    ''' <summary>InitLists: the row sets of GetInitialLists in one row-set file "InitData", handed out as a task.</summary>
    Private Sub InitLists(ByVal Rq As DataRequest)
        Dim C As String = Rq.Customer
        Dim Y As Integer = WorkYear(Rq)
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(RightsRowSet(Rq.Usr))
        Lists.Add(ItemsRowSet("Nation", NationItems(C, False, True)))
        Dim Vat As New KsDataRowSet With {.RowSetName = "MwSt"}
        For Each V As Misc.QuavitoVatDataItem In VatItems(C, Y, Rq.Params.ParamByName("CountryID").Int32)
            V.ToKsData(NewRow(Vat))
        Next
        Lists.Add(Vat)
        Lists.Add(ItemsRowSet("Pers", DriverItems(C, Y, String.Empty, False)))
        Lists.Add(DriversRowSet(C, Y))
        Lists.Add(ItemsRowSet("Fzg", VehicleItems(C, Y, False)))
        Lists.Add(VehiclesRowSet(C, Y))
        Lists.Add(ItemsRowSet("CommTypes", CommTypeItems(C, False)))
        Lists.Add(AppointmentsRowSet(C, Y, 0, 0, Date.MinValue, False, True))
        Lists.Add(BlTypesRowSet(C, Y))
        Lists.Add(BlBaseRowSet(C, Y))
        Rq.AnswerAsTask("InitData", DataRequest.RowSetBytes(Lists))
    End Sub

    ''' <summary>
    ''' The row set "Rights": one TmxRightCmpUsrItem row per right of the user (UserID set). The customer's company
    ''' rights (ClientDbID set) are the tariff's: the stand-in grants them only when a test has set
    ''' DataStore.TariffGrantedForTests, as one row "@All" (all functions of the tariff).
    ''' </summary>
    Public Function RightsRowSet(ByVal Usr As DataUser) As KsDataRowSet
        Dim rs As New KsDataRowSet With {.RowSetName = "Rights"}
        Dim Rights As New List(Of TmxRightCmpUsrItem)
        For Each r As DataRecord In DataStore.Table("rights.txt").OfCustomer(Usr.Customer)
            If Not r("user").Equals(Usr.Name, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim sep As Integer = r("right").LastIndexOf("\"c)
            Rights.Add(New TmxRightCmpUsrItem With {.RightPath = If(sep < 0, String.Empty, r("right").Substring(0, sep)),
                .RightName = r("right").Substring(sep + 1), .UserID = Usr.Number, .UserName = Usr.Name})
        Next
        Dim Cust As DataRecord = CustomerRecord(Usr.Customer)
        If DataStore.TariffGrantedForTests AndAlso Cust IsNot Nothing Then
            Rights.Add(New TmxRightCmpUsrItem With {.RightName = "@All", .ClientDbID = Cust.ID, .ClientID = Usr.Customer, .ClientName = Cust("name")})
        End If
        For Each itm As TmxRightCmpUsrItem In Rights
            itm.From = New DateTime(1900, 1, 1)
            itm.UpTo = New DateTime(2100, 1, 1)
            itm.IsGranted = True
            itm.ToKsData(NewRow(rs))
        Next
        Return rs
    End Function

#End Region

#Region " Row sets and selection lists "

    ''' <summary>A new numbered row, added to the row set.</summary>
    Public Function NewRow(ByVal Rs As KsDataRowSet) As KsDataRow
        Dim Row As New KsDataRow(Rs.RowCount + 1)
        Rs.AddRow(Row)
        Return Row
    End Function

    ''' <summary>Selection items as a named row set (QuavitoSelectionItem.ToKsData).</summary>
    Public Function ItemsRowSet(ByVal Name As String, ByVal Items As TmxSelectionItemCollection) As KsDataRowSet
        Dim Rs As New KsDataRowSet With {.RowSetName = Name}
        For Each Itm As QuavitoSelectionItem In Items
            Itm.ToKsData(NewRow(Rs))
        Next
        Return Rs
    End Function

    ''' <summary>Selection items as the "…SelItmLstBIN" answers carry them (the collection's own serialisation).</summary>
    Public Function ItemBytes(ByVal Items As TmxSelectionItemCollection) As Byte()
        Return Convert.FromBase64String(Items.MyCloneStrB64)
    End Function

    ''' <summary>One row set as a progress task's row-set stream.</summary>
    Public Function RowSetBytes(ByVal Rs As KsDataRowSet) As Byte()
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(Rs)
        Return DataRequest.RowSetBytes(Lists)
    End Function

    Private Function NewItem(ByVal ID As Integer, ByVal Label As String, ByVal Value As String, ByVal Deleted As Boolean) As QuavitoSelectionItem
        Return New QuavitoSelectionItem With {.IDint32 = ID, .ValueNumeric = ID, .Label = Label, .ListLabel = Label, .ValueString = Value, .IsDeleted = Deleted}
    End Function

    ''' <summary>"Lastname, Firstname".</summary>
    Public Function DriverName(ByVal R As DataRecord) As String
        Return R("lastname") & ", " & R("firstname")
    End Function

    ''' <summary>
    ''' The drivers as selection items (rows "Pers", PersList): label "Lastname, Firstname (personnel number)", value
    ''' the id, ValueString the validity as two DateTime.ToBinary values, 16 hex digits each.
    ''' </summary>
    Public Function DriverItems(ByVal Customer As String, ByVal Year As Integer, ByVal StartsWith As String, ByVal SortByName As Boolean) As TmxSelectionItemCollection
        Dim Items As New TmxSelectionItemCollection
        Dim Rows As IEnumerable(Of DataRecord) = Drivers(Customer, Year).Where(Function(r) r("lastname").StartsWith(If(StartsWith, ""), StringComparison.OrdinalIgnoreCase))
        If SortByName Then Rows = Rows.OrderBy(Function(r) DriverName(r))
        For Each R As DataRecord In Rows
            Dim UpTo As Date = If(R("upto").Length = 0, New Date(2100, 12, 31), R.Dat("upto"))
            Items.Add(NewItem(R.ID, DriverName(R) & " (" & R("number") & ")", R.Dat("from").ToBinary.ToString("X16") & UpTo.ToBinary.ToString("X16"), False))
        Next
        Return Items
    End Function

    ''' <summary>The drivers as the row set "Pers2" (the fields PersListItem.FromDataRow reads).</summary>
    Public Function DriversRowSet(ByVal Customer As String, ByVal Year As Integer) As KsDataRowSet
        Dim Rs As New KsDataRowSet With {.RowSetName = "Pers2"}
        For Each R As DataRecord In Drivers(Customer, Year)
            With NewRow(Rs)
                .AddField("ID", R.ID)
                .AddField("PersNr", R.Int("number"))
                .AddField("Vorname", R("firstname"))
                .AddField("Nachname", R("lastname"))
                .AddField("Eintritt", R.Dat("from"))
                .AddField("Austritt", If(R("upto").Length = 0, New Date(2100, 12, 31), R.Dat("upto")))
                .AddField("Lock", False)
                .AddField("Del", False)
            End With
        Next
        Return Rs
    End Function

    ''' <summary>The vehicles as selection items (rows "Fzg", VehicleList): ValueString "plate|number/", by number or plate.</summary>
    Public Function VehicleItems(ByVal Customer As String, ByVal Year As Integer, ByVal SortByPlate As Boolean) As TmxSelectionItemCollection
        Dim Items As New TmxSelectionItemCollection
        Dim Rows As IEnumerable(Of DataRecord) = Vehicles(Customer, Year)
        If SortByPlate Then Rows = Rows.OrderBy(Function(r) r("plate"))
        For Each R As DataRecord In Rows
            Items.Add(NewItem(R.ID, R("plate") & " (" & R("number") & ")", R("plate") & "|" & R("number") & "/", False))
        Next
        Return Items
    End Function

    ''' <summary>The vehicles as the row set "Fzg2" (the fields FzgListItem.FromKsRow reads).</summary>
    Public Function VehiclesRowSet(ByVal Customer As String, ByVal Year As Integer) As KsDataRowSet
        Dim Rs As New KsDataRowSet With {.RowSetName = "Fzg2"}
        Dim Cust As DataRecord = CustomerRecord(Customer)
        For Each R As DataRecord In Vehicles(Customer, Year)
            Dim UpTo As Date = If(R("upto").Length = 0, New Date(2100, 12, 31), R.Dat("upto"))
            With NewRow(Rs)
                .AddField("ID", R.ID)
                .AddField("CltID", If(Cust Is Nothing, 0, Cust.ID))
                .AddField("FzgVon", R.Dat("from"))
                .AddField("FzgBis", UpTo)
                .AddField("Kennz", R("plate"))
                .AddField("FzgDel", False)
                .AddField("KID", R.ID)
                .AddField("KonzNR", R.Int("number"))
                .AddField("KnzVon", R.Dat("from"))
                .AddField("KnzBis", UpTo)
            End With
        Next
        Return Rs
    End Function

    ''' <summary>The nations (nations.txt): label the name, value the id, ValueString the code.</summary>
    Public Function NationItems(ByVal Customer As String, ByVal ShowDeleted As Boolean, ByVal SortByName As Boolean) As TmxSelectionItemCollection
        Dim Items As New TmxSelectionItemCollection
        Dim Rows As IEnumerable(Of DataRecord) = SharedRows("nations.txt", Customer).Where(Function(r) ShowDeleted OrElse Not r.Bool("deleted"))
        For Each R As DataRecord In If(SortByName, Rows.OrderBy(Function(x) x("name")), Rows.OrderBy(Function(x) x.ID))
            Items.Add(NewItem(R.ID, R("name"), R("code"), R.Bool("deleted")))
        Next
        Return Items
    End Function

    ''' <summary>The communication types (commtypes.txt): label the name, value the id.</summary>
    Public Function CommTypeItems(ByVal Customer As String, ByVal ShowDeleted As Boolean) As TmxSelectionItemCollection
        Dim Items As New TmxSelectionItemCollection
        For Each R As DataRecord In SharedRows("commtypes.txt", Customer).Where(Function(x) ShowDeleted OrElse Not x.Bool("deleted"))
            Items.Add(NewItem(R.ID, R("name"), R("name"), R.Bool("deleted")))
        Next
        Return Items
    End Function

    ''' <summary>The VAT rates (vat.txt) in force in the year, of the country (0: every country).</summary>
    Public Function VatItems(ByVal Customer As String, ByVal Year As Integer, ByVal Country As Integer) As Misc.TmxVatDataItemCol
        Dim Col As New Misc.TmxVatDataItemCol
        For Each R As DataRecord In SharedRows("vat.txt", Customer).Where(Function(x) ValidIn(x, Year) AndAlso (Country = 0 OrElse x.Int("country") = Country))
            Dim V As New Misc.QuavitoVatDataItem With {.ID = R.ID, .fkCountry = R.Int("country"), .CountryName = R("countryname"), .From = R.Dat("from"), .UpTo = R.Dat("upto")}
            For i As Integer = 1 To 6
                V(i) = R.Dec("vat" & i.ToString)
            Next
            Col.Add(V)
        Next
        Return Col
    End Function

    ''' <summary>The gross-wage data types (bltypes.txt) valid in the year, as the row set "BL-Types".</summary>
    Public Function BlTypesRowSet(ByVal Customer As String, ByVal Year As Integer) As KsDataRowSet
        Dim Rs As New KsDataRowSet With {.RowSetName = "BL-Types"}
        For Each R As DataRecord In SharedRows("bltypes.txt", Customer).Where(Function(x) ValidIn(x, Year))
            Dim T As New BruttoLohn.QuavitoBlItemType With {.ID = R.ID, .Bez = R("name"), .UseInteger = R.Bool("int"), .UseMoney = R.Bool("money"),
                .UseDateStart = R.Bool("datestart"), .UseDateEnd = R.Bool("dateend"), .UseString = R.Bool("string"), .UseBoolean = R.Bool("bool"),
                .NotBefore = R.Dat("from"), .NotAfter = R.Dat("upto")}
            Dim Row As KsDataRow = T.ToKsRow(True)
            Row.RowNumber = Rs.RowCount + 1
            Rs.AddRow(Row)
        Next
        Return Rs
    End Function

    ''' <summary>The customer's gross-wage base data (blbase.txt: surcharges) valid in the year, as the row set "BL-Data".</summary>
    Public Function BlBaseRowSet(ByVal Customer As String, ByVal Year As Integer) As KsDataRowSet
        Dim Rs As New KsDataRowSet With {.RowSetName = "BL-Data"}
        For Each R As DataRecord In DataStore.Table("blbase.txt").OfCustomer(Customer).Where(Function(x) ValidIn(x, Year))
            Dim D As New BruttoLohn.QuavitoBlAddData With {.Von = R.Dat("from"), .Bis = R.Dat("upto"), .ZuschlagNacht = R.Dec("night"),
                .ZuschlagNachtErh = R.Dec("nightext"), .ZuschlagSonn = R.Dec("sunday"), .ZuschlagFeiert = R.Dec("holiday"),
                .ZuschlagWeihn = R.Dec("xmas"), .MaxPrzSum = R.Dec("maxsum")}
            Dim Row As KsDataRow = D.ToKsRow(True)
            Row.RowNumber = Rs.RowCount + 1
            Rs.AddRow(Row)
        Next
        Return Rs
    End Function

#End Region

#Region " Appointments "

    ''' <summary>
    ''' The current appointments as the row set "DateEntries" (the fields DateFzgPersItem.FromDataRow reads): those of
    ''' appointments.txt still to handle whose warning time (yellow .. due) touches the work year, of the vehicle asked
    ''' (0: all), due from StartDate on; for one driver (PersID, his "Termine" tab) all of his, whatever their year or
    ''' flag, so that a save of his slots keeps them. WithEmpty adds those without a due date. WithBirth adds the
    ''' birthdays (TermIDX -1) of the year's drivers that fall within the next 30 days. The target is the driver's name
    ''' or the vehicle's plate.
    ''' </summary>
    Public Function AppointmentsRowSet(ByVal Customer As String, ByVal Year As Integer, ByVal PersID As Integer, ByVal FzgID As Integer,
                                       ByVal StartDate As Date, ByVal WithEmpty As Boolean, ByVal WithBirth As Boolean) As KsDataRowSet
        Dim Rs As New KsDataRowSet With {.RowSetName = "DateEntries"}
        For Each R As DataRecord In DataStore.Table("appointments.txt").OfCustomer(Customer)
            If (PersID = 0 AndAlso Not R.Bool("toedit")) OrElse (PersID > 0 AndAlso R.Int("driver") <> PersID) OrElse (FzgID > 0 AndAlso R.Int("vehicle") <> FzgID) Then Continue For
            If R("due").Length = 0 Then
                If Not WithEmpty Then Continue For
            ElseIf R.Dat("due") < StartDate OrElse (PersID = 0 AndAlso (R.Dat("due") < New Date(Year, 1, 1) OrElse R.Dat("warnyellow") > New Date(Year, 12, 31))) Then
                Continue For
            End If
            Dim Target As String = R("target")
            Dim Drv As DataRecord = DataStore.Table("drivers.txt").Find(Customer, R.Int("driver"))
            Dim Veh As DataRecord = DataStore.Table("vehicles.txt").Find(Customer, R.Int("vehicle"))
            If Drv IsNot Nothing Then Target = DriverName(Drv) Else If Veh IsNot Nothing Then Target = Veh("plate")
            AddAppointment(Rs, R.ID, R.Int("driver"), R.Int("vehicle"), Target, R.Int("typeidx"), R("name"), R.Dat("due"), R.Dat("warnyellow"), R.Dat("warnred"))
        Next
        If WithBirth Then
            For Each D As DataRecord In Drivers(Customer, Year)
                If PersID > 0 AndAlso D.ID <> PersID OrElse D("birth").Length = 0 Then Continue For
                Dim B As Date = D.Dat("birth")
                Dim BDay As New Date(Year, B.Month, If(B.Month = 2 AndAlso B.Day = 29 AndAlso Not Date.IsLeapYear(Year), 28, B.Day))
                If BDay < Today OrElse BDay > Today.AddDays(30) Then Continue For
                AddAppointment(Rs, 0, D.ID, 0, DriverName(D), -1, "Geburtstag", BDay, BDay.AddDays(-14), BDay.AddDays(-3))
            Next
        End If
        Return Rs
    End Function

    Private Sub AddAppointment(ByVal Rs As KsDataRowSet, ByVal ID As Integer, ByVal PersID As Integer, ByVal FzgID As Integer, ByVal Target As String,
                               ByVal TypeIdx As Integer, ByVal Name As String, ByVal Due As Date, ByVal Yellow As Date, ByVal Red As Date)
        With NewRow(Rs)
            .AddField("ID", ID)
            .AddField("PersID", PersID)
            .AddField("FzgID", FzgID)
            .AddField("ZielBez", Target)
            .AddField("TermIDX", TypeIdx)
            .AddField("Bez", Name)
            .AddField("Ablauf", Due)
            .AddField("WarnGelb", Yellow)
            .AddField("WarnRot", Red)
            .AddField("ToEdit", TypeIdx >= 100) ' the name of the fixed slots 1 to 3 (and of birthdays) is not edited
        End With
    End Sub

#End Region

#Region " Communication data, password "

    ''' <summary>The customer's communication entries (comms.txt) as TmxCommItem rows (fields CommTypeId, CommData, …).</summary>
    Public Function CommsRowSet(ByVal Customer As String) As KsDataRowSet
        Dim Rs As New KsDataRowSet With {.RowSetName = "CommList"}
        Dim Cust As DataRecord = CustomerRecord(Customer)
        Dim Types As List(Of DataRecord) = SharedRows("commtypes.txt", Customer)
        For Each R As DataRecord In DataStore.Table("comms.txt").OfCustomer(Customer)
            Dim T As DataRecord = Types.FirstOrDefault(Function(x) x.ID = R.Int("commtype"))
            Dim Itm As New Weltenor.Common.DataAcc.DataTransportClasses.Personal.TmxCommItem(If(Cust Is Nothing, 0, Cust.ID)) With {.IDint32 = R.ID, .CommTypeID = R.Int("commtype"),
                .EntryName = R("entryname"), .CommData = R("data"), .CommTypeBez = If(T Is Nothing, R("title"), T("name"))}
            Itm.GetKsRowData(NewRow(Rs))
        Next
        Return Rs
    End Function

    ''' <summary>
    ''' SetCommData: the rows of "WriteData" (a row set as ucCltComms sends it): ID -1 adds an entry, another ID
    ''' changes the customer's entry, an empty CommData removes it. An unknown ID or type is refused.
    ''' </summary>
    Private Sub SetCommData(ByVal Rq As DataRequest)
        Dim Rs As New KsDataRowSet
        Dim Comms As DataFile = DataStore.Table("comms.txt")
        If Not Rs.FromDataLine(Rq.Params.ParamByName("WriteData").String) OrElse Rs.RowCount = 0 Then
            Rq.Fail(1400, "Daten nicht gespeichert", "Die Kommunikationsdaten konnten nicht gelesen werden.") : Return
        End If
        For i As Integer = 1 To Rs.RowCount
            Dim Row As KsDataRow = Rs.Row(i)
            Dim ID As Integer = Row.Field("ID").GetInt32
            Dim Rec As DataRecord = If(ID > 0, Comms.Find(Rq.Customer, ID), Nothing)
            Dim TypeID As Integer = If(Row.ContainsField("CommTypeID"), Row.Field("CommTypeID").GetInt32, If(Rec Is Nothing, 0, Rec.Int("commtype")))
            If (ID > 0 AndAlso Rec Is Nothing) OrElse Not SharedRows("commtypes.txt", Rq.Customer).Any(Function(t) t.ID = TypeID) Then
                Rq.Fail(1404, "Daten nicht gespeichert", "Diesen Eintrag der Kommunikationsdaten gibt es nicht.") : Return
            End If
        Next
        For i As Integer = 1 To Rs.RowCount
            Dim Row As KsDataRow = Rs.Row(i)
            Dim ID As Integer = Row.Field("ID").GetInt32
            Dim Data As String = Row.Field("CommData").GetString.Trim
            Dim Rec As DataRecord = If(ID > 0, Comms.Find(Rq.Customer, ID), Nothing)
            If Data.Length = 0 Then
                If Rec IsNot Nothing Then Comms.Rows.Remove(Rec)
                Continue For
            End If
            If Rec Is Nothing Then
                Rec = Comms.AddNew(Rq.Customer)
                Rec("commtype") = Row.Field("CommTypeID").GetInt32.ToString
                Rec("entryname") = Row.Field("EntryName").GetString
            End If
            Rec("data") = Data
        Next
        Comms.Save()
        Rq.AnswerAsTask("TmxOk", Encoding.ASCII.GetBytes("ok"), QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
    End Sub

    ''' <summary>
    ''' NewPwd: the new password hash ("NewHash", as the client's GenPwdHsh makes it) becomes the user's in users.txt;
    ''' from now on the user logs in with the new password only (the answer is still encrypted with the old one).
    ''' </summary>
    Private Sub NewPwd(ByVal Rq As DataRequest)
        Dim Hash As String = Rq.Params.ParamByName("NewHash").String.Trim
        Dim Bytes As Byte() = Nothing
        Try
            Bytes = Convert.FromBase64String(Hash)
        Catch ex As FormatException
        End Try
        If Bytes Is Nothing OrElse Bytes.Length <> 20 Then
            Rq.Fail(1400, "Passwort nicht geändert", "Das neue Passwort wurde nicht übermittelt.") : Return
        End If
        Rq.Usr.PwdHash = Hash
        Rq.Usr.Record("pwdhash") = Hash
        Rq.Usr.Record.File.Save()
        Rq.Answer("TmxOk", "ok")
    End Sub

#End Region

End Module
