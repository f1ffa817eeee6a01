' Lists the entries returned for a person marked in the embedded ucPersSel control and lets the
' user open an entry's PDF, edit it in frmBlaEdit, or delete it. QuavitoInitControl stores the
' gateway in _GtwAcc and initialises ucPersSel. Marking a person fetches that person's entries
' through GetBLhnPersSelDALLAVEL, and FillList writes one row per entry with the entry object kept
' in the row's Tag. Row clicks enable the buttons from that Tag's IsStorno and IsDelete flags, and
' each button handler reads the same Tag before calling the gateway. After an edit or a delete the
' list is fetched again through the entry's fkPersID. QuavitoInitControl must run before any
' marking or button click, because every handler uses _GtwAcc.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api
Imports Weltenor.Common.DataAcc.DataTransportClasses.BLA

#Region " --- ucChldBrtAusgEdit-Control (UserControl) - Übersicht Ausdrucken, bearbeiten, löschen --- "
Public Class ucChldBrtAusgEdit

#Region " --- Subs and Functions - Load etc. --- "

    ''' <summary>
    ''' Neue Instanz "ucChldBrtAusgEdit" allokieren!
    ''' </summary>
    Public Sub New()
        ' The list columns are built in the constructor through InitLists, so they exist before
        ' the host calls QuavitoInitControl and before any data arrives.
        MyBase.New()

        _IsIntern = False
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Initialisierungen erst nach InitializeComponent()-Aufruf ausführen.
        Me.InitLists()
    End Sub

    Private Sub ucChldBrtAusgEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' ResizeRedraw makes the control repaint fully whenever its size changes, not just the
        ' newly exposed area.
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    ''' <summary>
    ''' Control initialisieren. Dabei wird das ucPSel2a-SubControl initialisiert.
    ''' </summary>
    ''' <param name="GtwAcc">Vorhandene GateWayAccess-Klasse</param>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            ' The result is set to True first, so only an exception in the following lines turns
            ' it into False.
            QuavitoInitControl = True
            Me._GtwAcc = GtwAcc
            ' ucPersSel receives the same gateway instance, so both controls share one access
            ' object and its Result state.
            Me.ucPersSel.QuavitoInitControl(Me._GtwAcc, False, False, False)
            Me.Refresh()
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function

    ''' <summary>
    ''' Builds the five list columns in the order Von, Bis, Betr, Edit, Storno, which FillList
    ''' relies on when it adds cell values row by row; a change in one order needs the same change
    ''' in the other.
    ''' </summary>
    Private Sub InitLists()
        Dim Col As QuavitoCcListColumn
        With lvwSel
            ' Columns are only added while the header list is empty, so a second call adds no
            ' duplicate columns.
            If .Headers.Count < 1 Then
                Col = Nothing
                '' Header 1 - Von
                Col = New QuavitoCcListColumn
                With Col
                    .ColumnName = "Von"
                    .ColumnWidth = 120
                    .ColumnChecked = False
                    .HeaderAlignment = ContentAlignment.MiddleCenter
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .DataFormat = "dd/MM/yy"
                    .ColumnDataType = quavitoCciListDataTypes.DateTime
                    .Text = "Von"
                End With
                .Headers.Add(Col)

                '' Header 2 - Bis
                Col = New QuavitoCcListColumn
                With Col
                    .ColumnName = "Bis"
                    .ColumnWidth = 120
                    .ColumnChecked = False
                    .HeaderAlignment = ContentAlignment.MiddleCenter
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .DataFormat = "dd/MM/yy"
                    .ColumnDataType = quavitoCciListDataTypes.DateTime
                    .Text = "bis"
                End With
                .Headers.Add(Col)

                '' Header 3 - Betr
                Col = New QuavitoCcListColumn
                With Col
                    .ColumnName = "Betr"
                    .ColumnWidth = 100
                    .ColumnChecked = False
                    .HeaderAlignment = ContentAlignment.MiddleCenter
                    .RowAlignment = ContentAlignment.MiddleRight
                    ' A Betrag of 1234.5 is shown as 1,234.50, with group and decimal separators
                    ' taken from the current culture.
                    .DataFormat = "#,##0.00"
                    .ColumnDataType = quavitoCciListDataTypes.Double
                    .Text = "Betrag €"
                End With
                .Headers.Add(Col)

                '' Header 4 - Edit
                Col = New QuavitoCcListColumn
                With Col
                    .ColumnName = "Edit"
                    .ColumnWidth = 140
                    .ColumnChecked = False
                    .HeaderAlignment = ContentAlignment.MiddleCenter
                    .RowAlignment = ContentAlignment.MiddleRight
                    ' Only the date part of the edit timestamp is shown; the time is not
                    ' displayed.
                    .DataFormat = "dd/MM/yy"
                    .ColumnDataType = quavitoCciListDataTypes.DateTime
                    .Text = "Bearbeitet am"
                End With
                .Headers.Add(Col)

                '' Header 5 - Storno
                Col = New QuavitoCcListColumn
                ' This column has no data type or format because FillList writes plain text into
                ' it.
                With Col
                    .ColumnName = "Storno"
                    .ColumnWidth = 100
                    .ColumnChecked = False
                    .HeaderAlignment = ContentAlignment.MiddleCenter
                    .RowAlignment = ContentAlignment.MiddleCenter
                    .Text = "Storno"
                End With
                .Headers.Add(Col)

            End If

        End With
    End Sub

    ''' <summary>
    ''' Runs when a row in ucPersSel is marked; it reloads the entry list for the person held in
    ''' that row's Tag.
    ''' </summary>
    Private Sub ucPersSel_QuavitoMarkingChanged(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles ucPersSel.QuavitoMarkingChanged
        Dim DtaSelItm As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem = Nothing
        Dim PersItm As PersListItem = Nothing
        Dim EncPersID As Integer
        ' A missing row throws inside this Try and is swallowed, which leaves PersItm as Nothing
        ' so the handler ends at the next check.
        Try
            If TypeOf e.Row.Tag Is PersListItem Then
                PersItm = CType(e.Row.Tag, PersListItem)
            End If
        Catch ex As Exception

        End Try
        If PersItm Is Nothing Then Exit Sub

        ' ID 0 and -1 clear the list and show a hint, and any ID above zero loads data; any other
        ' negative ID matches no case, so the list keeps its previous rows.
        Select Case PersItm.ID
            Case 0, -1
                '' Leere Zeile oder Neueingabe - Oder beides!
                QuavitoMsgBox.ShowHint(Me, "Diese Personalnummer kann nicht bearbeitet werden!", "Hinweis zur Verarbeitung", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
                Me.FillList(New Microsoft.VisualBasic.Collection)
            Case Is > 0
                '' Vorhanden:
                EncPersID = PersItm.ID

                With _GtwAcc
                    ' The call's Boolean says whether data could be fetched; only on True are
                    ' HasResult and Result read.
                    If (Me._GtwAcc.GetBLhnPersSelDALLAVEL(EncPersID)) Then
                        If .HasResult Then
                            ' A Collection is filled into the list, and a TmxDbAccResult is shown
                            ' as a message before the list is cleared; any other result type, or
                            ' no result at all, leaves the previous rows in place.
                            If TypeOf .Result Is Microsoft.VisualBasic.Collection Then
                                Me.FillList(CType(.Result, Microsoft.VisualBasic.Collection))
                            ElseIf TypeOf .Result Is TmxDbAccResult Then
                                Dim DbRes As TmxDbAccResult = DirectCast(.Result, TmxDbAccResult)
                                If DbRes.IsError Then
                                    ' With DbRetVal 5 and DbMessage "x" the text reads
                                    ' "Fehlernummer: 5", a blank line, then "x".
                                    Dim Mesg As String = "Fehlernummer: " & DbRes.DbRetVal.ToString() & vbNewLine & vbNewLine & DbRes.DbMessage
                                    Dim Caption As String = DbRes.ErrTitle
                                    If String.IsNullOrEmpty(Caption) Then Caption = "Verarbeitungsfehler Server!"
                                    QuavitoMsgBox.ShowHint(Me, Mesg, Caption, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
                                Else
                                    QuavitoMsgBox.ShowHint(Me, DbRes.DbMessage, "Server-Meldung", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
                                End If

                                DbRes = Nothing
                                Me.FillList(New Microsoft.VisualBasic.Collection)
                            End If
                        End If


                    Else
                        ' On failure the list is cleared, so rows of the previously marked person
                        ' never stay beside the newly marked one.
                        QuavitoMsgBox.ShowHint(Me, "Die Daten konnten nicht abgerufen werden", "Verarbeitungsfehler", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                        Me.FillList(New Microsoft.VisualBasic.Collection)
                    End If
                End With
        End Select

    End Sub

    ''' <summary>
    ''' Replaces the list content with one row per QuavitoBlaSelItem. An empty collection leaves an
    ''' empty list.
    ''' </summary>
    Private Sub FillList(ByVal DataCol As Microsoft.VisualBasic.Collection)
        Dim Row As Weltenor.Common.Gui.QuavitoCcListRow = Nothing
        Dim Itm As Weltenor.Common.Gui.QuavitoCcListItem = Nothing
        Try
            With lvwSel
                ' Old rows are removed first, so each call fully replaces the list rather than
                ' appending to it.
                .Rows.Clear()
                Dim TmpStr As String = String.Empty

                Dim DtaItm As QuavitoBlaSelItem

                ' Each element is cast to QuavitoBlaSelItem. An element of another type throws,
                ' the catch swallows it, and rows added so far remain while the button reset below
                ' is skipped.
                For Each DtaItm In DataCol
                    ' Cells are added in the same order as the columns from InitLists: Von, Bis,
                    ' Betrag, EditDate, then the status text.
                    Row = .Rows.Add()
                    With Row
                        .Add(DtaItm.Von)
                        .Add(DtaItm.Bis)
                        .Add(DtaItm.Betrag)
                        .Add(DtaItm.EditDate)

                        ' IsDelete is checked before IsStorno, so an entry with both flags set
                        ' shows "gelöscht".
                        If DtaItm.IsDelete Then
                            .Add("gelöscht")
                        ElseIf DtaItm.IsStorno Then
                            .Add("storniert")
                        Else
                            .Add(" ")
                        End If

                        ' Deleted and cancelled rows are struck through on every cell except the
                        ' last; with five cells, cells 0 to 3 get the strikeout and cell 4, the
                        ' status text, does not.
                        If (DtaItm.IsStorno Or DtaItm.IsDelete) Then
                            For n As Integer = 0 To .Count - 1
                                Itm = .ListItem(n)
                                If n <> Row.Count - 1 Then
                                    ' The base font comes from the cell itself, else from the
                                    ' list's DataFont, else from this control's Font, so the
                                    ' strikeout keeps the size and family already in use.
                                    If Itm.Font Is Nothing Then
                                        If Not lvwSel.DataFont Is Nothing Then
                                            Itm.Font = New Font(lvwSel.DataFont, FontStyle.Strikeout)
                                        Else
                                            Itm.Font = New Font(Me.Font, FontStyle.Strikeout)
                                        End If
                                    Else
                                        Itm.Font = New Font(Itm.Font, FontStyle.Strikeout)
                                    End If
                                End If
                                ' Every cell in the row, status cell included, stops using the
                                ' standard font.
                                Itm.UseStandardFont = False

                                ' Deleted rows are also coloured dark red, and this colour applies
                                ' to all cells including the status cell; cancelled rows keep the
                                ' standard colour.
                                If DtaItm.IsDelete Then
                                    Itm.FontColor = Color.DarkRed
                                    Itm.UseStandardColor = False
                                End If

                                Itm = Nothing
                            Next
                        End If
                    End With


                    ' The Tag is the only link from a row back to its entry; the click handlers
                    ' and all three buttons read it back from here.
                    Row.Tag = DtaItm

                Next

                ' No row is selected after a refill, so the buttons stay disabled until a row
                ' click enables them again.
                btnDel.Enabled = False
                btnEdit.Enabled = False
                btnPrint.Enabled = False

            End With
        Catch ex As Exception

        End Try
        ' The refresh sits outside the Try, so it runs even when filling stopped part way.
        lvwSel.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the PDF of the selected entry after fetching it through GetBLhnItemDALLAVEL; the same
    ''' sequence also runs on a double click of a deleted or cancelled row.
    ''' </summary>
    Private Sub btnPrint_Click(sender As Object, e As EventArgs) Handles btnPrint.Click
        Dim BlaSelItm As QuavitoBlaSelItem
        Dim PdfFile As IO.FileInfo
        Dim Mesg As String
        Dim Caption As String

        If lvwSel.SelectedRow Is Nothing Then
            QuavitoMsgBox.ShowHint(Me, "Es ist keine Bruttolohnabrechnung zum drucken ausgewählt", "Fehlende Auswahl", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
        Else
            Try
                ' A tag that is not a QuavitoBlaSelItem throws here and is reported by the catch
                ' below.
                BlaSelItm = DirectCast(lvwSel.SelectedRow.Tag, QuavitoBlaSelItem)
                With _GtwAcc
                    ' PdfFile is set to Nothing before the call, so if it is still Nothing
                    ' afterwards, no file was supplied.
                    PdfFile = Nothing
                    ' The entry is identified by its ID together with the year of its Von date.
                    If .GetBLhnItemDALLAVEL(BlaSelItm.ID, BlaSelItm.Von.Year, PdfFile) Then
                        If (PdfFile Is Nothing) Then
                            QuavitoMsgBox.ShowHint(Me, "Es stehen leider keine PDF-Daten zur Verfügung!", "Verarbeitungshinweis", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                        Else
                            ' FileInfo caches file state, so Refresh is needed for Exists to
                            ' reflect the disk as it is now.
                            PdfFile.Refresh()
                            If Not PdfFile.Exists Then
                                QuavitoMsgBox.ShowHint(Me, "Die angeforderten PDF-Daten wurden zwischenzeitlich vom Computer entfernt!", "Verarbeitungshinweis", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                            Else
                                ' The full path is handed to Process.Start, so the file opens in
                                ' whatever program the system associates with it.
                                System.Diagnostics.Process.Start(PdfFile.FullName)
                            End If
                        End If
                    Else
                        ' When the fetch returns False, a TmxDbAccResult is reported; with no
                        ' result at all, a stored exception is shown in detail, and otherwise a
                        ' generic hint appears.
                        If .HasResult Then
                            If TypeOf .Result Is TmxDbAccResult Then
                                Dim DbRes As TmxDbAccResult = DirectCast(.Result, TmxDbAccResult)
                                ' A DbRetVal of 998 produces no message at all; any other value is
                                ' shown as an error or as information depending on IsError.
                                If (DbRes.DbRetVal <> 998) Then
                                    If DbRes.IsError Then
                                        Mesg = "Fehlernummer: " & DbRes.DbRetVal.ToString() & vbNewLine & vbNewLine & DbRes.DbMessage
                                        Caption = DbRes.ErrTitle
                                        If String.IsNullOrEmpty(Caption) Then Caption = "Verarbeitungsfehler Server!"
                                        QuavitoMsgBox.ShowHint(Me, Mesg, Caption, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
                                    Else
                                        QuavitoMsgBox.ShowHint(Me, DbRes.DbMessage, "Server-Meldung", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
                                    End If
                                End If

                                DbRes = Nothing
                            End If

                        Else
                            If .HasException Then
                                QuavitoMsgBox.ShowError(Me, "Datenübertragungsfehler", "Beim Datenabruf trat folender Fehler auf:", "GetBLhnItemDALLAVEL", .LastException, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
                            Else
                                QuavitoMsgBox.ShowHint(Me, "Es traten Probleme beim Datenabruf auf", "Verarbeitungshinweis", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                            End If
                        End If
                    End If


                End With

            Catch ex As Exception
                QuavitoMsgBox.ShowError(Me, "Verarbeitunsfehler", "", "Druckausgabe", ex, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Opens the selected entry in the edit dialog, then reloads the list so changes made in the
    ''' dialog show up in the rows.
    ''' </summary>
    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        Dim Mesg As String
        Dim Caption As String
        Dim BlaSelItm As QuavitoBlaSelItem
        If lvwSel.SelectedRow Is Nothing Then
            QuavitoMsgBox.ShowHint(Me, "Es ist keine Bruttolohnabrechnung zum bearbeiten ausgewählt", "Fehlende Auswahl", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
        Else
            Try
                BlaSelItm = DirectCast(lvwSel.SelectedRow.Tag, QuavitoBlaSelItem)
                ' EditBLA shows the dialog modally, so the reload below only starts after the
                ' dialog has been closed.
                EditBLA(BlaSelItm)
                Mesg = String.Empty
                With _GtwAcc
                    ' The reload uses the entry's fkPersID rather than the current marking in
                    ' ucPersSel, so it shows the person that owns the edited entry.
                    If .GetBLhnPersSelDALLAVEL(BlaSelItm.fkPersID) Then
                        If .HasResult Then
                            If TypeOf .Result Is Microsoft.VisualBasic.Collection Then
                                ' A successful reload replaces all rows and disables the buttons
                                ' again, so the user must click a row before the next action.
                                Me.FillList(CType(.Result, Microsoft.VisualBasic.Collection))
                            ElseIf TypeOf .Result Is TmxDbAccResult Then
                                Dim DbRes As TmxDbAccResult = DirectCast(.Result, TmxDbAccResult)
                                If DbRes.IsError Then
                                    Mesg = "Fehlernummer: " & DbRes.DbRetVal.ToString() & vbNewLine & vbNewLine & DbRes.DbMessage
                                    Caption = DbRes.ErrTitle
                                    If String.IsNullOrEmpty(Caption) Then Caption = "Verarbeitungsfehler Server!"
                                    QuavitoMsgBox.ShowHint(Me, Mesg, Caption, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
                                Else
                                    QuavitoMsgBox.ShowHint(Me, DbRes.DbMessage, "Server-Meldung", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
                                End If

                                DbRes = Nothing

                            End If
                        End If
                    Else
                        QuavitoMsgBox.ShowHint(Me, "Die Daten konnten nicht abgerufen werden", "Verarbeitungsfehler", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                    End If
                End With

            Catch ex As Exception
                QuavitoMsgBox.ShowError(Me, "Verarbeitunsfehler", "", "Druckausgabe", ex, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Deletes the selected entry after two flag checks and a confirmation question, then reloads
    ''' the person's list so the row appears struck through and marked as deleted.
    ''' </summary>
    Private Sub btnDel_Click(sender As Object, e As EventArgs) Handles btnDel.Click
        Dim BlaSelItm As QuavitoBlaSelItem
        Dim Mesg As String
        Dim qRes As MsgBoxResult
        Dim Caption As String
        If lvwSel.SelectedRow Is Nothing Then
            QuavitoMsgBox.ShowHint(Me, "Es ist keine Bruttolohnabrechnung zum löschen ausgewählt", "Fehlende Auswahl", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
        Else
            Try
                BlaSelItm = DirectCast(lvwSel.SelectedRow.Tag, QuavitoBlaSelItem)
                ' Deleted and cancelled entries are refused here even if the button is enabled; a
                ' row click leaves Delete enabled for a cancelled row, so this check is what stops
                ' it.
                If BlaSelItm.IsDelete Then
                    QuavitoMsgBox.ShowHint(Me, "Diese Abrechnung ist bereits gelöscht!", "Verarbeitung nicht möglich!", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
                    Exit Sub
                End If
                If BlaSelItm.IsStorno Then
                    QuavitoMsgBox.ShowHint(Me, "Stornierte Abrechnungen können nicht gelöscht werden!", "Verarbeitung nicht möglich!", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
                    Exit Sub
                End If

                Mesg = "Möchten Sie die ausgewählte Bruttolohnabrechnung wirklich löschen?" & vbNewLine & vbNewLine _
                       & "Gelöschte Abrechnungen können nicht wieder aktiviert werden." & vbNewLine _
                       & "Sie können gelöschte Abrechnungen jedoch weiterhin ausdrucken." & vbNewLine _
                       & "Sie können ebenfalls eine neue Abrechnung für den Zeitraum der gelöschten Abrechnung erstellen." _
                       & vbNewLine & vbNewLine _
                       & "Möchten Sie das Löschen jetzt ABBRECHEN?"
                ' The question asks whether the user wants to cancel the deletion, so the answers
                ' work in reverse order to a usual confirmation.
                qRes = QuavitoMsgBox.ShowYesNo(Me, Mesg, "Sicherheitsnachfrage ""Löschen""")

                ' Yes leaves without deleting; only No goes on to the server call.
                If (qRes = MsgBoxResult.Yes) Then Exit Sub

                '' Löschen ausführen:
                If _GtwAcc.BLhnDeleteItemDALLAVEL(BlaSelItm.ID, BlaSelItm.Von.Year) Then
                    _GtwAcc.ShowDallavelRes(Me, _GtwAcc.Result)
                Else
                    _GtwAcc.ShowDallavelRes(Me, _GtwAcc.Result)
                End If

                '' Liste neu aufbauen:
                With _GtwAcc
                    ' The reload goes through fkPersID, as in btnEdit_Click, so the rows reflect
                    ' the state after the deletion.
                    If .GetBLhnPersSelDALLAVEL(BlaSelItm.fkPersID) Then
                        If .HasResult Then
                            If TypeOf .Result Is Microsoft.VisualBasic.Collection Then
                                Me.FillList(CType(.Result, Microsoft.VisualBasic.Collection))
                            ElseIf TypeOf .Result Is TmxDbAccResult Then
                                Dim DbRes As TmxDbAccResult = DirectCast(.Result, TmxDbAccResult)
                                If DbRes.IsError Then
                                    Mesg = "Fehlernummer: " & DbRes.DbRetVal.ToString() & vbNewLine & vbNewLine & DbRes.DbMessage
                                    Caption = DbRes.ErrTitle
                                    If String.IsNullOrEmpty(Caption) Then Caption = "Verarbeitungsfehler Server!"
                                    QuavitoMsgBox.ShowHint(Me, Mesg, Caption, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
                                Else
                                    QuavitoMsgBox.ShowHint(Me, DbRes.DbMessage, "Server-Meldung", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
                                End If

                                DbRes = Nothing
                            End If
                        End If
                    Else
                        QuavitoMsgBox.ShowHint(Me, "Die Daten konnten nicht abgerufen werden", "Verarbeitungsfehler", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                    End If
                End With

            Catch ex As Exception
                QuavitoMsgBox.ShowError(Me, "Verarbeitunsfehler", "", "Druckausgabe", ex, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Enables the buttons for the clicked row from the flags of its Tag: a normal row enables all
    ''' three, a cancelled row enables Print and Delete, and a deleted row enables Print only.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowClicked(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowClicked
        Dim BlaSelItm As QuavitoBlaSelItem
        Try
            ' A Tag of another type throws here, and the Catch disables all three buttons.
            BlaSelItm = DirectCast(e.Row.Tag, QuavitoBlaSelItem)
            If Not BlaSelItm Is Nothing Then
                btnPrint.Enabled = True
                btnEdit.Enabled = True
                btnDel.Enabled = True

                ' The rules run in order, so for a row with both flags set the IsDelete branch
                ' wins and only Print stays enabled.
                If BlaSelItm.IsStorno Then
                    btnEdit.Enabled = False
                    btnDel.Enabled = True
                End If

                If BlaSelItm.IsDelete Then
                    btnEdit.Enabled = False
                    btnDel.Enabled = False
                End If
            Else
                btnPrint.Enabled = False
                btnEdit.Enabled = False
                btnDel.Enabled = False
            End If

        Catch ex As Exception
            btnPrint.Enabled = False
            btnEdit.Enabled = False
            btnDel.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Sets the buttons exactly as a single click does, then opens the PDF for a deleted or
    ''' cancelled row or the edit dialog for any other row.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Dim BlaSelItm As QuavitoBlaSelItem
        Dim PdfFile As IO.FileInfo
        Dim Mesg As String
        Dim Caption As String
        Try
            BlaSelItm = DirectCast(e.Row.Tag, QuavitoBlaSelItem)
            If Not BlaSelItm Is Nothing Then
                btnPrint.Enabled = True
                btnEdit.Enabled = True
                btnDel.Enabled = True

                If BlaSelItm.IsStorno Then
                    btnEdit.Enabled = False
                    btnDel.Enabled = True
                End If

                If BlaSelItm.IsDelete Then
                    btnEdit.Enabled = False
                    btnDel.Enabled = False
                End If

                ' Deleted and cancelled entries cannot be edited, so a double click on them shows
                ' their PDF instead, using the same sequence and messages as btnPrint_Click.
                If BlaSelItm.IsDelete Or BlaSelItm.IsStorno Then
                    With _GtwAcc
                        PdfFile = Nothing
                        If .GetBLhnItemDALLAVEL(BlaSelItm.ID, BlaSelItm.Von.Year, PdfFile) Then
                            If (PdfFile Is Nothing) Then
                                QuavitoMsgBox.ShowHint(Me, "Es stehen leider keine PDF-Daten zur Verfügung!", "Verarbeitungshinweis", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                            Else
                                PdfFile.Refresh()
                                If Not PdfFile.Exists Then
                                    QuavitoMsgBox.ShowHint(Me, "Die angeforderten PDF-Daten wurden zwischenzeitlich vom Computer entfernt!", "Verarbeitungshinweis", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                                Else
                                    System.Diagnostics.Process.Start(PdfFile.FullName)
                                End If
                            End If
                        Else
                            If .HasResult Then
                                If TypeOf .Result Is TmxDbAccResult Then
                                    Dim DbRes As TmxDbAccResult = DirectCast(.Result, TmxDbAccResult)
                                    If (DbRes.DbRetVal <> 998) Then
                                        If DbRes.IsError Then
                                            Mesg = "Fehlernummer: " & DbRes.DbRetVal.ToString() & vbNewLine & vbNewLine & DbRes.DbMessage
                                            Caption = DbRes.ErrTitle
                                            If String.IsNullOrEmpty(Caption) Then Caption = "Verarbeitungsfehler Server!"
                                            QuavitoMsgBox.ShowHint(Me, Mesg, Caption, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
                                        Else
                                            QuavitoMsgBox.ShowHint(Me, DbRes.DbMessage, "Server-Meldung", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information))
                                        End If
                                    End If

                                    DbRes = Nothing
                                End If

                            Else
                                If .HasException Then
                                    QuavitoMsgBox.ShowError(Me, "Datenübertragungsfehler", "Beim Datenabruf trat folender Fehler auf:", "GetBLhnItemDALLAVEL", .LastException, (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Error))
                                Else
                                    QuavitoMsgBox.ShowHint(Me, "Es traten Probleme beim Datenabruf auf", "Verarbeitungshinweis", (Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Critical))
                                End If
                            End If
                        End If
                    End With

                Else
                    ' Unlike btnEdit_Click, a failed reload after editing shows no message; the
                    ' list only changes when a Collection comes back.
                    EditBLA(BlaSelItm)
                    If _GtwAcc.GetBLhnPersSelDALLAVEL(BlaSelItm.fkPersID) AndAlso _GtwAcc.HasResult AndAlso TypeOf _GtwAcc.Result Is Microsoft.VisualBasic.Collection Then
                        Me.FillList(CType(_GtwAcc.Result, Microsoft.VisualBasic.Collection))
                    End If
                End If

            Else
                btnPrint.Enabled = False
                btnEdit.Enabled = False
                btnDel.Enabled = False
            End If

        Catch ex As Exception
            btnPrint.Enabled = False
            btnEdit.Enabled = False
            btnDel.Enabled = False
        End Try
    End Sub


#End Region

#Region " --- private Variables and Properties --- "
    ''' <summary>
    ''' This stays Nothing until QuavitoInitControl has run, and every data call in this control
    ''' goes through it.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess
    Private _IsIntern As Boolean

#End Region

#Region " ---  --- "
    ''' <summary>
    ''' Fetches the edit data of one entry and, if it comes back as a QuavitoBlaPersBlaEditItem,
    ''' shows it modally in a new frmBlaEdit; every other result is passed to ShowDallavelRes.
    ''' </summary>
    Private Sub EditBLA(ByVal BlaSelItm As QuavitoBlaSelItem)
        With Me._GtwAcc

            ' The entry is identified by its ID and the year of its Von date, the same pair used
            ' for the PDF fetch and for deletion.
            If (.GetBLhnItem4EditDALLAVEL(BlaSelItm.ID, BlaSelItm.Von.Year)) Then
                If (.HasResult) Then
                    If TypeOf (.Result) Is QuavitoBlaPersBlaEditItem Then
                        Dim frmA As New frmBlaEdit
                        With frmA
                            .ShowInTaskbar = False
                            .StartPosition = FormStartPosition.CenterScreen
                            ' The dialog gets the shared gateway and the fetched edit item; the
                            ' item is read from Result before any further gateway call can replace
                            ' it.
                            .QuavitoInitControl(Me._GtwAcc, DirectCast(Me._GtwAcc.Result, QuavitoBlaPersBlaEditItem))
                            ' ShowDialog blocks until the dialog closes, which lets the callers
                            ' reload the list right after EditBLA returns.
                            .ShowDialog()

                            ' A form shown with ShowDialog is not disposed when it closes, so it
                            ' is disposed here explicitly.
                            .Dispose()
                        End With


                    Else
                        .ShowDallavelRes(Me, .Result)
                    End If
                End If
            Else
                ' A failed fetch with a result shows that result, while a failed fetch without one
                ' returns silently.
                If .HasResult Then
                    .ShowDallavelRes(Me, .Result)
                End If
            End If

        End With
    End Sub

#End Region
End Class
#End Region
