' A tabbed, wizard-like control for choosing a person and then editing that person's data on
' separate pages. QuavitoInitControl stores the gateway and resets the tabs, and Load adds tab
' items 1 to 6 and stacks the hidden child pages over the selection area. A choice in persSel sets
' _PersDbID and enables tabs, and each tab selection shows one child page and initialises it with
' _CrntData or its ID. The mover buttons step through the tabs. Saving the main data resets
' everything to a new-person entry on page 1. The gateway must be set through QuavitoInitControl
' before any page or person read is used, because every page and GetNewPersData go through it.
#Region "Imports"
Imports Weltenor.Common
Imports Weltenor.Common.Gui
#End Region

Public Class ucStdPers2
    ''' <summary>
    ''' Set only by QuavitoInitControl and Nothing before that call; it is used for person reads and
    ''' list refreshes and is passed to every child page.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region "property / variable area"

    '--- start/end of selected validity ---
    Private _Start As DateTime
    Private _End As DateTime

    '--- global constants ---
    Private _FzgDbID As Integer = -1
    ''' <summary>
    ''' Encodes the selection state: -2 means nothing chosen, -1 means a new person, and a value
    ''' above 0 is a database key. Page 1 tests "&gt; -2" and GetNewPersData tests "= -1", so these
    ''' exact values matter.
    ''' </summary>
    Private _PersDbID As Integer = -2

    '--- to update?
    Private _IsToUpdate As Boolean = False

    '--- current person data (get for every page) ---
    Private _CrntData As DataAcc.DataTransportClasses.Personal.TmxPersonItem

    '--- user controls for the tab items ---
#Region ""
    '--- user controls for every item in the tab ---
    Private WithEvents PersMainData As ucChld_PersMainData = New ucChld_PersMainData
    ''' <summary>
    ''' Like PersMainData, each page control is created with this class but is positioned and added
    ''' to Controls only in Load; WithEvents lets PersMainData raise QuavitoDataSaved to this class.
    ''' </summary>
    Private WithEvents PersKontData As ucChldPersKont = New ucChldPersKont
    Private WithEvents PersBetrData As ucChldPersBetr = New ucChldPersBetr
    Private WithEvents PersLohnData As ucChldPersLohn2 = New ucChldPersLohn2
    Private WithEvents PersTermData As ucChldPersTerm = New ucChldPersTerm
    Private WithEvents PersRFIDData As ucChldRFID = New ucChldRFID
    Private WithEvents PersBLhnData As ucChldBrtLhn = New ucChldBrtLhn
#End Region


#End Region

#Region "contructor"

#End Region

