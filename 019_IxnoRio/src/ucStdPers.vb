' Drives a personnel editing control in which a stepper chooses the visible pane, a selection list
' picks the person, and a data pane edits that person's record. QuavitoInitControl builds both
' panes hidden and moves the stepper to step 1. Each stepper change runs FunctionSelect, which
' hides every control except movers, steppers and labels and then shows the pane for that step.
' Choosing a person loads the record through the gateway into _PersDtaItem and moves the stepper
' to step 2. Saving from the data pane writes through the gateway and returns to a freshly
' initialised list at step 1.
#Region " libs"

Imports System.ComponentModel

Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.Gui

#End Region ' libs

Partial Public Class ucStdPers
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld
    ''' <summary>
    ''' Gateway used for the nation list, for loading and saving person records, and for
    ''' initialising the selection list; it can be set through QuavitoGateWayAcc or by
    ''' QuavitoInitControl.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region " m_vars m_props "

#Region " p/m vars"

    Private WithEvents _PersSel As ucPSel2a
    Private WithEvents _PersDta As ucChldPersData

    ''' <summary>
    ''' The handlers are kept in fields so that the same delegate instances are handed to
    ''' StepHandlerControling for both child panes.
    ''' </summary>
    Private _DelCtrlHdl As TmxGuiCommonEventHandlerOld = AddressOf CtrlHandling
    Private _KeyDownHdl As KeyEventHandler = AddressOf KeyDownHandling
    ''' <summary>
    ''' Shared top-left position of both child panes, so that they lie on top of each other and only
    ''' the visibility set in FunctionSelect decides which one is seen.
    ''' </summary>
    Private _BaseLocation As Point

    ''' <summary>
    ''' Last record loaded by LoadPersData; step 2 hands it to the data pane, and a successful save
    ''' sets it back to Nothing.
    ''' </summary>
    Private _PersDtaItem As Weltenor.Common.DataAcc.DataTransportClasses.Personal.TmxPersonItem
    ''' <summary>
    ''' The person committed for editing. It is compared with new list selections to decide whether
    ''' a load, a new-person question or a discard warning comes next.
    ''' </summary>
    Private _SelectedPers As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem

#End Region ' p/m vars

#Region " event  m_methods"

    ''' <summary>
    ''' Raised towards the host for Save and Close requests from child panes and for the Ctrl+W,
    ''' Ctrl+Z and Ctrl+B shortcuts.
    ''' </summary>
    Public Event QuavitoCtrlEvent As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent


#End Region ' event m_methods

#Region " s_vars s_props"

#End Region ' s_vars s_props

#End Region ' m_vars m_props

#Region " p/m ~ctor()"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        AddHandler Me.Load, AddressOf ucStdPers_Load
    End Sub
#End Region ' p/m ~ctor()

#Region " m_methods"

#Region "    m_property"
    Friend WriteOnly Property QuavitoGateWayAcc() As QuavitoGateWayAccess
        Set(ByVal value As QuavitoGateWayAccess)
            _GtwAcc = value
        End Set
    End Property
#End Region ' m_method QuavitoGtWayAcc()

