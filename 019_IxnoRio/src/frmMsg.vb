' Shows a message window whose form Text is copied into lblMsg. Paint draws a 2-pixel border and a
' 64x64 coloured symbol centred in the margin left of lblMsg. Enter, Escape or the close button
' closes it, and dragging the title label with the left button moves the form.
Imports Weltenor.Common.Gui
Friend Class frmMsg

    Friend Enum SymbolMode

        ARZgruen
        ARZgelb
        ARZorange
        ARZrot

    End Enum
    ''' <summary>
    ''' Nothing on an enum gives its zero value, so the default symbol is ARZgruen.
    ''' </summary>
    Friend Property Symbol As SymbolMode = Nothing


    Private _LastMousePos As System.Drawing.Point
    Private _frmStartPos As System.Drawing.Point
    Private _frmMoveStartPos As System.Drawing.Point

    Private Sub frmMsg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub frmMsg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub

    Private Sub me_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        _LastMousePos = e.Location
    End Sub

    Private Sub frmMsg_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try

            Dim tmpImage As System.Drawing.Image
            Dim tmpR As Rectangle = Me.ClientRectangle
            ' Insetting by 1 and shrinking by 2 keeps the 2-pixel pen, which is centred on the
            ' edge, within the client area. For example, a 300x150 client gives (1,1,298,148).
            tmpR.X += 1
            tmpR.Y += 1
            tmpR.Height -= 2
            tmpR.Width -= 2
            Using borderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, tmpR)
            End Using

            tmpR.Height = 64
            tmpR.Width = 64
            ' Integer division centres the icon. With lblMsg.Left = 100 and a client height of
            ' 150, the icon lands at (18,43).
            tmpR.X = (lblMsg.Left - tmpR.Width) \ 2
            tmpR.Y = (Me.ClientSize.Height - tmpR.Height) \ 2

            tmpImage = Nothing

            Select Case Symbol
                Case SymbolMode.ARZgelb
                    tmpImage = My.Resources.ausrufezeichen_icon_gelb_32x32

                Case SymbolMode.ARZgruen
                    tmpImage = My.Resources.ausrufezeichen_icon_gruen_32x32


                Case SymbolMode.ARZorange
                    tmpImage = My.Resources.ausrufezeichen_icon_orange_32x32

                Case SymbolMode.ARZrot
                    tmpImage = My.Resources.ausrufezeichen_icon_rot_32x32

            End Select

            ' A symbol outside the four cases leaves tmpImage as Nothing, so DrawImage throws and
            ' the empty Catch ends painting without an icon. Otherwise the image is disposed after
            ' each paint.
            Using tmpImage
                e.Graphics.DrawImage(tmpImage, tmpR)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmMsg_TextChanged(sender As Object, e As EventArgs) Handles Me.TextChanged
        ' Refresh repaints at once instead of waiting for a queued paint.
        lblMsg.Text = MyBase.Text

        Me.Refresh()
    End Sub

    Private Sub quavitoBtnClose_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles quavitoBtnClose.QuavitoCtrlEvent
        Me.Close()
    End Sub

    Private Sub quavitoLblTitle_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles quavitoLblTitle.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Left Then
            _frmStartPos = Me.Location
            ' Both positions are taken through the same form-based conversion, so the label's
            ' offset cancels out when MouseMove subtracts them.
            _frmMoveStartPos = Me.PointToScreen(e.Location)
        End If
    End Sub

    Private Sub quavitoLblTitle_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoLblTitle.MouseHover
    End Sub

    Private Sub quavitoLblTitle_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles quavitoLblTitle.MouseMove
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dim absPos As System.Drawing.Point = Me.PointToScreen(e.Location)
            ' For example, if the drag starts with the form at (100,100) and the mouse at
            ' (500,300), moving the mouse to (520,310) puts the form at (120,110).
            Me.Location = New System.Drawing.Point(_frmStartPos.X + absPos.X - _frmMoveStartPos.X, _frmStartPos.Y + absPos.Y - _frmMoveStartPos.Y)
        End If
    End Sub
End Class
