' Modal dialog for entering the data of one special booking: booking text, reference fields, start
' and destination, fare, tip, total and a payment type. A caller can assign a trip through
' TmxTrip, which fills and locks the amounts, and can restore earlier input with TmxSetData. After
' the dialog closes, the caller reads the result back as one data line from TmxGetData. The
' _IsIntern flag is shared by all of these and must be True around any programmatic change to the
' amount boxes, so that the change handlers neither recompute the amounts nor enable the OK
' button. OK closes with DialogResult.OK, cancel or Escape with Cancel, and delete with Yes.
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.Gui

Public Class frmBFht

    ''' <summary>
    ''' InitLists needs the designer controls, so it must run after InitializeComponent. Its
    ''' row-count guard makes the later calls from Load and Activated do nothing.
    ''' </summary>
    Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()
        InitLists()
    End Sub

    ''' <summary>
    ''' Activated is raised every time the form regains focus; this flag limits the initial focus to
    ''' the first activation.
    ''' </summary>
    Private _FirstCall As Boolean = True
    ''' <summary>
    ''' Guard flag: while True, the amount handlers skip their recalculation and their validation,
    ''' and edits do not enable tmxOK.
    ''' </summary>
    Private _IsIntern As Boolean = False
    ''' <summary>
    ''' When set, fare, tip and distance come from this trip, and TmxGetData marks the booking with
    ''' ArtIDx 1 instead of 2.
    ''' </summary>
    Private _Trip As TmxTripItem = Nothing
    ''' <summary>
    ''' Read only by TmxGetData, where it decides the trailing "$" on TipGkto and the TipIsDriver
    ''' flag.
    ''' </summary>
    Private _DvrIsChief As Boolean = False

    Friend Property TmxDvrIsChief() As Boolean
        Get
            Return _DvrIsChief
        End Get
        Set(ByVal Value As Boolean)
            _DvrIsChief = Value
        End Set
    End Property

    ''' <summary>
    ''' Start index for the payment list. InitLists clamps it into the list range before selecting
    ''' it.
    ''' </summary>
    Private _ZhlgArt As Integer = 0

    ''' <summary>
    ''' Reading returns the current selection. A value set here is the start index for InitLists
    ''' and, once the list is filled, is also selected, clamped into the list.
    ''' </summary>
    Friend Property TmxZhlgArt() As Integer
        Get
            ' Reads the live selection rather than _ZhlgArt, so a value set before the list is
            ' filled is not returned until InitLists has applied it.
            Return cmbZhlg.SelectedIndex
        End Get
        Set(ByVal Value As Integer)
            _ZhlgArt = Value
            If cmbZhlg.Rows.Count > 0 Then
                ' Example with the ten entries from InitLists: setting 15 selects 9 and setting -3
                ' selects 0.
                cmbZhlg.SelectedIndex = Math.Max(0, Math.Min(Value, cmbZhlg.Rows.Count - 1))
            End If
        End Set
    End Property

    Friend Property TmxChngeIntern() As Boolean
        Get
            Return _IsIntern
        End Get
        Set(ByVal Value As Boolean)
            _IsIntern = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter wraps its updates in _IsIntern so that they do not trigger the amount handlers or
    ''' enable OK. With Price 20 and Tip 3, the total shows 23, the fare shows 20, and tip and total
    ''' are locked. With Tip 0, tip and total stay editable while the fare stays locked. Passing
    ''' Nothing unlocks and zeroes all amounts.
    ''' </summary>
    Friend Property TmxTrip() As TmxTripItem
        Get
            Return _Trip
        End Get
        Set(ByVal Value As TmxTripItem)
            _Trip = Value
            If Not (TmxTrip Is Nothing) Then
                _IsIntern = True
                txtTourPrice.Enabled = False
                txtPrice.Value = (_Trip.Price + _Trip.Tip)
                txtTourPrice.Value = _Trip.Price
                If _Trip.Tip <> 0 Then
                    txtTip.Value = _Trip.Tip
                    txtTip.Enabled = False
                    txtPrice.Enabled = False
                Else
                    txtTip.Value = 0
                    txtTip.Enabled = True
                    txtPrice.Enabled = True
                End If
                txtLen.Enabled = False
                txtLen.Value = _Trip.kmOcc
                ' Resets the flag to False unconditionally, even if it was already True before the
                ' setter ran.
                _IsIntern = False
            Else
                _IsIntern = True
                txtTourPrice.Enabled = True
                txtPrice.Value = 0
                txtTourPrice.Value = 0
                txtTip.Value = 0
                txtTip.Enabled = True
                txtPrice.Enabled = True
                txtLen.Enabled = True
                txtLen.Value = 0
                _IsIntern = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Copies the form fields into a new TmxSpecialBookData and serialises it with
    ''' ToDataLine(True). Any exception turns the result into an empty string. When the trip carries
    ''' its own tip, TipAmnt is not written and keeps the object's initial value.
    ''' </summary>
    Friend Function TmxGetData() As String

        Try

            Dim HelperData As New TmxSpecialBookData()

            With HelperData

                .BuchText = txtBuch.Text
                .BRFNr = txtBrf.Text
                .Kostenstelle = txtKst.Text
                .FahrtBeginn = txtStart.Text
                .FahrtZiel = txtZiel.Text

                If Not _Trip Is Nothing Then

                    If _Trip.Tip = 0 Then
                        .TipAmnt = txtTip.Value
                    End If

                Else
                    .TipAmnt = txtTip.Value
                End If
                ' A chief driver gets exactly one trailing "$" on TipGkto and TipIsDriver False.
                ' Otherwise one trailing "$" is removed and TipIsDriver is True.
                If _DvrIsChief Then
                    If Not .TipGkto.EndsWith("$") Then
                        .TipGkto &= "$"
                    End If
                    .TipIsDriver = False
                Else
                    If .TipGkto.EndsWith("$") Then
                        .TipGkto = .TipGkto.Substring(0, .TipGkto.Length - 1)
                    End If
                    .TipIsDriver = True
                End If

                ' Both the index and the visible text are stored, but TmxSetData restores only the
                ' index, so the order of the InitLists entries defines what a stored ID means.
                .ZahlartID = _cmbZhlg.SelectedIndex
                .Zahlart = _cmbZhlg.Text

                ' TmxSetData later uses ArtIDx to decide whether an empty booking text receives a
                ' default.
                If Not _Trip Is Nothing Then
                    .ArtIDx = 1
                Else
                    .ArtIDx = 2
                End If

                Return .ToDataLine(True)

            End With

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Restores the fields from a block of text. The whole parse runs with _IsIntern set, and the
    ''' Finally block always clears the flag and disables OK, so the dialog opens unchanged after
    ''' loading.
    ''' </summary>
    Friend Function TmxSetData(ByVal DataString As String) As Boolean

        Try

            TmxSetData = False

            _IsIntern = True

            Dim sr As New System.IO.StringReader(DataString)

            Dim Line As String = Nothing

            ' Empty lines are skipped without ending the loop, because ReadLine returns Nothing
            ' only at the end of the string.
            Do
                Line = sr.ReadLine()
                If Not String.IsNullOrEmpty(Line) Then

                    ' Both sides are lowercased, so the version prefix matches regardless of case.
                    If Line.ToLower.StartsWith("BkDtaSpecial_v01:".ToLower) Then

                        Dim HelpData As New TmxSpecialBookData()
                        If HelpData.FromDataLine(Line) Then

                            txtBrf.Text = HelpData.BRFNr
                            txtKst.Text = HelpData.Kostenstelle
                            txtStart.Text = HelpData.FahrtBeginn
                            txtZiel.Text = HelpData.FahrtZiel
                            txtTip.Enabled = True
                            ' The tip from the data is applied only when no trip is set, or when
                            ' the trip has no tip. The total is then recomputed as fare plus tip,
                            ' for example a fare of 20 and a tip of 2.5 give 22.5.
                            If _Trip Is Nothing Then
                                _IsIntern = True
                                txtTip.Value = HelpData.TipAmnt
                                txtPrice.Value = txtTourPrice.Value + txtTip.Value
                                ' This leaves _IsIntern False for the remaining assignments, so
                                ' they can enable OK. The Finally block disables it again.
                                _IsIntern = False
                            Else
                                If _Trip.Tip = 0 Then
                                    _IsIntern = True
                                    txtTip.Value = HelpData.TipAmnt
                                    txtPrice.Value = txtTourPrice.Value + txtTip.Value
                                    _IsIntern = False
                                End If
                            End If
                            txtBuch.Text = HelpData.BuchText
                            ' Unlike the TmxZhlgArt setter, this assignment does not clamp the
                            ' stored index; an exception raised here is caught and makes the
                            ' function return False.
                            _cmbZhlg.SelectedIndex = HelpData.ZahlartID

                            ' ArtIDx 0 leaves the booking text as loaded. For 1 and 2, an empty
                            ' text gets a default that depends on whether a trip is set now, not
                            ' on the stored ArtIDx value.
                            Select Case HelpData.ArtIDx
                                Case 0
                                Case 1, 2

                                    If String.IsNullOrEmpty(txtBuch.Text) Then
                                        If Not _Trip Is Nothing Then
                                            txtBuch.Text = "Botenfahrt laut Taxameter"
                                        Else
                                            txtBuch.Text = "Botenfahrt ohne Taxameter"
                                        End If
                                    End If

                            End Select

                        Else : Return False
                        End If

                        ' Clearing Line ends the loop, so only the first recognised line is
                        ' applied and any later lines are ignored.
                        Line = Nothing
                        HelpData = Nothing

                    End If

                End If
            Loop While Not Line Is Nothing

        Catch ex As Exception
            Return False
        Finally
            _IsIntern = False
            tmxOK.Enabled = False
        End Try

    End Function


    ''' <summary>
    ''' Builds a single-column list without a header and inserts the ten payment types. Their
    ''' positions are the IDs written by TmxGetData. The list is built only when it is still empty,
    ''' which makes repeated calls harmless.
    ''' </summary>
    Private Sub InitLists()

        If cmbZhlg.Rows.Count < 1 Then
            With cmbZhlg

                Dim MyCol As New TmxCcListColumn()

                With MyCol

                    .ColumnWidth = cmbZhlg.Width
                    .ColumnName = "Zhlg"
                    .ColumnDataType = tmxCciListDataTypes.CciTypeText
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = String.Empty
                    .ColumnChecked = False

                End With

                .Headers.Add(MyCol)
                .UseHeader = False

                .InsertItem("bar")
                .InsertItem("EC-Karte")
                .InsertItem("Kreditkarte sonstige.")
                .InsertItem("Kreditkarte American Express")
                .InsertItem("Kreditkarte Visa")
                .InsertItem("Kreditkarte Master Card")
                .InsertItem("Zentralenscheck")
                .InsertItem("Firmenscheck")
                .InsertItem("Krankentransportschein")
                .InsertItem("unbar sonstiges")

                ' Example: a start index of 12 becomes 9, the last of the ten rows.
                If _ZhlgArt < 0 Then
                    _ZhlgArt = 0
                ElseIf _ZhlgArt >= cmbZhlg.Rows.Count Then
                    _ZhlgArt = cmbZhlg.Rows.Count - 1
                End If

                .SelectedIndex = _ZhlgArt
                .Refresh()

            End With
        End If

    End Sub

    ''' <summary>
    ''' InitLists has normally run already in the constructor, so on the first activation the call
    ''' does nothing and only the focus is set.
    ''' </summary>
    Private Sub frmBFht_Activated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles MyBase.Activated

        If _FirstCall Then
            _FirstCall = False
            InitLists()
            txtBuch.Focus()
        End If

    End Sub


    ''' <summary>
    ''' A 2-pixel pen is centred on its rectangle, so the client area is shrunk by 1 pixel on each
    ''' side to keep the border inside it. Drawing errors are ignored.
    ''' </summary>
    Private Sub frmBFht_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) _
                Handles MyBase.Paint

        Try
            Dim Rec As Rectangle = Me.ClientRectangle
            Rec.X += 1
            Rec.Y += 1
            Rec.Height -= 2
            Rec.Width -= 2
            Using BorderPen As New Pen(tmxGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, Rec)
            End Using
        Catch ex As Exception
        End Try

    End Sub

    Private Sub frmBFht_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles MyBase.Load

        Me.BackColor = tmxGuiColors.CtrlWindowBackground
        InitLists()

    End Sub

    Private Sub frmBFht_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                Handles MyBase.KeyDown

        ' SuppressKeyPress stops the Escape key from being processed any further once it has
        ' closed the dialog.
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If

    End Sub

    Private Sub tmxOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles tmxOK.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub tmxCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles tmxCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Private Sub tmxDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles tmxDel.Click

        ' The caller can tell a delete request from OK and Cancel by the Yes result.
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.Close()

    End Sub


    ''' <summary>
    ''' Gives the custom control event the same result mapping as the Click handlers. If the sender
    ''' matches none of the three buttons, DialogResult is left unchanged but the form still closes.
    ''' </summary>
    Private Sub tmxButton_TmxCtrlEvent(Sender As Object, _
                                       e As TmxGuiCommonEventArgs) Handles tmxOK.QuavitoCtrlEvent, tmxCancel.QuavitoCtrlEvent, tmxDel.QuavitoCtrlEvent

        Select Case True

            Case Sender.Equals(tmxOK)
                Me.DialogResult = System.Windows.Forms.DialogResult.OK

            Case Sender.Equals(tmxCancel)
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

            Case Sender.Equals(tmxDel)
                Me.DialogResult = System.Windows.Forms.DialogResult.Yes

        End Select

        Me.Close()

    End Sub

    ''' <summary>
    ''' Keeps total = fare + tip. The guard stops the handler's own assignments from re-entering it.
    ''' Editing the total without a trip recomputes the fare (total 30, tip 5 gives fare 25); with a
    ''' trip the fare is fixed, so the tip absorbs the difference. Editing the tip changes the fare
    ''' when lblFp is enabled and the total otherwise.
    ''' </summary>
    Private Sub txtAmounts_TextChanged(sender As Object, _
                                       e As EventArgs) Handles txtPrice.TextChanged, _
                                                               txtTip.TextChanged, _
                                                               txtTourPrice.TextChanged

        If _IsIntern Then Exit Sub

        _IsIntern = True

        Select Case True

            Case sender.Equals(txtPrice)
                If _Trip Is Nothing Then
                    txtTourPrice.Value = (txtPrice.Value - txtTip.Value)
                Else
                    txtTip.Value = (txtPrice.Value - txtTourPrice.Value)
                End If

            Case sender.Equals(txtTip)
                If lblFp.Enabled Then
                    txtTourPrice.Value = (txtPrice.Value - txtTip.Value)
                Else
                    txtPrice.Value = (txtTip.Value + txtTourPrice.Value)
                End If

            Case sender.Equals(txtTourPrice)
                txtPrice.Value = (txtTip.Value + txtTourPrice.Value)

        End Select

        _IsIntern = False

    End Sub

    ''' <summary>
    ''' The three checks are independent; several hints can appear in a row, and the last failing
    ''' field receives the focus.
    ''' </summary>
    Private Sub txtAmounts_Validated(sender As Object, _
                                     e As EventArgs) Handles txtPrice.Validated, _
                                                             txtTip.Validated, lblFp.Validated

        If _IsIntern Then Exit Sub

        If txtPrice.Value < txtTourPrice.Value Then
            TmxMsgBox.ShowHint(Me, "Der Gesamtbetrag der Fahrt darf nicht kleiner als der Fahrpreis sein!", _
                              "Ungültige Eingabe", ucTmxMsg.SymbolMode.Hint)
            txtPrice.Focus()
        End If

        If txtTip.Value < 0 Then
            TmxMsgBox.ShowHint(Me, "Trinkgelder dürfen nicht kleiner 0,00 € sein!", _
                              "Ungültige Eingabe", ucTmxMsg.SymbolMode.Hint)
            txtTip.Focus()
        End If

        If txtTourPrice.Value < 0 Then
            TmxMsgBox.ShowHint(Me, "Fahrpreise dürfen nicht kleiner 0,00 € sein!", _
                              "Ungültige Eingabe", ucTmxMsg.SymbolMode.Hint)
            txtTourPrice.Focus()
        End If

    End Sub

    Private Sub cmbZhlg_SelectedIndexChanged(Sender As Object, _
                                             e As EventArgs) Handles cmbZhlg.SelectedIndexChanged

        ' Only user changes enable OK; selections made while _IsIntern is set do not.
        If Not _IsIntern Then
            tmxOK.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' The amount boxes are also handled by txtAmounts_TextChanged. Because that handler sets
    ''' _IsIntern, the boxes it changes itself do not enable OK here.
    ''' </summary>
    Private Sub txtBoxes_TextChanged(sender As Object, e As EventArgs) _
                                        Handles txtBuch.TextChanged, txtStart.TextChanged, _
                                                txtZiel.TextChanged, txtKst.TextChanged, txtBrf.TextChanged, _
                                                txtPrice.TextChanged, txtTip.TextChanged, txtTourPrice.TextChanged

        If Not _IsIntern Then
            tmxOK.Enabled = True
        End If

    End Sub


End Class
