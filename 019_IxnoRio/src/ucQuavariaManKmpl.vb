' Shows the booking journal of a cash account in the list lvwSel and lets the embedded input
' control ucManInpt save bookings or mark them as deleted. QuavitoInitControl must run first: it
' stores the gateway, refreshes the account and booking text lists, picks the account with ID 1,
' hands both to ucManInpt, then builds the columns and fills the list. FillList fetches the
' bookings through the gateway, computes a running balance in collection order and adds the rows
' in reverse order, with each booking object kept in its row's Tag. Save and delete events from
' ucManInpt go through BkItmChngd, which compares against those tags, and then through
' QuavariaEditItem before the list is reloaded. One result code offers to create a closure through
' MakeAccClse, and a double-click loads a plain booking back into the input control.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc

Public Class ucQuavariaManKmpl
    ''' <summary>
    ''' Every data access in this control goes through this gateway. Only QuavitoInitControl sets
    ''' it, so FillList, the event handlers and MakeAccClse all depend on that call having run
    ''' first.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess


#Region "Deklarationen allgemein"
    ''' <summary>
    ''' The cash account whose journal is shown. Its ID selects the bookings and the counter account
    ''' column, and EingSoll decides the sign of the balance and which side counts as income.
    ''' </summary>
    Private _CrntBook As QuavitoQuavariaKonto
#End Region

