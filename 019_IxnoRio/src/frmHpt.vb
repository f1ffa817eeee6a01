' Main window: a sidebar (ucMainSelect) raises numbered selections, and QuavitoSelectionHandling
' turns each ID into a user control in the right panel of SplitContainer1, or into a modal dialog.
' Login runs from Shown rather than Load. LogInUser takes the database connection from the login
' dialog, builds the gateway object (_GtwAcc) from it and runs StartUp, which loads the server
' list, the server year, the base lists, the update check and the appointments. HandleLogState
' rebuilds the sidebar from the rights the gateway reports. ClearDataConn tears both connections
' down and resets the status strip; the logout path and all three closing events call it.
#Region "Imports"

Option Explicit On
Option Infer Off
Option Strict On

Imports Ks.Common
Imports Ks.Common.DialogUtils
Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Server.Clients
Imports Weltenor.Server.Clients.QuavitoDbSvrConn
Imports Weltenor.Comm.DALLAVEL

#End Region

''' <summary>
''' Shared state for all handlers: the two connections and the gateway built on them, the network
''' settings passed in from outside, and the flags that link update checking and appointment
''' refreshing to later selections.
''' </summary>
Public Class frmHpt

#Region "Muster Konstruktor"

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungscode nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

#End Region

#Region "Konstantendefinitionen"

    ' Fenstereinstellungen
    Const cSPLITTERDIST As Integer = 230

    ' Festlegung des Dateinamens der Online-Hilfe
    Const cNMEHELPFILE As String = "PDClnt_Doku.pdf"

#End Region

#Region "Mandantenbezogene Konstanten"

    ' nicht mehr notwendig

#End Region

#Region "Declarations"

    ' Key objects
    Private _DataConn As QuavitoDbSvrConn = Nothing
    ''' <summary>
    ''' Declared WithEvents, so the Handles clauses on TmxGtwAccAction and TmxGtwDisConOnErr follow
    ''' whatever object is assigned; setting it to Nothing in ClearDataConn detaches them.
    ''' </summary>
    Private WithEvents _GtwAcc As QuavitoGateWayAccess
    ''' <summary>
    ''' Taken from the login dialog after OK and passed with _DataConn into the QuavitoGateWayAccess
    ''' constructor.
    ''' </summary>
    Private _DallavelConn As QuavitoDallavel = Nothing

    ' Network settings
    Private _NwSets As NwSettings = Nothing

    ' Other declarations
    '   indicate first call
    Private _FirstCall As Boolean = True

    ' Lookup Lists
    Private _NatList As QuavitoSelectionItemCollection
    Private _VatList As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol
    Private _CommList As QuavitoSelectionItemCollection

    ' used for Updater
    Private _NewVersFound As Boolean = False
    ''' <summary>
    ''' Set from the update check in SearchUpdates; frmHpt_Shown reads it after login to open the
    ''' update control (ID 106) directly instead of the home page.
    ''' </summary>
    Private _UpdMandatory As Boolean = False
    ''' <summary>
    ''' Set when ID 104 is opened; the next selection of any kind then calls RefreshTermine once
    ''' before dispatching and clears the flag.
    ''' </summary>
    Private _UpdateTermine As Boolean = False

    ' Serverzeitbezug (Jahr)
    Private _ServerDate As Date

#End Region

#Region "Properties"

    ''' <summary>
    ''' Must be assigned before the form is shown: StartUp, SearchUpdates, CloseForUpdate and
    ''' several selection cases use _NwSets without a Nothing check.
    ''' </summary>
    Friend Property QuavitoNwSettings As NwSettings
        Get
            Return _NwSets
        End Get
        Set(value As NwSettings)
            _NwSets = value
        End Set
    End Property

#End Region

#Region "MDI Child"

    ' this exists to push the changes from the sidebar to the MDI Children
    Private Sub QuavitoSelectionHandling(ByVal Sender As Object, ByVal e As QuavitoMainSelectEventArgs)

        ' if Selection comes via Sidebar it has to be processed here
        ' otherwise it comes via the internal items in the individual controls
        ' and this method puts out the action to be taken there
        ' assumption: if the selection does not come from a sidebar, by definition
        ' it cannot contain the selection for the same sidebar. If from a different
        ' sidebar, there is no problem anyways. Should it still happen that the
        ' selection item exists in the sidebar where the selection comes from,
        ' the selection procedure in the sidebar will not get fired because it does 
        ' not get any new select event. Therefore this question has to be added

        ' further to the coment above:
        ' allow descending too for the two special cases:
        ' Selection 100 = Login and 109 = AppEndChan
        ' 101 = AppEnd should not come any other way but via the sidebar
        If Not (e.SelID = 100 Or e.SelID = 109) Then
            ' Every ID except login (100) and year change (109) first empties the right panel, so
            ' the new control ends up as the only child; those two leave the current content in
            ' place while their dialog runs.
            UnloadPanel2Controls()
        End If

        ' A selection raised by a hosted control (not the sidebar) whose ID the sidebar also lists
        ' is passed to the sidebar instead, so its checked entry follows. In that case no control
        ' is created in this call, although the panel was already emptied above.
        If Not (TypeOf (Sender) Is ccQuavitoSideBar) And ucMainSelect.QuavitoContainsFctnID(e.SelID) Then
            ucMainSelect.QuavitoSelectFunction(e.SelID)
        Else
            ' Pending appointment refresh from ID 104. It runs before the selected function,
            ' whatever that function is, and only once per flag.
            If _UpdateTermine Then
                _GtwAcc.OwnerForm = Me
                _GtwAcc.RefreshTermine()
                _UpdateTermine = False
            End If
            ' Each case either adds one control via AddCtrlToPanel2 (sized, anchored and hooked
            ' there) and then initialises it with the gateway, or shows a modal dialog and
            ' reselects home (0) so the panel is not left empty.
            Select Case e.SelID
                Case 0
                    ' Home page. It is built and added directly instead of via AddCtrlToPanel2, so
                    ' it is docked to fill the panel rather than anchored.
                    Dim ucAllTasks As New UcAllTasks
                    With ucAllTasks
                        .Name = "QuavitoAllSelect"
                        .Dock = DockStyle.Fill
                    End With

                    SplitContainer1.Panel2.Controls.Add(ucAllTasks)
                    ' Tiles on the home page feed back into this same method; UnloadPanel2Controls
                    ' removes this handler again.
                    AddHandler ucAllTasks.QuavitoNewSelection, AddressOf QuavitoSelectionHandling
                    ' LoadItems gets True only when both connections exist and _DataConn reports a
                    ' logged-in user; for example, a connection without a gateway yields False.
                    If _DataConn Is Nothing Then
                        ucAllTasks.LoadItems(False, _GtwAcc)
                    Else
                        If _GtwAcc Is Nothing Then
                            ucAllTasks.LoadItems(False, _GtwAcc)
                        Else
                            ucAllTasks.LoadItems(_DataConn.UserLogedIn, _GtwAcc)
                        End If
                    End If

                    ' Shows the update tile when SearchUpdates found a newer version.
                    ucAllTasks.SetUpdateItem(_NewVersFound)
                    ucAllTasks.Focus()

                Case 109 ' Case Jahres Wechsel
                    ' hier nur die Möglichkeit zur Lohnabrechnung
                    Dim YearChng As New frmYearChnge
                    With YearChng
                        ' The dialog starts from the gateway's current work year. On OK the new
                        ' year goes into both the gateway and the database connection, the status
                        ' text becomes "company / year", and GetInitialLists(0) reloads the lists
                        ' for that year. This assumes both objects exist, so a logged-in session.
                        .QuavitoInitialize(_GtwAcc.WorkYear)
                        If .ShowDialog(Me) = DialogResult.OK Then
                            _GtwAcc.WorkYear = .QuavitoNewYear
                            _DataConn.UserWorkYear = .QuavitoNewYear
                            tsslClient.Text = _DataConn.UserCompany & " / " & _DataConn.UserWorkYear.ToString
                            StatusStrip1.Refresh()
                            _GtwAcc.GetInitialLists(0)
                        End If
                        .Dispose()
                    End With
                    YearChng = Nothing

                    ' The panel was not emptied for 109, so reselecting home rebuilds it for the
                    ' new year.
                    ucMainSelect.QuavitoSelectFunction(0)

                Case 100 ' Case Anmelden
                    ' Only failure is reported here; LogInUser also returns True when the user
                    ' cancels the dialog, so a cancel produces no failure message.
                    If LogInUser() Then
                    Else
                        QuavitoMsgBox.ShowHint(Me, "Die Anmeldung am Server schlug fehl!", "Anmeldung nicht erfolgreich!", ucQuavitoMsg.SymbolMode.Problem)
                    End If

                Case 101 ' Case Abmelden
                    ' Shows a modal notice that the function is not yet available, then returns to
                    ' home.
                    Dim Msg As New frmMsg
                    With frmMsg
                        .Text = "Diese Funktion befindet sich noch in der Entwicklung und wird erst demnächst zur Verfügung stehen" & vbNewLine & vbNewLine & "Bis dahin bitten wir Sie noch um etwas Geduld"
                        .Symbol = frmMsg.SymbolMode.ARZgruen
                        .ShowDialog(Me)
                        .Dispose()
                    End With
                    Msg = Nothing

                    ucMainSelect.QuavitoSelectFunction(0)

                Case 1 ' Case FahrerAbrechung
                    Dim ucFhrAbrechungen As New ucFhrAbr
                    AddCtrlToPanel2(ucFhrAbrechungen)
                    ' The driver accounting control also gets the account mask from the network
                    ' settings.
                    ucFhrAbrechungen.TmxInitControl(_GtwAcc, _NwSets.prmAccountMask)
                    ucFhrAbrechungen.Focus()

                Case 114 ' Case BordRohn -> Brutto-/ Lohn
                    Dim ucBrutoLhn As New ucBrtLhn
                    AddCtrlToPanel2(ucBrutoLhn)
                    ucBrutoLhn.QuavitoInitControl(_GtwAcc)
                    ucBrutoLhn.Focus()

                Case 4 ' Case FahrerAuswertung
                    Dim ucFhrAuswUmsPrn As New ucFhrAuswUmsPrn
                    AddCtrlToPanel2(ucFhrAuswUmsPrn)
                    ucFhrAuswUmsPrn.QuavitoInitControl(_GtwAcc)
                    ucFhrAuswUmsPrn.Refresh()
                    ucFhrAuswUmsPrn.Focus()

                Case 2 ' Case FahrzeugAktivitaeten
                    ' if called the control is activated but does not collect data by itself
                    ' it waits for the Refresh button to be pressed and then displays
                    ' the latest state of all cars. THerefore a click is fired here to the
                    ' aktual button
                    Dim ucFzgAkt As New ucFzgAktiv
                    ' Added to the panel before initialisation so it already has its size and
                    ' event hook when QuavitoInitControl runs.
                    AddCtrlToPanel2(ucFzgAkt)
                    ucFzgAkt.QuavitoInitControl(_GtwAcc)
                    ucFzgAkt.Focus()
                    ucFzgAkt.quavitoBtnAktual.QuavitoClickExtern()

                Case 5 ' Case FahrzeugAuswertung
                    Dim ucFzgAuswUmsPrn As New ucFzgAuswUmsPrn
                    AddCtrlToPanel2(ucFzgAuswUmsPrn)
                    ucFzgAuswUmsPrn.TmxInitControl(_GtwAcc)
                    ucFzgAuswUmsPrn.Refresh()
                    ucFzgAuswUmsPrn.Focus()

                Case 112
                    Dim ucCltTrfMgr As New ucCltComms
                    AddCtrlToPanel2(ucCltTrfMgr)
                    ucCltTrfMgr.Refresh()
                    ucCltTrfMgr.QuavitoInitControl(_GtwAcc)
                    ucCltTrfMgr.Refresh()
                    ucCltTrfMgr.Focus()

                Case 113 ' Case Terminverwaltung
                    Try
                        ' Opens the appointment dialog only when the gateway holds at least one
                        ' appointment, and otherwise shows an info hint. Any exception, including
                        ' one from a missing gateway, is swallowed, and home is reselected either
                        ' way.
                        If _GtwAcc.Termine.Count > 0 Then
                            Dim TrmDlg As New frmTermin
                            With TrmDlg
                                .ShowInTaskbar = False
                                .StartPosition = FormStartPosition.CenterParent
                                .WindowState = FormWindowState.Normal
                                .QuavitoInitControl(_GtwAcc)
                                .ShowDialog(Me)
                                .Dispose()
                            End With
                            TrmDlg = Nothing
                        Else
                            QuavitoMsgBox.ShowHint(Me, "Derzeit liegen keine aktuellen Termine vor", "Terminverwaltung", ucQuavitoMsg.SymbolMode.Info)
                        End If
                    Catch ex As Exception

                    End Try

                    ucMainSelect.QuavitoSelectFunction(0)

                Case 3 ' Case Kilometerstandsschätzung
                    Dim ucCarKmEst As New ucQuavariaMain
                    AddCtrlToPanel2(ucCarKmEst)
                    ucCarKmEst.QuavitoInitControl(_GtwAcc)
                    ucCarKmEst.Focus()

                Case 107 ' Case OnlineHilfe
                    ' The help file opens outside the application, so home is reselected to fill
                    ' the emptied panel.
                    ShowDoku()
                    ucMainSelect.QuavitoSelectFunction(0)

                Case 105 ' Case Parameter
                    Dim ucPrmSettings As New ucProgSets
                    ' The settings control gets the network settings before it is added, and no
                    ' gateway call follows.
                    ucPrmSettings.TmxNwSetts = _NwSets
                    AddCtrlToPanel2(ucPrmSettings)
                    ucPrmSettings.Focus()

                Case 106 ' Case Programm-Updates
                    Dim ucUpdate As New UcUpdate
                    AddCtrlToPanel2(ucUpdate)
                    ' CloseMe closes the form only when UpdateAndRestart is set (see
                    ' CloseForUpdate). CancelMe is routed back into this method as a new
                    ' selection. Gateway actions go to the status strip handler.
                    ' UnloadPanel2Controls unhooks all three.
                    AddHandler ucUpdate.CloseMe, AddressOf CloseForUpdate
                    AddHandler ucUpdate.CancelMe, AddressOf Me.QuavitoSelectionHandling
                    AddHandler ucUpdate.QuavitoGtwAccAction, AddressOf _GtwAcc_QuavitoGtwAccAction
                    ucUpdate.Refresh()
                    ucUpdate.QuavitoInitControl(_GtwAcc, _NwSets)
                    ucUpdate.Focus()

                Case 108 ' Case Schichtinfosuche
                    Dim ucShiftSrch As New ucShiftInfoSel
                    AddCtrlToPanel2(ucShiftSrch)
                    ucShiftSrch.TmxInitControl(_GtwAcc)
                    ucShiftSrch.Refresh()
                    ucShiftSrch.Focus()

                Case 102 ' Case Saldenliste
                    ' Standardfahrzeugselektion
                    Dim ucFzgStdSel As New ucStdFzg
                    AddCtrlToPanel2(ucFzgStdSel)
                    ucFzgStdSel.QuavitoInitControl(_GtwAcc)
                    ucFzgStdSel.Focus()

                Case 103
                    Dim Msg As New frmMsg
                    With frmMsg
                        .Text = "Diese Funktion befindet sich noch in der Entwicklung und wird erst demnächst zur Verfügung stehen" & vbNewLine & vbNewLine & "Bis dahin bitten wir Sie noch um etwas Geduld"
                        .Symbol = frmMsg.SymbolMode.ARZgruen
                        .ShowDialog(Me)
                        .Dispose()
                    End With
                    Msg = Nothing

                    ucMainSelect.QuavitoSelectFunction(0)

                Case 104
                    ' Stundungsverwaltung
                    Dim ucSdg As New ucStdPers2
                    AddCtrlToPanel2(ucSdg)
                    ucSdg.QuavitoInitControl(_GtwAcc)
                    ucSdg.Focus()
                    ' This control can change appointments, so the next selection refreshes them
                    ' first.
                    _UpdateTermine = True

                Case 115 ' Case Kassen-/ Sozialversicherungsdaten
                    Dim ucPersWebAcc As New ucPersWebAcc
                    AddCtrlToPanel2(ucPersWebAcc)
                    ' AddCtrlToPanel2 anchors only top, left and bottom; adding Right makes this
                    ' control stretch with the panel width as well.
                    ucPersWebAcc.Anchor = ucPersWebAcc.Anchor Or AnchorStyles.Right
                    ucPersWebAcc.QuavitoInitControl(_GtwAcc)
                    ucPersWebAcc.Focus()

                Case 110 ' Case Export
                    Dim ucEx As New ucExport
                    AddCtrlToPanel2(ucEx)
                    ucEx.QuavitoInitControl(_GtwAcc)
                    ucEx.Refresh()
                    ucEx.Focus()

                Case 116 ' Case Export erweitert
                    Dim ucEx As New ucExportErw
                    AddCtrlToPanel2(ucEx)
                    ucEx.QuavitoInitControl(_GtwAcc)
                    ucEx.Refresh()
                    ucEx.Focus()

                Case 111
                    ' Passwort ändern
                    HandleNewPwd()
                    ucMainSelect.QuavitoSelectFunction(0)

                Case 999
                    ' Closing raises FormClosing, FormClosed and later Disposed, and each of them
                    ' calls ClearDataConn.
                    Close()

                Case Else
                    ' Unknown IDs fall back to a bare home control. Unlike case 0, it gets no
                    ' LoadItems call and no update marker here.
                    Dim ucAllTasks As New UcAllTasks
                    With ucAllTasks
                        .Name = "QuavitoAllSelect"
                        .Dock = DockStyle.Fill
                    End With

                    SplitContainer1.Panel2.Controls.Add(ucAllTasks)
                    AddHandler ucAllTasks.QuavitoNewSelection, AddressOf QuavitoSelectionHandling

            End Select
        End If

    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Wires the sidebar to the dispatcher and adds only the home entry. HandleLogState later
    ''' clears the sidebar and adds the entries the user's rights allow.
    ''' </summary>
    Private Sub frmHpt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' reguire main sidebar
        AddHandler ucMainSelect.QuavitoNewSelection, AddressOf QuavitoSelectionHandling
        ' always load home page
        SplitContainer1.Panel2.BackColor = quavitoGuiColors.CtrlWindowBackground
        With ucMainSelect
            .AddItem("Gesamtauswahl", 0, "Gesamtauswahl")
            .QuavitoSelectFunction(0)
        End With


    End Sub

    ''' <summary>
    ''' Detaches the sidebar from the dispatcher; any error while doing so is ignored.
    ''' </summary>
    Private Sub ShutDown()

        Try
            RemoveHandler ucMainSelect.QuavitoNewSelection, AddressOf QuavitoSelectionHandling
        Catch ex As Exception
            ' no action
        End Try

    End Sub

    ''' <summary>
    ''' Detaches and removes every control in the right panel. The first pass only collects the
    ''' controls into a separate Collection and unhooks their events; removal happens in a second
    ''' loop over that copy, so Panel2.Controls is not changed while it is being enumerated. Any
    ''' exception ends the method silently and leaves the remaining controls in place.
    ''' </summary>
    Private Sub UnloadPanel2Controls()

        Try
            Dim tCtln As New Collection
            For Each ContrlVar As Control In SplitContainer1.Panel2.Controls
                tCtln.Add(ContrlVar)

                ' Eventhandling disconnect
                Select Case True

                    Case TypeOf (ContrlVar) Is UcAllTasks
                        Dim tContr As UcAllTasks = DirectCast(ContrlVar, UcAllTasks)
                        ' Mirrors the AddHandler made when the home control was created.
                        RemoveHandler tContr.QuavitoNewSelection, AddressOf QuavitoSelectionHandling

                    Case TypeOf (ContrlVar) Is UcUpdate
                        ' The nested Try/Finally blocks make each later RemoveHandler run even if
                        ' an earlier one throws. Only the innermost failure is caught here; the
                        ' others reach the outer Catch after all three have been attempted.
                        Try
                            RemoveHandler DirectCast(ContrlVar, UcUpdate).CloseMe, AddressOf Me.CloseForUpdate
                        Finally
                            Try
                                RemoveHandler DirectCast(ContrlVar, UcUpdate).CancelMe, AddressOf Me.QuavitoSelectionHandling
                            Finally
                                Try
                                    RemoveHandler DirectCast(ContrlVar, UcUpdate).QuavitoGtwAccAction, AddressOf _GtwAcc_QuavitoGtwAccAction
                                Catch ex As Exception

                                End Try
                            End Try
                        End Try

                End Select


                ' disconnect all the base events
                If Not ContrlVar.GetType.GetInterface("Weltenor.Common.Gui.ITmxGuiBaseMemberOld", True) Is Nothing Then
                    ' Mirrors the hook made in AddCtrlToPanel2: only types that report the
                    ' interface under this name (case-insensitive lookup) are cast and unhooked
                    ' from CtrlHandling.
                    Dim tCtr As IQuavitoGuiBaseMemberOld = DirectCast(ContrlVar, IQuavitoGuiBaseMemberOld)
                    RemoveHandler tCtr.TmxCtrlEvent, AddressOf Me.CtrlHandling
                End If
            Next


            ' remove controls 
            For Each ContrlVar As Control In tCtln
                ' Controls are only removed from the panel here, not disposed.
                SplitContainer1.Panel2.Controls.Remove(ContrlVar)
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Standard way to host a function control. The height is set to the panel's client height, and
    ''' the control is anchored top, left and bottom, so it grows in height with the panel but keeps
    ''' its own width. The control is added, then hooked to CtrlHandling when it reports the base
    ''' interface, and a home control also gets its items loaded by the same rule as case 0.
    ''' Exceptions are swallowed, so a control can end up added but not hooked.
    ''' </summary>
    Private Sub AddCtrlToPanel2(ByVal Ctrl As Control)

        ' handles the additon of all user controls to SplitContainer1.Panel2.Controls

        Try
            Dim tContr As SplitterPanel = SplitContainer1.Panel2

            Ctrl.Height = tContr.ClientSize.Height
            Ctrl.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Bottom
            tContr.Controls.Add(Ctrl)

            ' if coming from IQuavitoGuiBaseMember then Connect the Events
            ' needs to check for interface otherwise ENC will capture it
            If Not Ctrl.GetType.GetInterface("Weltenor.Common.Gui.ITmxGuiBaseMemberOld", True) Is Nothing Then
                ' The lookup uses the interface name as a string; the cast follows only when that
                ' lookup succeeds.
                Dim tCtr As IQuavitoGuiBaseMemberOld = DirectCast(Ctrl, IQuavitoGuiBaseMemberOld)
                AddHandler tCtr.TmxCtrlEvent, AddressOf Me.CtrlHandling
            End If

            ' handles amm loading if applicaple
            If TypeOf Ctrl Is UcAllTasks Then
                Dim tCtlAll As UcAllTasks = DirectCast(Ctrl, UcAllTasks)
                If _DataConn Is Nothing Then
                    tCtlAll.LoadItems(False, _GtwAcc)
                Else
                    If _GtwAcc Is Nothing Then
                        tCtlAll.LoadItems(False, _GtwAcc)
                    Else
                        tCtlAll.LoadItems(_DataConn.UserLogedIn, _GtwAcc)
                    End If
                End If
                tCtlAll = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs login once, on the first Shown. By then the window is visible, so the modal login
    ''' dialog has a drawn owner.
    ''' </summary>
    Private Sub frmHpt_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        ' trick weil in Load noch nicht zu kilometerstandssuche gesprungen werden darf
        ' die gesamte Klasse listet beim aufruf all ofhne context der bereits ausgewählten
        ' also sind hier alle Daten zu laden
        ' hier wären alle anderen Controls anzumelden und zu initialisieren


        If _FirstCall Then
            ' Set the logState to red
            HandleLogState()
            ' Cleared before login so that showing the form again never repeats the login
            ' sequence.
            _FirstCall = False
            ' The title shows only the application version from GblAppSetting, padded with spaces.
            Text = "    " & GblAppSetting.MyVers

            ucMainSelect.QuavitoSetHomeChecked()

            ucMainSelect.Refresh()
            Me.Refresh()
            ' Lets pending paint messages run before the modal login dialog blocks the message
            ' loop.
            Application.DoEvents()

            ' hier Anmeldemaske öfnnen, anmelden, Daten laden
            ' das Abmelden funktioniert ja innerhalb des Anmeldefensters
            If LogInUser() Then
                ' Login done, do start proocessing
                Me.Refresh()
                Application.DoEvents()

                ' Update aufrufen (Server sucht aktuelle Version, wenn anders DL
                ' neue Verions installieren
                If _UpdMandatory Then
                    ' With Me as sender, and ID 106 not among the sidebar entries that
                    ' HandleLogState adds, this goes straight to the update control case.
                    QuavitoSelectionHandling(Me, New QuavitoMainSelectEventArgs(106))
                Else
                    ucMainSelect.QuavitoSetHomeChecked()
                End If
            Else
                Me.Refresh()
                Application.DoEvents()

                ' Anmeldeproblem. die Funktion wird abgebrochen
                QuavitoMsgBox.ShowHint(Me, "Die Anmeldung am Server schlug fehl!", "Anmeldung nicht erfolgreich!", ucQuavitoMsg.SymbolMode.Problem)

            End If

        End If

    End Sub

    Private Sub frmHpt_SizeChanged(sender As Object, e As System.EventArgs) Handles MyBase.SizeChanged
        ' After a resize, each hosted control is invalidated so it repaints at its anchored size.
        Me.Refresh()
        For Each Ctl As Control In SplitContainer1.Panel2.Controls
            Ctl.Invalidate()
        Next
    End Sub

    ' call cleanup
    Private Sub Form_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' ClearDataConn can run up to three times on close (closing, closed, disposed); once
        ' _DataConn is Nothing, later calls only reset the status strip.
        ClearDataConn()
    End Sub

    Private Sub Form_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ClearDataConn()
    End Sub

    Private Sub Form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ClearDataConn()
    End Sub

#End Region

#Region "Progress Handling"

    ''' <summary>
    ''' Status strip feed. It shows the action text and sets the connection and login lamps from the
    ''' gateway's current state. The update control (case 106) is also wired here, so its gateway
    ''' actions reach the same display.
    ''' </summary>
    Private Sub _GtwAcc_QuavitoGtwAccAction(ByVal Sender As Object, ByVal e As QuavitoGatewayAccessActionEventArg) Handles _GtwAcc.TmxGtwAccAction

        tsslCrntAction.Text = e.Action
        If _GtwAcc.ConnectionEstablished Then
            ' make light green
            tssConnState.Image = My.Resources.OK
        Else
            ' make light black
            tssConnState.Image = My.Resources.NoAction
        End If

        ' login code setzen wenn eingeloggt
        If _GtwAcc.UserLoggedIn Then
            tssLogState.Image = My.Resources.OK
        Else
            tssLogState.Image = My.Resources.NoAction
        End If

        StatusStrip1.Refresh()

    End Sub

    ''' <summary>
    ''' On a disconnect after an error, logout runs first. It calls ClearDataConn, which can set
    ''' _GtwAcc to Nothing; that is why the lamp checks below test for Nothing.
    ''' </summary>
    Private Sub _GtwAcc_QuavitoGtwDisConOnErr(ByVal Sender As Object, ByVal e As EventArgs) Handles _GtwAcc.TmxGtwDisConOnErr
        ' LogOut before anything else
        LogOutUser()

        ' Set Infos and states according to Login Status
        If _GtwAcc IsNot Nothing AndAlso _GtwAcc.ConnectionEstablished Then
            ' make light green
            tssConnState.Image = My.Resources.OK
        Else
            ' make light black
            tssConnState.Image = My.Resources.NoAction
        End If

        If _GtwAcc IsNot Nothing AndAlso _GtwAcc.UserLoggedIn Then
            tssLogState.Image = My.Resources.OK
        Else
            tssLogState.Image = My.Resources.NoAction
        End If

        StatusStrip1.Refresh()

    End Sub

    ' Fortschrittsanzeige
    Private Sub DataProgress(ByVal Sender As Object, ByRef e As QuavitoGatewayAccessProgressEventArgs)
        ' The bar runs from 0 to StartValue, with CurrentValue as the position. For example,
        ' StartValue 200 and CurrentValue 50 fill a quarter. The ProgressBar rejects a value
        ' outside its Minimum..Maximum range by throwing.
        tspbTransf.ProgressBar.Minimum = 0
        tspbTransf.ProgressBar.Maximum = e.StartValue
        tspbTransf.ProgressBar.Value = e.CurrentValue
        tspbTransf.ProgressBar.Update()
    End Sub

