' A user control that lets the operator pick a vehicle from a selection list and then move through
' a tabbed wizard, where a mover control's next and previous requests drive tab functions 1 to 5.
' QuavitoInitControl must be called with the gateway object first, because every vehicle lookup
' and the cached standstill and message row sets go through it. Choosing a vehicle stores its
' database ID and loaded data, which tab 2 then shows in a child info control laid over the
' selector. Marking a vehicle shows its standstill entry and up to two messages. When any of those
' detail controls reports written data, the lists are reread and the selector's per-vehicle flags
' are refreshed.
Imports System.Math
Imports System.Drawing
Imports System.Windows.Forms
Imports Weltenor.Common.Interfaces
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.Licences
Imports ObleZa.Common.Server.Data

Public Class ucStdFzg
    ''' <summary>
    ''' Gateway used for every data call; it stays Nothing until QuavitoInitControl runs.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    ''' <summary>
    ''' Names under which the gateway's multi-row result holds the standstill and message lists;
    ''' also given to the empty fallback row sets.
    ''' </summary>
    Private Const cNMEBETRPAUSE As String = "Standzeit"
    Private Const cNMEFZGMSG As String = "Meldung"

#Region "Members"
    ''' <summary>
    ''' Chosen vehicle's database ID: positive for an existing vehicle, -1 for a new vehicle and at
    ''' start, -2 after an empty or non-editable choice. Tab 1 enables Next only when it is
    ''' positive.
    ''' </summary>
    Private _FzgDbID As Integer = -1
    ''' <summary>
    ''' When True, going back to tab 1 reinitializes the selector list.
    ''' </summary>
    Private _IsToUpdate As Boolean = False
#End Region