#Region "interface"

    ''' <summary>
    ''' Returns True unless one of the steps throws, in which case it returns False. Tabs 2 to 5 are
    ''' disabled, while tab 6 keeps whatever state Load gave it.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean

        Try
            '--- init ok ---
            QuavitoInitControl = True
            '--- init variable ---
            _GtwAcc = GtwAcc
            '--- init tab ---
            Me.quavitoTab.QuavitoDisable("2;3;4;5")
            ' Page 1 is the person selection, and both mover buttons start disabled because
            ' nothing is chosen yet.
            Me.quavitoTab.QuavitoSelectFunction(1)
            '--- init the mover ---
            quavitoMover.TmxPrevEnabled = False
            quavitoMover.TmxNextEnabled = False
            '--- refresh ---
            Me.Refresh()
            '--- init the select ctrl ---
            persSel.QuavitoUseDates = False
            ' Date use is switched off before the selection control gets the gateway. The reload
            ' on page 1 makes the same call with False as the last argument.
            persSel.QuavitoInitControl(_GtwAcc, True, True, True)

        Catch ex As Exception
            '--- init failed ---
            QuavitoInitControl = False
        End Try
    End Function

#End Region


#Region "allg. functions"

#Region "Form procedures"

    ''' <summary>
    ''' The item IDs 1 to 6 given to AddItem are the SelID values handled in
    ''' quavitoTab_QuavitoNewSelection and the numbers used in the enable and disable lists.
    ''' </summary>
    Private Sub ucStdPers2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With quavitoTab
            .ItemWidth = 150
            .AddItem("Fahrerauswahl", 1)
            .AddItem("Allgemeine Daten", 2)
            .AddItem("Abrechnung", 3)
            .AddItem("Lohndaten", 4)
            .AddItem("Termine", 5)
            .AddItem("RFID", 6)
            .Text = "Kein Fahrer gewählt"
            ' Only the selection page stays usable until a person is chosen in persSel.
            .QuavitoDisable("2;3;4;5;6")
        End With

        '--- personal main-data ctrl ---
        With PersMainData
            .Visible = False
            ' Every page is placed at the selection control's location, so the pages overlay one
            ' another and only the Visible flags decide which one is seen.
            .Location = persSel.Location
            .Name = "PersMainData"
        End With
        Me.Controls.Add(PersMainData)

        '--- personal konto-data ctrl ---
        With PersKontData
            .Visible = False
            .Location = persSel.Location
            .Name = "PersKontData"
            ' Only this page is anchored to the bottom as well, so it stretches vertically when
            ' the control is resized.
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Bottom
        End With
        Me.Controls.Add(PersKontData)

        '--- personal betr-data ctrl ---
        With PersBetrData
            .Visible = False
            .Location = persSel.Location
            .Name = "PersBetrData"
        End With
        Me.Controls.Add(PersBetrData)

        '--- personal lohn-data ctrl ---
        With PersLohnData
            .Visible = False
            .Location = persSel.Location
            .Name = "PersLohnData"
        End With
        Me.Controls.Add(PersLohnData)

        '--- personal term-data ctrl ---
        With PersTermData
            .Visible = False
            .Location = persSel.Location
            .Name = "PersTermData"
        End With
        Me.Controls.Add(PersTermData)

        '--- personal RFID-data ctrl ---
        With PersRFIDData
            .Visible = False
            .Location = persSel.Location
            .Name = "PersRFIDData"
        End With
        Me.Controls.Add(PersRFIDData)

        '--- personal Brutto-Lohndata ctrl ---
        With PersBLhnData
            .Visible = False
            .Location = persSel.Location
            .Name = "PersBlData"
        End With
        Me.Controls.Add(PersBLhnData)
    End Sub

    Private Sub persSel_QuavitoListSelection(ByVal Sender As Object, ByVal e As QuavitoListSelectionEventArgs) Handles persSel.QuavitoListSelection
        '--- var ---
        Dim NewSel As DataAcc.DataExchange.QuavitoSelectionItem = Nothing

        '--- code ---
        Try
            ' Any exception while reading the selected item leaves NewSel as Nothing, which is
            ' then handled like no selection.
            NewSel = e.SelectedItem
        Catch ex As Exception
        End Try
        ' With no selection, tabs 2 to 5 are disabled and tab 6 keeps its current state.
        If NewSel Is Nothing Then
            _PersDbID = -2
            quavitoMover.TmxNextEnabled = False
            quavitoMover.TmxPrevEnabled = False

            quavitoTab.QuavitoDisable("2;3;4;5")
            quavitoTab.Text = "Kein Fahrer zur Bearbeitung gewählt"

        Else
            Select Case NewSel.IDint32
                ' IDint32 0 marks an entry that cannot be edited, so the user gets a hint and all
                ' pages except selection are disabled, including 6.
                Case 0  '--- no db access - or problems at db-access
                    QuavitoMsgBox.ShowHint(Me, "Diese Personalnummer kann nicht bearbeitet werden!", "Hinweis zur Verarbeitung", ucQuavitoMsg.SymbolMode.Hint)
                    _PersDbID = -2
                    quavitoMover.TmxNextEnabled = False
                    quavitoMover.TmxPrevEnabled = False

                    quavitoTab.QuavitoDisable("2;3;4;5;6")
                    quavitoTab.Text = "Kein Fahrer zur Bearbeitung gewählt"

                ' A new person has no stored ID yet, so only selection and main data are enabled.
                Case -1 '--- syst. der neu anzulegende Fahrer
                    _PersDbID = -1
                    quavitoTab.Text = "Peronal-Neuanlage"
                    quavitoTab.QuavitoDisable("3;4;5;6")
                    quavitoTab.QuavitoEnable("1;2")
                    quavitoMover.TmxNextEnabled = True
                    quavitoMover.TmxPrevEnabled = False
                    '--- select first page ---
                    quavitoTab.QuavitoSelectFunction(2)

                ' Example: an item with IDint32 42 sets _PersDbID to 42, shows its label, enables
                ' all six pages and opens page 2, which loads person 42. Values below -1 match no
                ' case and change nothing.
                Case Is > 0 '--- init with this person data / db-key
                    _PersDbID = NewSel.IDint32
                    quavitoTab.Text = "Zur Bearbeitung gewählt: " & NewSel.ListLabel
                    quavitoTab.QuavitoEnable("1;2;3;4;5;6")
                    quavitoMover.TmxNextEnabled = True
                    quavitoMover.TmxPrevEnabled = False
                    '--- select first page ---
                    quavitoTab.QuavitoSelectFunction(2)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' For each SelID this sets the mover buttons, hides every other page, shows the matching page
    ''' and initialises it from the current person.
    ''' </summary>
    Private Sub quavitoTab_QuavitoNewSelection(ByVal Sender As Object, ByVal e As weltenor.common.Gui.QuavitoMainSelectEventArgs) Handles quavitoTab.QuavitoNewSelection
        '--- init the current page ---
        Select Case e.SelID
            Case 1  '--- fahrer seelttion ctrl, without quavitoTab disable ---
                PersMainData.Visible = False
                PersKontData.Visible = False
                PersBetrData.Visible = False
                PersLohnData.Visible = False
                PersTermData.Visible = False
                PersRFIDData.Visible = False
                PersBLhnData.Visible = False
                persSel.Visible = True
                With quavitoMover
                    ' Next is allowed for a new person (-1) or a stored one (>0), and blocked only
                    ' for -2.
                    If _PersDbID > -2 Then
                        .TmxNextEnabled = True
                    Else
                        .TmxNextEnabled = False
                    End If
                    .TmxPrevEnabled = False
                End With
                Me.Refresh()
                ' The flag is set by the save handler and is not cleared here, so every later
                ' visit to page 1 reloads the selection list.
                If _IsToUpdate Then
                    Try
                        ' The Finally block restores the cursor even when the reload throws; the
                        ' exception itself is swallowed.
                        Me.Cursor = Cursors.WaitCursor
                        persSel.QuavitoInitControl(_GtwAcc, True, True, False)
                    Catch ex As Exception
                    Finally
                        Me.Cursor = Cursors.Default
                    End Try
                End If
                persSel.Focus()

            Case 2  '--- allg. daten, Haupt-daten fahrer ---
                With quavitoMover
                    ' For a new person tab 3 is disabled, so Next stays off on this page.
                    .TmxNextEnabled = quavitoTab.QuavitoFctnIsEnable(3)
                    .TmxPrevEnabled = True
                End With
                ' Person data is loaded only on the first visit. If the cached person differs from
                ' the current selection, the user must confirm that unsaved changes are discarded.
                If _CrntData Is Nothing Then
                    _CrntData = GetNewPersData(_PersDbID)

                Else
                    If _CrntData.IDint32 <> _PersDbID Then
                        If QuavitoMsgBox.ShowYesNo(Me, "Sollen die bisher eingegebenen Änderungen verworfen werden?", "Wechsel des Fahrers!", ucQuavitoMsg.SymbolMode.Question) = MsgBoxResult.Yes Then
                            _CrntData = GetNewPersData(_PersDbID)
                        Else
                            '--- keep the current person ---
                            _PersDbID = _CrntData.IDint32
                        End If
                    End If
                End If

                ' GetNewPersData returns Nothing on failure; the visible page then stays
                ' unchanged, although the mover buttons have already been switched.
                If Not _CrntData Is Nothing Then
                    persSel.Visible = False
                    PersMainData.Visible = True
                    PersKontData.Visible = False
                    PersBetrData.Visible = False
                    PersLohnData.Visible = False
                    PersTermData.Visible = False
                    PersRFIDData.Visible = False
                    PersBLhnData.Visible = False
                    ' The main page gets the whole item object, so its edits go straight into
                    ' _CrntData.
                    PersMainData.QuavitoInitCtrl(_GtwAcc, _CrntData)
                    Me.Refresh()
                    PersMainData.Focus()
                End If


            ' SelID 3 shows PersLohnData, which is also given the full item object.
            Case 3  '--- Lohn Data Page ---
                With quavitoMover
                    .TmxNextEnabled = quavitoTab.QuavitoFctnIsEnable(4)
                    .TmxPrevEnabled = True
                End With
                If Not _CrntData Is Nothing Then
                    persSel.Visible = False
                    PersMainData.Visible = False
                    PersKontData.Visible = False
                    PersBetrData.Visible = False
                    PersLohnData.Visible = True
                    PersTermData.Visible = False
                    PersRFIDData.Visible = False
                    PersBLhnData.Visible = False
                    PersLohnData.QuavitoInitControl(_GtwAcc, _CrntData)
                    Me.Refresh()
                    PersLohnData.Focus()
                End If

            Case 4  '--- Brutto-Lohn-Data-Page ---
                With quavitoMover
                    .TmxNextEnabled = quavitoTab.QuavitoFctnIsEnable(5)
                    .TmxPrevEnabled = True
                End With
                If Not _CrntData Is Nothing Then
                    persSel.Visible = False
                    PersMainData.Visible = False
                    PersLohnData.Visible = False
                    PersTermData.Visible = False
                    PersBetrData.Visible = False
                    PersRFIDData.Visible = False
                    PersBLhnData.Visible = True
                    ' The gross-wage and later pages get only the person's ID and work from that
                    ' key.
                    PersBLhnData.TmxInitCtrl(_GtwAcc, _CrntData.IDint32)
                    Me.Refresh()
                    PersBLhnData.Focus()
                End If

            Case 5  '--- Terminplanung / Dispo ---
                With quavitoMover
                    .TmxNextEnabled = quavitoTab.QuavitoFctnIsEnable(5)
                    .TmxPrevEnabled = True
                End With
                If Not _CrntData Is Nothing Then
                    persSel.Visible = False
                    PersMainData.Visible = False
                    PersLohnData.Visible = False
                    PersTermData.Visible = True
                    PersBetrData.Visible = False
                    PersRFIDData.Visible = False
                    PersBLhnData.Visible = False
                    PersTermData.QuavitoInitCtrl(_GtwAcc, _CrntData.IDint32)
                    Me.Refresh()
                    PersTermData.Focus()
                End If

            Case 6  '--- RFID ---
                With quavitoMover
                    ' RFID is the last tab, so Next is always off here.
                    .TmxNextEnabled = False
                    .TmxPrevEnabled = True
                End With
                If Not _CrntData Is Nothing Then
                    persSel.Visible = False
                    PersMainData.Visible = False
                    PersLohnData.Visible = False
                    PersTermData.Visible = False
                    PersBetrData.Visible = False
                    PersRFIDData.Visible = True
                    PersBLhnData.Visible = False
                    PersRFIDData.QuavitoInitCtrl(_GtwAcc, _CrntData.IDint32)
                    Me.Refresh()
                    PersRFIDData.Focus()
                End If

        End Select
    End Sub

    Private Sub quavitoMover_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As weltenor.common.Gui.QuavitoGuiCommonEventArgsOld) Handles quavitoMover.TmxCtrlEvent
        ' Press1 moves forward and Press2 moves back; any other event type is ignored.
        If e.CommonGuiEventType = weltenor.common.Gui.TmxGuiCommonEventTypesOld.quavitoPress1 Then
            quavitoTab.QuavitoNext()
        ElseIf e.CommonGuiEventType = weltenor.common.Gui.TmxGuiCommonEventTypesOld.quavitoPress2 Then
            quavitoTab.QuavitoPrevios()
        End If
    End Sub

    Private Sub ucStdPers2_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try

            '--- outline contour ---
            Dim rect As Rectangle = Me.ClientRectangle
            ' The rectangle is shrunk by 1 pixel on each side so the 2-pixel pen stays within the
            ' client area. Any drawing error is swallowed so painting never throws.
            rect.X += 1
            rect.Y += 1
            rect.Height -= 2
            rect.Width -= 2

            Using pn As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(pn, rect)
            End Using

        Catch ex As Exception

        End Try

    End Sub

#End Region

#End Region


    ''' <summary>
    ''' -1 yields an empty new item without touching the gateway. Any other ID is read through the
    ''' gateway, and a False return, a missing result or any exception all give Nothing.
    ''' </summary>
    Private Function GetNewPersData(ByVal PersID As Integer) As DataAcc.DataTransportClasses.Personal.TmxPersonItem
        '--- var ---
        Dim CrntItem As DataAcc.DataTransportClasses.Personal.TmxPersonItem = Nothing

        '--- code ---
        If PersID = -1 Then
            '--- new creation ---
            CrntItem = New DataAcc.DataTransportClasses.Personal.TmxPersonItem

        Else
            '--- read from data-base ---
            Try
                With _GtwAcc
                    If _GtwAcc.GetPersData(PersID) Then
                        If _GtwAcc.HasResult Then
                            ' If Result is not a person item, CType throws, and the Catch turns
                            ' that into Nothing.
                            CrntItem = CType(_GtwAcc.Result, DataAcc.DataTransportClasses.Personal.TmxPersonItem)
                        Else
                            CrntItem = Nothing
                        End If
                    Else
                        CrntItem = Nothing
                    End If
                End With

            Catch ex As Exception
                CrntItem = Nothing
            End Try
        End If

        Return CrntItem
    End Function

    ''' <summary>
    ''' Whether the saved person was new or existing, the control resets to the new-person state and
    ''' SavedItem is not read. The gateway lists and the selection control are refreshed, and the
    ''' flag makes later visits to page 1 reload the list.
    ''' </summary>
    Private Sub PersMainData_QuavitoDataSaved(ByVal Sender As Object, ByVal SavedItem As DataAcc.DataTransportClasses.Personal.TmxPersonItem) Handles PersMainData.QuavitoDataSaved
        '--- new input or save an changed input? ---
        _PersDbID = -1
        _CrntData = Nothing
        quavitoTab.QuavitoDisable("3;4;5;6")
        _IsToUpdate = True
        _GtwAcc.RefreshPersLists()
        persSel.QuavitoInitControl(_GtwAcc, True, True, True)
        ' _CrntData is Nothing here. The next visit to page 2 with _PersDbID at -1 creates a fresh
        ' empty item through GetNewPersData.
        PersMainData.QuavitoInitCtrl(_GtwAcc, _CrntData)
        '--- select first page ---
        quavitoTab.QuavitoSelectFunction(1)
        quavitoTab.Text = "Peronal-Neuanlage"

    End Sub

End Class
