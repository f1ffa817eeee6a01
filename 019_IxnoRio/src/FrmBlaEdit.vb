' Provides a dialog that shows one person's shifts for a period, lets the user choose which of
' them go into a Bla, edits the pay parameters of that Bla, and requests a preview, a final run or
' a PDF through a gateway object. QuavitoInitControl must be called first: it keeps the gateway
' and the Bla item, fills the shift list through FillShifts and loads the parameter fields through
' HndlMaskValues. Each list row carries its shift item in Tag, and the check box of its first cell
' marks the row as selected. Shifts that are incomplete or longer than 86399 seconds are never
' checked by FillShifts, and the select menu and the row-check handler uncheck them.
' btnShowPrev_Click writes the fields back into the same Bla object, sends it with the selected
' shift IDs and branches on the type of the result it gets back.
Option Explicit On
Option Infer Off
Option Strict On

Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.BLA
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api

Public Class frmBlaEdit
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Gateway set by QuavitoInitControl; while it is Nothing, btnShowPrev_Click does nothing at
    ''' all.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess
    Private _LastMousePos As Point
    ''' <summary>
    ''' Drag anchors taken on mouse-down over the title label: the form's location at that moment
    ''' and the cursor position in screen coordinates.
    ''' </summary>
    Private _frmStartPos As Point
    Private _frmMoveStartPos As Point
    ''' <summary>
    ''' Guard flag raised around check changes made by code, so lvwShft_QuavitoRowCheckedChanged and
    ''' the select-menu loops skip rows while it is True and no warnings pop up for programmatic
    ''' changes.
    ''' </summary>
    Private _IsIntern As Boolean = False
    Private _NoFirstCall As Boolean = True
    ''' <summary>
    ''' Bla item handed to QuavitoInitControl; btnShowPrev_Click writes the mask values back into
    ''' this same object before sending it.
    ''' </summary>
    Private _BlaData As QuavitoBlaPersBlaEditItem
    Private _RegHdl As New QuavitoRegHdlAllg

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        InitLists()

    End Sub

    ''' <summary>
    ''' Defines the six shift-list columns in the same order in which FillShifts adds the cells of
    ''' each row, so a change in one must be mirrored in the other.
    ''' </summary>
    Private Sub InitLists()
        Dim Spaltenkopf As QuavitoCcListColumn
        With lvwShft
            ' Columns are added only when the list has no headers yet, so a second call does not
            ' duplicate them.
            If .Headers.Count < 1 Then
                'Spaltenköpfe hinzufügen
                Spaltenkopf = Nothing
                'Spalte "Von"
                Spaltenkopf = New QuavitoCcListColumn
                With Spaltenkopf
                    .ColumnName = "Von" 'Columnname absichtlich nicht übersetzt
                    .ColumnWidth = 130
                    ' This is the only column with ColumnChecked set; its cell, ListItem(0), holds
                    ' the row's selection state that every other method reads.
                    .ColumnChecked = True
                    .DataFormat = "dd/MM/ HH:mm"
                    .ColumnDataType = quavitoCciListDataTypes.DateTime
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .Text = "Von"
                End With
                .Headers.Add(Spaltenkopf)
                'Spalte "bis"
                Spaltenkopf = New QuavitoCcListColumn
                With Spaltenkopf
                    .ColumnName = "bis" 'Columnname absichtlich nicht übersetzt
                    .ColumnWidth = 110
                    .ColumnChecked = False
                    .DataFormat = "dd/MM/ HH:mm"
                    .ColumnDataType = quavitoCciListDataTypes.DateTime
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .Text = "Bis"
                End With
                .Headers.Add(Spaltenkopf)
                'Spalte "Kennzeichen"
                Spaltenkopf = New QuavitoCcListColumn
                With Spaltenkopf
                    .ColumnName = "Kennz" 'Columnname absichtlich nicht übersetzt
                    .ColumnWidth = 120
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.String
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .Text = "Kennz."
                End With
                .Headers.Add(Spaltenkopf)
                'Spalte "Konzernprojekt"
                Spaltenkopf = New QuavitoCcListColumn
                With Spaltenkopf
                    .ColumnName = "Konz" 'Columnname absichtlich nicht übersetzt
                    .ColumnWidth = 70
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.String
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .Text = "Konz."
                End With
                .Headers.Add(Spaltenkopf)
                'Spalte "Umsatz Tax"
                Spaltenkopf = New QuavitoCcListColumn
                With Spaltenkopf
                    .ColumnName = "UmTax"  'Columnname absichtlich nicht übersetzt
                    .ColumnWidth = 100
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.decimal
                    .DataFormat = "#,##0.00"
                    .HeaderAlignment = ContentAlignment.MiddleCenter
                    .RowAlignment = ContentAlignment.MiddleRight
                    .Text = "Ums. Tax."
                End With
                .Headers.Add(Spaltenkopf)
                'Spalte "Umsatz Gesamt"
                Spaltenkopf = New QuavitoCcListColumn
                With Spaltenkopf
                    .ColumnName = "UmGes"  'Columnname absichtlich nicht übersetzt
                    .ColumnWidth = 100
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.decimal
                    .DataFormat = "#,##0.00"
                    .HeaderAlignment = ContentAlignment.MiddleCenter
                    .RowAlignment = ContentAlignment.MiddleRight
                    .Text = "Ums. ges."
                End With
                .Headers.Add(Spaltenkopf)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns True when all steps run through and False on any exception. The steps run in order:
    ''' keep the gateway, fill the list, load the mask, set the labels, and only then store the Bla
    ''' item, so _BlaData is left unchanged if an earlier step throws.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess,
                                   ByVal Bla As QuavitoBlaPersBlaEditItem) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            'Die Daten des Bla-Objektes in die Maske übertragen
            Bla.ID = Bla.BlaID  'Die eindeutige ID als Template-ID setzen
            ' FillShifts reads Bla.ShiftIDisUsed to pre-check the rows, and HndlMaskValues copies
            ' the parameter properties into the input controls; both work on the item passed in,
            ' not on _BlaData.
            FillShifts(Bla)
            HndlMaskValues(DirectCast(Bla, QuavitoBlaTmplData), True)
            ' In .NET format strings "/" is replaced by the current culture's date separator, so
            ' under a German culture a start date of 1 March 2019 appears as 01.03.2019.
            lblZeitr.Text = "vom " & Bla.Von.ToString("dd/MM/yyyy") & " " & "bis zum " & Bla.Bis.ToString("dd/MM/yyyy")
            lblPers.Text = Bla.PersID & " - " & Bla.Vorname & " " & Bla.Nachname
            Me.Refresh()
            ' Stored here because btnShowPrev_Click takes its data from this field and not from
            ' the parameter.
            Me._BlaData = Bla
            'Die Kurzpause-Option nur für ab 2018 einsetzen
            chkPause15.Visible = Bla.Von.Year >= 2018
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub
    Private Sub me_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        _LastMousePos = e.Location
    End Sub

    ''' <summary>
    ''' Draws a 2-pixel frame in the border colour around the client area.
    ''' </summary>
    Private Sub Me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim Rct As Rectangle
        Try
            ' The rectangle is moved in by 1 pixel and shrunk by 2 in each direction so that the
            ' 2-pixel pen, drawn centred on the edge, stays inside the client area on all four
            ' sides.
            Rct = Me.ClientRectangle
            Rct.X += 1
            Rct.Y += 1
            Rct.Height -= 2
            Rct.Width -= 2
            Using pn As New Pen(quavitoGuiColors.CtrlBorder, 2.0F)
                e.Graphics.DrawRectangle(pn, Rct)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Both Enter and Escape only close the form; neither one saves or sends anything.
    ''' </summary>
    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Enter) Or (e.KeyCode = Keys.Escape) Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Only the left button starts a drag; the start point is turned into screen coordinates so
    ''' later moves are measured independently of the form's own position.
    ''' </summary>
    Private Sub quavitoLblTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles quavitoLblTitle.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            _frmStartPos = Me.Location
            _frmMoveStartPos = Me.PointToScreen(e.Location)
        End If
    End Sub
    Private Sub quavitoLblTitle_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoLblTitle.MouseHover

    End Sub

    ''' <summary>
    ''' Moves the form by the cursor's offset from the drag start. Example: form at (100,100), press
    ''' at screen (150,120), cursor now at (170,125) gives a new location of (100+170-150,
    ''' 100+125-120) = (120,105).
    ''' </summary>
    Private Sub quavitoLblTitle_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles quavitoLblTitle.MouseMove
        Dim NowMovePos As Point
        If e.Button = Windows.Forms.MouseButtons.Left Then
            NowMovePos = Me.PointToScreen(e.Location)
            Me.Location = New Point(_frmStartPos.X + NowMovePos.X - _frmMoveStartPos.X,
                                       _frmStartPos.Y + NowMovePos.Y - _frmMoveStartPos.Y)
        End If
    End Sub

    'Markier-Button-Click-Event der Schichten-Liste
    Private Sub cmsShiftsSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAll.Click,
                                                                                                tsmiInv.Click,
                                                                                                tsmiNo.Click
        ' Select Case True picks the first branch whose expression is True, which here means the
        ' menu item that raised the event.
        Select Case True
            Case sender.Equals(tsmiAll)
                'Alle auswählen
                For Each R As QuavitoCcListRow In lvwShft.Rows
                    ' Only rows whose Tag holds a shift item are touched; rows are skipped while
                    ' _IsIntern is already raised.
                    If (TypeOf R.Tag Is QuavitoBlaShiftItem) And (Not _IsIntern) Then
                        With DirectCast(R.Tag, QuavitoBlaShiftItem)
                            ' A shift counts as unusable when it is marked incomplete or when its
                            ' start and end lie more than 86399 seconds apart in either order.
                            ' Example: 06:00 on one day to 06:30 on the next is 88200 seconds, so
                            ' that row is unchecked instead of selected.
                            If (.Unvollstdg = True) Or (Math.Abs(.Ende.Subtract(.Start).TotalSeconds) > 86399) Then
                                'Eine unvollstängige Schicht oder eine Schicht, die durch die Verschmelzung von zwei Einzelschichten so groß wurde, dass
                                '    sie nicht mehr in einem Bla vollständig darstellbar ist, kann nicht zu einer Bla-Erstellung herangezogen werden:
                                _IsIntern = True
                                ' The flag is raised only for this single assignment so the
                                ' row-check handler does not show its warning for every unusable
                                ' row in the loop.
                                R.ListItem(0).Checked = False
                                _IsIntern = False
                            Else
                                _IsIntern = True
                                R.ListItem(0).Checked = True
                                _IsIntern = False
                            End If
                        End With
                    End If
                Next
            ' Inverts the selection of usable rows only; an unusable row ends up unchecked
            ' whatever its state was before.
            Case sender.Equals(tsmiInv)
                'Umkehr der Auswahl
                For Each R As QuavitoCcListRow In lvwShft.Rows
                    If (TypeOf R.Tag Is QuavitoBlaShiftItem) And (Not _IsIntern) Then
                        With DirectCast(R.Tag, QuavitoBlaShiftItem)
                            If (.Unvollstdg = True) Or (Math.Abs(.Ende.Subtract(.Start).TotalSeconds) > 86399) Then
                                'Eine unvollstängige Schicht oder eine Schicht, die durch die Verschmelzung von zwei Einzelschichten so groß wurde, dass
                                '    sie nicht mehr in einem Bla vollständig darstellbar ist, kann nicht zu einer Bla-Erstellung herangezogen werden:
                                _IsIntern = True
                                R.ListItem(0).Checked = False
                                _IsIntern = False
                            Else
                                _IsIntern = True
                                R.ListItem(0).Checked = Not R.ListItem(0).Checked
                                _IsIntern = False
                            End If
                        End With
                    End If
                Next
            ' Clears every row, including rows whose Tag is not a shift item, and does not raise
            ' _IsIntern.
            Case sender.Equals(tsmiNo)
                'Auswahl auflösen
                For Each R As QuavitoCcListRow In lvwShft.Rows
                    R.ListItem(0).Checked = False
                Next
        End Select
        ' Refresh and Invalidate redraw the list so the new check marks become visible at once.
        lvwShft.Refresh()
        lvwShft.Invalidate()
        ' The preview button is enabled exactly when at least one row is still checked after the
        ' change.
        btnShowPrev.Enabled = CheckForPrevEnable()
    End Sub


    ''' <summary>
    ''' Rebuilds the shift list from Bla.ListOfAllShifts: one row per shift, cells in the column
    ''' order set up by InitLists. An exception stops the loop and is swallowed, so the rows added
    ''' up to that point stay in the list.
    ''' </summary>
    Private Sub FillShifts(ByVal Bla As QuavitoBlaPersBlaEditItem)
        'Daten eine vorhandenen Bla anzeigen
        Try
            Dim Row As QuavitoCcListRow = Nothing
            Dim Itm As QuavitoCcListItem = Nothing
            ' Clearing first means repeated calls show only the shifts of the Bla passed in.
            lvwShft.Rows.Clear()
            Dim VglLst As String = String.Empty
            For Each S As QuavitoBlaShiftItem In Bla.ListOfAllShifts.Values
                'Neulisting aufbauen
                Row = lvwShft.Rows.Add()
                With Row
                    .Add(S.Start)               'Beginn 
                    .Add(S.Ende)                'Ende
                    .Add(S.Kennzeichen) 'Kennzeichen
                    .Add(S.KonzID)              'Konzern-Projekt
                    .Add(S.UmsatzTax)           'Umsatz TAX
                    .Add(S.UmsatzTotal)         'Umsatz Gesamt
                    ' Unusable rows are coloured dark red in every cell and never get a check mark
                    ' here; usable rows are checked when the Bla already uses that shift ID.
                    If (S.Unvollstdg = True) Or (Math.Abs(S.Ende.Subtract(S.Start).TotalSeconds) > 86399) Then
                        'Eine unvollstängige Schicht oder eine Schicht, die durch die Verschmelzung von zwei Einzelschichten so groß wurde, dass
                        '    sie nicht mehr in einem Bla vollständig darstellbar ist, kann nicht zu einer Bla-Erstellung herangezogen werden:
                        For C As Integer = 0 To .Count - 1
                            Itm = .ListItem(C)
                            Itm.FontColor = Color.DarkRed
                            Itm.UseStandardColor = False
                            Itm = Nothing
                        Next
                    Else
                        'Checkzustand setzen
                        .ListItem(0).Checked = Bla.ShiftIDisUsed(S.ID)
                    End If
                End With
                ' The shift item in Tag is what the select menu, the row-check handler and
                ' btnShowPrev_Click read back, including its ID.
                Row.Tag = S
            Next
        Catch ex As Exception
        End Try
        lvwShft.Refresh()
    End Sub
    'Wertübergabe der Formularfelder übergeben oder einlesen
    Private Function HndlMaskValues(ByRef Data As QuavitoBlaTmplData,
                                    ByVal ToMask As Boolean,
                                    Optional ByVal CheckData As Boolean = False) As Boolean
        'Parameterbedeutung:
        '--------------------
        '   Rückgabe:       Result-Boolean True = Erfolgreich Abgearbeitet und Felddaten korrekt eingegeben
        '                                False = Verarbeitung unterbrochen oder Felder unvollständig/falsch ausgefüllt eingegeben
        '   Data:           QuavitoBlaTmplData: Objekt der Maskendaten
        '   ToMask:         1.: In die Maskenfelder übertragen
        '                   2.: Aus den Maskenfeldern in das Objekt Data übertragen
        '   CheckData:      1.: Die Felder vor Übertragen prüfen
        '                   2.: Die Felder nicht prüfen

        Dim D As QuavitoBlaTmplData
        Dim Ret As Boolean = True
        ' QuavitoBlaTmplData is a class, so D refers to the same object as Data, and writing D's
        ' properties changes that object directly. Ret stays True unless CheckData is set and
        ' DataCheck fails.
        D = Data
        If ToMask Then
            'In die Maske übertragen
            Try
                txtDecStdLhn.Value = D.StdLohn
                chkUseProv.Checked = D.ZhlgPerProv
                txtDecProv.Value = D.ProvisionPrz
                chkProvNtt.Checked = D.ZhlgProvNetto
                chkUseArbWeg.Checked = D.ArbWegNutzen
                ' ArbWegSek is stored in whole seconds and shown as a TimeSpan; 5400 seconds
                ' appears as 01:30:00.
                txtTmeArbWeg.Value = New TimeSpan(0, 0, D.ArbWegSek)
                chkUseMVA.Checked = D.MvA
                txtZuNacht.Value = D.ZschlgNacht
                txtZuNachPlus.Value = D.ZschlgNachtErh
                txtZuSonn.Value = D.ZschlgSonntag
                txtZuFeier.Value = D.ZschlgFeiertag
                txtZuWeihn.Value = D.ZschlgWeihn
                txtZuMax.Value = D.MaxProzent
                chkAddZuschl.Checked = D.ZschlgAddieren
                chkUseZuBegr.Checked = D.ProzentNutzen
                chkNacht2306.Checked = D.Nacht2306
                chkZuMin2.Checked = D.NachtMin2Std
                ' The flag is raised around this assignment only; the pause warning handler itself
                ' decides by Checked and Visible, and QuavitoInitControl sets the box's visibility
                ' only after this call.
                _IsIntern = True
                chkPause15.Checked = D.KurzePause
                _IsIntern = False
            Catch ex As Exception
                QuavitoMsgBox.ShowHint(Me, "Ein oder mehrere Datenfelder konnten nicht eingelesen werden!", "Verarbeitungsfehler")
            End Try
        Else
            'Aus Maske übernehmen
            If CheckData Then
                ' A failed check returns before any property of Data is written, so the object
                ' keeps its old values.
                If DataCheck() = False Then
                    Return False
                End If
            End If
            ' Values are copied whether their controls are visible or not; only the maximum
            ' percentage is reset to 0 when its check box is cleared.
            D.StdLohn = txtDecStdLhn.Value
            D.ZhlgPerProv = chkUseProv.Checked
            D.ProvisionPrz = txtDecProv.Value
            D.ZhlgProvNetto = chkProvNtt.Checked
            ' CInt rounds TotalSeconds to the nearest whole second, so 01:30:00 is stored as 5400.
            D.ArbWegSek = CInt(txtTmeArbWeg.Value.TotalSeconds)
            D.ArbWegNutzen = chkUseArbWeg.Checked
            D.MvA = chkUseMVA.Checked
            D.ZschlgNacht = txtZuNacht.Value
            D.ZschlgNachtErh = txtZuNachPlus.Value
            D.ZschlgSonntag = txtZuSonn.Value
            D.ZschlgFeiertag = txtZuFeier.Value
            D.ZschlgWeihn = txtZuWeihn.Value
            D.ZschlgAddieren = chkAddZuschl.Checked
            D.ProzentNutzen = chkUseZuBegr.Checked
            D.MaxProzent = txtZuMax.Value
            D.Nacht2306 = chkNacht2306.Checked
            D.NachtMin2Std = chkZuMin2.Checked
            'Die Kurzpausen übertragen:
            D.KurzePause = Me.chkPause15.Checked
        End If
        D = Nothing
        Return Ret
    End Function
    ''' <summary>
    ''' Called from HndlMaskValues only when CheckData is True; a False result there stops the
    ''' transfer from the mask into the data object.
    ''' </summary>
    Private Function DataCheck() As Boolean
        DataCheck = True
    End Function
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Validates a row when the user checks it: incomplete shifts and shifts over 86399 seconds are
    ''' unchecked again and explained with a warning. Unchecking a row passes both tests and only
    ''' updates the preview button.
    ''' </summary>
    Private Sub lvwShft_QuavitoRowCheckedChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwShft.QuavitoRowCheckedChanged
        ' Checkbox deaktivieren, falls nur einseitige Schicht vorhanden (ggf. Fehlerhinweis)
        Dim Msg As String           'Hinweismeldung
        Try
            ' Skipped while _IsIntern is True, which covers every check change made by this form's
            ' own code.
            If (TypeOf e.Row.Tag Is QuavitoBlaShiftItem) And (Not _IsIntern) Then
                With DirectCast(e.Row.Tag, QuavitoBlaShiftItem)
                    ' Both tests also require the row to be checked, so clearing the check mark of
                    ' an unusable row raises no message.
                    If .Unvollstdg = True And e.Row.ListItem(0).Checked Then
                        '1. Fall: Die ausgewählte Schicht ist nur teilweise erfasst:
                        _IsIntern = True
                        e.Row.ListItem(0).Checked = False
                        _IsIntern = False
                        Msg = "Dieser Schicht fehlt das Schichtende oder der Schichtbeginn. Sie kann daher nicht zu einer Bruttolohnabrechnung " &
                            "herangezogen werden." & vbNewLine & vbNewLine &
                            "Bitte reparieren Sie zuerst die Schicht und erstellen Sie dann die Bruttolohnabrechnung."

                        QuavitoMsgBox.ShowHint(Me, Msg, "Schicht nicht vollständig", ucQuavitoMsg.SymbolMode.Warning)
                    ElseIf Math.Abs(.Ende.Subtract(.Start).TotalSeconds) > 86399 And e.Row.ListItem(0).Checked Then
                        '2. Fall: Eine Schicht, die durch die Verschmelzung von zwei Einzelschichten so groß wurde, dass sie nicht mehr in einem Bla 
                        '   vollständig dargestellt werden kann:
                        _IsIntern = True
                        e.Row.ListItem(0).Checked = False
                        _IsIntern = False
                        Msg = "Die Dauer der Schicht übersteigt 24 Stunden. Sie kann daher nicht zu einer Bruttolohnabrechnung " &
                            "herangezogen werden." & vbNewLine & vbNewLine &
                            "Bitte reparieren Sie zuerst die Schicht und erstellen Sie dann die Bruttolohnabrechnung."

                        QuavitoMsgBox.ShowHint(Me, Msg, "Schicht zu lang", ucQuavitoMsg.SymbolMode.Warning)

                    End If
                End With
                ' Recomputed after every user check change, including the ones reverted above.
                btnShowPrev.Enabled = CheckForPrevEnable()
            End If
        Catch ex As Exception

        End Try
    End Sub


    'Check- Change-Handlers
    Private Sub CheckBox_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkUseProv.QuavitoCheckChanged,
                                                                                                      chkUseArbWeg.QuavitoCheckChanged,
                                                                                                      chkUseZuBegr.QuavitoCheckChanged
        ' All three handled senders are ccQuavitoCheck, so the cast cannot fail for them.
        Dim chk As ccQuavitoCheck = CType(Sender, ccQuavitoCheck)
        ' Each check box only shows or hides the controls that belong to it; the other settings
        ' stay as they are.
        Select Case True
            Case Sender.Equals(chkUseArbWeg)
                lblUseAbrWeg.Visible = chk.Checked
                txtTmeArbWeg.Visible = chk.Checked
            Case Sender.Equals(chkUseProv)
                lblUseProv.Visible = chk.Checked
                txtDecProv.Visible = chk.Checked
                chkProvNtt.Visible = chk.Checked
            Case Sender.Equals(chkUseZuBegr)
                txtZuMax.Visible = chk.Checked
                ' Resetting to 0 means HndlMaskValues writes 0 into MaxProzent while the option is
                ' off, instead of a value the user can no longer see.
                If chk.Checked = False Then txtZuMax.Value = 0
        End Select
    End Sub

    'Zeigt eine Preview
    Private Sub btnShowPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowPrev.Click
        'Parameterbedeutung:
        '--------------------
        '   Rückgabe: Keine
        Dim Ret As Boolean
        Dim BlaData As QuavitoBlaTmplData
        Dim Prev As Object = Nothing
        Dim Msg As String
        Dim Dlgres As DialogResult
        Dim Frm As frmBLAprev
        Dim ErrLst As TmxDbAccResult            'Die Rotine liefert ein DB-Access-Result zurück, das auch im Fehlerfall
        Dim ErrMsgAdd01 As String
        Dim ErrLst02 As TmxDbAccResult
        Dim ErrMsgAdd02 As String
        ' Without a gateway, from QuavitoInitControl never having run, the click has no effect and
        ' shows no message.
        If _GtwAcc Is Nothing = False Then
            ' IDs are collected in list order, from every checked row whose Tag holds a shift
            ' item.
            Dim IDlist As New List(Of Integer)
            'Zuerst die Schichten aufbereiten
            For Each R As QuavitoCcListRow In Me.lvwShft.Rows
                If R.ListItem(0).Checked Then
                    If (TypeOf R.Tag Is QuavitoBlaShiftItem) Then
                        IDlist.Add((DirectCast(R.Tag, QuavitoBlaShiftItem)).ID)
                    End If
                End If
            Next
            ' With no shift selected, nothing is written into the Bla object and the gateway is
            ' not called.
            If IDlist.Count = 0 Then
                'Keine Schichten ausgewählt
                Msg = "Es wurden keine Schichten für die Bruttolohnabrechnung ausgewählt. Eine Bearbeitung ist nicht möglich!"
                QuavitoMsgBox.ShowHint(Me, Msg, "Fehlende Auswahl", ucQuavitoMsg.SymbolMode.Information)
                Exit Sub
            End If
            ' BlaData refers to the stored Bla item, so the mask values written by HndlMaskValues
            ' remain in _BlaData after this click.
            BlaData = _BlaData
            Prev = Nothing
            Ret = False
            ' The transfer runs with checking enabled; if it fails, the whole request is skipped
            ' without a message.
            If HndlMaskValues(BlaData, False, True) Then
                With Me._GtwAcc
                    ' First gateway call, with mode 0. Its Boolean result is kept in Ret, but the
                    ' branching below depends only on the type of the gateway's Result.
                    Ret = .BLhnGenAbrDALLAVEL(BlaData, IDlist, 0)
                    ' Prev stays Nothing when the gateway has no result, which leads to the Case
                    ' Else message naming the object "Nothing".
                    If .HasResult Then Prev = .Result
                End With
                ' Three outcomes: a database result, a server error object, or anything else,
                ' which is shown as unexpected together with its type name.
                Select Case True
                    Case TypeOf Prev Is TmxDbAccResult
                        ErrLst = DirectCast(Prev, TmxDbAccResult)
                        ' A result with DbRetVal 999 that is not flagged as an error is the case
                        ' in which its DbMessage is shown as text in the preview dialog; every
                        ' other database result is only reported.
                        If ErrLst.DbRetVal = 999 And Not ErrLst.IsError Then
                            'Raise Result 999
                            Frm = New frmBLAprev
                            Dlgres = Windows.Forms.DialogResult.None
                            Frm.txtPrev.Text = ErrLst.DbMessage
                            Frm.StartPosition = FormStartPosition.CenterScreen
                            ' The dialog is shown modally and disposed right after its result has
                            ' been read; OK, Retry and Cancel each lead to their own branch below.
                            Dlgres = Frm.ShowDialog(Me)
                            Frm.Dispose()
                            Select Case Dlgres
                                Case DialogResult.OK
                                    ' Second call with the same data and ID list, now with mode
                                    ' 10; an error result is shown with its number, otherwise its
                                    ' message is shown without a symbol.
                                    Ret = Me._GtwAcc.BLhnGenAbrDALLAVEL(BlaData, IDlist, 10)
                                    If Me._GtwAcc.HasResult Then
                                        If (TypeOf Me._GtwAcc.Result Is TmxDbAccResult) Then
                                            ErrLst02 = DirectCast(Me._GtwAcc.Result, TmxDbAccResult)
                                            If ErrLst02.IsError Then
                                                ErrMsgAdd02 = "Fehlernummer: " & ErrLst02.DbRetVal.ToString & vbNewLine & vbNewLine & ErrLst02.DbMessage
                                                QuavitoMsgBox.ShowHint(Me, ErrMsgAdd02, ErrLst02.ErrTitle, ucQuavitoMsg.SymbolMode.ErrorMessage)
                                            Else
                                                QuavitoMsgBox.ShowHint(Me, ErrLst02.DbMessage, ErrLst02.ErrTitle, ucQuavitoMsg.SymbolMode.None)
                                            End If
                                        End If
                                    Else
                                        Me._GtwAcc.ShowDallavelRes(Me, Me._GtwAcc.Result)
                                    End If
                                Case DialogResult.Retry   'Weiter mit PDF-Creation
                                    ' Mode 11 may return a database result or a FileInfo for the
                                    ' PDF; any other result type shows nothing.
                                    Ret = Me._GtwAcc.BLhnGenAbrDALLAVEL(BlaData, IDlist, 11)   'Erstellung des PDFs aus der Vorschau heraus
                                    If Me._GtwAcc.HasResult Then
                                        If (TypeOf Me._GtwAcc.Result Is TmxDbAccResult) Then
                                            ErrLst02 = DirectCast(Me._GtwAcc.Result, TmxDbAccResult)
                                            If ErrLst02.IsError Then
                                                ErrMsgAdd02 = "Fehlernummer: " & ErrLst02.DbRetVal.ToString & vbNewLine & vbNewLine & ErrLst02.DbMessage
                                                QuavitoMsgBox.ShowHint(Me, ErrMsgAdd02, ErrLst02.ErrTitle, ucQuavitoMsg.SymbolMode.ErrorMessage)
                                            Else
                                                QuavitoMsgBox.ShowHint(Me, ErrLst02.DbMessage, ErrLst02.ErrTitle, ucQuavitoMsg.SymbolMode.None)
                                            End If
                                        ElseIf (TypeOf Me._GtwAcc.Result Is IO.FileInfo) Then
                                            'Bla-PDF anzeigen
                                            Dim Fl As IO.FileInfo = DirectCast(Me._GtwAcc.Result, IO.FileInfo)
                                            ' FileInfo caches file attributes, so Refresh is
                                            ' needed for Exists to reflect whether the file is
                                            ' there now.
                                            Fl.Refresh()
                                            If Fl.Exists = False Then
                                                QuavitoMsgBox.ShowHint(Me, "Die angeforderten PDF-Daten wurden zwischenzeitlich vom Computer entfernt!",
                                                                   "Verarbeitungshinweis",
                                                                   ucQuavitoMsg.SymbolMode.Information)

                                            Else
                                                System.Diagnostics.Process.Start(Fl.FullName)
                                            End If
                                        End If
                                    Else
                                        Me._GtwAcc.ShowDallavelRes(Me, Me._GtwAcc.Result)
                                    End If
                                Case DialogResult.Cancel   'Abbruch
                            End Select
                        Else
                            ' Any result other than the non-error 999 case: errors are shown with
                            ' their number under the result's own title, other values as a
                            ' database message with the return value.
                            Msg = ErrLst.DbMessage
                            Dim Titl As String = ErrLst.ErrTitle
                            If ErrLst.IsError Then
                                Msg = "Fehlernummer: " & ErrLst.DbRetVal.ToString & vbNewLine & vbNewLine & Msg
                                QuavitoMsgBox.ShowHint(Me, Msg, ErrLst.ErrTitle, ucQuavitoMsg.SymbolMode.ErrorMessage)
                            Else
                                Msg = "DB-Rückgabe: " & ErrLst.DbRetVal.ToString & vbNewLine & vbNewLine & Msg
                                QuavitoMsgBox.ShowHint(Me, Msg, "Datenbankmeldung", ucQuavitoMsg.SymbolMode.Info)
                            End If
                        End If
                        ErrLst = Nothing
                    ' A server error object is shown with its code, source and message under a
                    ' title built from its ErrTitle.
                    Case TypeOf Prev Is QuavitoDallavelErrorObj
                        Dim DallavelMsg As String = String.Empty
                        Dim DallavelErr As QuavitoDallavelErrorObj = DirectCast(Prev, QuavitoDallavelErrorObj)
                        DallavelMsg = "Fehlernummer:" & DallavelErr.ErrCode.ToString &
                            vbNewLine & vbNewLine & "Fehlerquelle: " & DallavelErr.ErrSource &
                            vbNewLine & vbNewLine & "Fehlermeldung:" & vbNewLine &
                            "----------------------------" & vbNewLine & DallavelErr.ErrMessage
                        QuavitoMsgBox.ShowHint(Me, DallavelMsg, "Serverfehler: " & DallavelErr.ErrTitle, ucQuavitoMsg.SymbolMode.ErrorMessage)
                        DallavelErr = Nothing
                    Case Else
                        QuavitoMsgBox.ShowHint(Me, "Es wurde ein unerwartetes Objekt empfangen!" & vbNewLine & vbNewLine &
                                           "Objekt: " & If(Prev Is Nothing, "Nothing", Prev.GetType.Name),
                                           "Verarbeitungsproblem",
                                           ucQuavitoMsg.SymbolMode.Information)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True as soon as one row has its first cell checked, and False for an empty list, for
    ''' no checked row, or when an exception occurs.
    ''' </summary>
    Private Function CheckForPrevEnable() As Boolean
        Try
            CheckForPrevEnable = False
            ' The count test is redundant with the loop, which runs zero times on an empty list,
            ' but it keeps the result False in that case.
            If Me.lvwShft.Rows.Count > 0 Then
                For Each R As QuavitoCcListRow In Me.lvwShft.Rows
                    If (R.ListItem(0).Checked) Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
            CheckForPrevEnable = False
        End Try
    End Function

    ''' <summary>
    ''' Shows the legal warning when the short-pause option is switched on while visible, that is,
    ''' for periods starting in 2018 or later.
    ''' </summary>
    Private Sub chkPause15_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkPause15.QuavitoCheckChanged
        If chkPause15.Checked And chkPause15.Visible Then
            ' The warning depends on _RegHdl.ZeigeWarnung returning True for the Lohndaten choice;
            ' unchecking the box never shows it.
            If _RegHdl.ZeigeWarnung(QuavitoRegHdlAllg.QuavitoEnumWarnAusw.Lohndaten) Then
                Dim Msg As String = "Der Einsatz der Option" & vbNewLine & vbNewLine &
                    "    ""mit kurzen Pausen""" & vbNewLine & vbNewLine &
                    "kann im Wirkbetrieb unter Umständen" & vbNewLine &
                    "gesetzlich nicht zulässig sein!" & vbNewLine & vbNewLine &
                    "Bitte beraten Sie sich mit Ihrem Rechtsanwalt oder" & vbNewLine &
                    "Steuerberater bevor Sie eine Bruttolohnabrechnung mit" & vbNewLine &
                    "dieser Option erstellen!"
                QuavitoMsgBox.ShowHint(Me, Msg, "WICHTIGER HINWEIS!", ucQuavitoMsg.SymbolMode.Important)
                _RegHdl.ZeigeWarnung(QuavitoRegHdlAllg.QuavitoEnumWarnAusw.Lohndaten)
            End If
        End If
    End Sub
End Class