#Region "    m_method QuavitoInitControl()"
    ''' <summary>
    ''' Returns False instead of throwing. If GtwAcc is Nothing, the call to ListOfNations fails,
    ''' and the exception is caught here.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Dim bRet As Boolean = True
        Try
            ' hier alle vorhandenen Elements initialiseren
            _GtwAcc = GtwAcc

            _PersSel = New ucPSel2a
            With _PersSel
                .Location = _BaseLocation
                .Width = lblFhr.Width
                ' Top was just set through Location, so the pane reaches down to 10 pixels above
                ' the mover. For example, a mover top of 400 and a base Y of 30 give a height of
                ' 360.
                .Height = Me.QuavitoMove.Top - .Top - 10
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .Name = "PersSel"
                .Visible = False
            End With
            Me.Controls.Add(_PersSel)
            ' Hooks the pane up to CtrlHandling and KeyDownHandling, so that its navigation, save
            ' and key events reach this control.
            Weltenor.Common.Gui.QuavitoGuiHelper.StepHandlerControling(_PersSel, _DelCtrlHdl, Me._KeyDownHdl, True)

            _PersDta = New ucChldPersData
            With _PersDta
                .Location = _BaseLocation
                ' The nation list is handed to the data pane before sizing, which makes this the
                ' first point where the gateway is used.
                .QuavitoInitCtrl(_GtwAcc.ListOfNations, Nothing)
                .Width = lblFhr.Width
                .Height = Me.QuavitoMove.Top - .Top - 10
                .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
                .Name = "PersData"
                .Visible = False
            End With
            Me.Controls.Add(_PersDta)
            Weltenor.Common.Gui.QuavitoGuiHelper.StepHandlerControling(_PersDta, _DelCtrlHdl, Me._KeyDownHdl, True)

            ' Step IDs match the QuavitoFunctionID values of the stepper's check controls;
            ' step 1 is the selection list.
            Me.QuavitoStep.TmxSetToFunctionID(1)    ' Personal-Auswahl
        Catch ex As Exception
            ' Panes that were added before the failure stay in Controls.
            bRet = False
        End Try
        QuavitoInitControl = bRet
    End Function
#End Region ' m_method QuavitoInitControl()

#Region "    m_method CtrlHandling()"
    ''' <summary>
    ''' Save and Close are passed on to the host, while Next and Previous move this control's own
    ''' stepper.
    ''' </summary>
    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld)
        Select Case e.CommonGuiEventType
            Case Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.Save, Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.Close
                RaiseEvent QuavitoCtrlEvent(Me, e)
            Case Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.NextControl
                Me.QuavitoStep.TmxNext()
            Case Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.PrevControl
                Me.QuavitoStep.TmxPrevios()
            Case Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.EventRised
                If Sender.Equals(Me.QuavitoMove) Then
                    '' save
                End If
            Case Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.Cancel
                If Sender.Equals(Me.QuavitoMove) Then
                    ' cancel
                End If
        End Select
    End Sub

#End Region ' m_method CtrlHandling()

#Region "    m_method KeyDownHandling()"
    ''' <summary>
    ''' Only Ctrl combinations are handled. SuppressKeyPress keeps W, Z and B from reaching the
    ''' focused control as typed characters. Unlike CtrlHandling, Next and Previous are raised to
    ''' the host here rather than applied to the stepper.
    ''' </summary>
    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.Control Then
            Select Case e.KeyCode
                Case Keys.W
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.NextControl))
                Case Keys.Z
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.PrevControl))
                Case Keys.B
                    e.SuppressKeyPress = True
                    RaiseEvent QuavitoCtrlEvent(Me, New Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.Save))
                Case Keys.Insert
                Case Keys.Delete
            End Select
            Exit Sub
        Else
        End If
    End Sub

#End Region ' m_method KeyDownHandling(

#Region "    m_method FunctionSelect()"
    ''' <summary>
    ''' Runs for every stepper change. First it hides every child except movers, steppers and
    ''' labels, then it shows the pane for FunctionID.
    ''' </summary>
    Friend Sub FunctionSelect(ByVal FunctionID As Integer)

        Try
            For Each Ctrl As Control In Me.Controls
                Select Case True
                    Case TypeOf Ctrl Is Weltenor.Common.Gui.ucTmxMover, TypeOf Ctrl Is Weltenor.Common.Gui.ucTmxStepper, TypeOf Ctrl Is Label
                        ' das sind alles Control, die immer angezeigt sein sollen
                    Case Else
                        Ctrl.Visible = False
                End Select
            Next
        Catch ex As Exception
        End Try

        Select Case FunctionID
            Case 1  ' Personal-Auswahl
                ' The selection list is initialised only the first time step 1 is shown; later
                ' reloads happen after a save.
                If Not _PersSel.QuavitoIsInitialized Then _PersSel.QuavitoInitControl(_GtwAcc, True, True, True)
                ' Steps 2 to 7 are offered only while a person with a positive ValueNumeric is
                ' committed. A missing selection and a value of zero or below both hide them.
                If Not _SelectedPers Is Nothing Then
                    If _SelectedPers.ValueNumeric > 0 Then
                        Me.QuavitoStep.TmxSetVisible("2;3;4;5;6;7")
                    Else
                        Me.QuavitoStep.TmxSetUnVisible("2;3;4;5;6;7")
                    End If
                Else
                    Me.QuavitoStep.TmxSetUnVisible("2;3;4;5;6;7")
                End If
                _PersSel.Visible = True
                _PersSel.Focus()
            Case 2  ' Personendaten
                ' The data pane is re-initialised only when it shows a different person ID than
                ' the committed one; otherwise it is only refreshed.
                If _SelectedPers.IDint32 <> _PersDta.QuavitoCrntPersID() Then
                    _PersDta.QuavitoInitCtrl(_PersDtaItem)
                End If
                _PersDta.Visible = True
                _PersDta.QuavitoRefresh()
                _PersDta.Focus()
            Case 3  ' Kontaktdaten
            Case 4  ' Betriebsdaten
            Case 5  ' Lohndaten

        End Select
    End Sub
