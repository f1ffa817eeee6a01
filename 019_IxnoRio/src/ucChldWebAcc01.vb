' A user control that shows and edits one person's web-access login: user name, password, validity
' date, and the change-password and lock flags. QuavitoInitControl stores the gateway,
' SetNewPerson loads the chosen person's access record through it and fills the fields, and the
' save button writes the fields back through the same gateway. Both reading and writing expect a
' KsDataRowSet result, whose first row may carry a Return code and a RetMsg that is shown to the
' user when the code is nonzero. Flags shared with the password box's TextChanged handler record
' whether the password text was typed by the user or set by code.
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc

Public Class ucChldWebAcc01
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Set only by QuavitoInitControl, so that call must come before SetNewPerson or a save, or the
    ''' gateway calls fail inside their Catch blocks.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    ''' <summary>
    ''' While True, txtPwd_TextChanged ignores changes, so text set by code does not count as a
    ''' user-entered password.
    ''' </summary>
    Private _IsIntern As Boolean = False
    ''' <summary>
    ''' Becomes True on the first user edit of the password box after a load, and is passed to the
    ''' gateway on save.
    ''' </summary>
    Private _NewPwd As Boolean = False
    Private _CrntData As PersListItem
    ''' <summary>
    ''' Holds the loaded access record, or Nothing when the person has none or loading failed; save
    ''' reads its PwdIsHash.
    ''' </summary>
    Private _CrntAccDta As DataTransportClasses.Personal.TmxPersonWebAccess1

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            txtDteUpTo.WorkYear = 0 ' the access may end in another year
            Me.Refresh()
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function

    Friend Function SetNewPerson(ByVal Person As PersListItem) As Boolean
        Dim dta As KsDataRowSet
        Dim dtar As KsDataRow
        Dim ErrNmbr As Integer
        Dim msg As String

        Try
            If Person Is Nothing Then Return False
            _CrntData = Person
            lblPersNme.Text = CStr(Person.PersNr) & " - " & Person.VorName & " " & Person.NachName
            ' Clearing txtPwd raises TextChanged, so the flag is raised first to keep the clear
            ' from setting _NewPwd; both flags are then reset.
            _IsIntern = True
            txtPwd.Clear()
            txtUsrNme.Clear()
            txtDteUpTo.Clear()
            chkPwdChge.Checked = False
            chkUsrLock.Checked = False
            _CrntAccDta = Nothing
            _NewPwd = False
            _IsIntern = False
            If _GtwAcc.GetWebAccData(_CrntData.ID) Then
                If _GtwAcc.HasResult Then
                    If TypeOf _GtwAcc.Result Is KsDataRowSet Then
                        dta = _GtwAcc.Result
                        If dta.RowSetName.ToLower = "".ToLower Then
                            'Fehlermeldung als Dataset
                            If dta.RowCount > 0 Then
                                dtar = dta.Row(1)
                                ' A missing field or a failed conversion lands in the empty Catch,
                                ' so no message is shown for that row.
                                Try
                                    ErrNmbr = dtar.Field("Return").GetInt32
                                    msg = dtar.Field("RetMsg").GetString

                                    msg = "Fehlernummer: " & ErrNmbr.ToString & vbCrLf & vbCrLf & msg
                                    ' A row with Return 0 is taken as success and stays silent.
                                    If ErrNmbr <> 0 Then
                                        QuavitoMsgBox.ShowHint(Me, msg, "Datenbank-Lesefehler", ucQuavitoMsg.SymbolMode.Error)
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        Else            'Kein Fehlertext
                            If dta.RowCount > 0 Then
                                ' Filling txtPwd with the placeholder below must not count as a
                                ' new password, so the handler is muted until _IsIntern is reset.
                                _IsIntern = True
                                Try
                                    _CrntAccDta = New DataTransportClasses.Personal.TmxPersonWebAccess1
                                    _CrntAccDta.FromKsData(dta.Row(1))
                                    txtUsrNme.Text = _CrntAccDta.UserName
                                    If _CrntAccDta.UserPwd.Length > 0 Then
                                        txtPwd.Text = "Paßwort vorhanden"
                                        ' The grey colour marks the placeholder text; the first
                                        ' user edit sets it back to ControlText in
                                        ' txtPwd_TextChanged.
                                        txtPwd.ForeColor = SystemColors.ControlDark
                                    End If
                                    txtDteUpTo.Value = _CrntAccDta.PwdUpTo
                                    chkPwdChge.Checked = _CrntAccDta.PwdIsToChange
                                    chkUsrLock.Checked = _CrntAccDta.UserLock
                                Catch ex As Exception
                                End Try
                                _IsIntern = False
                            End If
                        End If
                        dta = Nothing
                    Else
                        QuavitoMsgBox.ShowHint(Me, "Der zurückgegebene Datentyp entspricht nicht den Erwartungen" & vbCrLf & vbCrLf & "Erhalten: " & _GtwAcc.Result.GetType.Name, "Datenbank-Lesefehler", ucQuavitoMsg.SymbolMode.Error)
                    End If
                Else
                    QuavitoMsgBox.ShowHint(Me, "Es wurde kein Ergebnis zurückgeliefert!", "Datenbank-Lesefehler", ucQuavitoMsg.SymbolMode.Error)
                    Return False
                End If
            Else
                QuavitoMsgBox.ShowHint(Me, "Der Datenzugriff wurde nicht korrekt ausgeführt!", "Zugriffsproblem", ucQuavitoMsg.SymbolMode.Error)
                Return False
            End If
            ' True is returned whenever the gateway delivered a row set, even if an error row was
            ' shown or no rows came back; False only for a missing result, a failed call or an
            ' exception.
            Return True
        Catch ex As Exception
            QuavitoMsgBox.ShowError("Unerwarteter Verarbeitungsfehler", "Fehler beim Datenlesen", "ucChldWebAcc.btnSave", ex)
            Return False
        End Try
    End Function

    Private Sub btnSave_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnSave.QuavitoCtrlEvent
        Dim dta As KsDataRowSet
        Dim dtar As KsDataRow
        Dim ErrNmbr As Integer
        Dim msg As String
        Dim PwdIsHash As Boolean

        Try
            PwdIsHash = False
            ' PwdIsHash is True only when a record was loaded, it reports a hashed password, and
            ' the user has not typed a new one; with no loaded record it stays False.
            If Not _CrntAccDta Is Nothing Then PwdIsHash = _CrntAccDta.PwdIsHash And Not _NewPwd
            If _GtwAcc.SetWebAccData(_CrntData.ID, txtUsrNme.Text, txtPwd.Text, True, #1/1/2100#, PwdIsHash, _NewPwd, chkUsrLock.Checked) Then
                'Fehlerprüfung und Verarbeitung
                If _GtwAcc.HasResult Then
                    If TypeOf _GtwAcc.Result Is KsDataRowSet Then
                        dta = _GtwAcc.Result
                        ' The result is read like the load error path: the first row's Return and
                        ' RetMsg are shown only when Return is nonzero.
                        If dta.RowCount > 0 Then
                            dtar = dta.Row(1)
                            Try
                                ErrNmbr = dtar.Field("Return").GetInt32
                                msg = dtar.Field("RetMsg").GetString

                                msg = "Fehlernummer: " & ErrNmbr.ToString & vbCrLf & vbCrLf & msg
                                If ErrNmbr <> 0 Then
                                    QuavitoMsgBox.ShowHint(Me, msg, "Datenbankzugriffsfehler", ucQuavitoMsg.SymbolMode.Error)
                                End If
                            Catch ex As Exception
                            End Try
                        End If
                        dta = Nothing
                    Else
                        QuavitoMsgBox.ShowHint(Me, "Der zurückgegebene Datentyp entspricht nicht den Erwartungen" & vbCrLf & vbCrLf & "Erhalten: " & _GtwAcc.Result.GetType.Name, "Datenbankzugriffsfehler", ucQuavitoMsg.SymbolMode.Error)
                    End If
                Else
                    QuavitoMsgBox.ShowHint(Me, "Es wurde kein Ergebnis zurückgeliefert!", "Datenbankzugriffsfehler", ucQuavitoMsg.SymbolMode.Error)
                End If
            Else
                QuavitoMsgBox.ShowHint(Me, "Der Datenzugriff wurde nicht korrekt ausgeführt!", "Zugriffsproblem", ucQuavitoMsg.SymbolMode.Error)
            End If
        Catch ex As Exception
            QuavitoMsgBox.ShowError("Unerwarteter Verarbeitungsfehler", "Fehler bei der Datenspeicherung", "ucChldWebAcc.btnSave", ex)
        End Try
    End Sub

    Private Sub txtPwd_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPwd.TextChanged
        ' Changes made by code while _IsIntern is set are ignored, and once _NewPwd is set later
        ' edits change nothing more, so only the first user edit recolours the text and marks the
        ' password as new.
        If _IsIntern Then Exit Sub
        If _NewPwd Then Exit Sub

        txtPwd.ForeColor = SystemColors.ControlText
        _NewPwd = True
    End Sub
End Class
