' Shows one message row as a bordered panel with a state icon and a label, and lets the user open
' the row's message text in a dialog. QuavitoInitControl stores the gateway that the show button
' later uses, so it must run before a confirmation click. SetData keeps the row in _Row, and
' btnShow reads that row's MsgText and mGUID. Confirming in the dialog passes the row's mGUID to
' the gateway, and QuavitoDataWritten tells listeners that the confirmation was stored.
Imports System.Drawing
Imports Weltenor.Common.Gui
Imports Weltenor.Common.Entities

Public Class ucFzgMsg
    Private _GtwAcc As QuavitoGateWayAccess

    Private _FirstCall As Boolean = True
    Private _DrawIntern As Boolean = False
    Private _Row As ObleZa.Common.Server.Data.KsDataRow = Nothing

    Friend Event QuavitoDataWritten As EventHandler

#Region "Init Control"
    ''' <summary>
    ''' Keeps the gateway and registers this control as its owner. It returns False if an exception
    ''' occurs, for example when GtwAcc is Nothing and setting OwnerControl fails.
    ''' </summary>
    Friend Function QuavitoInitControl(GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me

        Catch ex As Exception
            QuavitoInitControl = False

        End Try
    End Function
#End Region

#Region "Painting"
    Private Sub me_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try

            'Einen Rahmen der Farbe <CtrlBorder> zeichnen
            Dim _Rect As Rectangle = Me.ClientRectangle
            ' Moving the rectangle in by one pixel and shrinking it by two keeps the 2-pixel pen
            ' inside the client area, so a 100x40 control gets a rectangle of (1,1,98,38).
            _Rect.X += 1
            _Rect.Y += 1
            _Rect.Height -= 2
            _Rect.Width -= 2

            Using _Pen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(_Pen, _Rect)
            End Using

        Catch ex As Exception

        Finally
            _DrawIntern = False
        End Try

    End Sub
#End Region

    ''' <summary>
    ''' Passing Nothing hides the control and leaves any earlier _Row in place. Otherwise the row is
    ''' kept, and CtrlTypeID selects the icon and label: 1 gives the red icon with dark red text,
    ''' 1000 gives the yellow exclamation icon, and any other value gives ampel_icon_gelb.
    ''' </summary>
    Friend Sub SetData(xRow As ObleZa.Common.Server.Data.KsDataRow)

        Try
            If xRow Is Nothing Then
                Me.Visible = False
            Else
                Me.Visible = True
                _Row = xRow

                Select Case _Row("CtrlTypeID").GetInt32

                    Case 1
                        picState.SizeMode = PictureBoxSizeMode.StretchImage
                        picState.Image = My.Resources.ausrufezeichen_icon_rot_32x32
                        lblType.ForeColor = Color.DarkRed
                        lblType.Text = "!!! KEINE DATENÜBERTRAGUNG !!!"

                    Case 1000
                        picState.SizeMode = PictureBoxSizeMode.StretchImage
                        picState.Image = My.Resources.ausrufezeichen_icon_gelb_32x32
                        lblType.ForeColor = SystemColors.ControlText
                        lblType.Text = "Zertifikat läuft ab!"

                    Case Else
                        picState.SizeMode = PictureBoxSizeMode.StretchImage
                        picState.Image = My.Resources.ampel_icon_gelb
                        lblType.ForeColor = SystemColors.ControlText
                        lblType.Text = "nicht festgelegt"
                End Select
            End If


        Catch ex As Exception
        End Try

    End Sub


#Region "ControlBtns Clicked"

    Private Sub btnShow_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnShow.QuavitoCtrlEvent

        Try
            If Not _Row Is Nothing Then
                Dim _frm As New frmFzgMsg
                With _frm
                    .ShowInTaskbar = False
                    .WindowState = FormWindowState.Normal
                    .StartPosition = FormStartPosition.CenterParent
                    .txtMsg.Text = _Row("MsgText").GetString
                    ' The dialog is owned by the grandparent control, which is refreshed after the
                    ' dialog closes. This needs the control to sit at least two levels deep;
                    ' otherwise the Try block ends the handler.
                    Dim dlgresult As DialogResult = .ShowDialog(Me.Parent.Parent)
                    _frm.Dispose()
                    _frm = Nothing
                    Me.Parent.Parent.Refresh()
                    ' Only an OK result leads to a confirmation, and it sends this row's mGUID
                    ' through the gateway stored by QuavitoInitControl.
                    If dlgresult = System.Windows.Forms.DialogResult.OK Then
                        Dim mguid As String = _Row("mGUID").GetString
                        If Not String.IsNullOrEmpty(mguid) Then
                            ' QuavitoDataWritten is raised only when the gateway accepts the
                            ' confirmation. An empty mGUID skips both.
                            If _GtwAcc.SetFzgMsgConfirm(mguid) = True Then
                                RaiseEvent QuavitoDataWritten(Me, New EventArgs)
                            End If
                        End If
                    End If

                End With
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