#End Region ' m_method FunctionSelect()

#Region "    m_method SetNewPersonal()"
    Private Sub SetNewPersonal()

    End Sub
#End Region ' m_method SetNewPersonal()

#Region "    m_method LoadPersData()"
    ''' <summary>
    ''' Wraps LoadPersData and shows an error hint that includes the database ID when the load
    ''' fails, so callers only need to branch on the result.
    ''' </summary>
    Private Function LoadPersDataCompl(ByVal PersID As Integer) As Boolean
        Dim bRet As Boolean = True

        If LoadPersData(PersID) Then
        Else
            bRet = False
            QuavitoMsgBox.ShowHint(Me, String.Concat("Fehler beim Laden der Personaldaten (Db-ID: ", PersID.ToString, ")"), "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.ExclateError)
        End If

        Return bRet
    End Function
    ''' <summary>
    ''' Succeeds only when GetPersData returns True and a result is present. On any failure or
    ''' exception, _PersDtaItem keeps its previous value.
    ''' </summary>
    Private Function LoadPersData(ByVal PersID As Integer) As Boolean
        Dim bRet As Boolean = True
        Try
            With _GtwAcc
                If _GtwAcc.GetPersData(PersID) Then
                    If _GtwAcc.HasResult Then
                        _PersDtaItem = _GtwAcc.Result
                    Else
                        bRet = False
                    End If
                Else
                    bRet = False
                End If
            End With
        Catch ex As Exception
            bRet = False
        End Try
        LoadPersData = bRet
    End Function
#End Region ' m_method LoadPersData()

#Region "    m_method _PersSel_QuavitoListSelection()"
    Private Sub _PersSel_QuavitoListSelection(ByVal Sender As Object, ByVal e As QuavitoListSelectionEventArgs) Handles _PersSel.QuavitoListSelection
        ' strFhr is replaced only on paths that reach step 2. lblFhr gets whatever it holds at the
        ' end, so every other path shows this text.
        Dim strFhr As String = "Derzeit kein Personal gewählt"
        Dim strMsg As String

        If Not e.SelectedItem Is Nothing Then
            ' Was ist anwählbar?
            If _SelectedPers Is Nothing Then
                _SelectedPers = e.SelectedItem

                If LoadPersDataCompl(_SelectedPers.IDint32) Then
                    Me.QuavitoStep.TmxSetVisible("2;3;4;5;6;7")
                    Me.QuavitoStep.TmxSetToFunctionID(2)
                    strFhr = String.Concat("Zur Bearbeitung gewählt: ", _SelectedPers.ToString)
                Else
                    Me.QuavitoStep.TmxSetUnVisible("2;3;4;5;6;7")
                    Me.QuavitoStep.TmxSetToFunctionID(1)
                End If
            ElseIf _SelectedPers.ValueNumeric <= 0 Then
                If QuavitoMsgBox.ShowYesNo(Me, "Möchten Sie ein neues Personal anlegen?", "Nachfrage...", ucQuavitoMsg.SymbolMode.Question) = MsgBoxResult.Yes Then
                    SetNewPersonal()
                    Me.QuavitoStep.TmxSetVisible("2;3;4;5;6;7")
                    Me.QuavitoStep.TmxSetToFunctionID(2)
                    strFhr = "Zur Bearbeitung gewählt: Personal-Neuanlage"
                Else
                    Me.QuavitoStep.TmxSetUnVisible("2;3;4;5;6;7")
                    Me.QuavitoStep.TmxSetToFunctionID(1)
                End If
            ElseIf _SelectedPers.ValueNumeric <> e.SelectedItem.ValueNumeric Then
                strMsg = "Achtung: Sie haben das zur Bearbeitung gewählte Personal gewechselt, ohne die aktuellen Daten zu speichen. " + _
                        "Wenn Sie jetzt fortfahren, gehen alle bisherigen Eingaben verloren!" + _
                        vbCrLf + vbCrLf + _
                        "Wollen Sie fortfahren und alle Eingaben verwerfen?"
                If QuavitoMsgBox.ShowYesNo(Me, strMsg, "SICHERHEITSABFRAGE!", ucQuavitoMsg.SymbolMode.DangerWarning) = MsgBoxResult.Yes Then
                    _SelectedPers = e.SelectedItem
                    If LoadPersDataCompl(_SelectedPers.IDint32) Then
                        Me.QuavitoStep.TmxSetVisible("2;3;4;5;6;7")
                        Me.QuavitoStep.TmxSetToFunctionID(2)
                        strFhr = String.Concat("Zur Bearbeitung gewählt: ", _SelectedPers.ToString)
                    Else
                        Me.QuavitoStep.TmxSetUnVisible("2;3;4;5;6;7")
                        Me.QuavitoStep.TmxSetToFunctionID(1)
                    End If
                End If
            End If
        Else
            ' A cleared selection hides steps 2 to 7 but keeps _SelectedPers.
            Me.QuavitoStep.TmxSetUnVisible("2;3;4;5;6;7")
        End If
        lblFhr.Text = strFhr
    End Sub

#End Region ' m_method _PersSel_QuavitoListSelection()

#Region "    m_method quavitoStep_QuavitoFunctionChanged() QuavitoStepper"
    Private Sub quavitoStep_QuavitoFunctionChanged(ByVal Sender As Object, ByVal E As Weltenor.Common.Gui.TmxStepperFunctionEventArgs) Handles QuavitoStep.TmxFunctionChanged
        ' Every stepper change, including those set from code in this class, is routed through
        ' FunctionSelect.
        FunctionSelect(E.FunctionID)
    End Sub
#End Region ' m_method quavitoStep_QuavitoFunctionChanged() QuavitoStepper

#Region "    m_method QuavitoMove_QuavitoSave(Sender As Object, E As Weltenor.Common.Gui.TmxMoverClickEventArgs) QuavitoMove"
    Private Sub QuavitoMove_QuavitoSave(Sender As Object, E As Weltenor.Common.Gui.TmxMoverClickEventArgs) Handles QuavitoMove.TmxSave
        With _GtwAcc
        End With
        ' After a save from the mover, the list is rebuilt from the gateway and the stepper goes
        ' back to the selection step.
        _PersSel.QuavitoInitControl(_GtwAcc, True, True, True)
        QuavitoStep.TmxSetToFunctionID(1)
    End Sub

#End Region ' m_method QuavitoMove_QuavitoSave(Sender As Object, E As Weltenor.Common.Gui.TmxMoverClickEventArgs) QuavitoMove

#Region "    m_method _PersDta_QuavitoDataCtrlEvent() _PersDta"

    ''' <summary>
    ''' Only EventRised triggers a save. EventData is passed to SetPersData unchanged, and nothing
    ''' changes if the gateway returns False.
    ''' </summary>
    Private Sub _PersDta_QuavitoDataCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld) Handles _PersDta.QuavitoDataCtrlEvent
        If e.CommonGuiEventType = Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.EventRised Then
            If _GtwAcc.SetPersData(e.EventData) Then
                ' Clearing the loaded record and rebuilding the list means that the next person
                ' chosen is loaded fresh; _SelectedPers is left as it is.
                _PersDtaItem = Nothing
                _PersSel.QuavitoInitControl(_GtwAcc, True, True, True)
                QuavitoStep.TmxSetToFunctionID(1)
            End If
        End If
    End Sub

#End Region ' m_method _PersDta_QuavitoDataCtrlEvent() _PersDta

#End Region ' m_methods

#Region " m_handles"
#End Region ' m_handles

End Class
