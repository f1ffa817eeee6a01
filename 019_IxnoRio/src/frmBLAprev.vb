' A preview dialog that the user drags by its title label and closes with one of three results:
' Cancel from the back button, Enter or Escape; OK from save; Retry from save-PDF. Dragging works
' in two steps: a left-button press on the title records the form's location and the cursor's
' screen point, then each left-button move offsets the form by how far the cursor has travelled.
' Painting adds a two-pixel border in the shared control border colour.
Imports Weltenor.Common.Gui

Public Class frmBLAprev
    Private _LastMousePos As Point
    Private _frmStartPos As Point
    ''' <summary>
    ''' Both drag anchors are set only on a left-button press on the title and are read by the
    ''' title's MouseMove handler.
    ''' </summary>
    Private _frmMoveStartPos As Point


    Private Sub frmBLAprev_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter cancels here, the same as Escape, rather than confirming.
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Escape Then
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

    Private Sub me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub

    Private Sub me_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        _LastMousePos = e.Location
    End Sub

    Private Sub me_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            Dim r As Rectangle = Me.ClientRectangle
            ' Shrinking the client area by one pixel on each side keeps the two-pixel pen on the
            ' edge, so a 200x100 client area gives a rectangle at (1,1) of 198x98.
            r.X += 1
            r.Y += 1
            r.Height -= 2
            r.Width -= 2
            Using p As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(p, r)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Private Sub quavitoLblTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles quavitoLblTitle.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            _frmStartPos = Me.Location
            _frmMoveStartPos = Me.PointToScreen(e.Location)
        End If
    End Sub

    Private Sub quavitoLblTitle_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoLblTitle.MouseHover
    End Sub

    Private Sub quavitoLblTitle_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles quavitoLblTitle.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim curPos As Point = Me.PointToScreen(e.Location)
            ' Screen coordinates are used because the form itself moves. With the form at
            ' (100,100), a press at (150,110) and the cursor now at (170,130), the form moves to
            ' (120,120).
            Me.Location = New Point(_frmStartPos.X + curPos.X - _frmMoveStartPos.X, _
                                    _frmStartPos.Y + curPos.Y - _frmMoveStartPos.Y)
        End If
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSave.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnSavePdf_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSavePdf.Click
        ' Retry stands for saving as PDF, so the caller can tell it apart from the plain save's
        ' OK.
        DialogResult = Windows.Forms.DialogResult.Retry
        Me.Close()
    End Sub

End Class
