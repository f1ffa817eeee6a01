' Dialog form for entering or editing a fuel receipt: a label, a price, a litre count and one of
' three VAT checkboxes that act as a single choice. A caller can preload an existing entry with
' QuavitoSetData, show the form, read DialogResult (OK, Cancel, or Yes for delete), then call
' QuavitoGetData to get the entry back as a serialised string. The _IsIntern flag is shared by the
' loader and the change handlers, so changes the form makes itself do not enable the OK button,
' while any user edit does. Load and Paint apply the shared GUI colours and draw a border.
Option Strict On
Option Explicit On
Option Infer Off

Imports Weltenor
Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc


Public Class frmTank
    ''' <summary>
    ''' True until the first Activated event, so initial focus is placed only once, not every time
    ''' the form regains focus.
    ''' </summary>
    Private _FirstCall As Boolean = True
    ''' <summary>
    ''' Set while the form changes its own controls; the change handlers check it and then leave OK
    ''' as it is.
    ''' </summary>
    Private _IsIntern As Boolean = False
    ''' <summary>
    ''' Entry loaded by QuavitoSetData and reused by QuavitoGetData; Nothing when no entry is
    ''' pending.
    ''' </summary>
    Private _BookData As DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem

#Region "Constructor"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#End Region


#Region "Form data exchange"


    ''' <summary>
    ''' An empty label box means a new entry, so focus starts there; a loaded entry already has its
    ''' label, so the user goes straight to the price.
    ''' </summary>
    Private Sub frmTank_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If _FirstCall Then
            _FirstCall = False
            If String.IsNullOrEmpty(Me.txtBuch.Text) Then
                Me.txtBuch.Focus()
            Else
                Me.txtPrice.Focus()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Builds the entry from the controls and returns it serialised by MyCloneStrB64. It returns an
    ''' empty string when VatItem is Nothing, when the 7 box is checked, when no box is checked, or
    ''' when anything throws.
    ''' </summary>
    Friend Function QuavitoGetData(ByVal VatItem As DataTransportClasses.Misc.QuavitoVatDataItem) As String
        Dim Result As String = String.Empty

        Try

            If _BookData Is Nothing Then
                _BookData = New DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem
            End If

            If VatItem Is Nothing Then
                Result = String.Empty
                ' Exit Try jumps past the reset at the end, so _BookData keeps its item for a
                ' later call.
                Exit Try
            End If

            ' _BookData is reused when QuavitoSetData loaded it, so fields not set below keep the
            ' loaded entry's values.
            With _BookData
                ' Select Case True takes the first checked box, in the order 00, 07, 19.
                Select Case True
                    Case Me.quavitoChkMwSt00.Checked = True
                        .fkDataTypeID = 1200
                        ' Index 4 into VatItem.VatRates goes with the 00 box; QuavitoSetData maps
                        ' 4 back to that box.
                        .VatIDX = 4
                        .VATRate = VatItem.VatRates(.VatIDX)
                        .Amount = Me.txtPrice.Value
                        .BasePrice = .Amount
                        ' TryParse writes straight into .Quantity. For example, a price of 84.50
                        ' with 50 litres gives BasePrice 84.50 / 50 = 1.69. A price with 0 litres,
                        ' or unparseable text, stores quantity 1 with unit "ohne", so BasePrice
                        ' stays the full amount.
                        If Decimal.TryParse(Me.txtLiter.Text, .Quantity) Then
                            If .Amount <> 0 And .Quantity = 0 Then
                                .Quantity = 1
                                .QuantityUnit = "ohne"
                            Else
                                .BasePrice = .Amount / .Quantity
                                .QuantityUnit = "€/Liter"
                            End If
                        Else
                            .Quantity = 1
                            .QuantityUnit = "ohne"
                        End If
                        .Multiplier = -1
                        If String.IsNullOrEmpty(Me.txtBuch.Text) Then
                            .Labelling = "Tankbeleg ohne Mwst. (Grenzverkehr)"
                        Else
                            .Labelling = Me.txtBuch.Text
                        End If

                        Result = .MyCloneStrB64

                    Case Me.quavitoChkMwSt07.Checked = True
                        Result = String.Empty

                    Case Me.quavitoChkMwSt19.Checked = True
                        .fkDataTypeID = 1200
                        ' Index 1 goes with the 19 box, matching Case 1 in QuavitoSetData.
                        .VatIDX = 1
                        .VATRate = VatItem.VatRates(.VatIDX)
                        .Amount = Me.txtPrice.Value
                        .BasePrice = .Amount
                        If Decimal.TryParse(Me.txtLiter.Text, .Quantity) Then
                            If .Amount <> 0 And .Quantity = 0 Then
                                .Quantity = 1
                                .QuantityUnit = "ohne"
                            Else
                                .BasePrice = .Amount / .Quantity
                                .QuantityUnit = "€/Liter"
                            End If
                        Else
                            .Quantity = 1
                            .QuantityUnit = "ohne"
                        End If
                        .Multiplier = -1
                        If String.IsNullOrEmpty(Me.txtBuch.Text) Then
                            .Labelling = "Tankbeleg"
                        Else
                            .Labelling = Me.txtBuch.Text
                        End If

                        Result = .MyCloneStrB64
                End Select
            End With
            ' Cleared so the next call starts from a fresh item unless QuavitoSetData loads one
            ' again.
            _BookData = Nothing
        Catch ex As Exception
            Result = String.Empty
        End Try

        Return Result

    End Function

    ''' <summary>
    ''' Fills the controls from a serialised entry and keeps the deserialised object for
    ''' QuavitoGetData. It returns False if deserialising or filling the controls throws.
    ''' </summary>
    Friend Function QuavitoSetData(ByVal DataString As String) As Boolean
        Try
            QuavitoSetData = False
            ' Keeps the text and checkbox change events raised by the assignments below from
            ' enabling OK.
            _IsIntern = True
            _BookData = DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem.Deserial(DataString)

            With _BookData
                Me.txtBuch.Text = .Labelling
                Me.txtPrice.Value = .Amount
                Me.txtLiter.Value = .Quantity

                ' VatIDX 0 and 4 both show as the 00 box, 1 as the 19 box and 2 as the 7 box; any
                ' other value leaves the checkboxes as they are.
                Select Case .VatIDX
                    Case 0, 4
                        Me.quavitoChkMwSt00.Checked = True
                    Case 1
                        Me.quavitoChkMwSt19.Checked = True
                    Case 2
                        Me.quavitoChkMwSt07.Checked = True
                End Select
            End With

            QuavitoSetData = True

        Catch ex As Exception
            QuavitoSetData = False

        Finally
            _IsIntern = False
            ' Runs even on failure, so a freshly loaded form starts with OK disabled until the
            ' user edits something.
            Me.quavitoOK.Enabled = False
        End Try
    End Function

#End Region

#Region "Painting and appearance"


    Private Sub frmTank_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' Inset by one pixel on each side so the 2-pixel pen, which GDI+ centres on the
            ' rectangle's edge, stays inside the client area.
            Dim _dlgBorder As Rectangle = Me.ClientRectangle
            _dlgBorder.X += 1
            _dlgBorder.Y += 1
            _dlgBorder.Height -= 2
            _dlgBorder.Width -= 2

            Using borderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, _dlgBorder)
            End Using

        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmTank_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub

#End Region

#Region "Keyboard  shortcuts and accelerator keys"


    ''' <summary>
    ''' Escape cancels. Ctrl with 0, 7 or 9 (top row or keypad) selects the matching VAT box, and
    ''' SuppressKeyPress keeps the key from reaching the focused control.
    ''' </summary>
    Private Sub frmTank_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        ElseIf e.Control Then
            Select Case e.KeyCode
                Case Keys.D0, Keys.NumPad0
                    Me.quavitoChkMwSt00.Checked = True
                    e.SuppressKeyPress = True
                Case Keys.D7, Keys.NumPad7
                    Me.quavitoChkMwSt07.Checked = True
                    e.SuppressKeyPress = True
                Case Keys.D9, Keys.NumPad9
                    Me.quavitoChkMwSt19.Checked = True
                    e.SuppressKeyPress = True
            End Select
        End If
    End Sub

#End Region

#Region "Event handlers for dialog buttons"


    Private Sub quavitoOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub quavitoCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Delete closes with DialogResult.Yes so the caller can tell it apart from OK.
    ''' </summary>
    Private Sub quavitoDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoDel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