#Region "Attributes"


    ''' <summary>
    ''' Data fetched for the chosen existing vehicle; tab 2 shows it only when it is not Nothing.
    ''' </summary>
    Private _CrntData As QuavitoVehicleInfoItem
    ''' <summary>
    ''' Filled by ReadFzgMsgs on every path, with empty named sets on failure, and searched by
    ''' FindAndSetBreak and FindAndSetMsg.
    ''' </summary>
    Private _RsFzgBreak As KsDataRowSet
    Private _RsFzgMsg As KsDataRowSet
    ''' <summary>
    ''' Added to Controls at load, placed at the selector's location, so tab switches only toggle
    ''' which of the two is visible.
    ''' </summary>
    Private WithEvents FzgInfo As New ucChldFzgStdInfo

#End Region

#Region "Construction"
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub
#End Region


    ''' <summary>
    ''' Returns False if any step throws. Disables tab 2, selects tab 1 and turns off both mover
    ''' buttons until a vehicle is chosen, then fills the selector with the per-vehicle flags.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            Me.quavitoTab.QuavitoDisable("2")
            Me.quavitoTab.QuavitoSelectFunction(1)
            Me.quavitoMover.TmxPrevEnabled = False
            Me.quavitoMover.TmxNextEnabled = False

            Me.Refresh()
            FzgSel.QuavitoInitControl(_GtwAcc, True, False, False)
            ' Passed ByRef as Nothing; ReadFzgMsgs creates the collection.
            Dim Coll As Collection = Nothing
            ReadFzgMsgs(Coll)
            FzgSel.FillAddData(Coll)
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function

    ''' <summary>
    ''' Only turns mover requests into tab moves; the tab's QuavitoNewSelection handler then sets
    ''' the button states.
    ''' </summary>
    Private Sub quavitoMover_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld) Handles quavitoMover.TmxCtrlEvent
        If e.CommonGuiEventType = QuavitoGuiCommonEventTypesOld.tcNextRequest Then
            Me.quavitoTab.QuavitoNext()
        ElseIf e.CommonGuiEventType = QuavitoGuiCommonEventTypesOld.tcPrevRequest Then
            Me.quavitoTab.QuavitoPrevios()
        End If
    End Sub

    ''' <summary>
    ''' For each tab ID, Next follows whether the next function is enabled, and Previous is off only
    ''' on tab 1. Tab 1 swaps the selector back in; tab 2 swaps in the info control when vehicle
    ''' data is held.
    ''' </summary>
    Private Sub quavitoTab_QuavitoNewSelection(ByVal Sender As Object, ByVal e As QuavitoMainSelectEventArgs) Handles quavitoTab.QuavitoNewSelection
        Select Case e.SelID
            Case 1 'Fahrzeugauswahl
                FzgInfo.Visible = False
                FzgSel.Visible = True
                With quavitoMover
                    If _FzgDbID > 0 Then
                        .TmxNextEnabled = True
                    Else
                        .TmxNextEnabled = False
                    End If
                    .TmxPrevEnabled = False
                End With
                Me.Refresh()
                ' The cursor is reset in Finally so a failing reinit does not leave the wait
                ' cursor showing.
                If _IsToUpdate Then
                    Try
                        Me.Cursor = Cursors.WaitCursor
                        FzgSel.QuavitoInitControl(_GtwAcc, True, False, False)
                    Catch ex As Exception
                    Finally
                        Me.Cursor = Cursors.Default
                    End Try
                End If
                pnlMsg.Visible = True
                Me.FzgSel.Focus()

            Case 2 'Allgemeine Daten
                pnlMsg.Visible = False
                With quavitoMover
                    .TmxNextEnabled = Me.quavitoTab.QuavitoFctnIsEnable(3)
                    .TmxPrevEnabled = True
                End With
                ' With no vehicle data held, the visibility of selector and info control is left
                ' as it was.
                If Not _CrntData Is Nothing Then
                    FzgSel.Visible = False
                    FzgInfo.Visible = True
                    FzgInfo.SetData(_CrntData)
                    Me.Refresh()

                    FzgInfo.Focus()
                End If
            Case 3
                With quavitoMover
                    .TmxNextEnabled = Me.quavitoTab.QuavitoFctnIsEnable(4)
                    .TmxPrevEnabled = True
                End With
            Case 4
                With quavitoMover
                    .TmxNextEnabled = Me.quavitoTab.QuavitoFctnIsEnable(5)
                    .TmxPrevEnabled = True
                End With
            Case 5
                With quavitoMover
                    .TmxNextEnabled = False
                    .TmxPrevEnabled = True
                End With
        End Select

    End Sub



    ''' <summary>
    ''' Creates tabs 1 and 2 with tab 2 disabled, and lays the hidden info control over the
    ''' selector.
    ''' </summary>
    Private Sub ucStdFzg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With Me.quavitoTab
            .ItemWidth = 150
            .AddItem("Fahrzeugauswahl", 1)
            .AddItem("Allgemeine Daten", 2)
            .Text = "Kein Fahrzeug gewählt"
            .QuavitoDisable("2")
        End With
        With FzgInfo
            .Visible = False
            .Location = Me.FzgSel.Location
            .Name = "FzgInfo"
        End With
        Me.Controls.Add(FzgInfo)
    End Sub

    ''' <summary>
    ''' Insets the client rectangle by one pixel per side before drawing with a 2-pixel pen. A
    ''' 200x100 client gives a 198x98 rectangle at (1,1), so the pen, centred on the edge, covers
    ''' pixels 0 to 2 and stays inside.
    ''' </summary>
    Private Sub ucStdFzg_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            Dim R As Rectangle = Me.ClientRectangle

            R.X += 1
            R.Y += 1
            R.Height -= 2
            R.Width -= 2

            Using pn As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(pn, R)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The item's IDint32 picks the case: 0 shows a hint and blocks editing, -1 starts a new
    ''' vehicle, and a positive ID loads that vehicle. Both editable cases jump to tab 2. Other
    ''' negative IDs match no case and change nothing.
    ''' </summary>
    Private Sub FzgSel_QuavitoListSelection(ByVal Sender As Object, ByVal e As QuavitoListSelectionEventArgs) Handles FzgSel.QuavitoListSelection
        Dim SelItem As QuavitoSelectionItem = Nothing
        ' If reading SelectedItem throws, it is treated as no selection.
        Try
            SelItem = e.SelectedItem
        Catch ex As Exception
        End Try
        If SelItem Is Nothing Then
            _FzgDbID = -2
            Me.quavitoMover.TmxNextEnabled = False
            Me.quavitoMover.TmxPrevEnabled = False
            Me.quavitoTab.QuavitoDisable("2")
            Me.quavitoTab.Text = "Kein Fahrzeug zur Bearbeitung gewählt"
            Exit Sub
        End If
        Select Case SelItem.IDint32
            Case Is = 0
                Call QuavitoMsgBox.ShowHint(Me, "Dieses Fahrzeug kann nicht bearbeitet werden!", "Hinweis zur Verarbeitung", ucQuavitoMsg.SymbolMode.Information)
                _FzgDbID = -2
                Me.quavitoMover.TmxNextEnabled = False
                Me.quavitoMover.TmxPrevEnabled = False
                Me.quavitoTab.QuavitoDisable("2")
                Me.quavitoTab.Text = "Kein Fahrzeug zur Bearbeitung gewählt"
            Case Is = -1
                _FzgDbID = -1
                Me.quavitoTab.Text = "Fahrzeugneuanlage"
                Me.quavitoTab.QuavitoDisable("2")
                Me.quavitoTab.QuavitoEnable("1;2")
                Me.quavitoMover.TmxNextEnabled = True
                Me.quavitoMover.TmxPrevEnabled = False
                Me.quavitoTab.QuavitoSetToFunctionID(2)
            Case Is > 0
                _FzgDbID = SelItem.IDint32
                Me.quavitoTab.Text = "Zur Bearbeitung gewählt: " & SelItem.ListLabel
                Me.quavitoTab.QuavitoEnable("1;2")
                Me.quavitoMover.TmxNextEnabled = True
                Me.quavitoMover.TmxPrevEnabled = False
                ' Data is kept only when the call succeeds and has a result. Otherwise it is set
                ' to Nothing, so tab 2 cannot show the previous vehicle.
                If _GtwAcc.GetFzgData(_FzgDbID) Then
                    If _GtwAcc.HasResult Then
                        _CrntData = _GtwAcc.Result
                    Else
                        _CrntData = Nothing
                    End If
                Else
                    _CrntData = Nothing
                End If
                ' The jump happens after _CrntData is set, so the tab handler sees the new data.
                Me.quavitoTab.QuavitoSetToFunctionID(2)

        End Select
    End Sub

    ''' <summary>
    ''' Builds flags keyed by vehicle ID text: 1 for a standstill row, 2 for a message, plus 4 for a
    ''' message with CtrlTypeID 1. For example, vehicle 7 with a standstill and a type-1 message
    ''' gets 1 Or 2 Or 4 = 7.
    ''' </summary>
    Private Sub ReadFzgMsgs(ByRef Coll As Collection)
        Try
            ' Cleared so a reused collection keeps no old flags.
            If Coll Is Nothing Then Coll = New Collection
            Coll.Clear()
            Dim rows As KsMultiRowSetHandler = Nothing
            If _GtwAcc.GetFzgMsgLists() Then
                If _GtwAcc.HasResult Then
                    rows = _GtwAcc.Result
                    _RsFzgBreak = rows(cNMEBETRPAUSE)
                    If _RsFzgBreak Is Nothing Then
                        _RsFzgBreak = New KsDataRowSet
                        _RsFzgBreak.RowSetName = cNMEBETRPAUSE
                    End If
                    _RsFzgMsg = rows(cNMEFZGMSG)
                    If _RsFzgMsg Is Nothing Then
                        _RsFzgMsg = New KsDataRowSet
                        _RsFzgMsg.RowSetName = cNMEFZGMSG
                    End If
                    Dim I As Integer, C As Integer, V As Integer
                    ' Row indices are 1-based. Each standstill row adds its key directly, so a
                    ' second row for the same vehicle makes Collection.Add throw, and the Catch
                    ' then replaces both row sets with empty ones.
                    For I = 1 To _RsFzgBreak.RowCount
                        C = _RsFzgBreak(I)("FzgID").GetInt32()
                        Coll.Add(1, C.ToString)
                    Next I
                    Dim tmp As Integer
                    For I = 1 To _RsFzgMsg.RowCount
                        C = _RsFzgMsg(I)("FzgID").GetInt32()
                        V = 2
                        If _RsFzgMsg(I)("CtrlTypeID").GetInt32() = 1 Then V = V Or 4
                        ' A Collection value cannot be changed in place, so the old flags are ORed
                        ' with the new ones, removed and added again under the same key.
                        If Not Coll.Contains(C.ToString) Then
                            Coll.Add(V, C.ToString)
                        Else
                            tmp = Coll(C.ToString)
                            tmp = tmp Or V
                            Coll.Remove(C.ToString)
                            Coll.Add(tmp, C.ToString)
                        End If
                    Next I
                Else
                    _RsFzgBreak = New KsDataRowSet
                    _RsFzgBreak.RowSetName = cNMEBETRPAUSE
                    _RsFzgMsg = New KsDataRowSet
                    _RsFzgMsg.RowSetName = cNMEFZGMSG
                End If
            Else
                _RsFzgBreak = New KsDataRowSet
                _RsFzgBreak.RowSetName = cNMEBETRPAUSE
                _RsFzgMsg = New KsDataRowSet
                _RsFzgMsg.RowSetName = cNMEFZGMSG
            End If

        Catch ex As Exception
            _RsFzgBreak = New KsDataRowSet
            _RsFzgBreak.RowSetName = cNMEBETRPAUSE
            _RsFzgMsg = New KsDataRowSet
            _RsFzgMsg.RowSetName = cNMEFZGMSG
        End Try
    End Sub

    ''' <summary>
    ''' IDs below 1 hide the control. Otherwise the first matching standstill row, or Nothing if
    ''' none, is passed with the vehicle's TimID; any exception is swallowed.
    ''' </summary>
    Private Sub FindAndSetBreak(ByVal FzgId As Integer)
        Try
            If FzgId < 1 Then
                FzgBreak.Visible = False
            Else
                FzgBreak.TmxInitControl(_GtwAcc)
                FzgBreak.Visible = True
                Dim R As KsDataRow = Nothing
                For I As Integer = 1 To _RsFzgBreak.RowCount
                    If _RsFzgBreak(I)("FzgID").GetInt32() = FzgId Then
                        R = _RsFzgBreak(I)
                        Exit For
                    End If
                Next I
                FzgBreak.SetData(R, FzgId, _GtwAcc.ListOfVehicle2.FindFzgByID(FzgId).TimID)
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' IDs below 1 clear both message controls. Otherwise the first two matching rows, in row
    ''' order, go to FzgMsg1 and FzgMsg2, and the loop stops after the second.
    ''' </summary>
    Private Sub FindAndSetMsg(ByVal FzgID As Integer)
        Try

            If FzgID < 1 Then
                Me.FzgMsg1.SetData(Nothing)
                Me.FzgMsg2.SetData(Nothing)
                Exit Sub
            End If
            Dim yR As KsDataRow
            yR = Nothing
            FzgMsg1.Visible = False
            FzgMsg2.Visible = False
            Dim iCnt As Integer = 0
            For I As Integer = 1 To _RsFzgMsg.RowCount
                If _RsFzgMsg(I)("FzgID").GetInt32() = FzgID Then
                    Dim iIdx As Integer = 0
                    yR = _RsFzgMsg(I)
                    iCnt += 1
                    If iCnt = 1 Then
                        FzgMsg1.QuavitoInitControl(_GtwAcc)
                        FzgMsg1.SetData(yR)
                    ElseIf iCnt = 2 Then
                        FzgMsg2.QuavitoInitControl(_GtwAcc)
                        FzgMsg2.SetData(yR)
                        Exit For
                    End If
                End If

            Next I
        Catch ex As Exception
        End Try

    End Sub


    ''' <summary>
    ''' Uses the first selected item to show the plate label and load its standstill and messages;
    ''' with none marked, -1 hides and clears them.
    ''' </summary>
    Private Sub FzgSel_QuavitoMarkingChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles FzgSel.QuavitoMarkingChanged
        Try
            Dim FzgItem As QuavitoSelectionItem = FzgSel.QuavitoGetSelectedItems()(0)
            If Not FzgItem Is Nothing Then

                lblKennz.Visible = True
                lblKennz.Text = _GtwAcc.ListOfVehicle.FindFzgByID(FzgItem.IDint32).Kennz
                FindAndSetBreak(FzgItem.IDint32)
                FindAndSetMsg(FzgItem.IDint32)
            Else
                lblKennz.Visible = False
                FindAndSetBreak(-1)
                FindAndSetMsg(-1)
            End If
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Shared by the three detail controls: rereads the lists so the selector flags reflect the
    ''' saved change, then redraws the details for the marked vehicle the same way the marking
    ''' handler does.
    ''' </summary>
    Private Sub FzgBreak_QuavitoDataWritten(ByVal sender As Object, ByVal e As System.EventArgs) Handles FzgBreak.TmxDataWritten, FzgMsg2.QuavitoDataWritten, FzgMsg1.QuavitoDataWritten
        Try
            Dim Coll As Collection = Nothing
            ReadFzgMsgs(Coll)
            FzgSel.FillAddData(Coll)
            Dim FzgItem As QuavitoSelectionItem = FzgSel.QuavitoGetSelectedItems()(0)
            If Not FzgItem Is Nothing Then

                lblKennz.Visible = True
                lblKennz.Text = _GtwAcc.ListOfVehicle.FindFzgByID(FzgItem.IDint32).Kennz
                FindAndSetBreak(FzgItem.IDint32)
                FindAndSetMsg(FzgItem.IDint32)
            Else
                lblKennz.Visible = False
                FindAndSetBreak(-1)
                FindAndSetMsg(-1)
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
