' Provides a dialog for assigning a different driver to an existing shift. QuavitoInitControl must
' run first: it stores the gateway and the shift, fills the shift labels and initialises the
' person list PersSel. Marking a row in PersSel runs PersSel_QuavitoMarkingChanged, which checks
' the driver's employment period against the shift and stores the accepted person in _CrntPers.
' Only then is btnOK enabled. Confirming sends the shift id and the person id through the gateway,
' and the outcome is reported to the caller through DialogResult.
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement


Public Class frmChngDrv
    ''' <summary>
    ''' Gateway passed in by QuavitoInitControl; both the person lookup and the driver update go
    ''' through it.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess


#Region "Classinterne Membervariable"
    Private _FirstCall As Boolean = True
    Private _DrawIntern As Boolean = False
    Dim _Shift As QuavitoShiftItem
    ''' <summary>
    ''' Driver accepted by the last marking change, or Nothing. It is non-Nothing exactly when btnOK
    ''' is enabled, and btnOK_QuavitoCtrlEvent relies on that.
    ''' </summary>
    Private _CrntPers As PersListItem = Nothing
    Private _ShiftIsToEdit As Boolean
#End Region

#Region "Public Interface"
    ''' <summary>
    ''' Returns False only when an exception is thrown, for example when VehicleInfo is Nothing.
    ''' Later label and PersSel setup is then skipped. A Nothing ShiftData is accepted and only
    ''' leaves the labels unfilled.
    ''' </summary>
    Friend Function QuavitoInitControl( _
            ByVal GtwAcc As QuavitoGateWayAccess, _
            ByRef ShiftData As QuavitoShiftItem) As Boolean

        Try
            QuavitoInitControl = True

            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me

            _Shift = ShiftData
            If _Shift Is Nothing = False Then
                With _Shift
                    _ShiftIsToEdit = (.FreeForEdit And _
                                        .BookItemCol.Count = 0 And _
                                        .ShiftClosed = False And _
                                        .IsDeleted = False And _
                                        .BorrowState = 0 And _
                                        (.fkRDEnd > 0 And .fkRDStart > 0))

                    lblvon.Text = .StartDate.Date.ToString("dd/MM/yyyy HH:mm")
                    lblBis.Text = .EndDate.Date.ToString("dd/MM/yyyy HH:mm")
                    lblDrvr.Text = .InfoDriverName
                    Dim SlashPos As Integer
                    ' VehicleInfo is split at the first slash into the part before it (lblKennz)
                    ' and the part after it (lblKonz), both trimmed. For example, "AB 123 / 45"
                    ' gives "AB 123" and "45". Without a slash, both labels show the whole text.
                    SlashPos = .VehicleInfo.IndexOf("/")
                    If SlashPos > -1 Then
                        lblKennz.Text = .VehicleInfo.Substring(0, SlashPos).Trim
                        lblKonz.Text = .VehicleInfo.Substring(SlashPos + 1, .VehicleInfo.Length - SlashPos - 1).Trim
                    Else
                        lblKonz.Text = .VehicleInfo
                        lblKennz.Text = .VehicleInfo
                    End If
                End With
            End If

            ' OK stays disabled until a marking change accepts a driver, so confirming without a
            ' selection is not possible.
            btnOK.Enabled = False

            PersSel.QuavitoInitControl(_GtwAcc, False, False, False)

        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function
