' Shows a bordered message dialog that the caller dismisses through the keyboard or two buttons.
' Enter and the OK button both return DialogResult.OK, while Escape and the close button both
' return Cancel, so a caller can read the choice from ShowDialog.
Option Explicit On
Option Strict On
Imports Weltenor.Common.Gui

Public Class frmFzgMsg

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub

    Private Sub Me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint

        Try
            Dim rect As Rectangle = Me.ClientRectangle
            ' The rectangle is inset by one pixel on each side so the two-pixel pen stays inside
            ' the client area; a 200x100 client gives a 198x98 outline at (1,1).
            With rect
                .X += 1
                .Y += 1
                .Height -= 2
                .Width -= 2
                Using borderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                    e.Graphics.DrawRectangle(borderPen, rect)
                End Using
            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' DialogResult is set before Close so that the result reaches whoever opened the dialog.
        If e.KeyCode = Keys.Enter Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        End If
    End Sub


    Private Sub btnOK_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnOK.QuavitoCtrlEvent
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub


    ''' <summary>
    ''' Behaves the same as Escape in Me_KeyDown, so both ways of dismissing report Cancel.
    ''' </summary>
    Private Sub btnClose_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnClose.QuavitoCtrlEvent
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub


End Class
