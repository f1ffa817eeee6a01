' Modal message form that draws its own border, passes its Text to the embedded message control,
' can be dragged by its title label, and closes when one of the control's three buttons raises its
' click event. Button 1 closes with Yes, button 2 with No and button 3 with Cancel, and the button
' number is kept for QuavitoButtonPressed. Callers set Title, Text and the buttons before
' ShowDialog.
Option Explicit On
Option Infer Off
Option Strict On

Friend Class frmMsg

    Private _LastMousePos As Point
    Private _frmStartPos As Point
    Private _frmMoveStartPos As Point
    Private _BtnRes As Integer = 0

    Friend Property Title() As String
        Get
            Return CcTitleLable1.Text
        End Get
        Set(ByVal value As String)
            ' Prefixing String.Empty turns Nothing into an empty string, so Trim never runs on a
            ' null title.
            CcTitleLable1.Text = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 until a button closes the form, then holds 1, 2 or 3 for that button.
    ''' </summary>
    Friend ReadOnly Property QuavitoButtonPressed() As Integer
        Get
            Return _BtnRes
        End Get
    End Property

    Private Sub frmMsg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub

    Private Sub frmMsg_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' The rectangle moves in by one pixel and shrinks by two, so the 2-pixel pen stays
            ' inside the client area; a 300x200 client gives 298x198 at (1,1).
            Dim myRect As Rectangle = Me.ClientRectangle
            myRect.X += 1
            myRect.Y += 1
            myRect.Height -= 2
            myRect.Width -= 2
            Using borderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, myRect)
            End Using
        Catch ex As Exception
            'Nothing so far...
        End Try
    End Sub

    Private Sub frmMsg_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.TextChanged
        UcQuavitoMsg1.Text = Me.Text
        Me.Refresh()
    End Sub

    Private Sub me_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        _LastMousePos = e.Location
    End Sub

    Private Sub quavitoLblTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CcTitleLable1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            _frmStartPos = Me.Location
            ' Both points are kept in screen coordinates, which do not shift while the form itself
            ' moves.
            _frmMoveStartPos = Me.PointToScreen(e.Location)
        End If
    End Sub

    Private Sub quavitoLblTitle_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles CcTitleLable1.MouseHover
    End Sub

    Private Sub quavitoLblTitle_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles CcTitleLable1.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim p As Point = Me.PointToScreen(e.Location)
            ' New location is the start location plus the pointer offset since mouse down; a form
            ' at (100,50) pressed at screen (120,60) with the pointer now at (150,70) moves to
            ' (130,60).
            Me.Location = New Drawing.Point( _
                _frmStartPos.X + p.X - _frmMoveStartPos.X, _
                _frmStartPos.Y + p.Y - _frmMoveStartPos.Y)
        End If
    End Sub

    Private Sub UcQuavitoMsg1_QuavitoButton1clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcQuavitoMsg1.QuavitoButton1clicked
        _BtnRes = 1
        ' ShowDialog returns this value, which QuavitoMsgBox turns into a MsgBoxResult.
        Me.DialogResult = DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub UcQuavitoMsg1_QuavitoButton2clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcQuavitoMsg1.QuavitoButton2clicked
        _BtnRes = 2
        Me.DialogResult = DialogResult.No
        Me.Close()
    End Sub

    Private Sub UcQuavitoMsg1_QuavitoButton3clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcQuavitoMsg1.QuavitoButton3clicked
        _BtnRes = 3
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
