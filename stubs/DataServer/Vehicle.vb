' DataServer stand-in (not the product's server), area "Vehicle": vehicles (master data, messages, breaks, activity).
'
' Data files (the first column is the customer, see DataServer.vb):
'   vehicles.txt          id|number|plate|from|upto|make|model|district  and, appended by this area:
'                         authority (licensing authority)|tim (the TIM card's number)|timserial|timtp (its TP-ID)|certupto
'   vehicle_messages.txt  id|vehicle|type|created|text|guid|confirmed   a message of a vehicle (type 1: no data
'                         transmission, 1000: certificate expires); confirmed: when it was confirmed (empty: open)
'   vehicle_breaks.txt    id|vehicle|user|start|end|done                a break (Betriebspause); done 1: deleted
'   vehicle_events.txt    vehicle|driver|start|end|type                 taximeter events besides the shifts and trips
'                         of shifts.txt / trips.txt (type as the client's activity types: 201 pause, 212 power failure ...)
' Commands:
'   QuavitoFClt/0.6/Vehicle/Vehicle/Read     FzgID: the customer's vehicle as a VehicleInfoItem (binary serial)
'   QuavitoFClt/1.0/Vehicle/Lists/Messages   (task) row sets "Standzeit" (each vehicle's current break) and "Meldung"
'                                            (its open messages) of the customer's vehicles, or of FzgID / TimID
'   QuavitoFClt/1.0/Vehicle/Msg/Confirm      (task) HndlGUID: the open message is confirmed
'   QuavitoFClt/1.0/Vehicle/Msg/EditBreak    (task) WriteData (the break as a data row): stored, changed or deleted
'   TmxFClt/0.6/Vehicle/Lists/Activity       (tariff) each vehicle of the work year with its last activity, computed
'                                            from its shifts, trips and events of the work year
'   TmxFClt/0.6/Vehicle/Lists/ActivityData   (tariff) fkFzgID: that vehicle's shifts of the work year with their
'                                            trips and events
' An unknown vehicle, break or message and a refused change get the error answer of the calling gateway method.

Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses.Licences
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Public Module Vehicle

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case "QuavitoFClt/0.6/Vehicle/Vehicle/Read" : Read(Rq)
            Case "QuavitoFClt/1.0/Vehicle/Lists/Messages" : Messages(Rq)
            Case "QuavitoFClt/1.0/Vehicle/Msg/Confirm" : Confirm(Rq)
            Case "QuavitoFClt/1.0/Vehicle/Msg/EditBreak" : EditBreak(Rq)
            Case "TmxFClt/0.6/Vehicle/Lists/Activity", "TmxFClt/0.6/Vehicle/Lists/ActivityData"
                If Not DataStore.TariffGrantedForTests Then
                    Rq.Fail(1403, "Keine Berechtigung", "Ihr Tarif beinhaltet diese Funktion nicht.")
                ElseIf Rq.Command.EndsWith("Activity") Then
                    Activity(Rq)
                Else
                    ActivityData(Rq)
                End If
            Case Else : Return False
        End Select
        Return True
    End Function

    Private ReadOnly Property Vehicles As DataFile
        Get
            Return DataStore.Table("vehicles.txt")
        End Get
    End Property

    ''' <summary>The customer's vehicles in service in the work year.</summary>
    Private Function VehiclesOfYear(ByVal Rq As DataRequest) As List(Of DataRecord)
        Dim y As Integer = Common.WorkYear(Rq)
        Return Vehicles.OfCustomer(Rq.Customer).Where(Function(v) v.Dat("from").Year <= y AndAlso v.Dat("upto").Year >= y).ToList
    End Function

    Private Sub Read(ByVal Rq As DataRequest)
        Dim v As DataRecord = Vehicles.Find(Rq.Customer, Rq.Params.ParamByName("FzgID").Int32)
        If v Is Nothing Then
            Rq.Fail(1404, "Fahrzeug unbekannt", "Dieses Fahrzeug gibt es für Ihre Kundennummer nicht.")
            Return
        End If
        Dim itm As New TmxVehicleInfoItem With {
            .ID = v.ID, .Kennz = v("plate"), .Herst = v("make"), .FzgTyp = v("model"), .Von = v.Dat("from"), .Bis = v.Dat("upto"),
            .TimID = v.Int("tim"), .TimSerNr = v("timserial"), .TimTpID = v("timtp"), .TimTpIDNr = v.Int("tim"),
            .TimFrom = v.Dat("from"), .TimUpTo = v.Dat("upto"), .TimCertUpTo = v.Dat("certupto"),
            .LicenceID = v.ID, .LicenceNr = v.Int("number"), .LicenceLable = v("number"), .LicenceAuthority = v("authority"),
            .LicenceFrom = v.Dat("from"), .LicenceUpTo = v.Dat("upto"), .TarifDistrict = v("district")}
        Rq.AnswerBinary("VehicleInfoItemBIN", Convert.FromBase64String(itm.MyCloneStrB64))
    End Sub

    ' ---------------------------------------------------------------------------------------------------------------
    ' Messages and breaks
    ' ---------------------------------------------------------------------------------------------------------------

    Private ReadOnly Property Msgs As DataFile
        Get
            Return DataStore.Table("vehicle_messages.txt", "customer|id|vehicle|type|created|text|guid|confirmed")
        End Get
    End Property

    Private ReadOnly Property Breaks As DataFile
        Get
            Return DataStore.Table("vehicle_breaks.txt", "customer|id|vehicle|user|start|end|done")
        End Get
    End Property

    ''' <summary>The vehicle's current break: not deleted, not over, the first of them (the screen shows one).</summary>
    Private Function CurrentBreak(ByVal Customer As String, ByVal FzgID As Integer) As DataRecord
        Return Breaks.OfCustomer(Customer).Where(Function(b) b.Int("vehicle") = FzgID AndAlso Not b.Bool("done") AndAlso b.Dat("end") >= Now.Date).
            OrderBy(Function(b) b.Dat("start")).FirstOrDefault
    End Function

    Private Sub Messages(ByVal Rq As DataRequest)
        Dim FzgID As Integer = Rq.Params.ParamByName("FzgID").Int32
        Dim TimID As Integer = Rq.Params.ParamByName("TimID").Int32
        Dim Brk As New KsDataRowSet With {.RowSetName = "Standzeit"}
        Dim Msg As New KsDataRowSet With {.RowSetName = "Meldung"}
        For Each v As DataRecord In VehiclesOfYear(Rq)
            If (FzgID > 0 AndAlso v.ID <> FzgID) OrElse (TimID > 0 AndAlso v.Int("tim") <> TimID) Then Continue For
            Dim b As DataRecord = CurrentBreak(Rq.Customer, v.ID)
            If b IsNot Nothing Then Brk.AddRow(BreakRow(Brk.RowCount + 1, b, v))
            For Each m As DataRecord In Msgs.OfCustomer(Rq.Customer).Where(Function(x) x.Int("vehicle") = v.ID AndAlso x("confirmed") = String.Empty)
                Dim r As New KsDataRow(Msg.RowCount + 1)
                r.AddField("ID", m.ID)
                r.AddField("FzgID", v.ID)
                r.AddField("TimID", v.Int("tim"))
                r.AddField("CtrlTypeID", m.Int("type"))
                r.AddField("MsgDate", m.Dat("created"))
                r.AddField("MsgText", m("text"))
                r.AddField("mGUID", m("guid"))
                Msg.AddRow(r)
            Next
        Next
        Dim Lists As New KsMultiRowSetHandler
        Lists.Add(Brk)
        Lists.Add(Msg)
        Rq.AnswerAsTask("QuavitoSelItmLstBIN", DataRequest.RowSetBytes(Lists))
    End Sub

    ''' <summary>A break as the client's ucFzgStandz reads and writes it back (MakeNewRow's fields).</summary>
    Private Function BreakRow(ByVal Nr As Integer, ByVal b As DataRecord, ByVal v As DataRecord) As KsDataRow
        Dim r As New KsDataRow(Nr)
        r.AddField("ID", CLng(b.ID))
        r.AddField("CltID", -1)
        r.AddField("FzgID", v.ID)
        r.AddField("TimID", v.Int("tim"))
        r.AddField("UsrID", b.Int("user"))
        r.AddField("Start", b.Dat("start"))
        r.AddField("Ende", b.Dat("end"))
        r.AddField("Done", b.Bool("done"))
        Return r
    End Function

    ''' <summary>A changed or refused change, answered in the task as the gateway reads it ("ok" or a message).</summary>
    Private Sub AnswerChange(ByVal Rq As DataRequest, ByVal Refusal As String)
        If Refusal Is Nothing Then
            Rq.AnswerAsTask("QuavitoOk", Encoding.ASCII.GetBytes("ok"), QuavitoProgressHdlr.QuavitoPrgHdrNativeType.Binary)
        Else
            Dim Msg As New TmxMsgBoxData(Refusal, "Änderung abgelehnt", 0, False)
            Rq.AnswerAsTask("QuavitoMsg", Encoding.UTF8.GetBytes(Msg.ToDataString), QuavitoProgressHdlr.QuavitoPrgHdrNativeType.UTF8String)
        End If
    End Sub

    Private Sub Confirm(ByVal Rq As DataRequest)
        Dim Guid As String = Rq.Params.ParamByName("HndlGUID").String
        Dim m As DataRecord = Msgs.OfCustomer(Rq.Customer).FirstOrDefault(Function(x) x("guid").Equals(Guid, StringComparison.OrdinalIgnoreCase))
        If m Is Nothing OrElse m("confirmed") <> String.Empty Then
            AnswerChange(Rq, "Diese Meldung ist nicht (mehr) offen.")
            Return
        End If
        m.SetValue("confirmed", Now)
        Msgs.Save()
        AnswerChange(Rq, Nothing)
    End Sub

    Private Sub EditBreak(ByVal Rq As DataRequest)
        Dim Row As New KsDataRow
        If Not Row.FromDataLine(Rq.Params.ParamByName("WriteData").String, True) OrElse Not Row.ContainsField("FzgID") Then
            AnswerChange(Rq, "Die Betriebspause wurde nicht übermittelt.")
            Return
        End If
        Dim ID As Integer = Row("ID").GetInt32
        Dim v As DataRecord = Vehicles.Find(Rq.Customer, Row("FzgID").GetInt32)
        Dim b As DataRecord = If(ID > 0, Breaks.Find(Rq.Customer, ID), Nothing)
        Dim Start As Date = Row("Start").GetDateTime.Date, Ende As Date = Row("Ende").GetDateTime.Date
        Dim Refusal As String = Nothing
        If v Is Nothing Then
            Refusal = "Dieses Fahrzeug gibt es für Ihre Kundennummer nicht."
        ElseIf ID > 0 AndAlso (b Is Nothing OrElse b.Int("vehicle") <> v.ID OrElse b.Bool("done")) Then
            Refusal = "Diese Betriebspause gibt es nicht (mehr)."
        ElseIf Ende < Start Then
            Refusal = "Das Ende der Betriebspause liegt vor ihrem Beginn."
        ElseIf ID <= 0 AndAlso CurrentBreak(Rq.Customer, v.ID) IsNot Nothing Then
            Refusal = "Für dieses Fahrzeug ist bereits eine Betriebspause eingetragen."
        End If
        If Refusal IsNot Nothing Then
            AnswerChange(Rq, Refusal)
            Return
        End If
        If b Is Nothing Then
            b = Breaks.AddNew(Rq.Customer)
            b.SetValue("vehicle", v.ID)
        End If
        b.SetValue("user", Rq.Usr.Number)
        b.SetValue("start", Start)
        b.SetValue("end", Ende)
        b.SetValue("done", Row("Done").GetBoolean)
        Breaks.Save()
        AnswerChange(Rq, Nothing)
    End Sub

    ' ---------------------------------------------------------------------------------------------------------------
    ' Activity: the shifts (shifts.txt), their trips (trips.txt) and the events (vehicle_events.txt) of a vehicle
    ' ---------------------------------------------------------------------------------------------------------------

    ''' <summary>One thing a vehicle did: a shift's start or end, a trip, an event (type as the client's activity types).</summary>
    Private Class Act
        Public Type As Integer, Start As Date, [End] As Date, Shift As DataRecord, Driver As Integer
        Public Sub New(ByVal Type As Integer, ByVal Start As Date, ByVal [End] As Date, ByVal Shift As DataRecord, ByVal Driver As Integer)
            Me.Type = Type : Me.Start = Start : Me.End = [End] : Me.Shift = Shift : Me.Driver = Driver
        End Sub
    End Class

    Private Function DriverName(ByVal Customer As String, ByVal ID As Integer) As String
        Dim d As DataRecord = Shifts.DriverRecord(Customer, ID)
        Return If(d Is Nothing, String.Empty, Common.DriverName(d))
    End Function

    Private Function ShiftsOf(ByVal Rq As DataRequest, ByVal v As DataRecord) As List(Of DataRecord)
        Return DataStore.Table("shifts.txt").OfCustomer(Rq.Customer).Where(Function(s) s.Int("vehicle") = v.ID AndAlso s.Dat("start").Year = Common.WorkYear(Rq)).
            OrderBy(Function(s) s.Dat("start")).ToList
    End Function

    Private Function EventsOf(ByVal Rq As DataRequest, ByVal v As DataRecord) As IEnumerable(Of DataRecord)
        Return DataStore.Table("vehicle_events.txt", "customer|vehicle|driver|start|end|type").OfCustomer(Rq.Customer).
            Where(Function(e) e.Int("vehicle") = v.ID AndAlso e.Dat("start").Year = Common.WorkYear(Rq))
    End Function

    ''' <summary>Everything the vehicle did in the work year, oldest first.</summary>
    Private Function ActsOf(ByVal Rq As DataRequest, ByVal v As DataRecord) As List(Of Act)
        Dim Acts As New List(Of Act)
        For Each s As DataRecord In ShiftsOf(Rq, v)
            Acts.Add(New Act(101, s.Dat("start"), s.Dat("start"), s, s.Int("driver")))
            Acts.AddRange(Shifts.TripsOf(s).Select(Function(t) New Act(120, t.Dat("start"), t.Dat("end"), s, s.Int("driver"))))
            If s.Bool("closed") Then Acts.Add(New Act(102, s.Dat("start"), s.Dat("end"), s, s.Int("driver")))
        Next
        Acts.AddRange(EventsOf(Rq, v).Select(Function(e) New Act(e.Int("type"), e.Dat("start"), e.Dat("end"), Nothing, e.Int("driver"))))
        Return Acts.OrderBy(Function(a) a.End).ToList
    End Function

    Private Sub Activity(ByVal Rq As DataRequest)
        Dim List As New QuavitoVehicleActivityDataList
        For Each v As DataRecord In VehiclesOfYear(Rq)
            Dim a As New QuavitoVehicleActivityData With {
                .IDInt32 = v.ID, .fkTaxiID = v.ID, .LicenceID = v.Int("number"), .TraficLicence = v("plate"),
                .TimTpID = v("timtp"), .TimTpIdNr = v.Int("tim")}
            Dim Last As Act = ActsOf(Rq, v).LastOrDefault
            If Last IsNot Nothing Then
                a.DataTypeID = Last.Type
                a.Start = Last.Start
                a.End = Last.End
                a.DriverID = Last.Driver
                a.DriverName = DriverName(Rq.Customer, Last.Driver)
                If Last.Shift IsNot Nothing Then
                    Dim s As DataRecord = Last.Shift
                    a.fkRawDataStart = s.ID
                    If Last.Type <> 101 Then a.fkRawDataEnd = s.ID
                    If Last.Type = 102 Then
                        a.KmTotal = s.Dec("kmend") - s.Dec("kmstart")
                        a.KmOccupied = s.Dec("kmocc")
                        a.TurnOver = s.Dec("price") + s.Dec("surcharge")
                    End If
                End If
            End If
            List.Add(a)
        Next
        Rq.AnswerBinary("VehicleActivityDataListExt01Bin", Convert.FromBase64String(List.MyCloneStrB64))
    End Sub

    Private Sub ActivityData(ByVal Rq As DataRequest)
        Dim v As DataRecord = Vehicles.Find(Rq.Customer, Rq.Params.ParamByName("fkFzgID").Int32)
        If v Is Nothing Then
            Rq.Fail(1404, "Fahrzeug unbekannt", "Dieses Fahrzeug gibt es für Ihre Kundennummer nicht.")
            Return
        End If
        Dim Events As List(Of DataRecord) = EventsOf(Rq, v).ToList
        Dim Col As New TmxShiftCol
        For Each s As DataRecord In ShiftsOf(Rq, v)
            Dim Sh As New QuavitoShiftItem With {.IDint32 = s.ID, .fkTaxiID = v.ID, .fkPersID = s.Int("driver"), .fkRDStart = s.ID,
                .InfoDriverName = DriverName(Rq.Customer, s.Int("driver")), .VehicleInfo = v("plate") & " / " & v("number"),
                .ShiftType = s.Int("type"), .ShiftClosed = s.Bool("closed")}
            Dim Closed As Boolean = s.Bool("closed")
            Sh.StartDate.Date = s.Dat("start")
            If Closed Then
                Sh.fkRDEnd = s.ID
                Sh.EndDate.Date = s.Dat("end")
            End If
            Sh.KmTot.Start = s.Dec("kmstart")
            Sh.KmTot.End = s.Dec("kmend")
            Sh.KmTot.Difference = s.Dec("kmend") - s.Dec("kmstart")
            Sh.KmBes.Difference = s.Dec("kmocc")
            Sh.Hirings.Difference = s.Int("hirings")
            Sh.Price.Difference = s.Dec("price")
            Sh.SurCharge.Difference = s.Dec("surcharge")
            Sh.UmsU1.End = s.Dec("price") + s.Dec("surcharge")
            Dim Items As New List(Of QuavitoTripItem)
            For Each t As DataRecord In Shifts.TripsOf(s)
                Items.Add(New QuavitoTripItem With {.RdType = 120, .fkIdShift = s.ID, .fkIdTaxiID = v.ID, .fkPersID = s.Int("driver"),
                    .Start = t.Dat("start"), .End = t.Dat("end"), .kmOcc = t.Dec("kmocc"), .kmEmpty = t.Dec("kmempty"),
                    .Price = t.Dec("price"), .ScChrge = t.Dec("surcharge"), .VatRate = t.Dec("vatrate")})
            Next
            For Each e As DataRecord In Events.Where(Function(x) x.Dat("start") >= s.Dat("start") AndAlso (Not Closed OrElse x.Dat("start") <= s.Dat("end")))
                Items.Add(New QuavitoTripItem With {.RdType = e.Int("type"), .fkIdShift = s.ID, .fkIdTaxiID = v.ID, .fkPersID = e.Int("driver"),
                    .Start = e.Dat("start"), .End = e.Dat("end")})
            Next
            For Each t As QuavitoTripItem In Items.OrderBy(Function(x) x.Start)
                Sh.TripCol.Add(t)
            Next
            Col.Add(Sh)
        Next
        Rq.AnswerBinary("TmxShiftItemListBIN", Convert.FromBase64String(Col.MyCloneStrB64))
    End Sub

End Module
