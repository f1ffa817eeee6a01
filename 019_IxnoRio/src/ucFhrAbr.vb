' Runs a step-by-step settlement dialog for a selected driver: pick the person, pick shifts, enter
' additions and deductions, fuel and other costs, wage or advance, then review the totals.
' TmxInitControl must run first, because it builds the step bar, creates every child panel and
' sets the mode. After that, each selection in tmxStep is passed to FunctionSelect, which hides
' all panels, shows the one for that step and sets the mover buttons. The shared state is
' _SelectedPers, _PersAddData, _CurrentAccount and the shifts picked in _AbrShtSel. A successful
' save in _Summen clears all of it through TmxCtrlReset.
Imports Weltenor.Common
Imports Weltenor.Common.Data
Imports Weltenor.Common.Data.TmxDataBase
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.Gui

Public Class ucFhrAbr
    Implements ITmxGuiBaseMemberOld
    ''' <summary>
    ''' Gateway used for every data call from the panels. TmxInitControl and the TmxGateWayAcc
    ''' setter both overwrite it, so whichever runs last wins.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        AddHandler Load, AddressOf ucFhrAbr_Load
    End Sub

#Region "Consts, Events and variables"

    Private _BaseLocation As System.Drawing.Point
    ''' <summary>
    ''' One shared delegate attached to the child panels' control events. Forward, backward, cancel
    ''' and save requests from inside a panel therefore take the same path as clicks on tmxMove.
    ''' </summary>
    Private _DelCtrlHdlr As New TmxGuiCommonEventHandlerOld(AddressOf CtrlHandling)
    Private WithEvents _PersSel As ucPersSel
    Private WithEvents _PersSel2 As ucPSel2a
    Private WithEvents _ShiftSel As ucChldShiftAccountSelect
    Private WithEvents _AddRedMask As ucZuAb
    Private WithEvents _ShtAbrNeu As ucShtDta2
    Private WithEvents _TankSonst As ucTnkSonst
    Private WithEvents _AbschlLhn As ucLohn
    Private WithEvents _Summen As ucAbrSums
    Private WithEvents _AbrShtSel As ucShtAbrSel

    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Clamped to 0 or 1 by TmxInitControl. In mode 1 step 4 is never added to the step bar, and
    ''' steps 3, 5 and 6 lock out earlier steps.
    ''' </summary>
    Private _AccountMode As Integer = 0 '0 für Abrechnung, 1 für neuen Abschlag

    ''' <summary>
    ''' The set of steps that are enabled depends on this item. When it is Nothing or its
    ''' ValueNumeric is 0, only step 1 is usable.
    ''' </summary>
    Private _SelectedPers As TmxSelectionItem 'Das zur Abrechnung gewählte Personal
    ''' <summary>
    ''' Cached extra data for the selected person. Its PersDbID is stamped after each fetch so that
    ''' FunctionSelect can tell whether the cache still matches _SelectedPers.
    ''' </summary>
    Private _PersAddData As New TmxPersonAddData01Col


    Private _VatItemCol As TmxVatDataItemCol

    ''' <summary>
    ''' Account chosen for editing in the shift selector. It is cleared on person change, on reset
    ''' and on any unexpected event payload, and it is passed as-is (possibly Nothing) to _Summen in
    ''' step 6.
    ''' </summary>
    Private _CurrentAccount As TmxAccountItemExt01 = Nothing

#End Region

