' Runs a dialog where the user types a new password twice and saves it through a gateway object.
' Saving shows a Yes/No confirmation first and then validates the input. Only after both does it
' call the gateway, and the outcome is reported through DialogResult. Callers must assign
' QuavitoGtwAcc before the user can save. QuavitoNewPwd holds the accepted password only after an
' OK result.
Imports Weltenor.Common.Gui

Public Class frmPwdChange
    ''' <summary>
    ''' Allowed character set; every character of the first password field must occur somewhere in
    ''' this string.
    ''' </summary>
    Private Const DataStr As String = "0123456789abcdefghijklmnopqrstuvwxyz!§$%&=?+#*-ABCDFEGHIJKLMNOPQRSTUVWXYZ"
    Private Sub frmPwdChange_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
    Handles Me.KeyUp
        ' Return stays with the focused field (next field) or button (its own Enter); Escape cancels.
        Select Case e.KeyCode
            Case System.Windows.Forms.Keys.Escape
                HandleCancle()
                e.Handled = True
        End Select

    End Sub

    Private _DrawIntern As Boolean = False
    Private Sub me_Paint( _
       ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) _
       Handles Me.Paint
        Try
            Me.BackColor = quavitoGuiColors.CtrlWindowBackground

            ' Rahmenzeichnung
            Dim r1 As Rectangle = Me.ClientRectangle
            ' Insets the client rectangle by one pixel on each side so the two-pixel pen stays
            ' inside the form; a 300x200 client area gives a 298x198 rectangle at (1,1).
            r1.X += 1
            r1.Y += 1
            r1.Height -= 2
            r1.Width -= 2
            Using borderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, r1)
            End Using

        Catch ex As Exception

        Finally
            _DrawIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Stays empty unless the gateway accepted the password, so callers should read it only after
    ''' DialogResult.OK.
    ''' </summary>
    Private _NewPwd As String = String.Empty
    Friend ReadOnly Property QuavitoNewPwd() As String
        Get
            Return _NewPwd
        End Get
    End Property

    Private _gtwAcc As QuavitoGateWayAccess
    Friend Property QuavitoGtwAcc() As QuavitoGateWayAccess
        Get
            Return _gtwAcc
        End Get
        Set(ByVal value As QuavitoGateWayAccess)
            _gtwAcc = value
        End Set
    End Property

    ''' <summary>
    ''' Checks run in a fixed order: empty, then characters, then length, then the repeat field.
    ''' Only the first failure is shown, and focus moves to the field to correct. For example,
    ''' "abc#" passes the character check and then fails on length; "abcdefgh" passes if the repeat
    ''' matches.
    ''' </summary>
    Private Function CheckPwd() As Boolean
        Dim rc As Boolean = True
        Try
            If String.IsNullOrEmpty(txtPwd1.Text) Then
                QuavitoMsgBox.ShowHint(Me, "Ein leeres Passwort ist nicht zulässig", "Fehlerhafte Eingabe", ucQuavitoMsg.SymbolMode.ctmxsymExcla)
                txtPwd1.Focus()
                Return False
            End If
            For iCnt1 As Integer = 0 To txtPwd1.Text.Length - 1
                If Not DataStr.IndexOf(txtPwd1.Text.Substring(iCnt1, 1)) > -1 Then
                    Dim sMsg As String
                    sMsg = "Sie haben ein unerlaubtes Zeichen eingegeben." & vbCrLf & vbCrLf & _
                           "Das Zeichen """ & txtPwd1.Text.Substring(iCnt1, 1) & """" & vbCrLf & vbCrLf & _
                           "ist nicht zulässig."
                    QuavitoMsgBox.ShowHint(Me, sMsg, "Fehlerhafte Eingabe", ucQuavitoMsg.SymbolMode.ctmxsymCross)
                    txtPwd1.Focus()
                    Try
                        ' Puts the caret just after the offending character; a failure here is
                        ' ignored so the hint still ends the check.
                        txtPwd1.SelectionStart = iCnt1 + 1
                        txtPwd1.SelectionLength = 0
                    Catch ex As Exception

                    End Try
                    Return False
                End If
            Next

            ' Length counts characters, so exactly 8 allowed characters passes.
            If txtPwd1.Text.Length < 8 Then
                QuavitoMsgBox.ShowHint(Me, "Das eingegebene Passwort hat weniger als 8 Zeichen", "Fehlerhafte Eingabe", ucQuavitoMsg.SymbolMode.ctmxsymExcla)
                txtPwd1.Focus()
                Return False
            End If

            If Not txtPwd1.Text.Equals(txtPwd2.Text) Then
                Dim sMsg As String
                sMsg = "Die Passwortwiederholung stimmt nicht mit der ersten Eingabe überein!"
                QuavitoMsgBox.ShowHint(Me, sMsg, "Fehlerhafte Eingabe", ucQuavitoMsg.SymbolMode.ctmxsymErr)
                txtPwd2.Focus()
                Return False
            End If
        Catch ex As Exception
            QuavitoMsgBox.ShowError(Me, "Verarbeitungsfehler", "Es trat ein unerwarteter Fehler auf", "Passwortprüfung", ex, ucQuavitoMsg.SymbolMode.ctmxsymInvalid)
            Return False
        End Try
        Return rc
    End Function

    Private Sub HandleSave()
        ' The question is asked before validation, so if CheckPwd fails the method returns without
        ' setting DialogResult and the dialog stays open whatever the answer was.
        Dim dlgRes As MsgBoxResult = QuavitoMsgBox.ShowInfo(Me, "Möchten Sie das neue Passwort endgültig übernehmen?", "Sicherheitsnachfrage", ucQuavitoMsg.SymbolMode.ctmxsymQuestion, "Ja", QuavitoCciButtonTypes.tmxcbtNormal, "Nein", QuavitoCciButtonTypes.tmxcbtAbort, "", QuavitoCciButtonTypes.tmxcbtNone)
        Refresh()
        If Not CheckPwd() Then Return

        ' Any answer other than Yes closes the dialog as cancelled without contacting the gateway.
        If Not dlgRes = MsgBoxResult.Yes Then Me.DialogResult = Windows.Forms.DialogResult.Cancel : Return

        ' Requires QuavitoGtwAcc to have been assigned; a refused change closes with Ignore and
        ' leaves QuavitoNewPwd empty.
        If _gtwAcc.SetNewPassWord(txtPwd1.Text) Then
            _NewPwd = txtPwd1.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Ignore
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        HandleSave()
    End Sub

    ''' <summary>
    ''' The button's Enter event and a mouse click both take the same save path.
    ''' </summary>
    Private Sub btnSave_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) _
    Handles btnSave.QuavitoEnterPressed
        HandleSave()
    End Sub

    ''' <summary>
    ''' On a modal form, assigning DialogResult also closes the dialog.
    ''' </summary>
    Private Sub HandleCancle()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        HandleCancle()
    End Sub

    Private Sub btnCancel_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) _
    Handles btnCancel.QuavitoEnterPressed
        HandleCancle()
    End Sub
End Class