#Region "QuavitoInitControl"
    ''' <summary>
    ''' Returns True unless any step throws. If no cash account has ID 1, _CrntBook stays Nothing
    ''' and FillList fails on _CrntBook.ID, so the Catch returns False.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            ' The success value is set first, so only an exception reaching the Catch can turn the
            ' result into False.
            QuavitoInitControl = True

            'Grunddaten sichern
            _GtwAcc = GtwAcc

            'Kasse: die Konten- und Buchungstextlisten des Gateways laden
            _GtwAcc.RefreshQuavariaAccountLists()
            _GtwAcc.RefreshQuavariaBTextLists()
            ' Takes the first cash account with ID 1. That account is fixed for the life of the
            ' control, since nothing else assigns _CrntBook.
            For Each _b As QuavitoQuavariaKonto In _GtwAcc.ListCashAccnts
                If _b.ID = 1 Then
                    _CrntBook = _b
                    Exit For
                End If
            Next

            ' INI-String übertragen
            ucManInpt.InitLists(_GtwAcc, _CrntBook)

            'Liste initialisieren
            InitList()

            'Liste abfüllen
            FillList()

            ' Repaints once the columns and rows have been built.
            Me.Refresh()

        Catch ex As Exception
            ' Every exception is swallowed here, so a False return is the only sign of failure.
            QuavitoInitControl = False
        End Try
    End Function
#End Region

#Region "Control-Handling"

    Private Sub ucQuavariaManKmpl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
#End Region

#Region "Listenhandling"

    ''' <summary>
    ''' Builds the eight columns only while the header collection is empty, so repeat calls add
    ''' nothing. The column order has to match the order of the TmpRow.Add calls in FillList: date,
    ''' receipt, text, income, expense, balance, VAT, account. Any exception is swallowed silently.
    ''' </summary>
    Private Sub InitList()
        Dim TmpCol As QuavitoCcListColumn

        Try
            If lvwSel.Headers.Count = 0 Then
                With lvwSel
                    .ItemHeight = 20
                    .WithMouseHover = False

                    TmpCol = New QuavitoCcListColumn
                    With TmpCol
                        .ColumnWidth = 100
                        .ColumnName = "Datum"
                        .ColumnDataType = quavitoCciListDataTypes.ccDate
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .ColumnChecked = False
                        .Text = "Datum"
                        ' The slash is the culture's date separator, so 5 March 2024 shows as
                        ' 05/03/24 or 05.03.24 depending on culture.
                        .DataFormat = "dd/MM/yy"
                    End With
                    .Headers.Add(TmpCol)

                    TmpCol = New QuavitoCcListColumn
                    With TmpCol
                        .ColumnWidth = 100
                        .ColumnName = "Beleg"
                        .ColumnDataType = quavitoCciListDataTypes.ccString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Belegnr."
                    End With
                    .Headers.Add(TmpCol)

                    TmpCol = New QuavitoCcListColumn
                    With TmpCol
                        .ColumnWidth = 250
                        .ColumnName = "Txt"
                        .ColumnDataType = quavitoCciListDataTypes.ccString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Buchungstext"
                    End With
                    .Headers.Add(TmpCol)

                    TmpCol = New QuavitoCcListColumn
                    With TmpCol
                        .ColumnWidth = 120
                        .ColumnName = "Einn"
                        .ColumnDataType = quavitoCciListDataTypes.ccNumber
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Einnahme"
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(TmpCol)

                    TmpCol = New QuavitoCcListColumn
                    With TmpCol
                        .ColumnWidth = 100
                        .ColumnName = "Ausg"
                        .ColumnDataType = quavitoCciListDataTypes.ccNumber
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Ausgabe"
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(TmpCol)

                    TmpCol = New QuavitoCcListColumn
                    With TmpCol
                        .ColumnWidth = 120
                        .ColumnName = "Best"
                        .ColumnDataType = quavitoCciListDataTypes.ccNumber
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Bestand"
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(TmpCol)

                    TmpCol = New QuavitoCcListColumn
                    With TmpCol
                        .ColumnWidth = 80
                        .ColumnName = "Mwst"
                        .ColumnDataType = quavitoCciListDataTypes.ccNumber
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "MwSt"
                        ' The space and percent sign are escaped, so they print as literal text
                        ' and the .NET percent scaling by 100 is avoided. A rate of 7.7 therefore
                        ' shows as "7.7 %", with the culture's decimal separator.
                        .DataFormat = "#,##0.0\ \%"
                    End With
                    .Headers.Add(TmpCol)

                    TmpCol = New QuavitoCcListColumn
                    With TmpCol
                        .ColumnWidth = 120
                        .ColumnName = "Konto"
                        .ColumnDataType = quavitoCciListDataTypes.ccString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Konto"
                    End With
                    .Headers.Add(TmpCol)
                End With
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reloads all rows from the gateway. It first writes a running total into xDsplTotAmount of
    ''' each item, then adds one row per item from the last index down to the first.
    ''' </summary>
    Private Sub FillList()
        With lvwSel
            Dim SumAmount As Decimal
            ' Starts as an empty collection, so a failed gateway call or a call without a result
            ' still clears the list and leaves it empty.
            Dim CrntBookItem As QuavitoQuavariaBookItemCol = New QuavitoQuavariaBookItemCol
            Dim TmpBook As QuavitoQuavariaBookItem
            Dim TmpRow As QuavitoCcListRow = Nothing
            Dim TmpItem As QuavitoCcListItem = Nothing

            'Job durchführen
            If _GtwAcc.QuavariaGetBuchList(_CrntBook.ID) Then
                ' Das Ergebnis auswerten
                If _GtwAcc.HasResult Then
                    ' The result has to be a booking item collection here; any other type makes
                    ' this assignment throw, because the method has no Try.
                    CrntBookItem = _GtwAcc.Result
                End If
            End If

            'Der ganze Addistuff
            .Rows.Clear()
            TmpBook = Nothing
            'erste den Summenstand errechnen
            If CrntBookItem.Count > 0 Then
                ' A deleted first item starts the balance at 0 instead of using its amounts.
                If CrntBookItem(0).IsDel Then
                    SumAmount = 0
                ElseIf _CrntBook.EingSoll Then
                    SumAmount = CrntBookItem(0).SollB - CrntBookItem(0).HabenB
                Else
                    SumAmount = CrntBookItem(0).HabenB - CrntBookItem(0).SollB
                End If
                CrntBookItem(0).xDsplTotAmount = SumAmount

                For X = 1 To CrntBookItem.Count - 1
                    ' A deleted item adds nothing but still takes the current running total, so
                    ' its struck-out row shows the same balance as the item before it.
                    If CrntBookItem(X).IsDel Then
                    ElseIf _CrntBook.EingSoll Then
                        SumAmount = SumAmount + CrntBookItem(X).SollB - CrntBookItem(X).HabenB
                    Else
                        SumAmount = SumAmount + CrntBookItem(X).HabenB - CrntBookItem(X).SollB
                    End If
                    CrntBookItem(X).xDsplTotAmount = SumAmount
                Next
            End If


            'Werte zuweisen
            For X = CrntBookItem.Count - 1 To 0 Step -1
                TmpBook = CrntBookItem.Item(X)
                TmpRow = .Rows.Add()

                ' The booking object is kept in the row. BkItmChngd, MakeAccClse and the
                ' double-click handler all read it back from here.
                TmpRow.Tag = TmpBook
                If TmpBook.IsDel Then
                    ' Deleted bookings stay visible but are struck out, in line with the delete
                    ' handler, which only sets IsDel.
                    TmpRow.IsStrikeOut = True
                End If

                'Da wir nicht sichern, wieviele Columns wir wirklich anzeigen können, 
                ' müssen wir eine Liste machen.

                If TmpBook IsNot Nothing Then
                    With TmpBook

                        ' Record types below 99 are real bookings with their own amounts and
                        ' accounts. Higher values are closure or carry-over lines that show only a
                        ' date, a fixed text and the running total.
                        If TmpBook.SatzArt < 99 Then
                            ' Buchung aus dem Datenbestand
                            TmpRow.Add(.DatBuch)
                            TmpRow.Add(.Beleg)
                            TmpRow.Add(.BText)
                            ' With EingSoll, the debit amount goes into the income column and the
                            ' credit amount into the expense column; otherwise the two swap.
                            If _CrntBook.EingSoll Then
                                TmpRow.Add(.SollB)
                                TmpRow.Add(.HabenB)
                            Else
                                TmpRow.Add(.HabenB)
                                TmpRow.Add(.SollB)
                            End If
                            TmpRow.Add(.xDsplTotAmount)
                            TmpRow.Add(.MwStSatz)
                            ' The account column shows the other side of the booking. If the
                            ' credit account is the current cash account, the debit account is
                            ' shown, otherwise the credit account. Numbers are zero-padded to five
                            ' digits, so 1000 shows as "01000".
                            If TmpBook.KtoIdH = _CrntBook.ID Then
                                TmpRow.Add(.KtoNrS.ToString("00000") & " " & .KtoBezS)
                            Else
                                TmpRow.Add(.KtoNrH.ToString("00000") & " " & .KtoBezH)
                            End If
                        Else
                            ' Standardzeile anstelle einer Buchung
                            TmpRow.Add(.DatBuch)
                            ' Standard lines have no receipt number.
                            TmpRow.Add("")
                            ' The ranges match those MakeAccClse uses for its summary: 1000–1999
                            ' day closure, 2100–2199 month, 2200–2299 quarter, 2300–2399 half
                            ' year.
                            Select Case TmpBook.SatzArt
                                Case 100
                                    TmpRow.Add("Kasseneröffnungsbuchung autom.")
                                Case 101
                                    TmpRow.Add("Übertrag aus Vorjahr")
                                Case 1000 To 1999 'Tagesabschluß
                                    TmpRow.Add("Übertrag aus Tagesabschluss vom " & TmpBook.DatBuch.ToString("dd/MM/yyyy"))
                                Case 2100 To 2199 'Monatsabschluß
                                    TmpRow.Add("Übertrag aus Monatsabschluss vom " & TmpBook.DatBuch.ToString("dd/MM/yyyy"))
                                Case 2200 To 2299 'Quartalsabschluß
                                    TmpRow.Add("Übertrag aus Quartalsabschluss vom " & TmpBook.DatBuch.ToString("dd/MM/yyyy"))
                                Case 2300 To 2399 'halbjahresabschluß
                                    TmpRow.Add("Übertrag aus Halbjahresabschluss vom " & TmpBook.DatBuch.ToString("dd/MM/yyyy"))
                            End Select
                            If _CrntBook.EingSoll Then
                                TmpRow.Add(0)
                                TmpRow.Add(0)
                            Else
                                TmpRow.Add(0)
                                TmpRow.Add(0)
                            End If
                            ' Only the balance carries a value on standard lines; amounts and VAT
                            ' are written as 0.
                            TmpRow.Add(.xDsplTotAmount)
                            TmpRow.Add(0)
                            If TmpBook.KtoIdH = _CrntBook.ID Then
                                TmpRow.Add("")
                            Else
                                TmpRow.Add("")
                            End If
                        End If

                    End With
                End If

            Next X

            ' Repaints after all rows have been added.
            .Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Decides whether a booking from the input control needs saving. New items (ID below 1) always
    ''' do. Otherwise the row with the same ID is looked up and the serialized snapshots are
    ''' compared. If that row is marked deleted or no row has that ID, an exception is raised, its
    ''' message is shown, and the function returns False. The caller therefore treats that case like
    ''' an unchanged booking.
    ''' </summary>
    Private Function BkItmChngd(ByVal Item As QuavitoQuavariaBookItem) As Boolean
        Try
            Dim BkItmFnd As Boolean = False
            Dim _r As QuavitoCcListRow

            BkItmChngd = False

            'Neue Sätze sind immer zu sichern
            If Item.ID < 1 Then
                BkItmChngd = True
                Exit Function
            End If

            'Suchen und überprüfen
            For Each _r In lvwSel.Rows
                If TypeOf _r.Tag Is QuavitoQuavariaBookItem Then
                    With CType(_r.Tag, QuavitoQuavariaBookItem)
                        If Item.ID = .ID Then
                            If .IsDel Then
                                Throw New ApplicationException("Als gelöscht markierte Buchungen können nicht bearbeitet werden!")
                            End If

                            BkItmFnd = True
                            ' MyCloneStrB64 acts as a serialized snapshot, so equal strings mean
                            ' the edited item matches the listed one.
                            BkItmChngd = Not (.MyCloneStrB64.Equals(Item.MyCloneStrB64))
                            Exit For
                        End If
                    End With
                End If
            Next

            'Nicht gefunden?....
            If Item.ID > 0 And Not BkItmFnd Then
                Throw New ApplicationException("Die geprüfte Buchung ist nicht mehr in der Buchungsliste enthalten!")
            End If

        Catch ex As Exception
            BkItmChngd = False
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Fehler bei der Buchungsüberprüfung!")
        End Try
    End Function

#End Region

#Region "Event-Handling"

    ''' <summary>
    ''' Handles the save and delete requests of the input control. Both paths send the booking
    ''' through QuavariaEditItem and then reload the list. Other event types are ignored.
    ''' </summary>
    Private Sub ucManInpt_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld) Handles ucManInpt.TmxCtrlEvent
        Dim KmplBookData As QuavitoQuavariaBookItem
        Dim DBorgComp As QuavitoDbAccResult
        Dim RetMsg As MsgBoxResult


        ' Wir erwarten hier, daß die Buchung incl. SplitInfos geliefert werden
        If e.CommonGuiEventType = QuavitoGuiCommonEventTypesOld.Speichern Then
            ' The booking is expected to include its split information.
            KmplBookData = ucManInpt.TmxGetData
            If KmplBookData Is Nothing Then
                MsgBox("Es wurden keine Buchungsdaten übergeben", MsgBoxStyle.Information, "Fehler bei der Datenübernahme!")
                Exit Sub
            Else
                'Nachprüfen, ob Buchungsdatensatz geändert wurde
                If Not BkItmChngd(KmplBookData) Then
                    MsgBox("Die Buchung wurde nicht geändert. Daher wird diese Buchung nicht erneut gespeichert!",
                       MsgBoxStyle.Information, "Buchungshinweis")
                Else
                    'Buchung sichern
                    If _GtwAcc.QuavariaEditItem(_CrntBook.ID, KmplBookData) Then
                        If _GtwAcc.HasResult Then
                            DBorgComp = _GtwAcc.Result
                            ' For this code the user is asked whether to create a closure, and a
                            ' Yes runs MakeAccClse.
                            If DBorgComp.RetCode = 150099 Then
                                'Fehlenden Abschluß abfangen und anbieten
                                RetMsg = MsgBox("Bevor Sie Buchungen mit einem anderen Datum erfassen können muß ein " &
                                                Chr(13) & Chr(10) & "Abschluß erstellt werden." &
                                                Chr(13) & Chr(10) &
                                                Chr(13) & Chr(10) & "Nach dem Erstellen eines Abschlusses sind für den Zeitraum VOR dem Abschluß" &
                                                Chr(13) & Chr(10) & "KEINE weiteren Buchungen mehr möglich." &
                                                Chr(13) & Chr(10) &
                                                Chr(13) & Chr(10) & "Möchten Sie den Abschluß jetzt erstellen?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Fehlender Abschluß!")
                                If RetMsg = MsgBoxResult.Yes Then
                                    ' Wir machen einen Abschlusssatz für den Vorvortag
                                    MakeAccClse()
                                End If
                            Else
                                MsgBox("Fehlernummer: " & DBorgComp.RetCode.ToString &
                                   Chr(13) & Chr(10) &
                                   "Fehlerbeschreibung: " &
                                   Chr(13) & Chr(10) &
                                   Chr(13) & Chr(10) & DBorgComp.RetMsg, MsgBoxStyle.Exclamation, "Fehler bei der Datenspeicherung!")
                            End If
                        Else
                            ' Only a save without a result stores its booking date on the input
                            ' control.
                            ucManInpt.TmxLastDate = KmplBookData.DatBuch
                        End If
                    End If
                End If
            End If

            'Liste auffüllen
            FillList()

        ElseIf e.CommonGuiEventType = QuavitoGuiCommonEventTypesOld.LöschenItem Then
            'löschen
            KmplBookData = ucManInpt.TmxGetData
            ' Deleting only marks the booking: IsDel is set and the item is sent through the same
            ' edit call as a save. FillList then strikes it out and leaves it out of the balance.
            If KmplBookData Is Nothing Then
                MsgBox("Es wurden keine Buchungsdaten übergeben", MsgBoxStyle.Information, "Fehler bei der Datenübernahme!")
                Exit Sub
            Else
                'Buchung als gelöscht markieren
                KmplBookData.IsDel = True
                If _GtwAcc.QuavariaEditItem(_CrntBook.ID, KmplBookData) Then
                    If _GtwAcc.HasResult Then
                        DBorgComp = _GtwAcc.Result
                        ' On this path any returned result is shown as a storage error.
                        MsgBox("Fehlernummer: " & DBorgComp.RetCode.ToString &
                           Chr(13) & Chr(10) &
                           "Fehlerbeschreibung: " &
                           Chr(13) & Chr(10) &
                           Chr(13) & Chr(10) & DBorgComp.RetMsg, MsgBoxStyle.Exclamation, "Fehler bei der Datenspeicherung!")
                    End If
                End If
            End If

            'Liste auffüllen
            FillList()


        Else


        End If

    End Sub

    ''' <summary>
    ''' Asks the gateway to create a closure, based on the date of row 0, which is the last item of
    ''' the fetched collection. If the gateway returns code 1, it shows a summary of the first
    ''' returned closure record. Any other code, or an empty record list, is reported in a message
    ''' box.
    ''' </summary>
    Private Sub MakeAccClse()
        'Wir prüfen zuerst, ob wir überhaupt einen Abschluß machen müssen und was gemeint ist

        'Grundwerte besorgen
        Dim DtBkt As Date
        Try
            ' Falls back to 1 January 1900 when the list is empty or the tag is not a booking
            ' item. The year check below then catches that value.
            DtBkt = CType(lvwSel.Rows.Item(0).Tag, QuavitoQuavariaBookItem).DatBuch
        Catch ex As Exception
            ' Any year before 2000 counts as invalid, so this fallback always leads to the error
            ' message and no closure call.
            DtBkt = New Date(1900, 1, 1)
        End Try

        'Ich glaube ich kann es doch sofort abfragen
        If Year(DtBkt) < 2000 Then
            MsgBox("Verarbeitungsfehler vor dem Erstellen eines Abschlusses!",
                   MsgBoxStyle.Exclamation, "Unerwarteter Fehler")
        Else
            'Abschlusssatz erstellen lassen
            If _GtwAcc.QuavariaGenClosure(DtBkt, _CrntBook) Then
                Dim DBorgComp As QuavitoDbAccResult
                If _GtwAcc.HasResult Then
                    'Ergebnis klassifizieren
                    DBorgComp = _GtwAcc.Result
                    ' Only result code 1 goes on to read the closure data from DataStr; every
                    ' other code is shown as an error.
                    If DBorgComp.RetCode <> 1 Then
                        ' Fehlermeldung BBA o.ä.
                        MsgBox("Fehlernummer: " & DBorgComp.RetCode.ToString &
                           Chr(13) & Chr(10) &
                           "Fehlerbeschreibung: " &
                           Chr(13) & Chr(10) &
                           Chr(13) & Chr(10) & DBorgComp.RetMsg,
                           MsgBoxStyle.Exclamation, "Fehler bei der Datenspeicherung!")
                    Else
                        ' Die Ergebnisdaten lesen
                        Try
                            ' Any failure in deserializing or formatting lands in the Catch below
                            ' and shows its exception message.
                            Dim BkItmCol As QuavitoQuavariaBookItemCol = QuavitoQuavariaBookItemCol.Deserial(DBorgComp.DataStr)

                            If BkItmCol.Count > 0 Then
                                'Ja wir haben Werte zurückbekommen, also erstmal einen Kopf ausgeben
                                Dim AbschlsBook As QuavitoQuavariaBookItem = BkItmCol(0)
                                Dim SatzInfo As String = "Abschluss-Daten" & vbCrLf & "================================================" & vbCrLf & vbCrLf

                                ' The record type picks the heading with the same ranges FillList
                                ' uses for its carry-over texts.
                                Select Case AbschlsBook.SatzArt
                                    Case 1000 To 1999
                                        'Tagesabschluß
                                        SatzInfo = SatzInfo & "Tagesabschluss " & AbschlsBook.DatBuch.ToString("dd/MM/yyyy") & vbCrLf & vbCrLf
                                    Case 2100 To 2199
                                        'Monatsabschluß
                                        SatzInfo = SatzInfo & "Monatsabschluss " & MonthName(Month(AbschlsBook.DatBuch)) & vbCrLf & vbCrLf
                                    Case 2200 To 2299
                                        'Quartalsabschluß
                                        Select Case Month(AbschlsBook.DatBuch.Date) - 1
                                            Case 0, 1, 2
                                                SatzInfo = SatzInfo & "Abschluss erstes Quartal" & vbCrLf & vbCrLf
                                            Case 3, 4, 5
                                                SatzInfo = SatzInfo & "Abschluss zweites Quartal" & vbCrLf & vbCrLf
                                            Case 6, 7, 8
                                                SatzInfo = SatzInfo & "Abschluss drittes Quartal" & vbCrLf & vbCrLf
                                            Case 9, 10, 11
                                                SatzInfo = SatzInfo & "Abschluss viertes Quartal" & vbCrLf & vbCrLf
                                        End Select
                                    Case 2300 To 2399
                                        'halbjahresabschluß
                                        If Month(AbschlsBook.DatBuch.Date) < 7 Then
                                            SatzInfo = SatzInfo & "Abschluss erstes Halbjahr" & vbCrLf & vbCrLf
                                        Else
                                            SatzInfo = SatzInfo & "Abschluss zweites Halbjahr" & vbCrLf & vbCrLf
                                        End If
                                End Select

                                With AbschlsBook
                                    ' Uses the same EingSoll sign rule as FillList. For example,
                                    ' with SollB 500 and HabenB 200 the balance is 300 with
                                    ' EingSoll and -300 without it.
                                    If _CrntBook.EingSoll Then
                                        SatzInfo = SatzInfo & "Summe Eingang: " & .SollB.ToString("#,##0.00") & vbCrLf
                                        SatzInfo = SatzInfo & "Summe Ausgang: " & .HabenB.ToString("#,##0.00") & vbCrLf
                                        SatzInfo = SatzInfo & "Saldo: " & (.SollB - .HabenB).ToString("#,##0.00") & vbCrLf
                                    Else
                                        SatzInfo = SatzInfo & "Summe Eingang: " & .HabenB.ToString("#,##0.00") & vbCrLf
                                        SatzInfo = SatzInfo & "Summe Ausgang: " & .SollB.ToString("#,##0.00") & vbCrLf
                                        SatzInfo = SatzInfo & "Saldo: " & (.HabenB - .SollB).ToString("#,##0.00") & vbCrLf
                                    End If
                                End With

                                'Das Ergebnis ausgeben
                                MsgBox(SatzInfo,
                                       MsgBoxStyle.OkOnly, "Daten des erstellen Abschlusses")
                            Else
                                'Es wurden keine Abschlußdaten zurückgegeben
                                MsgBox("Es wurden keine Abschlussdaten zurückgegeben!",
                                       MsgBoxStyle.Exclamation, "Unerwarteter Fehler")
                                ' Returning here skips the loop below when no closure records came
                                ' back.
                                Exit Sub
                            End If

                            For Each ItemDel As QuavitoQuavariaBookItem In BkItmCol
                            Next

                        Catch ex As Exception
                            MsgBox(ex.Message,
                                   MsgBoxStyle.Critical, "Fehler bei der Datenausgabe der Abschlüsse!")
                        End Try
                    End If

                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Loads a booking into the input control for editing, but only plain bookings with record type
    ''' 0. Standard lines and other record types are ignored, and any cast failure is swallowed.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Dim _BkBuch As QuavitoQuavariaBookItem

        Try
            'Holen des Buchungsdatensatzes und sehen ob "reiner Buchungssatz"
            _BkBuch = CType(e.Row.Tag, QuavitoQuavariaBookItem)

            ' Nur reine Buchungssätze sind zu übergeben
            If _BkBuch.SatzArt = 0 Then
                ' Hands over the same object that sits in the row's Tag.
                ucManInpt.TmxSetData(_BkBuch)
                ucManInpt.Focus()
            End If

        Catch ex As Exception

        End Try
    End Sub

#End Region


End Class
