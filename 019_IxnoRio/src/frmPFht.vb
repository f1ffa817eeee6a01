' Provides a modal dialog for editing the special booking record of a taxi trip: booking text,
' reference and cost centre fields, route, passenger, waiting time, payment type, trip kind, VAT
' rate, and the tour price, tip and total. A caller may assign QuavitoTrip first, which locks
' amounts taken from the meter, then load a text with QuavitoSetData, show the form, and read the
' edited record back as one line from QuavitoGetData. The dialog result is OK, Cancel, or Yes for
' delete. The shared _IsIntern flag marks programmatic changes, so the change handlers neither
' recompute amounts nor enable the OK button for them. Each group of three check boxes acts as a
' single choice, and trip kind plus VAT rate are folded into one article index in both directions.
Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports System.ComponentModel

Public Class frmPFht

    ''' <summary>
    ''' This decides the "$" marker on TipGkto and the TipIsDriver flag written by QuavitoGetData.
    ''' </summary>
    Friend Property QuavitoDvrIsChief() As Boolean
        Get
            Return Me._DvrIsChief
        End Get
        Set(ByVal value As Boolean)
            Me._DvrIsChief = value
        End Set
    End Property
    ''' <summary>
    ''' Lets the Activated handler run its setup only on the first activation; it is cleared there
    ''' and never set again.
    ''' </summary>
    Private _FirstCall As Boolean = True
    ''' <summary>
    ''' True while the form changes its own controls. Each change handler checks it, and the amount
    ''' handler returns at once, so programmatic updates neither cascade into recalculation nor
    ''' enable OK. Every block that sets it resets it to False afterwards rather than restoring the
    ''' earlier value.
    ''' </summary>
    Private _IsIntern As Boolean = False
    ''' <summary>
    ''' The meter trip given through QuavitoTrip, or Nothing for a trip entered by hand. Its
    ''' presence decides the amount locking, the default booking texts and the odd (with trip) or
    ''' even (without) article index for kinds P and K.
    ''' </summary>
    Private _Trip As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem
    Private _DvrIsChief As Boolean = False
    ''' <summary>
    ''' Requested payment index kept for InitLists, which clamps it into the list before selecting
    ''' it.
    ''' </summary>
    Private _ZhlgArt As Integer = 0
    ''' <summary>
    ''' Fills the payment list right away, so the later InitLists calls from Load and Activated find
    ''' it filled and do nothing.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Me.InitLists()
    End Sub
    ''' <summary>
    ''' The getter reads the live selection. The setter stores a start index for InitLists and,
    ''' once the list is filled, also selects that index, clamped into the list.
    ''' </summary>
    Friend Property QuavitoZhlgArt() As Integer
        Get
            Return (Me.cmbZhlg.SelectedIndex)
        End Get
        Set(ByVal value As Integer)
            Me._ZhlgArt = value
            If Me.cmbZhlg.Rows.Count > 0 Then
                Me.cmbZhlg.SelectedIndex = Math.Max(0, Math.Min(value, Me.cmbZhlg.Rows.Count - 1))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Exposes the internal-change flag, so a caller can set it to True around its own control
    ''' changes and keep OK disabled. Any handler that finishes a guarded block resets it to False.
    ''' </summary>
    Friend Property QuavitoChngeIntern() As Boolean
        Get
            Return (Me._IsIntern)
        End Get
        Set(ByVal value As Boolean)
            Me._IsIntern = value
        End Set
    End Property
    Friend Property QuavitoTrip() As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem
        Get
            Return (Me._Trip)
        End Get
        Set(ByVal value As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoTripItem)
            Me._Trip = value
            ' Amounts are written with _IsIntern set, so txtAmounts_TextChanged does not recompute
            ' and OK stays disabled. Example: Price 18.50 and Tip 1.50 show 20.00 as total and
            ' 18.50 as tour price, with tip and total locked. With Tip 0 the total equals the
            ' price, tip and total stay editable, and the tip box keeps its current value.
            If Not Me._Trip Is Nothing Then
                Me._IsIntern = True
                Me.txtTourPrice.Enabled = False
                Me.txtPrice.Value = Me._Trip.Price + Me._Trip.Tip
                Me.txtTourPrice.Value = Me._Trip.Price
                If Not Me._Trip.Tip = 0 Then
                    Me.txtTip.Value = Me._Trip.Tip
                    Me.txtTip.Enabled = False
                    Me.txtPrice.Enabled = False
                Else
                    Me.txtTip.Enabled = True
                    Me.txtPrice.Enabled = True
                End If
                Me._IsIntern = False
            Else
                Me._IsIntern = True
                Me.txtTourPrice.Enabled = True
                Me.txtPrice.Value = Decimal.Zero
                Me.txtTourPrice.Value = Decimal.Zero
                Me.txtTip.Value = Decimal.Zero
                Me._IsIntern = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Builds a fresh record from the visible controls and returns it as the single line produced
    ''' by ToDataLine(True). Any exception yields an empty string, which the caller has to treat as
    ''' failure.
    ''' </summary>
    Friend Function QuavitoGetData() As String

        Try
            Dim tmpres As Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
            tmpres = New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
            'Das Tripstets wir mit den angezeigten Daten überschrieben und wieder zurückgegeben:
            tmpres.BuchText = Me.txtBuch.Text
            tmpres.BRFNr = Me.txtBrf.Text
            tmpres.Kostenstelle = Me.txtKst.Text
            tmpres.FahrtBeginn = Me.txtStart.Text
            tmpres.FahrtZiel = Me.txtZiel.Text
            tmpres.NameFahrGast = Me.txtFG.Text

            ' For a meter trip that has its own tip, TipAmnt is not written, so the record keeps
            ' the tip the new object starts with. In every other case the entered tip is taken.
            If Not Me._Trip Is Nothing Then
                'Daten von Taxameterfahrten sind gespert, da das Tournummernbezogene 
                'Ticketsystem sonst nicht funktioniert!!!
                If Me._Trip.Tip = 0 Then
                    tmpres.TipAmnt = Me.txtTip.Value
                End If
            Else
                tmpres.TipAmnt = Me.txtTip.Value
            End If

            ' The EndsWith check prevents a second "$", and the removal strips exactly one
            ' trailing character.
            If Me._DvrIsChief Then
                If Not tmpres.TipGkto.EndsWith("$") Then
                    tmpres.TipGkto &= "$"
                End If
                tmpres.TipIsDriver = False
            Else
                If tmpres.TipGkto.EndsWith("$") Then
                    tmpres.TipGkto = tmpres.TipGkto.Substring(0, tmpres.TipGkto.Length - 1)
                End If
                tmpres.TipIsDriver = True
            End If

            ' Waiting time is stored in whole seconds, and CInt rounds to the nearest one, e.g. 2
            ' min 30.6 s becomes 151. QuavitoSetData turns the number back into a TimeSpan of
            ' seconds.
            tmpres.Wartezeit = CInt(Me.txtWarte.Value.TotalSeconds)

            ' The payment is stored as its list index plus its text, so the entry order in
            ' InitLists is part of the stored format; QuavitoSetData restores only the index.
            tmpres.ZahlartID = Me._cmbZhlg.SelectedIndex
            tmpres.Zahlart = Me._cmbZhlg.Text

            ' Each flag is True, so comparing it with Checked is the same as testing Checked.
            ' Within each ElseIf chain the first checked box wins.
            Dim bPers As Boolean = True
            Dim bKrank As Boolean = True
            Dim bSchul As Boolean = True
            ' Trip kind P maps 0% to 11, 7% to 3 with a meter trip or 4 without, and 19% to 5 or
            ' 6.
            If bPers = Me.quavitoChkArtP.Checked Then
                Dim bMw0 As Boolean = True
                Dim bMw7 As Boolean = True
                Dim bMw19 As Boolean = True
                If bMw0 = Me.quavitoChkMwSt00.Checked Then
                    tmpres.ArtIDx = 11
                ElseIf bMw7 = Me.quavitoChkMwSt07.Checked Then
                    If Not Me._Trip Is Nothing Then
                        tmpres.ArtIDx = 3
                    Else
                        tmpres.ArtIDx = 4
                    End If
                ElseIf bMw19 = Me.quavitoChkMwSt19.Checked Then
                    If Not Me._Trip Is Nothing Then
                        tmpres.ArtIDx = 5
                    Else
                        tmpres.ArtIDx = 6
                    End If
                End If
            ElseIf bKrank = Me.quavitoChkArtK.Checked Then
                ' Trip kind K maps 7% to 7 or 8 and 19% to 9 or 10, the odd value for a meter
                ' trip. With 0% checked no branch matches and ArtIDx is not assigned.
                Dim bMw7 As Boolean = True
                Dim bMw19 As Boolean = True
                'Krankenfahrten können nicht 0% sein, da diese durch QUAVITO2 Tel kalkuliert werden
                If bMw7 = Me.quavitoChkMwSt07.Checked Then
                    If Not Me._Trip Is Nothing Then
                        tmpres.ArtIDx = 7
                    Else
                        tmpres.ArtIDx = 8
                    End If
                ElseIf bMw19 = Me.quavitoChkMwSt19.Checked Then
                    If Not Me._Trip Is Nothing Then
                        tmpres.ArtIDx = 9
                    Else
                        tmpres.ArtIDx = 10
                    End If
                End If
            ElseIf bSchul = Me.quavitoChkArtS.Checked Then
                'Schülerfahrten werden durch QUAVITO2 Tel abgehandelt
                Dim bMw0 As Boolean = True
                Dim bMw7 As Boolean = True
                Dim bMw19 As Boolean = True
                ' Trip kind S maps 0%, 7% and 19% to 12, 13 and 14, whether or not a meter trip is
                ' assigned.
                If bMw0 = Me.quavitoChkMwSt00.Checked Then
                    tmpres.ArtIDx = 12
                ElseIf bMw7 = Me.quavitoChkMwSt07.Checked Then
                    tmpres.ArtIDx = 13
                ElseIf bMw19 = Me.quavitoChkMwSt19.Checked Then
                    tmpres.ArtIDx = 14
                End If
            End If
            ' Only the serialized line leaves the method; the record object is dropped.
            QuavitoGetData = tmpres.ToDataLine(True)
            tmpres = Nothing
        Catch ex As Exception
            QuavitoGetData = String.Empty
        End Try

    End Function
    ''' <summary>
    ''' Scans the text line by line for the first line starting with the BkDtaSpecial_v01: prefix,
    ''' compared case-insensitively. It parses that line with FromDataLine and copies the fields
    ''' into the controls. Returns True only when such a line parsed. No matching line, a parse
    ''' failure, a Nothing argument (the StringReader constructor throws) or any later exception
    ''' gives False.
    ''' </summary>
    Friend Function QuavitoSetData(ByVal DataString As String) As Boolean
        'Die Daten den Steurlementen bereitstellen...
        Try
            QuavitoSetData = False
            ' Set for the whole load so the edits count as internal; the Finally block clears it
            ' again.
            Me._IsIntern = True
            Dim sr As New System.IO.StringReader(DataString)

            Dim tmp As String = Nothing
            Do
                tmp = sr.ReadLine
                ' Empty lines are skipped without ending the loop, because the loop ends only when
                ' ReadLine returns Nothing.
                If Not String.IsNullOrEmpty(tmp) Then
                    If tmp.ToLower.StartsWith("BkDtaSpecial_v01:".ToLower) Then
                        'Die Daten auswerten...
                        Dim tmpTrip As New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                        Dim bRes = tmpTrip.FromDataLine(tmp)
                        'Den Trip in die Controls übertragen...
                        If bRes Then
                            Me.txtBrf.Text = tmpTrip.BRFNr
                            Me.txtKst.Text = tmpTrip.Kostenstelle
                            Me.txtStart.Text = tmpTrip.FahrtBeginn
                            Me.txtZiel.Text = tmpTrip.FahrtZiel

                            ' The tip box is re-enabled here even when QuavitoTrip had locked it.
                            Me.txtTip.Enabled = True
                            ' The tip is taken from the line only when no trip is assigned or the
                            ' trip has no tip of its own. The total is rebuilt from the tour
                            ' price, so QuavitoTrip must be assigned first for a meter price to
                            ' be included. Example: 20.00 + 2.00 gives 22.00.
                            If Me._Trip Is Nothing Then
                                'Bei gegebenen Taxameterfahrten wird das Trinkgeld bereits beim Zuweisen des
                                'Tripstatz in QuavitoTrip gesetzt.
                                Me._IsIntern = True
                                Me.txtTip.Value = tmpTrip.TipAmnt
                                Me.txtPrice.Value = Me.txtTourPrice.Value + Me.txtTip.Value
                                Me._IsIntern = False
                            ElseIf Me._Trip.Tip = 0 Then
                                'Bei gegebenen Taxameterfahrten wird das Trinkgeld bereits beim Zuweisen des
                                'Tripstatz in QuavitoTrip gesetzt.
                                Me._IsIntern = True
                                Me.txtTip.Value = tmpTrip.TipAmnt
                                Me.txtPrice.Value = Me.txtTourPrice.Value + Me.txtTip.Value
                                Me._IsIntern = False
                            End If
                            Me.txtBuch.Text = tmpTrip.BuchText
                            Me.txtFG.Text = tmpTrip.NameFahrGast
                            ' Wartezeit is read back as seconds, e.g. 150 becomes 00:02:30.
                            Me.txtWarte.Value = New TimeSpan(0, 0, tmpTrip.Wartezeit)

                            ' The stored list index is applied as it is; it names the same entry
                            ' only while InitLists keeps its order.
                            Me._cmbZhlg.SelectedIndex = tmpTrip.ZahlartID
                            ' Reverses the mapping in QuavitoGetData: each pair of indices sets
                            ' the same check boxes, and _Trip, not the odd or even value, decides
                            ' which default booking text is used. When these boxes raise
                            ' QuavitoCheckChanged, the check-box handlers run and reset _IsIntern
                            ' to False on exit.
                            Select Case tmpTrip.ArtIDx
                                ' Indices 0 to 2 leave the check boxes and booking text unchanged.
                                Case 0, 1, 2
                                    'Here wie have werden so nicht handeln...
                                Case 3, 4
                                    Me.quavitoChkArtP.Checked = True
                                    Me.quavitoChkMwSt07.Checked = True
                                    ' A booking text from the record is kept; the default is
                                    ' written only when it is empty.
                                    If String.IsNullOrEmpty(Me.txtBuch.Text) Then
                                        If Not Me._Trip Is Nothing Then
                                            Me.txtBuch.Text = "Personenfahrt 7% lt. Taxameter"
                                        Else
                                            Me.txtBuch.Text = "Personenfahrt 7% ohne Taxameter"
                                        End If
                                    End If
                                Case 5, 6
                                    Me.quavitoChkArtP.Checked = True
                                    Me.quavitoChkMwSt19.Checked = True
                                    If String.IsNullOrEmpty(Me.txtBuch.Text) Then
                                        If Not Me._Trip Is Nothing Then
                                            Me.txtBuch.Text = "Personenfahrt 19% lt. Taxameter"
                                        Else
                                            Me.txtBuch.Text = "Personenfahrt 19% ohne Taxameter"
                                        End If
                                    End If

                                Case 7, 8
                                    Me.quavitoChkArtK.Checked = True
                                    Me.quavitoChkMwSt07.Checked = True
                                    If String.IsNullOrEmpty(Me.txtBuch.Text) Then
                                        If Not Me._Trip Is Nothing Then
                                            Me.txtBuch.Text = "Krankenfahrt 7% lt. Taxameter"
                                        Else
                                            Me.txtBuch.Text = "Krankenfahrt 7% ohne Taxameter"
                                        End If
                                    End If
                                Case 9, 10
                                    Me.quavitoChkArtK.Checked = True
                                    Me.quavitoChkMwSt19.Checked = True
                                    If String.IsNullOrEmpty(Me.txtBuch.Text) Then
                                        If Not Me._Trip Is Nothing Then
                                            Me.txtBuch.Text = "Krankenfahrt 19% lt. Taxameter"
                                        Else
                                            Me.txtBuch.Text = "Krankenfahrt 19% ohne Taxameter"
                                        End If
                                    End If

                                Case 11
                                    Me.quavitoChkArtP.Checked = True
                                    Me.quavitoChkMwSt00.Checked = True
                                    If String.IsNullOrEmpty(Me.txtBuch.Text) Then
                                        If Not Me._Trip Is Nothing Then
                                            Me.txtBuch.Text = "Behindertenfahrt 0% lt. Taxameter"
                                        Else
                                            Me.txtBuch.Text = "Behindertenfahrt 0% ohne Taxameter"
                                        End If
                                    End If

                                ' For the S kinds the booking text is always overwritten, and it
                                ' reads "lt. Taxameter" whatever _Trip is.
                                Case 12
                                    Me.quavitoChkArtS.Checked = True
                                    Me.quavitoChkMwSt00.Checked = True
                                    Me.txtBuch.Text = "Schülerfahrt 0% lt. Taxameter"
                                Case 13
                                    Me.quavitoChkArtS.Checked = True
                                    Me.quavitoChkMwSt07.Checked = True
                                    Me.txtBuch.Text = "Schülerfahrt 7% lt. Taxameter"
                                Case 14
                                    Me.quavitoChkArtS.Checked = True
                                    Me.quavitoChkMwSt19.Checked = True
                                    Me.txtBuch.Text = "Schülerfahrt 19% lt. Taxameter"
                            End Select
                            QuavitoSetData = True
                        Else
                            QuavitoSetData = False
                            ' A failed parse stops the scan at once; no further lines are tried.
                            Exit Do
                        End If

                        ' Clearing tmp ends the Do loop after the first matching line, so any
                        ' later matching line is ignored.
                        tmp = Nothing
                        tmpTrip = Nothing
                    End If
                End If
            Loop While Not tmp Is Nothing
        Catch ex As Exception
            QuavitoSetData = False
        Finally
            ' OK is disabled after every load, including any enabling by the check-box handlers
            ' during it. It is enabled again only when the user edits something.
            Me.quavitoOK.Enabled = False
            Me._IsIntern = False
        End Try
    End Function
    ''' <summary>
    ''' Writes the tip without setting _IsIntern, so the amount handler recomputes. With no trip and
    ''' a total of 20.00, a tip of 2.00 gives a tour price of 18.00. With the tour price locked, the
    ''' total becomes tip plus tour price instead. The edit also enables OK.
    ''' </summary>
    Friend WriteOnly Property QuavitoOnlyTipAmont() As Decimal
        Set(ByVal value As Decimal)
            Me.txtTip.Value = value
        End Set
    End Property
    ''' <summary>
    ''' Fills the payment list only while it is empty, so the calls from the constructor, Load and
    ''' the first Activated add the entries once.
    ''' </summary>
    Private Sub InitLists()
        If Me.cmbZhlg.Rows.Count < 1 Then
            With Me.cmbZhlg
                Dim tmpCol As New Weltenor.Common.Gui.QuavitoCcListColumn
                With tmpCol
                    .ColumnWidth = Me.cmbZhlg.Width
                    .ColumnName = "Zhlg"
                    .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.String
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft 'Vertical!!! --> .TopLeft
                    .HeaderFont = Me.Font
                    .Text = String.Empty
                    .ColumnChecked = False
                End With
                'add to table
                .Headers.Add(tmpCol)
                'Zuständig...:
                Me.cmbZhlg.UseHeader = False
                ' Ten entries with indices 0 to 9. The index is what QuavitoGetData stores as
                ' ZahlartID, so reordering the entries changes the meaning of stored records.
                Me.cmbZhlg.InsertItem("bar")
                Me.cmbZhlg.InsertItem("EC-Karte")
                Me.cmbZhlg.InsertItem("Kreditkarte sonstige.")
                Me.cmbZhlg.InsertItem("Kreditkarte American Express")
                Me.cmbZhlg.InsertItem("Kreditkarte Visa")
                Me.cmbZhlg.InsertItem("Kreditkarte Master Card")
                Me.cmbZhlg.InsertItem("Zentralenscheck")
                Me.cmbZhlg.InsertItem("Firmenscheck")
                Me.cmbZhlg.InsertItem("Krankentransportschein")
                Me.cmbZhlg.InsertItem("unbar sonstiges")
                ' Clamps the requested index into the list: -3 becomes 0 and 15 becomes 9.
                If Me._ZhlgArt < 0 Then
                    Me._ZhlgArt = 0
                ElseIf Me._ZhlgArt >= Me.cmbZhlg.Rows.Count Then
                    Me._ZhlgArt = Me.cmbZhlg.Rows.Count - 1
                End If
                Me.cmbZhlg.SelectedIndex = Me._ZhlgArt
                Me.cmbZhlg.Refresh()

            End With
        End If

    End Sub
    ''' <summary>
    ''' Runs only on the first activation. It repeats InitLists, which does nothing once the list is
    ''' filled, and puts the cursor in the booking text.
    ''' </summary>
    Private Sub frmPFht_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Me._FirstCall Then
            Me._FirstCall = False
            Me.InitLists()
            Me.txtBuch.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Draws a 2-pixel border inset by one pixel, e.g. a 300 by 200 client area gives a rectangle
    ''' at (1,1) of 298 by 198. Errors while drawing are ignored.
    ''' </summary>
    Private Sub frmPFht_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            Dim _border As Rectangle = Me.ClientRectangle
            _border.X += 1
            _border.Y += 1
            _border.Height -= 2
            _border.Width -= 2
            Using borderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, _border)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmPFht_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlWindowBackground
        ' Only direct children are recoloured; check boxes inside containers keep their own
        ' colour.
        For Each lControl As Control In Me.Controls
            If TypeOf lControl Is ccQuavitoCheck Then
                lControl.BackColor = Me.BackColor
            End If
        Next
        Me.InitLists()
    End Sub

    Private Sub quavitoOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub quavitoCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Keeps exactly one VAT box checked, and a user change enables OK. If the change left none
    ''' checked, a default is restored: 7% without a trip, otherwise chosen by the trip's VatIDX,
    ''' where 0 gives 0%, 1 gives 19%, and 2 or any other value gives 7%. If the sender became
    ''' checked, the other two are cleared. An unchecked sender with another box still checked
    ''' changes nothing.
    ''' </summary>
    Private Sub quavitoChkMwSt_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles quavitoChkMwSt19.QuavitoCheckChanged, quavitoChkMwSt07.QuavitoCheckChanged, quavitoChkMwSt00.QuavitoCheckChanged
        If Not Me._IsIntern Then
            Me.quavitoOK.Enabled = True
        End If

        If Not Me.quavitoChkMwSt00.Checked And Not Me.quavitoChkMwSt07.Checked And Not Me.quavitoChkMwSt19.Checked Then
            'Nie alle Checks freischalten...
            Me._IsIntern = True
            If Me._Trip Is Nothing Then
                Me.quavitoChkMwSt07.Checked = True
                Me.quavitoChkMwSt00.Checked = False
                Me.quavitoChkMwSt19.Checked = False
            Else
                Select Case Me._Trip.VatIDX
                    Case 0
                        Me.quavitoChkMwSt07.Checked = False
                        Me.quavitoChkMwSt00.Checked = True
                        Me.quavitoChkMwSt19.Checked = False
                    Case 1
                        Me.quavitoChkMwSt07.Checked = False
                        Me.quavitoChkMwSt00.Checked = False
                        Me.quavitoChkMwSt19.Checked = True


                    Case 2
                        Me.quavitoChkMwSt07.Checked = True
                        Me.quavitoChkMwSt00.Checked = False
                        Me.quavitoChkMwSt19.Checked = False
                    Case Else
                        Me.quavitoChkMwSt07.Checked = True
                        Me.quavitoChkMwSt00.Checked = False
                        Me.quavitoChkMwSt19.Checked = False
                End Select
            End If
            Me._IsIntern = False
        Else
            'Es ist nich bearbeitet, was sich geändert hat, also nur
            'die anderen zurücknehmen...
            Me._IsIntern = True
            ' Clearing the other boxes runs this handler again with _IsIntern set, so those nested
            ' calls do not enable OK. Their sender is unchecked, so no case matches there.
            Select Case True
                Case Sender.Equals(Me.quavitoChkMwSt00) And Me.quavitoChkMwSt00.Checked()
                    Me.quavitoChkMwSt07.Checked = False
                    Me.quavitoChkMwSt19.Checked = False
                Case Sender.Equals(Me.quavitoChkMwSt07) And Me.quavitoChkMwSt07.Checked
                    Me.quavitoChkMwSt00.Checked = False
                    Me.quavitoChkMwSt19.Checked = False
                Case Sender.Equals(Me.quavitoChkMwSt19) And Me.quavitoChkMwSt19.Checked
                    Me.quavitoChkMwSt07.Checked = False
                    Me.quavitoChkMwSt00.Checked = False
            End Select
            Me._IsIntern = False
        End If
    End Sub
    ''' <summary>
    ''' Applies the same single-choice rule to trip kinds P, K and S, with P as the fallback when
    ''' all are cleared.
    ''' </summary>
    Private Sub quavitoChkArt_QuavitoCheckChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoChkArtS.QuavitoCheckChanged, quavitoChkArtK.QuavitoCheckChanged, quavitoChkArtP.QuavitoCheckChanged
        If Not Me._IsIntern Then
            Me.quavitoOK.Enabled = True
        End If

        If Not Me.quavitoChkArtK.Checked And Not Me.quavitoChkArtP.Checked And Not Me.quavitoChkArtS.Checked Then
            'Nie alle Checks freischalten...
            Me._IsIntern = True
            Me.quavitoChkArtP.Checked = True
            Me._IsIntern = False
        Else
            'Es ist nich bearbeitet, was sich geändert hat, also nur
            'die anderen zurücknehmen...
            Me._IsIntern = True
            Select Case True
                Case sender.Equals(Me.quavitoChkArtK) And Me.quavitoChkArtK.Checked()
                    Me.quavitoChkArtP.Checked = False
                    Me.quavitoChkArtS.Checked = False
                Case sender.Equals(Me.quavitoChkArtP) And Me.quavitoChkArtP.Checked
                    Me.quavitoChkArtK.Checked = False
                    Me.quavitoChkArtS.Checked = False
                Case sender.Equals(Me.quavitoChkArtS) And Me.quavitoChkArtS.Checked
                    Me.quavitoChkArtK.Checked = False
                    Me.quavitoChkArtP.Checked = False
            End Select
            Me._IsIntern = False
            ' Choosing S also forces 0% VAT. This runs after _IsIntern is cleared, so the VAT
            ' handler treats it as a user change and enables OK.
            If Me.quavitoChkArtS.Checked = True Then
                'Die Funktion wird nur für QUAVITO-Großkunden benötigt, daher keine
                'Schülerfahrten mit 7% MwSt und 19 MwSt zulassen
                Me.quavitoChkMwSt00.Checked = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Delete is reported to the caller as DialogResult.Yes.
    ''' </summary>
    Private Sub quavitoDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoDel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps each button to the same result as its Click handler and closes the form.
    ''' </summary>
    Private Sub quavitoButton_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles quavitoDel.QuavitoCtrlEvent, quavitoCancel.QuavitoCtrlEvent, quavitoOK.QuavitoCtrlEvent
        Select Case True
            Case Sender.Equals(Me.quavitoOK)
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Case Sender.Equals(Me.quavitoCancel)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Case Sender.Equals(Me.quavitoDel)
                Me.DialogResult = Windows.Forms.DialogResult.Yes
        End Select

        Me.Close()
    End Sub

    ''' <summary>
    ''' Escape cancels the dialog. Ctrl with 0, 7 or 9, on the number row or the keypad, picks 0%,
    ''' 7% or 19% VAT; Ctrl+S, Ctrl+P or Ctrl+K picks the trip kind. These only set Checked to True
    ''' and go through the check-box handlers like a click.
    ''' </summary>
    Private Sub frmPFht_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        ElseIf e.Control Then
            'MwSt.
            Select Case e.KeyCode
                Case Keys.NumPad0, Keys.D0
                    Me.quavitoChkMwSt00.Checked = True
                    e.SuppressKeyPress = True
                Case Keys.NumPad7, Keys.D7
                    Me.quavitoChkMwSt07.Checked = True
                    e.SuppressKeyPress = True
                Case Keys.NumPad9, Keys.D9
                    Me.quavitoChkMwSt19.Checked = True
                    e.SuppressKeyPress = True

                Case Keys.S
                    Me.quavitoChkArtS.Checked = True
                    e.SuppressKeyPress = True
                Case Keys.P
                    Me.quavitoChkArtP.Checked = True
                    e.SuppressKeyPress = True
                Case Keys.K
                    Me.quavitoChkArtK.Checked = True
                    e.SuppressKeyPress = True


            End Select

        End If

    End Sub

    ''' <summary>
    ''' Keeps total = tour price + tip. A changed total moves the difference into the tour price
    ''' when no trip is assigned (total 25, tip 3 gives 22), or into the tip when one is (total 25,
    ''' tour price 20 gives tip 5). A changed tip adjusts the tour price while it is editable,
    ''' otherwise the total. A changed tour price adjusts the total. _IsIntern keeps the resulting
    ''' changes from re-entering this handler.
    ''' </summary>
    Private Sub txtAmounts_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrice.TextChanged, txtTip.TextChanged, txtTourPrice.TextChanged
        If Me._IsIntern Then Return
        Me._IsIntern = True
        Select Case True
            Case sender.Equals(Me.txtPrice)
                If Me._Trip Is Nothing Then
                    Me.txtTourPrice.Value = Me.txtPrice.Value - Me.txtTip.Value
                Else
                    Me.txtTip.Value = Me.txtPrice.Value - Me.txtTourPrice.Value
                End If
            Case sender.Equals(Me.txtTip)
                If Me.txtTourPrice.Enabled Then
                    Me.txtTourPrice.Value = Me.txtPrice.Value - Me.txtTip.Value
                Else
                    Me.txtPrice.Value = Me.txtTip.Value + Me.txtTourPrice.Value
                End If
            Case sender.Equals(Me.txtTourPrice)
                Me.txtPrice.Value = Me.txtTip.Value + Me.txtTourPrice.Value
        End Select
        Me._IsIntern = False
    End Sub

    Private Sub txtAmounts_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrice.Validated, txtTip.Validated, txtTourPrice.Validated
        If Me._IsIntern Then Return
        ' These checks only show a hint and move the focus back. They do not cancel validation, so
        ' invalid amounts can still reach QuavitoGetData.
        If Me.txtPrice.Value < Me.txtTourPrice.Value Then
            Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Me, "Der Gesamtbetrag der Fahrt darf nicht kleiner als der Fahrpreis sein!", "Ungültige Eingabe", Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Stop)
            Me.txtPrice.Focus()
        End If
        ' Each failing check moves the focus, so when several fail the last one decides where
        ' focus ends. For example, a negative tip and a negative tour price leave it in
        ' txtTourPrice.
        If Me.txtTip.Value < 0 Then
            Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Me, "Trinkgelder dürfen nicht kleiner 0,00 € sein!", "Ungültige Eingabe", Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Stop)
            Me.txtTip.Focus()
        End If
        If Me.txtTourPrice.Value < 0 Then
            Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Me, "Fahrpreise dürfen nicht kleiner 0,00 € sein!", "Ungültige Eingabe", Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Stop)
            Me.txtTourPrice.Focus()
        End If
    End Sub

    Private Sub cmbZhlg_SelectedIndexChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles cmbZhlg.SelectedIndexChanged
        ' A payment change made by the user enables OK.
        If Not Me._IsIntern Then
            Me.quavitoOK.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Any user edit of a text, time or amount box enables OK. The amount boxes are also handled by
    ''' txtAmounts_TextChanged. That handler changes the other amount boxes with _IsIntern set, so
    ''' only the box the user typed in counts.
    ''' </summary>
    Private Sub txtBoxes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBuch.TextChanged, txtBrf.TextChanged, txtKst.TextChanged, txtStart.TextChanged, txtFG.TextChanged, txtZiel.TextChanged, txtWarte.TextChanged, txtPrice.TextChanged, txtTip.TextChanged, txtTourPrice.TextChanged
        If Not Me._IsIntern Then
            Me.quavitoOK.Enabled = True
        End If
    End Sub
End Class