#Region "Public methodes"

    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent

    Friend WriteOnly Property TmxGateWayAcc() As TmxGateWayAccess
        Set(ByVal value As TmxGateWayAccess)
            _GtwAcc = value 'Gateway auslesen und zur Kommunikation verwenden!!!
        End Set

    End Property

    ''' <summary>
    ''' Returns False if any step throws. In that case later panels may never have been created, and
    ''' FunctionSelect would then fail on them. Example of clamping: DsplMode -3 becomes 0 and
    ''' DsplMode 5 becomes 1.
    ''' </summary>
    Friend Function TmxInitControl(ByVal GtwAcc As TmxGateWayAccess, ByVal DsplMode As Integer) As Boolean
        Try
            TmxInitControl = True
            Select Case DsplMode
                Case Is < 0
                    DsplMode = 0 'Nur Abrechnung
                Case Is > 1
                    DsplMode = 1 'Abrechnung und neuer Abschlag
                Case Else

            End Select
            _AccountMode = DsplMode


            ' While this flag is set, the BackColorChanged handler does not force the background
            ' back, so the colour assignment below is left alone.
            _IsInternal = True

            Me.BackColor = tmxGuiColors.CtrlWindowBackground
            'Das Tabmoduls konfurieren
            With tmxStep
                ' The IDs given here are the function IDs that FunctionSelect and the
                ' enable/disable strings use. Because step 4 is skipped in mode 1, the IDs are not
                ' contiguous in that mode.
                .ItemWidth = 150
                .AddItem("Fahrer", 1)
                .AddItem("Schichten", 2)
                .AddItem("Zu- / Abbuchungen", 3)
                If DsplMode = 0 Then
                    .AddItem("Tanken, sonstiges", 4)
                End If
                .AddItem("Lohn / Abschlag", 5)
                .AddItem("Zusammenfassung", 6)
                .Text = "Kein Personal zur Abrechnung gewählt"
            End With

            _GtwAcc = GtwAcc
            _PersSel2 = New ucPSel2a
            With _PersSel2
                .Location = _BaseLocation
                .Width = tmxStep.Width
                ' Each panel is sized to end 10 pixels above the mover bar. Example: tmxMove.Top
                ' 500 and panel Top 40 gives a height of 450. The Resize handler repeats this
                ' calculation.
                .Height = tmxMove.Top - .Top - 10
                Me.Controls.Add(_PersSel2)
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
                .Visible = True

            End With

            _ShiftSel = New ucChldShiftAccountSelect
            With _ShiftSel
                .Location = _BaseLocation
                .Width = tmxStep.Width
                .Height = tmxMove.Top - .Top - 10
                AddHandler .TmxCtrlEvent, _DelCtrlHdlr
                .Visible = False
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
                Me.Controls.Add(_ShiftSel)
            End With

            _AddRedMask = New ucZuAb
            With _AddRedMask
                .Location = _BaseLocation
                .Width = tmxStep.Width
                .Height = tmxMove.Top - .Top - 10
                AddHandler .QuavitoCtrlEvent, _DelCtrlHdlr
                .Visible = False
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
                Me.Controls.Add(_AddRedMask)
            End With

            _ShtAbrNeu = New ucShtDta2
            With _ShtAbrNeu
                .Location = _BaseLocation
                .Width = tmxStep.Width
                .Height = tmxMove.Top - .Top - 10
                AddHandler .QuavitoCtrlEvent, _DelCtrlHdlr
                .Visible = False
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
                Me.Controls.Add(_ShtAbrNeu)
            End With

            _TankSonst = New ucTnkSonst
            With _TankSonst
                .Location = _BaseLocation
                .Width = tmxStep.Width
                .Height = tmxMove.Top - .Top - 10
                AddHandler .TmxCtrlEvent, _DelCtrlHdlr
                .Visible = False
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
                Me.Controls.Add(_TankSonst)
            End With

            _AbschlLhn = New ucLohn
            With _AbschlLhn
                .Location = _BaseLocation
                .Width = tmxStep.Width
                .Height = tmxMove.Top - .Top - 10
                .Visible = False
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
                Me.Controls.Add(_AbschlLhn)
            End With

            ' The summary panel gets no size or anchor here. Its width and height are set only in
            ' the Resize handler.
            _Summen = New ucAbrSums
            With _Summen
                .Location = _BaseLocation
                .Visible = False
                Me.Controls.Add(_Summen)
            End With

            _AbrShtSel = New ucShtAbrSel
            With _AbrShtSel
                .Location = _BaseLocation
                .Width = tmxStep.Width
                .Height = tmxMove.Top - .Top - 10
                .Visible = False
                .Anchor = AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Top
                Me.Controls.Add(_AbrShtSel)
            End With

            'Vorbereitung abgeschlossen. Control erzeugt!
            Me.tmxStep.QuavitoSetToFunctionID(1)

        Catch ex As Exception
            TmxInitControl = False

        Finally
            ' The flag is reset in Finally, so a failed initialisation does not leave the control
            ' in internal mode for good.
            _IsInternal = False
        End Try
    End Function

    ''' <summary>
    ''' Forward and backward move through the step bar. Cancel and save-successful are passed up
    ''' unchanged to whoever hosts this control. Every other event type is ignored.
    ''' </summary>
    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgsOld) Handles tmxMove.TmxCtrlEvent

        Select Case e.CommonGuiEventType
            Case TmxGuiCommonEventTypesOld.TmxGoForward
                tmxStep.QuavitoNext()
            Case TmxGuiCommonEventTypesOld.tmxGoBackward
                tmxStep.QuavitoPrevios()
            Case TmxGuiCommonEventTypesOld.tmxAccCancel, TmxGuiCommonEventTypesOld.TmxAccSaveSussessful
                RaiseEvent TmxCtrlEvent(Me, e)

        End Select


    End Sub

#End Region

    Private Sub ucFhrAbr_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        ' Any colour change from outside is reverted to the standard window background. Only
        ' changes made while _IsInternal is True are left in place.
        If Not _IsInternal Then
            Me.BackColor = tmxGuiColors.CtrlWindowBackground
        End If
    End Sub

    Private Sub ucFhrAbr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Ctrl+W is swallowed and does nothing. Ctrl+Z and Ctrl+B are not handled here but are
        ' raised to the host as backward and cancel events. Every other Ctrl combination passes
        ' through.
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.W
                    e.SuppressKeyPress = True
                Case Keys.Z
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.tmxGoBackward))
                Case Keys.B
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.tmxAccCancel))
                Case Else
                    e.SuppressKeyPress = False
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Called for each step change. It first hides every panel, then refreshes the cached person
    ''' data, then configures the mover and shows only the panel for FunctionID. Steps 2, 3, 4, 5
    ''' and 6 assume TmxInitControl has run, and steps 2 and 6 dereference _SelectedPers.
    ''' </summary>
    Friend Sub FunctionSelect(ByVal FunctionID As Integer)


        Dim Ctrl As Control

        Try
            ' The mover, the step bar and plain labels stay visible. Every other child control,
            ' including all step panels, is hidden before the one for the new step is shown.
            ' Errors during the loop are swallowed.
            For Each Ctrl In Me.Controls
                Select Case True
                    Case Ctrl Is tmxMove OrElse _
                         Ctrl Is tmxStep OrElse _
                         TypeOf Ctrl Is Label
                        'Do nothing

                    Case Else
                        'Alle anderen Elemente werden ausgeblendet
                        Ctrl.Visible = False

                End Select
            Next
        Catch ex As Exception

        End Try

        _ShiftSel.TmxRefreshSelShifts()

        'Hier müssen die weiteren Parameter gesetzt werden, ...
        If _SelectedPers IsNot Nothing Then
            ' Data is fetched again only when there is no cache or it belongs to another person.
            ' Example: cached PersDbID 17 and selected ValueNumeric 23 triggers a new request. If
            ' the gateway returns Nothing, the next call takes the first branch and asks again.
            If _PersAddData Is Nothing Then
                'Tanldaten einfach neu anfordern ...
                _PersAddData = _GtwAcc.GetPersAddDataList(_SelectedPers.ValueNumeric)
                If _PersAddData IsNot Nothing Then
                    _PersAddData.PersDbID = _SelectedPers.ValueNumeric
                End If
            Else
                If Not (_PersAddData.PersDbID = _SelectedPers.ValueNumeric) Then
                    _PersAddData = _GtwAcc.GetPersAddDataList(_SelectedPers.ValueNumeric)
                    If _PersAddData IsNot Nothing Then
                        _PersAddData.PersDbID = _SelectedPers.ValueNumeric
                    End If
                End If
            End If
        End If

        tmxMove.Text = String.Empty


        Select Case FunctionID
            Case 1  'Personal wählen
                If Not tmxMove.Visible Then
                    tmxMove.Visible = True
                    tmxMove.BringToFront()
                End If
                tmxMove.TmxNextVisible = True
                tmxMove.TmxPrevVisible = True
                ' Step 1 is the first step, so going back is never offered here.
                tmxMove.TmxPrevEnabled = False

                ' The person list is configured and loaded only once. It shows the past two months
                ' and no future months, and leaves out deleted entries.
                If Not _PersSel2.QuavitoIsInitialized Then
                    _PersSel2.QuavitoUseDates = True
                    _PersSel2.QuavitoPastMonth = 2
                    _PersSel2.QuavitoFutureMonth = 0
                    _PersSel2.QuavitoWithDeletedItems = False
                    _PersSel2.QuavitoInitControl(_GtwAcc, True)
                End If

                If _SelectedPers IsNot Nothing Then
                    If _SelectedPers.ValueNumeric > 0 Then
                        tmxStep.QuavitoEnable("2")
                    Else
                        tmxStep.QuavitoDisable("2;3;4;5;6;7;8")
                    End If
                Else
                    tmxStep.QuavitoDisable("2;3;4;5;6;7;8")
                End If
                ' Next is enabled exactly when step 2 is enabled, which happens only after a
                ' person with a positive ValueNumeric has been chosen.
                tmxMove.TmxNextEnabled = tmxStep.QuavitoFctnIsEnable(2)
                _PersSel2.Visible = True
                _PersSel2.Focus()


            Case 2 'Schicht finden
                If Not tmxMove.Visible Then
                    tmxMove.Visible = True
                    tmxMove.BringToFront()
                End If
                tmxMove.TmxNextVisible = True
                tmxMove.TmxPrevVisible = True
                ' Next is allowed only once at least one shift is selected.
                ' ShiftSelect_TmxSelectionChanged keeps this button current afterwards.
                tmxMove.TmxNextEnabled = _AbrShtSel.QuavitoSelectedShifts.Count > 0
                tmxMove.TmxPrevEnabled = True


                With _AbrShtSel
                    ' The cached person data is handed over before QuavitoInitControl runs, so the
                    ' selector starts with the data of the current person.
                    .QuavitoPersAddDataCol = _PersAddData
                    .Visible = True
                    .Refresh()
                    .QuavitoInitControl(_GtwAcc, _SelectedPers.ValueNumeric)
                    .Focus()
                End With

            Case 3
                'Zu- / Abbuchungen
                tmxMove.TmxNextVisible = True
                tmxMove.TmxPrevVisible = True
                tmxMove.TmxNextEnabled = True
                tmxMove.TmxPrevEnabled = True
                ' Mode 0 shows the additions/deductions panel for the selected shifts. Mode 1
                ' shows the new-settlement panel instead, in which the user moves on from inside
                ' the panel rather than through the mover.
                If _AccountMode = 0 Then
                    'Keine neue Abrechnung
                    With _AddRedMask
                        .QuavitoBearbJahr = _GtwAcc.WorkYear
                        .QuavitoSetListData(_AbrShtSel.QuavitoSelectedShifts, _GtwAcc.ListOfVAT)
                        .Visible = True
                        .Focus()
                    End With
                ElseIf _AccountMode = 1 Then
                    ' In mode 1 steps 2, 5 and 6 are blocked and the mover arrows are hidden. The
                    ' mover text shows the panel's keyboard shortcuts in their place.
                    tmxStep.QuavitoDisable("2;5;6")
                    tmxMove.Visible = True
                    tmxMove.TmxNextVisible = False
                    tmxMove.TmxPrevVisible = False
                    tmxMove.Text = _ShtAbrNeu.KeyShortCuts
                    _ShtAbrNeu.BringToFront()
                    With _ShtAbrNeu
                        .QuavitoBearbJahr = _GtwAcc.WorkYear
                        ' Unlike the mode 0 panel, this panel also receives the cached person
                        ' data.
                        .QuavitoSetListData(_AbrShtSel.QuavitoSelectedShifts, _GtwAcc.ListOfVAT, _PersAddData)
                        .Visible = True
                        .Focus()
                    End With
                End If

            Case 4
                'Tanken, Sonstiges
                If Not tmxMove.Visible Then
                    tmxMove.Visible = True
                    tmxMove.BringToFront()
                End If
                tmxMove.TmxNextVisible = True
                tmxMove.TmxNextEnabled = True
                tmxMove.TmxPrevEnabled = True

                With _TankSonst
                    ' The fuel and other-costs panel gets the working year, the shifts chosen in
                    ' step 2 and the VAT list from the gateway.
                    .TmxBearbJahr = _GtwAcc.WorkYear
                    .TmxSetListData(_AbrShtSel.QuavitoSelectedShifts, _GtwAcc.ListOfVAT)
                    .Visible = True
                    .Focus()

                End With

            Case 5
                'Lohn / Abschlag Eingabe
                If Not tmxMove.Visible Then
                    tmxMove.Visible = True
                    tmxMove.BringToFront()
                End If
                tmxMove.TmxNextVisible = True
                tmxMove.TmxNextEnabled = True

                ' Going back from this step is possible only in mode 0. In mode 1 the earlier
                ' steps are locked by the lines that follow.
                tmxMove.TmxPrevVisible = _AccountMode = 0
                tmxMove.TmxPrevEnabled = _AccountMode = 0

                If _AccountMode = 1 Then
                    'Abrechnung absbrechen
                    tmxStep.QuavitoDisable("2;3")
                    ' In mode 1 only the wage/advance step and the summary remain reachable.
                    tmxStep.QuavitoEnable("5;6")
                End If

                With _AbschlLhn
                    .QuavitoSetListData(_AbrShtSel.QuavitoSelectedShifts, _GtwAcc.ListOfVAT, _PersAddData)
                    .Visible = True
                    .Focus()

                End With

            Case 6
                'Abrechnungssumme       
                Dim Selected As ucShtAbrSel.TmxAbrSelectedAccountTmp = Nothing


                ' Mode 1 keeps steps 2 and 3 locked on the summary step, so only a return to step
                ' 5 is possible.
                If _AccountMode = 1 Then
                    'Abrechnung absbrechen
                    tmxStep.QuavitoDisable("2;3")
                    tmxStep.QuavitoEnable("5")
                End If

                If Not tmxMove.Visible Then
                    tmxMove.Visible = True
                    tmxMove.BringToFront()
                End If
                tmxMove.TmxNextVisible = True
                tmxMove.TmxPrevVisible = True
                ' This is the last step, so there is no Next. Completion happens through the save
                ' in _Summen, which raises TmxAccSaveSussessful.
                tmxMove.TmxNextEnabled = False
                tmxMove.TmxPrevEnabled = True

                With _Summen
                    ' TmxOpenOld is copied from the shift selector before TmxSetData runs, so the
                    ' summary sees that setting when it loads the account and shifts.
                    .TmxOpenOld = _AbrShtSel.AbrSel.TmxOpenOld
                    .TmxSetData(_GtwAcc, _CurrentAccount, _AbrShtSel.QuavitoSelectedShifts)


                    ' IDint32 of the selected person is used here, whereas ValueNumeric is used
                    ' elsewhere in this control.
                    .TmxPersID = _SelectedPers.IDint32
                    .Visible = True
                    .Focus()
                End With

            ' Steps 7 and 8 are not added to the step bar, and nothing is done for them apart from
            ' the hide-all pass above.
            Case 7
                'Drucken
            Case 8

        End Select
        Me.Refresh()
    End Sub

