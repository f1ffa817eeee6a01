' Loads one shift of a shift list into this user control and turns its trips and booked items into
' two editable grids, a fare list (lvwSelFare) and a cost list (LvwSelKst). SetShiftData is the
' entry point: it picks the current shift, updates the header label, the navigation button and the
' traffic-light image, clears _StornoCol, and then calls FillFareList before FillBookItems. That
' order matters because FillBookItems finds a booked item's trip row by scanning the rows
' FillFareList has just built. GetBookTypeID derives a booking type from the flags in a fare row.
' SetCostDataToBookItem copies a cost row's serialized data into a book item and wraps it in a
' fresh one-item collection.
Option Explicit On
Option Strict On

Imports System.IO

Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses

Partial Public Class ucShtDta2
    Inherits System.Windows.Forms.UserControl
    Implements IQuavitoGuiBaseMemberOld

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Fills BkItm from the cost row and hands it back in a new ResultColl. It returns False when
    ''' no VAT entry exists for the shift's start date, when Row.Tag is not a serialized string, or
    ''' when any step throws. BkItm, Sht, Trip and ResultColl are passed ByRef, so the caller sees
    ''' the replaced collection. Trip and ArtID take no part beyond the ArtID &gt; -2 test.
    ''' </summary>
    Private Function SetCostDataToBookItem(ByVal ArtID As Integer, _
                                           ByVal Row As QuavitoCcListRow, _
                                           ByRef BkItm As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem, _
                                           ByRef Sht As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountItemExt01, _
                                           ByRef Trip As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem, _
                                           ByRef ResultColl As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol, _
                                           ByVal VATs As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol) As Boolean

        Dim stornoOPP As String

        Try

            ' The result starts as True, and every early exit and the Catch set it to False. A
            ' caller can therefore treat True as meaning BkItm and ResultColl were fully set.
            SetCostDataToBookItem = True

            ' The VAT lookup is keyed on the shift's start date, not on any trip date. A missing
            ' entry stops processing before BkItm is touched.
            Dim VAT As Weltenor.Common.DataAcc.DataTransportClasses.Misc.QuavitoVatDataItem = VATs.GetVatItemForDate(Sht.StartDate)

            If VAT Is Nothing Then
                Return False
            End If

            Dim RowData As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem
            ' The cost row carries its book-item data as a serialized string in Tag. Any other Tag
            ' type ends the method with False, and BkItm is left unchanged.
            If TypeOf Row.Tag Is String Then
                RowData = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem.Deserial(CStr(Row.Tag))
            Else
                Return False
            End If

            ' A new GUID becomes the RelationID of the storno counterpart, so each call links its
            ' counterpart under a fresh key.
            stornoOPP = Guid.NewGuid.ToString
            Dim stornoBi As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing

            Dim StornoArt As New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem
            Dim Storno = False

            ' Shift-related fields (date, shift AddData in "mixed" format) are filled only when
            ' ArtID is -1 or greater. For ArtID -2 or lower, BkItm keeps whatever Date and AddData
            ' the caller already set.
            If ArtID > -2 Then

                BkItm.Date = Sht.StartDate
                BkItm.Amount = RowData.Amount

                Dim AddDataRelShift As New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoBookItemAddDataRelatedShift(Sht)
                BkItm.AddData = AddDataRelShift.ToDataLine(True)
                BkItm.AddDataFmt = "mixed"

                '------------------------------------------
                'BB
                'prepare  second part of storno from and 
                'do this step befor processing current BkItm
                'because in BkItm udt3 its stornooppID will be
                'available only after saving to database
                '
                With StornoArt
                    ' The counterpart mirrors BkItm's amount with quantity 1 and multiplier -1, so
                    ' price times quantity times multiplier is the negated amount. Its data type
                    ' 1300 is one of the types FillBookItems routes to the fare list.
                    .RelationID = stornoOPP
                    .Date = Sht.StartDate
                    .Amount = BkItm.Amount
                    .fkDataTypeID = 1300
                    .BasePrice = .Amount
                    .Quantity = 1
                    .Multiplier = -1
                End With
                'BE----------------------------------------

            End If

            ' These values from the deserialized row overwrite BkItm in every case, including the
            ' Amount already set above. The row data therefore always wins for price, VAT rate,
            ' quantity and labelling.
            With BkItm
                .Amount = RowData.Amount
                .fkDataTypeID = RowData.fkDataTypeID
                .VatIDX = RowData.VatIDX
                .VATRate = RowData.VATRate
                .BasePrice = RowData.BasePrice
                .Quantity = RowData.Quantity
                .QuantityUnit = RowData.QuantityUnit
                .Multiplier = RowData.Multiplier
                .Labelling = RowData.Labelling
            End With

            ' A new collection always replaces whatever the caller passed in. On success it holds
            ' exactly one item, BkItm, in both branches below.
            ResultColl = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol(Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol.TmxBookItemColMode.IsMinTmp)

            If ArtID > -2 Then
                With BkItm
                    ' VAT is taken out of a gross amount: VAT = Amount − Amount/(100+rate)·100,
                    ' rounded to cents. Example: Amount 119, rate 19 gives 119 − 100 = 19.00.
                    ' Amount 10.70, rate 7 gives 10.70 − 10.00 = 0.70.
                    .VAT = Math.Round((.Amount - ((.Amount / (100 + .VATRate)) * 100)), 2)
                End With

                ResultColl.Add(BkItm)

            Else

                'no need here in data in AddData für specialBook (Storno)
                'discard all, only ArtID is needed and fkStornoID
                ResultColl.Add(BkItm)

            End If

        Catch ex As Exception
            SetCostDataToBookItem = False
        End Try

    End Function
    ''' <summary>
    ''' Maps a payment-type ID to its German display text. IDs 0 to 9 each have a label, and any
    ''' other value yields "nicht hinterlegt". ID 0 ("bar") and ID 9 ("unbar sonstiges") are the
    ''' ZahlartID values that GetBookTypeID assigns.
    ''' </summary>
    Private Function GetTextOfPaymTypeID(ByVal ID As Integer) As String
        '''<summary>Ermittlung des Textes für Payment-Art (Zahlart) aus
        ''' der ID
        ''' </summary>

        Select Case ID
            Case 0
                GetTextOfPaymTypeID = "bar"
            Case 1
                GetTextOfPaymTypeID = "EC-Karte"
            Case 2
                GetTextOfPaymTypeID = "Kreditkarte sonstige"
            Case 3
                GetTextOfPaymTypeID = "Kreditkarte American Express"
            Case 4
                GetTextOfPaymTypeID = "Kreditkarte Visa"
            Case 5
                GetTextOfPaymTypeID = "Kreditkarte Master Card"
            Case 6
                GetTextOfPaymTypeID = "Zentralenscheck"
            Case 7
                GetTextOfPaymTypeID = "Firmenscheck"
            Case 8
                GetTextOfPaymTypeID = "Krankentransportschein"
            Case 9
                GetTextOfPaymTypeID = "unbar sonstiges"
            Case Else
                GetTextOfPaymTypeID = "nicht hinterlegt"
        End Select

    End Function
    ''' <summary>
    ''' Returns a booking type for a fare row. A special-book line stored in the row's "ADD" cell
    ''' takes precedence. Without one, the type comes from the row's check cells and the trip's
    ''' VatIDX. The result stays -1 when nothing matches.
    ''' </summary>
    Private Function GetBookTypeID(ByVal Row As QuavitoCcListRow) As Integer
        '''<summary>Ermittlung der Buchung-Art (BuchText) aus Richtung des 
        ''' aktuellen fahrers (Chief - ja/nein), Zahlart und Bezahlstatus
        ''' (bar oder unbar (der ausgewählten Fahrt)
        ''' </summary>

        '--------------------------------------------------------
        'first try for special book line (storno)
        '
        Dim BookTypeID As Integer = -1
        Dim bkSpecDta As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
        bkSpecDta = Nothing
        ' The ADD cell's Tag is read line by line until ReadLine returns Nothing, and empty lines
        ' are skipped. The prefix test ignores case. Each matching line replaces bkSpecDta, so the
        ' last matching line wins.
        If TypeOf Row.ListItem("ADD").Tag Is String Then

            Dim rdr As New StringReader(CStr(Row.ListItem("ADD").Tag))
            Dim dataline As String = Nothing

            Do
                dataline = rdr.ReadLine()
                If Not String.IsNullOrEmpty(dataline) Then
                    If dataline.ToLower.StartsWith("BkDtaSpecial_v01:".ToLower) Then
                        bkSpecDta = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                        bkSpecDta.FromDataLine(dataline)
                    End If
                End If
            Loop While Not dataline Is Nothing

        End If

        If Not bkSpecDta Is Nothing Then

            ' A stored special line supplies the type directly. Only type 5 changes, becoming 50
            ' when M07 is checked. Every other listed case, and any unlisted value, is returned as
            ' stored.
            BookTypeID = bkSpecDta.ArtIDx

            Select Case BookTypeID

                Case 0
                Case 1
                Case 2
                Case 3
                Case 4
                Case 5
                    If Row.ListItem("M07").Checked Then BookTypeID = 50

                Case 6
                Case 7
                Case 8
                Case 9
                Case 10
                Case 11
                Case 12
                Case 13
                Case 14


                Case 50
            End Select


        Else
            '--------------------------------------------------------
            'storno
            '
            If Row.ListItem("failure").Checked Then
                ' A checked "failure" cell short-circuits everything else and returns 0 without
                ' looking at the trip.
                BookTypeID = 0
                Exit Function
            End If

            Dim TripDta As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem = Nothing

            Try
                ' Row.Tag holds the trip object that FillFareList stored. If the cast fails, the
                ' trip is Nothing, and only the B19 and M00 checks below can still set a type.
                TripDta = CType(Row.Tag, Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem)
            Catch ex As Exception
                TripDta = Nothing
            End Try

            ' B19 takes precedence over every other flag, because all the remaining checks sit in
            ' the Else branch.
            If Row.ListItem("B19").Checked Then
                'mitwagenfahrt
                BookTypeID = 1
                bkSpecDta = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                With bkSpecDta
                    .ArtIDx = 1
                    .BuchText = "Botenfahrt lt. Taxameter"
                    If Not TripDta Is Nothing Then .FhtLength = TripDta.kmOcc
                    If Row.ListItem("UB").Checked Then
                        .ZahlartID = 9
                    Else
                        .ZahlartID = 0
                    End If
                End With

            Else

                ' M00 sets 11, but with a trip present the M19 and M07 checks below run afterwards
                ' and can overwrite it.
                If Row.ListItem("M00").Checked Then
                    'Behindertenfahrt
                    BookTypeID = 11
                    bkSpecDta = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                    With bkSpecDta
                        .ArtIDx = 11
                        .BuchText = "Behindertenfahrt lt. Taxameter"
                        If Not TripDta Is Nothing Then .FhtLength = TripDta.kmOcc
                        If Row.ListItem("UB").Checked Then
                            .ZahlartID = 9
                        Else
                            .ZahlartID = 0
                        End If
                    End With

                End If

                If Not TripDta Is Nothing Then
                    If Row.ListItem("M19").Checked Then
                        'personenfahrt
                        If Not TripDta.VatIDX = 1 Then
                            BookTypeID = 52
                            bkSpecDta = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                            With bkSpecDta
                                .ArtIDx = 52
                                .BuchText = "Personenfahrt lt. Taxameter volle MwSt."
                                If Not TripDta Is Nothing Then .FhtLength = TripDta.kmOcc
                                If Row.ListItem("UB").Checked Then
                                    .ZahlartID = 9
                                Else
                                    .ZahlartID = 0
                                End If
                            End With

                        Else
                            BookTypeID = 5
                            bkSpecDta = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                            With bkSpecDta
                                .ArtIDx = 5
                                .BuchText = "Personenfahrt lt. Taxameter volle MwSt."
                                If Not TripDta Is Nothing Then .FhtLength = TripDta.kmOcc
                                If Row.ListItem("UB").Checked Then
                                    .ZahlartID = 9
                                Else
                                    .ZahlartID = 0
                                End If
                            End With

                        End If
                    End If

                    ' Unlike the checks above, these two M07 tests both run, so the later one
                    ' wins. Example: M07 and UB checked, VatIDX 1 gives 3 and then 50. The same
                    ' flags with VatIDX 2 stay at 3.
                    If Row.ListItem("M07").Checked And Row.ListItem("UB").Checked Then

                        BookTypeID = 3
                        bkSpecDta = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                        With bkSpecDta
                            .ArtIDx = 3
                            .BuchText = "Personenfahrt lt. Taxameter unbar"
                            If Not TripDta Is Nothing Then .FhtLength = TripDta.kmOcc
                            .ZahlartID = 9
                        End With

                    End If


                    ' TripDta cannot be Nothing here because of the enclosing test. VB's And
                    ' evaluates both operands, so the VatIDX read always happens.
                    If Row.ListItem("M07").Checked And Not TripDta.VatIDX = 2 Then
                        BookTypeID = 50
                        bkSpecDta = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                        With bkSpecDta
                            .ArtIDx = 3
                            .BuchText = "Personenfahrt lt. Taxameter"
                            If Not TripDta Is Nothing Then .FhtLength = TripDta.kmOcc
                            If Row.ListItem("UB").Checked Then
                                .ZahlartID = 9
                            Else
                                .ZahlartID = 0
                            End If
                        End With

                    End If

                End If
            End If
        End If

        ' Only the numeric type leaves this method. The TmxSpecialBookData objects built in the
        ' branches stay local.
        Return BookTypeID

    End Function
    ''' <summary>
    ''' Makes the shift at zero-based index ShtNr the current shift. When that entry is not a
    ''' TmxShiftAccountItemExt01, or the lookup throws, _ShiftCrnt becomes Nothing. In that case the
    ''' label, button and both lists keep their previous contents.
    ''' </summary>
    Private Sub SetShiftData(ByVal ShtNr As Integer)

        Try
            If TypeOf _ShiftList.Item(ShtNr) Is _
                        Weltenor.Common.DataAcc.DataTransportClasses. _
                        ShiftTripMovement.TmxShiftAccountItemExt01 Then

                _ShiftCrnt = DirectCast( _
                 _ShiftList.Item(ShtNr), _
                 Weltenor.Common.DataAcc.DataTransportClasses. _
                 ShiftTripMovement.TmxShiftAccountItemExt01)

            Else
                _ShiftCrnt = Nothing
            End If

        Catch ex As Exception
            _ShiftCrnt = Nothing
        End Try

        If Not IsNothing(_ShiftCrnt) Then
            ' The chief state is looked up for the shift's start date, so the same person can
            ' differ between shifts.
            _DrvIsChief = _PersAddData.GetStateOfChiefAtDate(_ShiftCrnt.StartDate)

            ' The label shows a one-based shift number, the shift's start and end time, the
            ' taximeter turnover, the surcharge and their sum, formatted with two decimals and a
            ' euro sign.
            lblShtInfo.Text = _
                                "Schicht " & _
                                 (ShtNr + 1).ToString & _
                                " vom " & _
                                 _ShiftCrnt.StartDate.ToString("dd/MM HH:mm") & _
                                " bis zum " & _
                                 _ShiftCrnt.EndDate.ToString("dd/MM HH:mm") & _
                                 ", Umsatz lt. Taxameter: " & _
                                 _ShiftCrnt.TaxamTurnOver.ToString("#,##0.00\ \€") & _
                                 vbCrLf & "Zuschläge: " & _
                                 _ShiftCrnt.TaxamSurCharge.ToString("#,##0.00\ \€") & _
                                 vbCrLf & "Summe: " & _
                                (_ShiftCrnt.TaxamTurnOver + _
                                 _ShiftCrnt.TaxamSurCharge).ToString("#,##0.00\ \€")

            '---------------------------------------------
            'BB neu 20090131 
            'oberfläche anpassen (das nächsten button muß unbedingt
            'das speichern auslösen
            If (ShtNr + 1) >= _ShiftList.Count Then
                'letzte Schicht
                quavitoNavNext.Text = "Speichern & weiter"
            Else
                ' On any shift except the last, the button shows the next one-based number over
                ' the total. Example: ShtNr 0 with 3 shifts gives "nächste  (2/3)".
                quavitoNavNext.Text = "nächste  (" & (ShtNr + 2).ToString & "/" & _ShiftList.Count.ToString & ")"
            End If

            '------------------------------------------------

            Dim KmToRate As Decimal = _
                _PersAddData.GetKmToRateAtDate(_ShiftCrnt.StartDate)

            ' The traffic light compares turnover per shift kilometre against a per-person rate
            ' for the start date.
            Dim ShiftTaxamTurnOver As Decimal = _
                _ShiftCrnt.GetTotalTurnover

            Dim KmAvg As Decimal = 0D

            ' The zero checks prevent a division by zero. A rate of 0 or less, or no turnover or
            ' kilometres, always gives green.
            If KmToRate > 0 And _
               ShiftTaxamTurnOver <> 0 And _
               _ShiftCrnt.ShiftKmTotal <> 0 Then
                ' Example: turnover 300 over 200 km is 1.5 per km. Against a rate of 1.6 that
                ' shows orange, and against a rate of 1.5 it shows green.
                KmAvg = ShiftTaxamTurnOver / _ShiftCrnt.ShiftKmTotal

                If KmAvg < KmToRate Then
                    picState.Image = My.Resources.ampel_icon_orange
                Else
                    picState.Image = My.Resources.ampel_icon_gruen
                End If

            Else
                picState.Image = My.Resources.ampel_icon_gruen
            End If

            ' _StornoCol is emptied before the lists are rebuilt, so the removal pass at the end
            ' of FillBookItems sees only entries added after this point.
            _StornoCol.Clear()
            FillFareList()
            FillBookItems()


        End If

    End Sub
    ''' <summary>
    ''' Rebuilds the fare grid with one row per trip of the current shift. Each row's Tag is its
    ''' trip object, which FillBookItems and GetBookTypeID read back.
    ''' </summary>
    Private Sub FillFareList()
        '''<summary>auff Basis der Daten des aktuellen Triebs
        ''' fülloen.fuelln der TripList mit halbverarbeiteten Daten (Instanzen
        ''' der Klasse QuavitoTripItem
        ''' </summary>

        lvwSelFare.Rows.Clear()

        If Not _ShiftCrnt Is Nothing Then
            Dim ItmBr As QuavitoCcListItem = Nothing
            Dim RowTrip As QuavitoCcListRow = Nothing


            If TypeOf _ShiftCrnt Is _
                      Weltenor.Common.DataAcc.DataTransportClasses. _
                      ShiftTripMovement.TmxShiftAccountItemExt01 Then
                Dim RowCount As Integer = 0


            End If

            For Each Tr As Weltenor.Common.DataAcc.DataTransportClasses. _
                           ShiftTripMovement.QuavitoTripItem In _
                           _ShiftCrnt.Trips

                ' Each row starts as a "Normalfahrt" row with the trip start and the sum of price
                ' and tip. The amount cell that follows is unchecked and keeps the
                ' QuavitoAmountData in its Tag.
                RowTrip = lvwSelFare.Rows.Add()
                RowTrip.Tag = Tr


                RowTrip.Add("Normalfahrt")

                RowTrip.Add(Tr.Start)
                Dim TripAmount As New QuavitoAmountData(Tr.Price, Tr.Tip)

                RowTrip.Add(TripAmount.Sum)
                ItmBr = RowTrip.Add(String.Empty, False)
                ItmBr.Tag = TripAmount

                ' Three check cells follow, and VatIDX picks which one is pre-checked: 2 checks
                ' the first, 1 the second, and 0 or 4 the third. Any other VatIDX adds none of the
                ' three, so that row has three fewer cells.
                Select Case Tr.VatIDX
                    Case 0, 4
                        RowTrip.Add(String.Empty, False)
                        RowTrip.Add(String.Empty, False)
                        RowTrip.Add(String.Empty, True)
                    Case 1
                        RowTrip.Add(String.Empty, False)
                        RowTrip.Add(String.Empty, True)
                        RowTrip.Add(String.Empty, False)
                    Case 2
                        RowTrip.Add(String.Empty, True)
                        RowTrip.Add(String.Empty, False)
                        RowTrip.Add(String.Empty, False)
                End Select

                ' Two unchecked cells and the text "keine" close every row, whatever its VatIDX.
                RowTrip.Add(String.Empty, False)
                RowTrip.Add(String.Empty, False)
                RowTrip.Add("keine")

            Next

            ' The list scrolls so the last edited trip row appears cDspFareLines rows below the
            ' top. -1 is used when no row was edited.
            If _LastEditTripRow > -1 Then
                lvwSelFare.DisplayFromIndex = _LastEditTripRow - cDspFareLines
            Else
                lvwSelFare.DisplayFromIndex = -1
            End If


        End If

        lvwSelFare.Refresh()

    End Sub
    ''' <summary>
    ''' Rebuilds the cost grid from the current shift's booked items. Depending on its data type,
    ''' each item is sent either to the cost list or to a fare row. Afterwards, rows matching
    ''' collected storno items are removed. _ShiftCrnt must not be Nothing; SetShiftData checks this
    ''' before calling.
    ''' </summary>
    Private Sub FillBookItems()
        '''<summary>Auffüllen der Lister der TripCost (LvwSelKst)
        ''' auf Basis der aktuellen Schicht
        ''' </summary>

        _IsEditMode = _ShiftCrnt.BookItemCol.Count > 0

        LvwSelKst.Rows.Clear()
        Dim Row As QuavitoCcListRow = Nothing

        For Each ItmBkItm As Weltenor.Common.DataAcc.DataTransportClasses. _
                            ShiftTripMovement.QuavitoShiftAddBookItem In _
                             _ShiftCrnt.BookItemCol

            Dim AddData As New Weltenor.Common.DataAcc.DataTransportClasses. _
                               ShiftTripMovement.QuavitoBookItemAddDataRelatedTrip

            Row = Nothing

            ' The item's AddData is parsed as trip-related data. When that succeeds, the fare row
            ' whose trip IDint32 equals the stored TripID is looked up. Rows whose Tag is not a
            ' trip throw in the cast and are skipped.
            If Not AddData.FromDataLine(ItmBkItm.AddData) Then
                AddData = Nothing
            Else
                'die fahrt finden, falls vorhanden
                For Each RwFr As QuavitoCcListRow In lvwSelFare.Rows
                    Try
                        If DirectCast(RwFr.Tag,  _
                           Weltenor.Common.DataAcc.DataTransportClasses. _
                           ShiftTripMovement.QuavitoTripItem). _
                                IDint32 = AddData.TripID Then
                            Row = RwFr
                            Exit For
                        End If
                    Catch ex As Exception


                    End Try

                Next

            End If

            '''<summary>jede Kostenzeile einfügen, ausgenommen spezielle
            ''' stornos (z.Z. nur Rabatt ...)
            ''' </summary>

            Try



                ' The data type decides the target list. 1120–1122, 1200–1299 and 1600–1699 go to
                ' the cost list. 1140–1142 and 1300 go to the fare list, with a fallback trip
                ' search. All other types go to the fare list with whatever row was found,
                ' possibly Nothing.
                Select Case ItmBkItm.fkDataTypeID

                    Case 1120 To 1122, 1200 To 1299, 1600 To 1699
                        'costen

                        SetCostListEdtData(ItmBkItm)

                    Case 1140 To 1142, 1300
                        'fehlbuchung

                        If Row Is Nothing Then

                            'falls tripdaten verlorengegangen sind
                            If Row Is Nothing And _
                               Not String.IsNullOrEmpty(ItmBkItm.RelationID) Then

                                ' When the trip row could not be found, a partner item is searched
                                ' whose RelationID is "!=>" followed by this item's RelationID.
                                ' That partner's AddData is then used to locate the trip row.
                                Dim TripRel As String = _
                                    "!=>" & ItmBkItm.RelationID

                                Dim bkItmReltrip As _
                                Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem = Nothing

                                ' BookItemCol is indexed from 1 to Count here. The search stops at
                                ' the first item whose RelationID matches, even if its AddData
                                ' fails to parse and no row is found.
                                For i As Integer = 1 To _ShiftCrnt.BookItemCol.Count
                                    bkItmReltrip = _ShiftCrnt.BookItemCol.Item(i)
                                    If bkItmReltrip.RelationID = TripRel Then
                                        'die addData parsen und tripID finden
                                        Dim addReltrip As New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoBookItemAddDataRelatedTrip
                                        If addReltrip.FromDataLine(bkItmReltrip.AddData) Then
                                            'die row der fahrt dazu holen (zum gebe ich gleich wieder 
                                            'zurück ....
                                            For Each Rw As QuavitoCcListRow In lvwSelFare.Rows
                                                Try
                                                    If DirectCast(Rw.Tag,  _
                                                       Weltenor.Common.DataAcc.DataTransportClasses. _
                                                       ShiftTripMovement.QuavitoTripItem). _
                                                            IDint32 = addReltrip.TripID Then
                                                        Row = Rw
                                                        Exit For
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            Next

                                        End If

                                        Exit For

                                    End If
                                Next


                            End If

                        End If

                        ' Row may still be Nothing here, and it is passed on as it is.
                        SetFareListEdtData(Row, ItmBkItm)

                    Case Else

                        'mögliche unstimmigkeit beheben:
                        'fahren mit OCC und tatsächlicher FHT laufen oft auseinander
                        'daher hier nachberechnen:
                        SetFareListEdtData(Row, ItmBkItm)


                End Select

            Catch ex As Exception

            End Try


        Next

        '''<summary>
        ''' Einträge die stornierten bookitems entsprechen, aus der liste entfernen
        ''' </summary>

        Try

            ' Each storno item removes at most one row. The fare list is tried first, and the cost
            ' list only when no fare row carries a book item whose IDint32 equals the storno's
            ' fkStornoID.
            Dim RowFound As Boolean = False

            For Each sto As Weltenor.Common.DataAcc.DataTransportClasses. _
                            ShiftTripMovement.QuavitoShiftAddBookItem In _StornoCol
                '-------------------------------------------------------
                'BB
                'Snow-Leopard-Bug: falls mehr als ein storno für das gleiche bookitem 
                'vorliegt (was eigentlich ein fehler ist (der aber im alten system möglich war,
                'so muß auf SnowLepard dafür gesorgt werden, daß nur der erste nicht der zweite Storno
                'verarbeitet wird.
                RowFound = False
                '------------------------------------------------------
                'BE
                For Each rw As QuavitoCcListRow In lvwSelFare.Rows
                    If TypeOf rw.ListItem("betr").Tag Is Weltenor.Common.DataAcc.DataTransportClasses. _
                            ShiftTripMovement.QuavitoShiftAddBookItem Then
                        If DirectCast(rw.ListItem("betr").Tag,  _
                                Weltenor.Common.DataAcc.DataTransportClasses. _
                                ShiftTripMovement.QuavitoShiftAddBookItem). _
                                    IDint32 = sto.fkStornoID Then
                            ' Exit For right after Remove stops the For Each from continuing over
                            ' the collection it has just changed.
                            lvwSelFare.Rows.Remove(rw)
                            RowFound = True
                            Exit For
                        End If
                    End If
                Next

                If Not RowFound Then
                    'snow-Leo-bugfix Stornos für kosten bereinigen
                    'prev Stornos für die kostenzeile löschen
                    For Each rw As QuavitoCcListRow In LvwSelKst.Rows
                        If TypeOf rw.ListItem("BETR").Tag Is Weltenor.Common.DataAcc.DataTransportClasses. _
                                       ShiftTripMovement.QuavitoShiftAddBookItem Then
                            If DirectCast(rw.ListItem("BETR").Tag,  _
                                   Weltenor.Common.DataAcc.DataTransportClasses. _
                                   ShiftTripMovement.QuavitoShiftAddBookItem). _
                                       IDint32 = sto.fkStornoID Then
                                ' This mirrors the fare-list pass, using the "BETR" cell of the
                                ' cost rows.
                                LvwSelKst.Rows.Remove(rw)
                                RowFound = True
                                Exit For
                            End If
                        End If
                    Next

                End If
            Next

            If _LastEditCostRow > -1 Then
                ' The cost list scrolls so the last edited cost row sits cDspCostLines below the
                ' top, and -1 is used when none was edited.
                LvwSelKst.DisplayFromIndex = _LastEditCostRow - cDspCostLines
            Else
                LvwSelKst.DisplayFromIndex = -1

            End If
        Catch ex As Exception

        Finally

            ' The refresh runs in Finally, so the cost list is redrawn even when the removal pass
            ' throws partway.
            LvwSelKst.Refresh()

        End Try

    End Sub


End Class