#End Region

#Region "Properties"

    ' nothing here at the moment

#End Region

#Region "DataHandling"

    ''' <summary>
    ''' Tears down the session in order: the database connection is stopped (StopTime set to 10000
    ''' first), disconnected, its blob folder cleared and then disposed; after that the gateway's
    ''' print temp files are cleared and the gateway is disposed. The gateway is released only when
    ''' a database connection existed. The Finally block always resets both lamps, the user text and
    ''' the client text, whether or not cleanup succeeded.
    ''' </summary>
    Private Sub ClearDataConn()

        Try
            If _DataConn IsNot Nothing Then
                'getrenntes Ausloggen
                _DataConn.StopTime = 10000
                _DataConn.Stop()
                _DataConn.Disconnect()
                _DataConn.ClearBlobFolder(True)
                _DataConn.Dispose()
                _DataConn = Nothing

                _GtwAcc.ClearPrntTmp()
                _GtwAcc.Dispose()
                _GtwAcc = Nothing
            End If

        Catch ex As Exception
            ' A failed teardown still drops the connection reference, so later calls and LogInUser
            ' treat the session as gone.
            _DataConn = Nothing
        Finally
            Try
                ' wichtig! ansonsten werden nicht angemeldete Optionen ausgeblendet!
                tssConnState.Image = My.Resources.NoAction
                tssLogState.Image = My.Resources.NoAction

                tssLogState.Text = "?"

                tsslClient.Text = String.Empty
            Catch ex As Exception

            End Try

        End Try

    End Sub

    ''' <summary>
    ''' Runs right after the gateway is created in LogInUser, and relies on _GtwAcc, _DataConn and
    ''' _NwSets all being set. Every exception is swallowed, so a failed step leaves the session
    ''' logged in with whatever has loaded so far.
    ''' </summary>
    Private Sub StartUp()

        Try
            With _GtwAcc
                ' load global lists
                ' get new QUAVITOCallObject
                ' lade alle globalen Listen und mandantenabhängigen Daten
                ' 30.03.2016: Lade die Basisdaten 
                .ClearPrntTmp()
                ' Owner for the gateway's own UI output.
                .OwnerControl = SplitContainer1
                ' Only after an sucessfull LogIn activate ShowMsgBoxAutom
                .ShowMsgBoxAutom = True
                ' When the server returns a list, it is written into the network settings and read
                ' back, so the settings reflect the server's list from now on.
                If .ReadSvrList() Then
                    If .HasResult Then
                        _NwSets.WriteServerList(CStr(.Result))
                        _NwSets.ReadServerList()
                    End If
                End If

                If Not .GetServerTime(_ServerDate) Then
                    ' When the server time is not available, the local clock stands in for the
                    ' server date.
                    _ServerDate = Now
                End If

                ' Asks only when the server year differs from the local year and the user still
                ' works in the local year. Example: server Y+1, local and work year Y, so the user
                ' is asked; if work year Y-1 was already chosen, no question is asked. On Yes,
                ' both gateway and connection switch to the server year.
                If _ServerDate.Year <> Now.Year And Now.Year = _GtwAcc.WorkYear Then
                    ' Warning Message schreiben, ob das Serverdatum genutzt oder das Arbeisjahr des Clients beibehalten werden soll
                    Dim Msg As String = "Das Datumsjahr des Servers weicht von Ihrem Systemdatum ab!" & vbNewLine & "Soll das Jahr" & vbNewLine & vbNewLine & _
                          "        " & _ServerDate.Year.ToString & vbNewLine & vbNewLine & "statt des von Ihnen gewählten Jahres" & vbNewLine & vbNewLine & _
                          "        " & _GtwAcc.WorkYear.ToString & vbNewLine & vbNewLine & "verwendet werden?"
                    Dim Rsp As MsgBoxResult = QuavitoMsgBox.ShowYesNo(Me, Msg, "Datumsabweichung", ucQuavitoMsg.SymbolMode.Info)
                    If Rsp = MsgBoxResult.Yes Then
                        ' Arbeitsjahr setzen auf Serverjahr
                        .WorkYear = _ServerDate.Year
                        _DataConn.UserWorkYear = _ServerDate.Year
                        tsslClient.Text = _DataConn.UserCompany & " / " & _DataConn.UserWorkYear.ToString
                        StatusStrip1.Refresh()
                    End If
                End If

                ' Without the base lists the session cannot be used, so an error is shown and the
                ' user is logged out without the success hint.
                If Not .GetInitialLists(0) Then
                    ' hier abmelden wegen nicht geladener Basisdaten
                    ' Error Message einblenden
                    Dim msg As String = "Die Basisdaten konnten nicht geladen werden, die Anmeldung wird daher abgebrochen!"
                    Call QuavitoMsgBox.ShowHint(Me, msg, "Fehler bei Serveranmeldung", ucQuavitoMsg.SymbolMode.Exclamation)
                    LogOutUser(True)
                Else
                    ' Tarifinfo setzen falls vorhanden
                    If Not String.IsNullOrEmpty(.TarifInfo) Then
                        ' Replaces the status text with company, year and the tariff info when the
                        ' gateway has one.
                        tsslClient.Text = _DataConn.UserCompany & " / " & _DataConn.UserWorkYear.ToString & "   Tarif: " & .TarifInfo
                    End If

                    ' search for updates anyway
                    SearchUpdates()

                    ' Appointments that are due are shown modally once at login, on top of the
                    ' main window.
                    If .Termine.Count > 0 Then
                        ' open window but on top of application
                        Dim TrmDlg As New frmTermin
                        With TrmDlg
                            .ShowInTaskbar = False
                            .StartPosition = FormStartPosition.CenterParent
                            .WindowState = FormWindowState.Normal
                            .QuavitoInitControl(_GtwAcc)
                            .ShowDialog(Me)
                            .Dispose()
                        End With
                    End If

                End If

            End With

        Catch ex As Exception

        Finally

        End Try

    End Sub

#End Region

#Region "Anmelden / Abmelden"

    ''' <summary>
    ''' Returns True by default. It stays True when the user declines to replace a running session,
    ''' and also when the login dialog is cancelled, so callers show no failure message in those
    ''' cases. It returns False only when the dialog ends in another result, when no user is logged
    ''' in afterwards, when no connection comes back, or when an exception occurs.
    ''' </summary>
    Private Function LogInUser() As Boolean

        Dim ifrm As frmLogIn = Nothing

        Try
            LogInUser = True

            If _DataConn IsNot Nothing Then
                ' A logged-in session is closed only after confirmation. A connection object that
                ' is not logged in, such as one left by a cancelled dialog, is closed without
                ' asking.
                If _DataConn.UserLogedIn Then
                    ' dlg mit warnung aufrufen
                    Dim msg As String = "Bei erneuter Anmeldung wird die bisherige Verbindung zum Server geschlossen." _
                      & "Möchten Sie dennoch fortfahren", dlgRes As MsgBoxResult
                    dlgRes = QuavitoMsgBox.ShowYesNo(Me, msg, "Benutzerneuanmeldung oder -ummeldung", ucQuavitoMsg.SymbolMode.Question)

                    If dlgRes <> MsgBoxResult.Yes Then
                        ' Abbrechen
                        GoTo FinallyUsed
                    Else
                        LogOutUser()
                    End If
                Else
                    ' Angemeldet und abgebrochen Verbindung schließen
                    LogOutUser()
                End If
            End If

            ' A fresh connection object is handed to the dialog, which performs the login; the
            ' object the dialog holds afterwards is taken back on OK.
            If _DataConn Is Nothing Then
                ifrm = New frmLogIn
                ifrm.QuavitoInitialize()

                _DataConn = New QuavitoDbSvrConn

                With ifrm
                    .QuavitoDataConn = _DataConn
                    .QuavitoNwSettings = _NwSets
                    Dim DlgRes As DialogResult = .ShowDialog(Me)
                    Select Case DlgRes
                        Case DialogResult.OK
                            Try
                                Me.Refresh()
                                Me.Cursor = Cursors.WaitCursor

                                _DataConn = .QuavitoDataConn
                                _DallavelConn = .DallavelConn

                                ' opening form
                                If _DataConn IsNot Nothing Then
                                    ' The connection lamp turns green only when the connection is
                                    ' ready for data.
                                    If _DataConn.IsReadyForData Then
                                        tssConnState.Image = My.Resources.OK
                                    End If
                                    If _DataConn.UserLogedIn Then
                                        tsslClient.Text = _DataConn.UserCompany & " / " & _DataConn.UserWorkYear.ToString
                                        tssLogState.Text = _DataConn.UserName

                                        ' A logged-in user whose connection is not ready gets the
                                        ' help icon and no gateway, so StartUp does not run and
                                        ' the sidebar stays at home only.
                                        If Not _DataConn.IsReadyForData Then
                                            tssLogState.Image = My.Resources.Help
                                        Else
                                            tssLogState.Image = My.Resources.OK
                                            ' The gateway exists only from this point on, so most
                                            ' selection cases depend on this branch.
                                            _GtwAcc = New QuavitoGateWayAccess(_DataConn, _DallavelConn)
                                            _GtwAcc.OwnerForm = Me
                                            ' Msgbox only after login on form
                                            _GtwAcc.ShowMsgBoxAutom = True
                                            _GtwAcc.BaseOutDir = _NwSets.BaseOutDir

                                            StartUp()
                                        End If
                                    Else
                                        tsslClient.Text = String.Empty
                                        tssLogState.Image = My.Resources.NoAction
                                        tssLogState.Text = "?"
                                        LogInUser = False
                                    End If
                                Else
                                    tssConnState.Image = My.Resources.NoAction
                                    tssLogState.Image = My.Resources.NoAction
                                    tssLogState.Text = "?"

                                    tsslClient.Text = String.Empty
                                    LogInUser = False
                                End If
                            Catch ex As Exception

                            Finally
                                Me.Cursor = Cursors.Default
                            End Try

                        Case DialogResult.Cancel
                            Call QuavitoMsgBox.ShowHint(Me, "Die Anmeldung wurde auf Ihren Wunsch hin abgebrochen!", "Hinweis", ucQuavitoMsg.SymbolMode.Info)
                            ' Flag setzen zur richtigen weiterbehandlung
                            LogInUser = True
                        Case Else
                            LogInUser = False
                    End Select

                End With
                ifrm = Nothing

            End If

            ' Set the logState to green or red
            HandleLogState()

        Catch ex As Exception
            Return False

        Finally
            ' The dialog is closed and disposed on every path through the Try; errors from either
            ' call are ignored.
            If ifrm IsNot Nothing Then
                Try
                    ifrm.Close()
                Catch ex As Exception
                    ' disposed anyway in next step
                End Try
                Try
                    ifrm.Dispose()
                Catch ex As Exception
                    ' error when trying to dispose twice
                End Try
                ifrm = Nothing
            End If
        End Try
' Target of the GoTo for a declined re-login: it skips HandleLogState and keeps the current
' session and sidebar unchanged, with the result still True.
FinallyUsed:

    End Function

    ''' <summary>
    ''' The default logout shows the success hint.
    ''' </summary>
    Private Function LogOutUser() As Boolean

        Return LogOutUser(False)

    End Function

    ''' <summary>
    ''' NoMsg suppresses only the success hint; a gateway error code returned by the server is still
    ''' shown. Returns True unless an exception occurs, and when no connection exists it only
    ''' refreshes the sidebar.
    ''' </summary>
    Private Function LogOutUser(ByVal NoMsg As Boolean) As Boolean

        Dim ifrm As frmLogIn = Nothing

        Try

            LogOutUser = True

            ' do the logout
            If _DataConn IsNot Nothing Then
                With _DataConn
                    If .UserLogOut Then
                        ' close the connection
                        If Not NoMsg Then
                            QuavitoMsgBox.ShowHint(Me, "Abmeldung erfolgreich", "Benutzerabmeldung", ucQuavitoMsg.SymbolMode.Right)
                        End If
                    Else
                        ' The result type is compared case-insensitively; only a "gwerror" result
                        ' is turned into a return code and shown.
                        If .ResultDataType.ToLower = "gwerror" Then
                            Dim rc As New QuavitoCommonRetCode(.ResultData)
                            rc.ShowMsgBox()
                        End If
                    End If

                    ' clear the connection
                    ClearDataConn()
                End With
            Else
                ' log in aus irgendeinem grund abgerochen, also connection disableen
            End If

            ' Set Infos and states according to Login Status
            HandleLogState()

        Catch ex As Exception
            Return False

        End Try

    End Function

#End Region

#Region "Update"

    ''' <summary>
    ''' Runs the update check when automatic updates are enabled. The Return in the Try still passes
    ''' through Finally, which clears the status text. When an update is available, _NewVersFound is
    ''' set, any open home control shows the update tile, and _UpdMandatory records whether the
    ''' update is required. Any exception turns off UpdateAndRestart for this session.
    ''' </summary>
    Private Sub SearchUpdates()

        ' creating class instance for check
        Dim UpdtMgr As New QuavitoUpdCheck(_NwSets)

        Try
            ' check if automatic update check is activated
            If Not _NwSets.prmAutoUpdate Then
                Return
            End If

            ' Progress text from the update checker goes to the status strip through
            ' UpdtMgr_QuavitoUpdateAction.
            AddHandler UpdtMgr.QuavitoUpdateAction, AddressOf UpdtMgr_QuavitoUpdateAction

            With UpdtMgr

                tsslCrntAction.Text = "Prüfe auf Updates..."
                StatusStrip1.Refresh()

                ' The flags change only when the check succeeds and reports that an update can be
                ' installed; otherwise they keep their previous values.
                If .CheckForUpdates(0) Then
                    ' process update info
                    If .CanUpdate Then
                        ' neu all tasks aufrufen, wenn dieser offen ist
                        _NewVersFound = True
                        For Each ContrlVar As Control In SplitContainer1.Panel2.Controls
                            If TypeOf (ContrlVar) Is UcAllTasks Then
                                DirectCast(ContrlVar, UcAllTasks).SetUpdateItem(_NewVersFound)
                            End If
                        Next
                        ' notify updatepossibilty
                        _UpdMandatory = .UpdateIsMandatory
                    End If
                End If
            End With

        Catch ex As Exception
            ' internal error ignored silently -> No update this time
            _NwSets.UpdateAndRestart = False
        Finally
            Try
                AddHandler UpdtMgr.QuavitoUpdateAction, AddressOf UpdtMgr_QuavitoUpdateAction
            Catch ex As Exception

            End Try
            ' Always clears the action text, including on an early return or an error.
            tsslCrntAction.Text = ""
            StatusStrip1.Refresh()
        End Try

    End Sub

#End Region

#Region "Handling a derived classes to SideBarClass"

    ''' <summary>
    ''' A hosted control that reports Closing or DiscardChanges sends the sidebar back to its home
    ''' entry.
    ''' </summary>
    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld)

        If e.CommonGuiEventType = QuavitoGuiCommonEventTypesOld.Closing Or e.CommonGuiEventType = QuavitoGuiCommonEventTypesOld.DiscardChanges Then
            ' home button selected
            ucMainSelect.QuavitoSetHomeChecked()
        End If


    End Sub

    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved
        ' The splitter always snaps back to cSPLITTERDIST, so the sidebar width cannot be changed
        ' by dragging.
        SplitContainer1.SplitterDistance = cSPLITTERDIST
    End Sub

    ''' <summary>
    ''' Same display as the gateway action handler, but without changing the lamps.
    ''' </summary>
    Private Sub UpdtMgr_QuavitoUpdateAction(ByVal Sender As Object, ByVal e As QuavitoGatewayAccessActionEventArg)
        tsslCrntAction.Text = e.Action
        StatusStrip1.Refresh()
    End Sub

#End Region

#Region "Handle Form Close for Updater"

    ''' <summary>
    ''' Raised by the update control. The form closes only when the settings request an update with
    ''' restart; otherwise the event is ignored. The session is torn down before Close, and the
    ''' closing events then find nothing left to release.
    ''' </summary>
    Private Sub CloseForUpdate(ByVal sender As Object, ByVal e As EventArgs)
        ' Form should be closed for installation of files
        If _NwSets.UpdateAndRestart Then
            ClearDataConn()
            Me.Close()
        End If

    End Sub