#Region "Handlers"

    Private Sub _PersSel_TmxListSelection(ByVal Sender As Object, ByVal e As TmxListSelectionEventArgs) Handles _PersSel.QuavitoListSelection

        If e.SelectedItem IsNot Nothing Then
            If _SelectedPers Is Nothing Then
                _SelectedPers = e.SelectedItem
                _Summen.TmxCtrlReset()
                tmxStep.Text = "Zur Abrechnung gewählt: " & _SelectedPers.ToString
                tmxStep.Refresh()
                tmxStep.QuavitoEnable("2")
                tmxStep.QuavitoSetToFunctionID(2)
            ElseIf _SelectedPers.ValueNumeric = 0 Then
                _SelectedPers = e.SelectedItem
                _Summen.TmxCtrlReset()
                tmxStep.Text = "Zur Abrechnung gewählt: " & _SelectedPers.ToString
                tmxStep.Refresh()
                tmxStep.QuavitoEnable("2")
                tmxStep.QuavitoSetToFunctionID(2)
            ElseIf Not (_SelectedPers.ValueNumeric = e.SelectedItem.ValueNumeric) Then
                Dim MsgStrg As String = "Achtung: Sie haben das zur Abrechnung gewählte Personal gewechselt, ohne die laufende Abrechnung zu speichen. " & _
                                        "Wenn Sie jetzt fortfahren, gehen alle bisherigen Eingaben verloren!" & vbCrLf & vbCrLf & "Wollen Sie fortfahren und alle Eingaben verwerfen?"
                Dim Res As MsgBoxResult = TmxMsgBox.ShowYesNo(Me, MsgStrg, "SICHERHEITSABFRAGE!", ucTmxMsg.SymbolMode.tmxWarning)
                If Res = MsgBoxResult.Yes Then
                    _CurrentAccount = Nothing
                    _SelectedPers = e.SelectedItem
                    _Summen.TmxCtrlReset()
                    tmxStep.QuavitoDisable("3;4;5;6;7;8")
                    tmxStep.Text = "Zur Abrechnung gewählt: " & _SelectedPers.ToString
                    tmxStep.Refresh()
                    tmxStep.QuavitoEnable("2")
                    tmxStep.QuavitoSetToFunctionID(2)
                End If
            End If
        Else
            tmxStep.Text = "Derzeit kein Fahrpersonal zur Abrechnung gewählt"
            tmxStep.QuavitoDisable("2;3;4;5;6;7;8")
            _CurrentAccount = Nothing
        End If
    End Sub

    ''' <summary>
    ''' A first pick, or a pick after a placeholder with ValueNumeric 0, is taken straight away and
    ''' jumps to step 2. A different person requires confirmation, because the work in progress is
    ''' discarded. Picking the same person again changes nothing.
    ''' </summary>
    Private Sub _PersSel2_TmxListSelection(ByVal Sender As Object, ByVal e As TmxListSelectionEventArgs) Handles _PersSel2.QuavitoListSelection
        If e.SelectedItem IsNot Nothing Then
            If _SelectedPers Is Nothing Then
                _SelectedPers = e.SelectedItem
                _Summen.TmxCtrlReset()
                tmxStep.Text = "Zur Abrechnung gewählt: " & _SelectedPers.ToString
                tmxStep.Refresh()
                tmxStep.QuavitoEnable("2")
                tmxStep.QuavitoSetToFunctionID(2)
            ElseIf _SelectedPers.ValueNumeric = 0 Then
                _SelectedPers = e.SelectedItem
                _Summen.TmxCtrlReset()
                tmxStep.Text = "Zur Abrechnung gewählt: " & _SelectedPers.ToString
                tmxStep.Refresh()
                tmxStep.QuavitoEnable("2")
                tmxStep.QuavitoSetToFunctionID(2)
            ElseIf Not (_SelectedPers.ValueNumeric = e.SelectedItem.ValueNumeric) Then
                Dim MsgStrg As String = "Achtung: Sie haben das zur Abrechnung gewählte Personal gewechselt, ohne die laufende Abrechnung zu speichen. " & _
                                        "Wenn Sie jetzt fortfahren, gehen alle bisherigen Eingaben verloren!" & vbCrLf & vbCrLf & "Wollen Sie fortfahren und alle Eingaben verwerfen?"
                Dim Res As MsgBoxResult = TmxMsgBox.ShowYesNo(Me, MsgStrg, "SICHERHEITSABFRAGE!", ucTmxMsg.SymbolMode.tmxWarning)
                ' When the user confirms, the current account is dropped and steps 3 to 8 are
                ' disabled, so the new person starts again at shift selection. Answering No keeps
                ' the previous person.
                If Res = MsgBoxResult.Yes Then
                    _CurrentAccount = Nothing
                    _SelectedPers = e.SelectedItem
                    _Summen.TmxCtrlReset()
                    tmxStep.QuavitoDisable("3;4;5;6;7;8")
                    tmxStep.Text = "Zur Abrechnung gewählt: " & _SelectedPers.ToString
                    tmxStep.Refresh()
                    tmxStep.QuavitoEnable("2")
                    tmxStep.QuavitoSetToFunctionID(2)
                End If
            End If
        Else
            ' An empty selection locks every later step and drops the account. _SelectedPers
            ' itself keeps its previous value.
            tmxStep.Text = "Derzeit kein Fahrpersonal zur Abrechnung gewählt"
            tmxStep.QuavitoDisable("2;3;4;5;6;7;8")
            _CurrentAccount = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The mover's cancel button is passed to the host as the same cancel event that Ctrl+B
    ''' produces.
    ''' </summary>
    Private Sub tmxMove_TmxCancel(ByVal Sender As Object, ByVal E As TmxMoverClickEventArgs) Handles tmxMove.TmxCancel
        RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.tmxAccCancel))
    End Sub

    ''' <summary>
    ''' EventData carries the number of selected shifts. Example: 3 enables steps 3 to 6 and Next,
    ''' and 0 disables them. A payload that CInt cannot convert is treated like 0.
    ''' </summary>
    Private Sub ShiftSelect_TmxSelectionChanged(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgsOld) Handles _AbrShtSel.QuavitoSelectionChanged
        Try
            tmxMove.TmxPrevEnabled = True
            If CInt(e.EventData) > 0 Then
                tmxStep.QuavitoEnable("3;4;5;6") 'Sichern und Drucken sind außerhalb!
                tmxMove.TmxNextEnabled = True
            Else
                tmxStep.QuavitoDisable("3;4;5;6")
                tmxMove.TmxNextEnabled = False
            End If

        Catch ex As Exception
            tmxStep.QuavitoDisable("3;4;5;6")
            tmxMove.TmxNextEnabled = False
        End Try

    End Sub

    ''' <summary>
    ''' A TmxAccountItemExt01 payload becomes the current account, and its EditLock flag decides
    ''' whether the later steps are editable. Nothing resets only the accounting part and keeps the
    ''' person. Any other payload locks steps 3 to 8 and clears the account.
    ''' </summary>
    Private Sub EvtHdl_AbrechngEdit(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgsOld) Handles _AbrShtSel.QuavitoAccntToEdit
        Try
            If TypeOf e.EventData Is TmxAccountItemExt01 Then
                _CurrentAccount = CType(e.EventData, TmxAccountItemExt01)
                If _CurrentAccount.EditLock Then
                    tmxStep.QuavitoDisable("3;4;5;6;7;8")
                Else
                    tmxStep.QuavitoEnable("3;4;5;6")
                End If
            ElseIf e.EventData Is Nothing Then
                TmxCtrlReset(True)
            Else
                tmxStep.QuavitoDisable("3;4;5;6;7;8")
                _CurrentAccount = Nothing
            End If

        Catch ex As Exception
            tmxStep.QuavitoDisable("3;4;5;6;7;8")
        End Try
    End Sub

    ''' <summary>
    ''' After a successful save everything is cleared, including the person, and the dialog returns
    ''' to step 1.
    ''' </summary>
    Private Sub _Summen_TmxAccSaveSussessful(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgsOld) Handles _Summen.TmxAccSaveSussessful
        TmxCtrlReset(False)
    End Sub