#End Region

    Private Sub me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' Insets the rectangle by 1 pixel on each side. A 2-pixel pen is drawn centred on the
            ' outline, so the border then covers pixels 0 to 2 on the left and W-2 to W on the
            ' right, staying inside the client area.
            Dim cr As Rectangle
            cr = Me.ClientRectangle
            cr.X += 1
            cr.Y += 1
            cr.Height -= 2
            cr.Width -= 2
            Using BorderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, cr)
            End Using
        Catch ex As Exception

        Finally
            _DrawIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' A row tag may be a QuavitoSelectionItem, which is resolved by its numeric database id, or a
    ''' PersListItem used directly; any other tag counts as no driver entry.
    ''' </summary>
    Private Sub PersSel_QuavitoMarkingChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles PersSel.QuavitoMarkingChanged
        Try
            Dim CrntPClistS As QuavitoSelectionItem = Nothing
            Dim CrntPClistL As PersListItem = Nothing

            ' The two TypeOf checks fill at most one of the two variables. A selection item is
            ' resolved to a PersListItem below, so both branches end in the same employment check.
            If TypeOf e.Row.Tag Is QuavitoSelectionItem Then
                CrntPClistS = CType(e.Row.Tag, QuavitoSelectionItem)
            End If
            If TypeOf e.Row.Tag Is PersListItem Then
                CrntPClistL = CType(e.Row.Tag, PersListItem)
            End If

            If CrntPClistS Is Nothing = False Then
                CrntPClistL = _GtwAcc.ListOfPersons.FindPersByDbID(CrntPClistS.ValueNumeric)
                If CrntPClistL Is Nothing = False Then
                    With CrntPClistL
                        ' The driver is accepted only if employment starts on or before the
                        ' shift's start day and ends on or after its end day. For a shift from 3rd
                        ' to 4th May, a driver employed 1st to 4th May passes, but one leaving on
                        ' 3rd May fails.
                        If .Eintritt <= _Shift.StartDate.Date And .Austritt >= _Shift.EndDate.Date Then
                            _CrntPers = CrntPClistL
                            btnOK.Enabled = True
                            lblHint.Text = String.Empty

                            lblNewDrv.Text = .PersNr.ToString + " - " + .NachName + ", " + .VorName
                        Else
                            _CrntPers = Nothing
                            lblHint.Text = "Der Beschäftigungszeitraum des Fahrers paßt nicht zur Schicht"
                            lblNewDrv.Text = String.Empty
                            btnOK.Enabled = False
                        End If
                    End With
                Else
                    ' Each rejection path clears _CrntPers, the new-driver label and OK together,
                    ' so a stale earlier choice cannot be confirmed.
                    _CrntPers = Nothing

                    lblHint.Text = "Fahrer konnte nicht gefunden werden."
                    lblNewDrv.Text = String.Empty
                    btnOK.Enabled = False
                End If
            Else
                If CrntPClistL Is Nothing = False Then
                    If CrntPClistL Is Nothing = False Then
                        With CrntPClistL
                            If .Eintritt <= _Shift.StartDate.Date And .Austritt >= _Shift.EndDate.Date Then
                                _CrntPers = CrntPClistL
                                btnOK.Enabled = True
                                lblHint.Text = String.Empty

                                lblNewDrv.Text = .PersNr.ToString + " - " + .NachName + ", " + .VorName
                            Else
                                _CrntPers = Nothing
                                lblHint.Text = "Der Beschäftigungszeitraum des Fahrers paßt nicht zur Schicht"
                                lblNewDrv.Text = String.Empty
                                btnOK.Enabled = False
                            End If
                        End With
                    Else
                        _CrntPers = Nothing

                        lblHint.Text = "Fahrer konnte nicht gefunden werden."
                        lblNewDrv.Text = String.Empty
                        btnOK.Enabled = False
                    End If

                Else
                    _CrntPers = Nothing

                    lblHint.Text = "Kein Fahrereintrag in der Liste hinterlegt"
                    lblNewDrv.Text = String.Empty
                    btnOK.Enabled = False
                End If
            End If


        Catch ex As Exception
            ' Any exception during the lookup or the date check resets the selection in the same
            ' way as a rejection and shows a generic processing error.
            _CrntPers = Nothing

            lblHint.Text = "Verarbeitungsfehler"
            lblNewDrv.Text = String.Empty
            btnOK.Enabled = False
        End Try
    End Sub

    Private Sub Me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            btnCancel.QuavitoClickExtern()
        End If
        ' Enter confirms only while OK is enabled, which guarantees that _CrntPers is set when the
        ' OK handler runs.
        If e.KeyCode = Keys.Enter AndAlso btnOK.Enabled Then
            btnOK.QuavitoClickExtern()
        End If
    End Sub

    Private Sub btnCancel_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnCancel.QuavitoCtrlEvent
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The confirmation message shows the current and new driver names. Yes sends the update:
    ''' success returns OK, a False result returns Abort, and No returns Cancel. The dialog closes
    ''' in every case.
    ''' </summary>
    Private Sub btnOK_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnOK.QuavitoCtrlEvent
        Dim MsgS As String
        MsgS = "Möchten Sie die Änderung von Fahrer" + vbCrLf + vbCrLf + _
            _Shift.InfoDriverName + vbCrLf + vbCrLf + _
            "auf den Fahrer" + vbCrLf + vbCrLf + _
            _CrntPers.PersNr.ToString + " - " + _CrntPers.NachName + ", " + _CrntPers.VorName + vbCrLf + vbCrLf + _
            "wirklich vornehmen?"

        Select Case QuavitoMsgBox.ShowYesNo(Me, MsgS, "-> Sicherheitsnachfrage <-", ucQuavitoMsg.SymbolMode.Question)
            Case MsgBoxResult.Yes
                If _GtwAcc.SetShiftNewDriver(_Shift.IDint32, _CrntPers.ID) = True Then
                    Me.DialogResult = Windows.Forms.DialogResult.OK
                Else
                    Me.DialogResult = Windows.Forms.DialogResult.Abort
                End If
            Case Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Select

        Me.Close()
    End Sub
End Class
