' Builds the column layout of the trip list and the cost list, steps the user forward through a
' list of shifts, and turns the rows of both lists into booking records of the current shift.
' NavNext drives the flow: it advances the shift index and calls SaveShiftData, which works on
' _ShiftCrnt and the rows now shown; then it either loads the next shift with SetShiftData or,
' after the last one, raises OkEntered. SaveShiftData first removes bookings that a row already
' carries or that belong to the row's trip, then rebuilds them through SetDataToBookItem or
' SetCostDataToBookItem and adds them to _ShiftCrnt.BookItemCol. DeleteManualTrip repeats the same
' removal steps for one trip row without rebuilding anything.
Option Strict On
Option Explicit On
Option Infer Off

Imports KsCmnHlp20

Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DbAccBase
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DbBase

Imports Weltenor.Common.DataAcc.DbTables

Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Imports Weltenor.Common.Gui

Partial Public Class ucShtDta2
    Inherits UserControl
    Implements IQuavitoGuiBaseMemberOld

#Region " private data "

#End Region   'privat data

#Region " controls "

#End Region 'controls

#Region " public events "

#End Region 'public events

#Region " public properties "

#End Region  'public properties

#Region " private helper "

    ''' <summary>
    ''' Adds columns only to a list that has no headers yet, so a second call leaves the existing
    ''' columns alone and never doubles them. The ColumnName keys set here are the ones the save
    ''' code looks up by name: "betr" in the trip list and "BETR" in the cost list, whose cell Tag
    ''' may carry a booking item made from that row earlier.
    ''' </summary>
    Private Sub InitLists()

        ' Trip list: one row per trip, read by SaveShiftData and DeleteManualTrip; its "betr" cell
        ' Tag is checked for an earlier booking before a row is saved again.
        With lvwSelFare
            If .Headers.Count < 1 Then
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 120,
                                                       .ColumnName = "Art",
                                                       .ColumnDataType = quavitoCciListDataTypes.str,
                                                       .HeaderAlignment = ContentAlignment.MiddleLeft,
                                                       .RowAlignment = ContentAlignment.MiddleLeft,
                                                       .HeaderFont = Me.Font,
                                                       .Text = "Fahrtart",
                                                       .ColumnChecked = False})

                ' The format shows day, month, hour and minute but no year, so the column stays
                ' narrow; a value is shown as day/month/ followed by the time in 24-hour form.
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 120,
                                                            .ColumnName = "von",
                                                            .ColumnDataType = quavitoCciListDataTypes.DateTime,
                                                            .HeaderAlignment = ContentAlignment.MiddleLeft,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .DataFormat = "dd/MM/ HH:mm",
                                                            .HeaderFont = Me.Font,
                                                            .Text = "von"})
                ' "#,##0.00" gives a thousands separator and two decimals, so 1234.5 shows as
                ' 1,234.50; the separator symbols follow the current culture.
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 80,
                                                            .ColumnName = "betr",
                                                            .ColumnDataType = quavitoCciListDataTypes.decimal,
                                                            .HeaderAlignment = ContentAlignment.MiddleRight,
                                                            .RowAlignment = ContentAlignment.MiddleRight,
                                                            .HeaderFont = Me.Font,
                                                            .DataFormat = "#,##0.00",
                                                            .Text = "Betrag"})
                ' The following columns are boolean cells, each with ColumnChecked set to True;
                ' the first and last columns of this list set it to False or leave it unset.
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 110,
                                                            .ColumnName = "failure",
                                                            .ColumnDataType = quavitoCciListDataTypes.bool,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .ColumnChecked = True,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "Fehlfahrt"})

                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 60,
                                                            .ColumnName = "M07",
                                                            .ColumnDataType = quavitoCciListDataTypes.bool,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .ColumnChecked = True,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "7%"})
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 70,
                                                            .ColumnName = "M19",
                                                            .ColumnDataType = quavitoCciListDataTypes.bool,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .ColumnChecked = True,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "19%"})
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 60,
                                                            .ColumnName = "M00",
                                                            .ColumnDataType = quavitoCciListDataTypes.bool,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .ColumnChecked = True,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "0%"})


                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 100,
                                                            .ColumnName = "B19",
                                                            .ColumnDataType = quavitoCciListDataTypes.bool,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .ColumnChecked = True,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "Botenf."})
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 80,
                                                            .ColumnName = "UB",
                                                            .ColumnDataType = quavitoCciListDataTypes.bool,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .ColumnChecked = True,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "unbar"})
                ' Free-text column typed as a string, so its content is shown as given, with no
                ' number or date formatting.
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 100,
                                                            .ColumnName = "ADD",
                                                            .ColumnDataType = quavitoCciListDataTypes.str,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "weitere Daten"})
            End If
        End With 'lvwSelFare

        ' Cost list: one row per cost booking, saved by the second part of SaveShiftData; its
        ' "BETR" cell Tag plays the same role as "betr" in the trip list.
        With LvwSelKst
            If .Headers.Count < 1 Then
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 120,
                                                        .ColumnName = "ART",
                                                        .ColumnDataType = quavitoCciListDataTypes.str,
                                                        .HeaderAlignment = ContentAlignment.MiddleLeft,
                                                        .RowAlignment = ContentAlignment.MiddleLeft,
                                                        .HeaderFont = Me.Font,
                                                        .Text = "Buchungsart",
                                                        .ColumnChecked = False})
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 300,
                                                            .ColumnName = "TEXT",
                                                            .ColumnDataType = quavitoCciListDataTypes.str,
                                                            .HeaderAlignment = ContentAlignment.MiddleLeft,
                                                            .RowAlignment = ContentAlignment.MiddleLeft,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "Buchungstext"})
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 80,
                                                            .ColumnName = "BETR",
                                                            .ColumnDataType = quavitoCciListDataTypes.decimal,
                                                            .HeaderAlignment = ContentAlignment.MiddleRight,
                                                            .RowAlignment = ContentAlignment.MiddleRight,
                                                            .HeaderFont = Me.Font,
                                                            .DataFormat = "#,##0.00",
                                                            .Text = "Betrag"})
                ' The backslashes make the space and the percent sign literal, so the value is not
                ' multiplied by 100: a stored 19 shows as "19.0 %", not "1900.0%".
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 80,
                                                            .ColumnName = "MWST",
                                                            .ColumnDataType = quavitoCciListDataTypes.decimal,
                                                            .HeaderAlignment = ContentAlignment.MiddleRight,
                                                            .RowAlignment = ContentAlignment.MiddleRight,
                                                            .HeaderFont = Me.Font,
                                                            .DataFormat = "#0.0\ \%",
                                                            .Text = "MwSt."})
                ' Liter, KM and price per litre are typed as strings, so whatever text the row
                ' holds is shown unchanged and right-aligned.
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 80,
                                                            .ColumnName = "LITER",
                                                            .ColumnDataType = quavitoCciListDataTypes.str,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleRight,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "Liter"})
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 120,
                                                            .ColumnName = "KM",
                                                            .ColumnDataType = quavitoCciListDataTypes.str,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleRight,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "KM"})
                .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 80,
                                                            .ColumnName = "VBR",
                                                            .ColumnDataType = quavitoCciListDataTypes.str,
                                                            .HeaderAlignment = ContentAlignment.MiddleCenter,
                                                            .RowAlignment = ContentAlignment.MiddleRight,
                                                            .HeaderFont = Me.Font,
                                                            .Text = "€ / Ltr"})
            End If
        End With 'LvwSelKst

    End Sub

    ''' <summary>
    ''' Moves to the next shift after saving the current one, or finishes after the last shift.
    ''' _ShiftNbr is raised first and lowered again on every failure path, so after an error it is
    ''' back at its old value and the user stays where they were.
    ''' </summary>
    Private Sub NavNext()

        _ShiftNbr += 1

        ' Both lists get DisplayFromIndex -1 before the save and the next shift's rows, on every
        ' path including failure.
        lvwSelFare.DisplayFromIndex = -1
        LvwSelKst.DisplayFromIndex = -1

        Try
            ' Disabling the button while saving keeps a second click from advancing again
            ' mid-save; the Finally block turns it back on whether the save worked, failed or
            ' threw.
            quavitoNavNext.Enabled = False 'bis die berechnung durch ist

            ' Example with _ShiftList.Count = 3: moving from index 1 to 2 gives 2 < 3, so the data
            ' is saved and shift 2 is loaded; moving from 2 to 3 fails the test and takes the
            ' finishing branch.
            If _ShiftNbr < _ShiftList.Count Then 'letzter Tag
                If SaveShiftData() Then
                    SetShiftData(_ShiftNbr)
                Else
                    QuavitoMsgBox.ShowHint(Me, "Fehler bei der Datenübernahme der Schichtnebendaten", "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.Stop_)
                    ' Undoes the increment so the index still matches the shift on screen.
                    _ShiftNbr -= 1
                End If 'is data saved
            Else
                ' Last shift: the button texts are changed before the save, so they stay changed
                ' even if saving fails. With Count = 3 and _ShiftNbr = 3 the back button reads
                ' "vorherige  (2/3)".
                quavitoNavNext.Text = "speichern und weiter"
                quavitoNavPrev.Text = "vorherige  (" & (_ShiftNbr - 1).ToString & "/" & _ShiftList.Count.ToString & ")"
                If SaveShiftData() Then
                    ' OkEntered is raised only after a successful save, so listeners learn the
                    ' whole run is done only when the last shift's data is stored.
                    RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.OkEntered))
                Else
                    QuavitoMsgBox.ShowHint(Me, "Fehler bei der Datenübernahme der Schichtnebendaten", "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.Stop_)
                    _ShiftNbr -= 1
                End If 'data saved
            End If 'show next data or close
        Catch ex As Exception
            ' Any exception, from saving or from SetShiftData, ends with the same message and the
            ' same undo of the index.
            QuavitoMsgBox.ShowHint(Me, "Fehler bei der Datenübernahme der Schichtnebendaten", "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.Stop_)
            _ShiftNbr -= 1
        Finally
            quavitoNavNext.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Returns True unless a step fails: the assignment to the function name sets True as the
    ''' default result, and every failure leaves with Return False. All trip rows are handled before
    ''' any cost row, each part in its own Try; an exception ends with False and no message, while a
    ''' False from a builder shows a hint first. Rows handled before a failure keep their changes.
    ''' </summary>
    Private Function SaveShiftData() As Boolean

        SaveShiftData = True

        Dim BookTypeID As Integer
        Dim CrntAddBook As QuavitoShiftAddBookItem
        Dim CrntTripBookCol As QuavitoShiftAddBookItemCol
        Dim CrntTrip As QuavitoTripItem

        Try
            BookTypeID = -1
            CrntTrip = Nothing
            CrntTripBookCol = Nothing

            ' Each trip row goes through three steps in order: drop its own earlier booking, drop
            ' live bookings linked to its trip, then build and add the new records.
            For Each FareRow As QuavitoCcListRow In lvwSelFare.Rows
                'delete mode, remove all already exists when exists
                Dim ExistingBook As QuavitoShiftAddBookItem = Nothing
                ' A booking item in the "betr" cell Tag means this row was turned into a booking
                ' before; it is deleted first so saving the same row again does not add it twice.
                If TypeOf FareRow.ListItem("betr").Tag Is QuavitoShiftAddBookItem Then

                    ExistingBook = CType(FareRow.ListItem("betr").Tag, QuavitoShiftAddBookItem)
                    If Not DeleteCrntData(ExistingBook) Then
                        Return False
                    End If
                End If 'could be already converted

                ' The booking type and the trip are read before the search below; when the row Tag
                ' is not a trip, CrntTrip is Nothing and the search matches nothing.
                BookTypeID = GetBookTypeID(FareRow)
                If TypeOf FareRow.Tag Is QuavitoTripItem Then
                    CrntTrip = CType(FareRow.Tag, QuavitoTripItem)
                Else
                    CrntTrip = Nothing
                End If ' has trip data

                Dim Deleted As Boolean = False
                Dim DeleteItem As QuavitoShiftAddBookItem = Nothing
                ' BookList holds the IDs already handled for this row, keyed by the ID as text, so
                ' Contains can reject an item that a later pass meets again.
                Dim BookList As Collection = New Collection
                ' Each pass scans BookItemCol from the start and stops at the first new match,
                ' which is then deleted. Example: bookings 11 and 12 for trip 5; pass one deletes
                ' 11, pass two skips 11 through BookList and deletes 12, pass three finds nothing,
                ' Deleted stays False and the loop ends. Every pass that goes on adds a new ID, so
                ' the loop ends on a finite collection.
                Do
                    Deleted = False
                    For Each Ab As QuavitoShiftAddBookItem In _ShiftCrnt.BookItemCol
                        Dim dblTripData As QuavitoBookItemAddDataRelatedTrip = GetAddTripData(Ab.AddData)
                        If (Not (dblTripData Is Nothing)) And Not (CrntTrip Is Nothing) Then
                            ' Only live bookings of this trip qualify: not a cancellation itself
                            ' and without a positive fkStornoID. Items whose ID is 0 or less are
                            ' never picked.
                            If (dblTripData.TripID = CrntTrip.IDint32) And Not (Ab.IsStorno) And (Ab.fkStornoID < 1) Then
                                If BookList.Contains(Ab.IDint32.ToString) Then
                                    Deleted = False
                                Else
                                    If Ab.IDint32 > 0 Then
                                        BookList.Add(Ab.IDint32, Ab.IDint32.ToString)
                                        Deleted = True
                                        DeleteItem = Ab
                                        ' Leaving the For Each before DeleteCrntData runs means
                                        ' the collection is not being enumerated while the delete
                                        ' works on it.
                                        Exit For
                                    Else
                                        Deleted = False
                                    End If
                                End If
                            End If
                        End If ' dblTripData is an existing cb
                    Next 'Ab
                    ' DeleteItem is only used when this pass set Deleted; a failed delete aborts
                    ' the whole save with False.
                    If Deleted And Not (DeleteItem Is Nothing) Then
                        If Not DeleteCrntData(DeleteItem) Then
                            Return False
                        End If
                    End If

                Loop Until Deleted = False

                ' A fresh item per row, so no values carry over from the row before.
                CrntAddBook = New QuavitoShiftAddBookItem

                ' The builder receives the row, booking type, shift, trip and VAT items; the
                ' records it produces are read back from CrntTripBookCol, each stamped with the
                ' shift's ID and passed to TmxItemEdit on the shift's booking collection.
                If SetDataToBookItem(FareRow, BookTypeID, CrntAddBook, _ShiftCrnt, CrntTrip, CrntTripBookCol, _VatItemCol) Then
                    For Each AddRecord As QuavitoShiftAddBookItem In CrntTripBookCol
                        AddRecord.fkShiftID = _ShiftCrnt.IDint32
                        _ShiftCrnt.BookItemCol.TmxItemEdit(AddRecord)
                    Next 'AddRecord
                Else
                    ' A builder that returns False stops the save at this row; later rows and the
                    ' whole cost list are not processed.
                    QuavitoMsgBox.ShowHint(Me, "Bei der Übernahme der Daten traten Fehler auf!", "Eingabeproblem", ucQuavitoMsg.SymbolMode.Error_)
                    Return False
                End If
            Next 'FareRow


        Catch ex As Exception
            ' An exception in the trip part returns False at once, so the cost part is skipped.
            Return False
        End Try

        ' Cost part: reached only when every trip row was saved without error.
        Try
            Dim SelKstRowNbr As Integer = -1
            Dim CrntCostBook As QuavitoShiftAddBookItem
            Dim CrntCostBookCol As QuavitoShiftAddBookItemCol

            CrntCostBook = Nothing
            CrntCostBookCol = Nothing

            For Each KstRow As QuavitoCcListRow In LvwSelKst.Rows

                ' SelKstRowNbr is set to 0 for every row, so the builder always receives 0 here.
                SelKstRowNbr = 0
                'delete mode, remove all already exists when exists
                Dim ExistingBook As QuavitoShiftAddBookItem = Nothing
                ' Same rule as for trip rows: an earlier booking kept in the "BETR" cell Tag is
                ' deleted before the row is rebuilt.
                If TypeOf KstRow.ListItem("BETR").Tag Is QuavitoShiftAddBookItem Then

                    ExistingBook = CType(KstRow.ListItem("BETR").Tag, QuavitoShiftAddBookItem)
                    If Not DeleteCrntData(ExistingBook) Then
                        Return False
                    End If
                End If 'could be already converted

                CrntCostBook = New QuavitoShiftAddBookItem

                ' Cost rows are built without a trip (Nothing), and unlike trip rows there is no
                ' search for trip-linked bookings; only the row's own earlier booking is removed.
                If SetCostDataToBookItem(SelKstRowNbr, KstRow, CrntCostBook, _ShiftCrnt, Nothing, CrntCostBookCol, _VatItemCol) Then
                    For Each AddRecord As QuavitoShiftAddBookItem In CrntCostBookCol
                        AddRecord.fkShiftID = _ShiftCrnt.IDint32
                        _ShiftCrnt.BookItemCol.TmxItemEdit(AddRecord)
                    Next 'AddRecord
                Else
                    ' A False from the cost builder shows the hint and ends the save; cost rows
                    ' after this one are left unprocessed.
                    QuavitoMsgBox.ShowHint(Me, "Bei der Übernahme der Daten tragen Fehler auf!", "Eingabeproblem", ucQuavitoMsg.SymbolMode.Error_)
                    Return False
                End If
            Next 'KstRow
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Removes the bookings tied to one trip row: the booking kept in its "betr" cell Tag and every
    ''' live booking of the shift linked to the row's trip. Nothing is rebuilt. Returns False when a
    ''' delete fails or an exception occurs, True otherwise.
    ''' </summary>
    Private Function DeleteManualTrip(Row As QuavitoCcListRow) As Boolean

        Try
            Dim BookTypeID As Integer
            BookTypeID = -1
            Dim CrntTrip As QuavitoTripItem = Nothing
            Dim CrntTripBookCol As QuavitoShiftAddBookItemCol = Nothing

            Dim CrntAddBook As QuavitoShiftAddBookItem = Nothing
            Dim ExistingBook As QuavitoShiftAddBookItem = Nothing
            ' A booking made from this row in an earlier save is removed first; a failed delete
            ' stops here with False.
            If TypeOf Row.ListItem("betr").Tag Is QuavitoShiftAddBookItem Then
                ExistingBook = CType(Row.ListItem("betr").Tag, QuavitoShiftAddBookItem)
                If Not DeleteCrntData(ExistingBook) Then
                    Return False
                End If 'exisngDeleted
            End If 'was asigend before

            BookTypeID = GetBookTypeID(Row)

            ' Without a trip in the row Tag, CrntTrip is Nothing and the loop below makes one pass
            ' that matches nothing.
            If TypeOf Row.Tag Is QuavitoTripItem Then
                CrntTrip = CType(Row.Tag, QuavitoTripItem)
            Else
                CrntTrip = Nothing
            End If 'has asigened trip

            Dim Deleted As Boolean = False
            Dim DeleteItem As QuavitoShiftAddBookItem = Nothing
            Dim BookList As Collection = New Collection
            ' Same repeat-until-no-match search as in SaveShiftData: one new matching booking is
            ' deleted per pass, and BookList keeps each ID from being picked twice.
            Do
                Deleted = False
                For Each Ab As QuavitoShiftAddBookItem In _ShiftCrnt.BookItemCol
                    Dim dblTripData As QuavitoBookItemAddDataRelatedTrip = GetAddTripData(Ab.AddData)
                    If (Not (dblTripData Is Nothing)) And Not (CrntTrip Is Nothing) Then
                        ' Matches only non-cancelled bookings of this trip with a positive ID and
                        ' no positive fkStornoID.
                        If (dblTripData.TripID = CrntTrip.IDint32) And Not (Ab.IsStorno) And (Ab.fkStornoID < 1) Then
                            If BookList.Contains(Ab.IDint32.ToString) Then
                                Deleted = False
                            Else
                                If Ab.IDint32 > 0 Then
                                    BookList.Add(Ab.IDint32, Ab.IDint32.ToString)
                                    Deleted = True
                                    DeleteItem = Ab
                                    Exit For
                                Else
                                    Deleted = False
                                End If
                            End If
                        End If
                    End If ' dblTripData is an existing cb
                Next 'Ab
                If Deleted And Not (DeleteItem Is Nothing) Then
                    If Not DeleteCrntData(DeleteItem) Then
                        Return False
                    End If
                End If

            Loop Until Deleted = False

            ' Reached once a full pass finds no new match, including when the row has no trip or
            ' no linked bookings.
            Return True

        Catch ex As Exception
            ' An exception from the lookups or a delete gives False; bookings already deleted stay
            ' deleted.
            Return False
        End Try

    End Function

#End Region 'private helper

End Class