#End Region

#Region "Handle Password Management"

    ''' <summary>
    ''' Password change in two stages. First the change dialog, owned by the right panel, collects
    ''' the new password (read before the dialog is disposed). Then a wait dialog runs the change
    ''' through the connection and settings. Either way the user is logged out silently afterwards;
    ''' only a wait dialog that returns OK is followed by an immediate new login. Any result other
    ''' than OK from the first dialog is reported as a write error.
    ''' </summary>
    Private Sub HandleNewPwd()

        Try
            ' Passwortformular aufrufen
            Dim frmNwPwd As New frmPwdChange
            Dim Res As String = String.Empty
            Dim Rsp As DialogResult
            With frmNwPwd
                .StartPosition = FormStartPosition.CenterParent
                .QuavitoGtwAcc = _GtwAcc
                Rsp = .ShowDialog(SplitContainer1.Panel2)
                Res = .QuavitoNewPwd
                .Dispose()
            End With

            frmNwPwd = Nothing
            Me.Refresh()

            ' Wait for processing
            If Rsp = Windows.Forms.DialogResult.OK Then
                Dim frm As New frmPwdWait
                With frm
                    .QuavitoDataConn = _DataConn
                    .QuavitoNwSets = _NwSets
                    .NewPwd = Res
                    .StartPosition = FormStartPosition.CenterParent
                    .ShowInTaskbar = False
                    ' Diaplay Progress
                    Rsp = .ShowDialog(Me)
                    .Dispose()
                End With

                frm = Nothing
                Me.Refresh()

                ' Warnung ausgeben zum neueinloggen
                If Rsp = Windows.Forms.DialogResult.OK Then
                    Dim Msg As String = "Das neue Passwort wurde übernommen." & vbNewLine & vbNewLine & "Bitte melden Sie sich jetzt mit dem neuen Passwort an!"
                    QuavitoMsgBox.ShowHint(Me, Msg, "Daten geschrieben", ucQuavitoMsg.SymbolMode.Info)
                    Me.Refresh()
                    ' Abmelden und neuanmeldung erzwingen
                    LogOutUser(True)
                    If LogInUser() Then
                    Else
                        QuavitoMsgBox.ShowHint(Me, "Die Anmeldung am Server schlug fehl!", "Anmeldung nicht erfolgreich!", ucQuavitoMsg.SymbolMode.Problem)
                    End If

                Else
                    QuavitoMsgBox.ShowHint(Me, "Die Verarbeitung wurde noch nicht abgeschlossen." & vbNewLine & "Sie werden jetzt automatisch abgemeldet. Bitte versuchen" & vbNewLine & "Sie sich in Kürze mit Ihrem neuen Passwort anzumelden!", _
                        "Die Verarbeitet dauert etwas länger...", ucQuavitoMsg.SymbolMode.Question)
                    ' Abmelden erzwingen
                    LogOutUser(True)

                End If

            Else
                ' Fehler beim Schreiben
                Dim Msg As String = "Beim Schreiben des Passwortes traten Fehler auf!"
                QuavitoMsgBox.ShowHint(Me, Msg, "Fehler bei der Datenübertragung!", ucQuavitoMsg.SymbolMode.Exclamation)
                Me.Refresh()
            End If

        Catch ex As Exception
            QuavitoMsgBox.ShowError(Me, "Fehler beim Warten auf die Verarbeitung", "Es trat folgender Fehler auf:", "[frmHpt.HandleNewPwd]", ex, ucQuavitoMsg.SymbolMode.Exclamation)

        End Try


    End Sub

#End Region

#Region "login Status Handling"

    ''' <summary>
    ''' The user counts as logged in only when the connection reports a login and a gateway exists;
    ''' a logged-in connection without a gateway, as in the not-ready branch of LogInUser, counts as
    ''' logged out. Errors are swallowed at two levels, so a failure here leaves the sidebar partly
    ''' built.
    ''' </summary>
    Private Sub HandleLogState()

        Try
            Dim IsLogedIn As Boolean = False

            If _DataConn Is Nothing Then
                IsLogedIn = False
            Else
                IsLogedIn = _DataConn.UserLogedIn
            End If

            If _GtwAcc Is Nothing Then
                IsLogedIn = False
            End If

            With ucMainSelect
                ' The sidebar is rebuilt from scratch on every call. Entry 0 is always first, and
                ' the IDs must match the cases in QuavitoSelectionHandling.
                .ClearItems()
                .AddItem("Gesamtauswahl", 0, "Gesamtauswahl")

                If IsLogedIn Then
                    ' Each entry depends on gateway rights checked with HandleRight(key, False).
                    ' An entry with several keys appears when any one of them is granted; for
                    ' example, one of the four keys before entry 5 is enough.
                    If _GtwAcc.HandleRight("FtClt\1.0\Drv\Account", False) Then
                        .AddItem("Fahrerabrechnung", 1, "Fahrerabrechnung")
                    End If
                    If _GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\Activity", False) Then
                        .AddItem("Fahrzeugaktivitäten", 2, "Fahrzeugaktivitäten")
                    End If

                    If _GtwAcc.HandleRight("FtClt\1.0\Drv\Ctrl\Shift", False) Or _
                       _GtwAcc.HandleRight("FtClt\1.0\Drv\Ctrl\Total", False) Then
                        .AddItem("Fahrerauswertungen", 4, "Fahrerauswertungen")
                    End If

                    If _GtwAcc.HandleRight("FtClt\1.0\Car\Chck\EmpKM", False) Or _
                       _GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\Shift", False) Or _
                       _GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\Total", False) Or _
                       _GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\TurnOvDay", False) Then
                        .AddItem("Fahrzeugauswertungen", 5, "Fahrzeugauswertungen")
                    End If

                End If

                .Refresh()
                ' After a rebuild the sidebar always points at home.
                .QuavitoSelectFunction(0)
            End With

            ' activate matching CLient Control
            Try
                Dim tCont As Control
                With SplitContainer1.Panel2
                    ' Only the first panel child is checked. With an empty panel the index access
                    ' throws and the inner Catch skips the reload; a home control found here
                    ' reloads its tiles with the new login state.
                    tCont = .Controls(0)
                    If tCont IsNot Nothing Then
                        If TypeOf (tCont) Is UcAllTasks Then
                            Dim tCtl As UcAllTasks = DirectCast(tCont, UcAllTasks)
                            tCtl.LoadItems(IsLogedIn, _GtwAcc)
                            tCtl = Nothing
                        End If
                    End If
                End With
            Catch ex As Exception
                ' do not do anything
            End Try
        Catch ex As Exception

        End Try


    End Sub

#End Region

#Region "Display Doku"

    ''' <summary>
    ''' Opens the help PDF from the application directory; a trailing backslash is added only when
    ''' the path lacks one. Process.Start with a file path opens it in the program associated with
    ''' that file type. Returns True when the file was started, and False when it is missing or an
    ''' error is shown.
    ''' </summary>
    Private Function ShowDoku() As Boolean


        Try
            Dim Inf As String = My.Application.Info.DirectoryPath

            ' includes backslash
            If Inf.EndsWith("\") Then
                Inf = Inf & cNMEHELPFILE
            Else
                Inf = Inf & "\" & cNMEHELPFILE
            End If

            Dim HelpFile As New System.IO.FileInfo(Inf)
            If HelpFile.Exists Then
                System.Diagnostics.Process.Start(Inf)
                Return True
            Else
                QuavitoMsgBox.ShowHint(Me, _
                                   "Die Datei mit der Online-Hilfe wurde nicht gefunden!", _
                                   "Anzeige nicht möglich", Global.Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Warning)
                Return False
            End If
        Catch ex As Exception
            QuavitoMsgBox.ShowError(Me, "Anzeige Online-Hilfe nicht möglich", "Fehler beim anzeigen der Hilfedatei:", "", ex, ucQuavitoMsg.SymbolMode.Exclamation)
            Return False
        End Try

    End Function

#End Region


End Class