#End Region

    Private Sub ucFhrAbr_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' The rectangle is inset by 1 pixel on each side so that the 2-pixel pen stays inside
            ' the client area. Example: a 300x200 client gives a rectangle at (1,1) of 298x198.
            Dim r As Rectangle = ClientRectangle
            r.X += 1
            r.Y += 1
            r.Height -= 2
            r.Width -= 2
            Using BorderPen As New Pen(tmxGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, r)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Repeats the sizing from TmxInitControl for every step panel, so each matches the step bar's
    ''' width and ends 10 pixels above the mover. This is the only place where _Summen is sized.
    ''' </summary>
    Private Sub ucFhrAbr_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim Ctrl As Control
        For Each Ctrl In Me.Controls
            Select Case True
                Case Ctrl.Equals(_PersSel), Ctrl.Equals(_PersSel2), Ctrl.Equals(_ShtAbrNeu)
                    Ctrl.Width = tmxStep.Width
                    Ctrl.Height = tmxMove.Top - Ctrl.Top - 10
                Case Ctrl.Equals(_ShiftSel)
                    Ctrl.Width = tmxStep.Width
                    Ctrl.Height = tmxMove.Top - Ctrl.Top - 10
                Case Ctrl.Equals(_AddRedMask)
                    Ctrl.Width = tmxStep.Width
                    Ctrl.Height = tmxMove.Top - Ctrl.Top - 10
                Case Ctrl.Equals(_TankSonst)
                    Ctrl.Width = tmxStep.Width
                    Ctrl.Height = tmxMove.Top - Ctrl.Top - 10
                Case Ctrl.Equals(_AbschlLhn)
                    Ctrl.Width = tmxStep.Width
                    Ctrl.Height = tmxMove.Top - Ctrl.Top - 10
                Case Ctrl.Equals(_Summen)
                    Ctrl.Width = tmxStep.Width
                    Ctrl.Height = tmxMove.Top - Ctrl.Top - 10
                Case Ctrl.Equals(_AbrShtSel)
                    Ctrl.Width = tmxStep.Width
                    Ctrl.Height = tmxMove.Top - Ctrl.Top - 10
                Case Else

            End Select
        Next
    End Sub


    ''' <summary>
    ''' True clears only the settlement data and returns to shift selection for the same person. The
    ''' cached _PersAddData stays and is checked again in FunctionSelect. False also clears the
    ''' person selection and returns to step 1. Returns False if any reset throws.
    ''' </summary>
    Friend Function TmxCtrlReset(ByVal OnlyAccounting As Boolean) As Boolean
        Try
            TmxCtrlReset = True
            If OnlyAccounting Then
                ' The shift selector is reset with explicit flags here, while the full reset below
                ' calls it without arguments.
                _AbrShtSel.QuavitoCtrlReset(False, False, False, True, True)
                _AddRedMask.QuavitoCtrlReset()
                _TankSonst.TmxCtrlReset()
                _AbschlLhn.QuavitoCtrlReset()
                _Summen.TmxCtrlReset()
                _CurrentAccount = Nothing
                tmxStep.QuavitoSelectFunction(2)
            Else
                _AbrShtSel.QuavitoCtrlReset()
                _AddRedMask.QuavitoCtrlReset()
                _TankSonst.TmxCtrlReset()
                _AbschlLhn.QuavitoCtrlReset()
                _Summen.TmxCtrlReset()
                _PersSel2.QuavitoClearSelection()
                _SelectedPers = Nothing
                _CurrentAccount = Nothing
                tmxStep.Text = "Kein Personal zur Abrechnung gewählt"
                tmxStep.QuavitoSelectFunction(1)
            End If

        Catch ex As Exception
            TmxCtrlReset = False

        End Try

    End Function

    Private Sub tmxStep_TmxNewSelection(ByVal Sender As Object, ByVal e As TmxMainSelectEventArgs) Handles tmxStep.QuavitoNewSelection
        ' Mode 1 has no fuel step, so a selection of step 4 is redirected to step 5, both on the
        ' step bar and in the panel shown.
        If e.SelID = 4 And _AccountMode = 1 Then
            tmxStep.QuavitoSelectFunction(5)
            FunctionSelect(5)
        Else
            FunctionSelect(e.SelID)
        End If

    End Sub
    ''' <summary>
    ''' A forward request from the new-settlement panel selects step 3 on the step bar. The same
    ''' event also reaches CtrlHandling through the shared delegate, which calls QuavitoNext as
    ''' well.
    ''' </summary>
    Private Sub _ShtAbrNeu_TmxCtrlEvent(Sender As Object, e As TmxGuiCommonEventArgsOld) Handles _ShtAbrNeu.QuavitoCtrlEvent
        If e.CommonGuiEventType = TmxGuiCommonEventTypesOld.TmxGoForward Then
            tmxStep.QuavitoSelectFunction(3)
        End If
    End Sub


End Class