#End Region

#Region "Event handlers for other controls"

    ''' <summary>
    ''' Makes the three boxes act as one choice: checking one clears the other two, and unchecking
    ''' the last checked box falls back to the 19 box.
    ''' </summary>
    Private Sub quavitoChkMwSt_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles quavitoChkMwSt00.QuavitoCheckChanged, quavitoChkMwSt07.QuavitoCheckChanged, quavitoChkMwSt19.QuavitoCheckChanged
        If Not _IsIntern Then
            Me.quavitoOK.Enabled = True
        End If

        If Not Me.quavitoChkMwSt00.Checked _
            And Not Me.quavitoChkMwSt07.Checked _
            And Not Me.quavitoChkMwSt19.Checked Then

            ' _IsIntern is raised around these assignments so any change events they cause do not
            ' enable OK.
            _IsIntern = True
            Me.quavitoChkMwSt07.Checked = False
            Me.quavitoChkMwSt00.Checked = False
            Me.quavitoChkMwSt19.Checked = True
            _IsIntern = False
            Exit Sub
        End If

        _IsIntern = True
        Select Case True
            ' The sender must match and be checked; an uncheck event from one box while another is
            ' still checked changes nothing.
            Case Sender.Equals(Me.quavitoChkMwSt00) And Me.quavitoChkMwSt00.Checked
                Me.quavitoChkMwSt07.Checked = False
                Me.quavitoChkMwSt19.Checked = False

            Case Sender.Equals(Me.quavitoChkMwSt07) And Me.quavitoChkMwSt07.Checked
                Me.quavitoChkMwSt00.Checked = False
                Me.quavitoChkMwSt19.Checked = False

            Case Sender.Equals(Me.quavitoChkMwSt19) And Me.quavitoChkMwSt19.Checked
                Me.quavitoChkMwSt07.Checked = False
                Me.quavitoChkMwSt00.Checked = False
        End Select
        _IsIntern = False

    End Sub

