' Shows a booked item's shift date, start and end times, length and price in read-only labels,
' filled by SetData from a data string parsed into a trip data object. Load applies theme colours
' to display labels, Paint draws a themed border, and Enter, Escape or the close button close the
' form.
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc
Partial Friend Class frmBkAddInfo
    Private _AddFhtData As DataTransportClasses.ShiftTripMovement.QuavitoBookItemAddDataRelatedTrip
    Friend Sub SetData(ByVal Data As String)
        _AddFhtData = New DataTransportClasses.ShiftTripMovement.QuavitoBookItemAddDataRelatedTrip(Data)
        With _AddFhtData
            ' When TripID is below zero the labels are not written, so they keep whatever text
            ' they already had.
            If .TripID > -1 Then
                lblSht.Text = .ShiftDate.ToString("dd/MM/yyyy HH:mm")
                lblEnde.Text = .EndDate.ToString("dd/MM/yyyy HH:mm")
                lblStart.Text = .StartDate.ToString("dd/MM/yyyy HH:mm")
                ' Culture-dependent formatting: for example, 1234.56 shows as 1,234.6 under an
                ' English culture.
                lblLang.Text = .Length.ToString("#,##0.0")
                lblPreis.Text = .Price.ToString("#,##0.00")
            End If
        End With
    End Sub
    Private Sub frmBkAddInfo_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
    Private Sub tmxBtnClose_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnClose.QuavitoCtrlEvent
        Me.Close()
    End Sub
    Private Sub frmBkAddInfo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = tmxGuiColors.CtrlWindowBackground
        Dim Ctrl As Control
        For Each Ctrl In Me.Controls
            If TypeOf Ctrl Is Label Then
                ' Compared against the form colour set just above, so only labels whose background
                ' differs get display colours.
                If Ctrl.BackColor <> Me.BackColor Then
                    Ctrl.ForeColor = tmxGuiColors.CtrlLabelDisplFore
                    Ctrl.BackColor = tmxGuiColors.CtrlLabelDisplBack
                End If
            End If
        Next
    End Sub
    Private Sub frmBkAddInfo_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            Dim Rect As Rectangle = Me.ClientRectangle
            ' Insetting by one pixel and shrinking by two keeps the 2-pixel pen, centred on the
            ' rectangle's edges, inside the client area.
            With Rect
                .X += 1
                .Y += 1
                .Height -= 2
                .Width -= 2
            End With
            Using BorderPen As New System.Drawing.Pen(tmxGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, Rect)
            End Using
        Catch ex As Exception
        End Try
    End Sub
End Class