#Region "TextBoxes"

    ''' <summary>
    ''' Shows the price per litre as the user types; for example, 84.50 / 50 is shown as 1.69 with
    ''' three decimal places. When the division throws, the label shows "--,--".
    ''' </summary>
    Private Sub txtPrice_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPrice.TextChanged, txtLiter.TextChanged
        If Not _IsIntern Then
            Me.quavitoOK.Enabled = True
        End If

        Try
            Me.lblFuelPrice.Text = (Me.txtPrice.Value / Me.txtLiter.Value).ToString("#,##0.000")
        Catch ex As Exception
            Me.lblFuelPrice.Text = "--,--"

        End Try

    End Sub

    ''' <summary>
    ''' Edits to these boxes only enable OK; they do not touch the price label.
    ''' </summary>
    Private Sub TextBoxes_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKm.TextChanged, txtBuch.TextChanged
        If Not _IsIntern Then
            Me.quavitoOK.Enabled = True
        End If
    End Sub

#End Region


#End Region

#Region "Button Eventhandler"

    ''' <summary>
    ''' Gives the same results as the Click handlers, for the buttons' own control event; the sender
    ''' decides which DialogResult is set before closing.
    ''' </summary>
    Private Sub quavitoButton_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Gui.QuavitoGuiCommonEventArgs) Handles quavitoOK.QuavitoCtrlEvent, quavitoCancel.QuavitoCtrlEvent, quavitoDel.QuavitoCtrlEvent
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

#End Region


End Class
