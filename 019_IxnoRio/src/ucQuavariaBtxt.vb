' A user control that lists preset booking texts fetched through a gateway, loads a double-clicked
' entry into edit fields, and saves or deletes that entry back through the same gateway. Shared
' state ties the handlers together: _GtwAcc is the data source, _CnrtBtxt is the entry being
' edited, and _IsIntern marks checkbox changes made by code rather than by the user. After a save
' or delete, the list is reloaded and the editor is reset, so each edit starts either from a fresh
' item or from the next double-clicked row.
Imports Weltenor.Common
Imports Weltenor.Common.Gui

''' <summary>
''' Panel for preset booking texts. Call QuavitoInitControl before use, because the list, the
''' account lookup and saving all go through the gateway it stores.
''' </summary>
Public Class ucQuavariaBtxt
    ''' <summary>
    ''' FillList, the double-click handler, txtKto_Validated and the save handler all call through
    ''' this field, so none of them can run before QuavitoInitControl has set it.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region " property"
    ''' <summary>
    ''' Holds the entry being edited. It starts as a new item, is replaced by the double-clicked
    ''' row's Tag, and is replaced again by Clear after each save or delete.
    ''' </summary>
    Private _CnrtBtxt As New Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaBtxtItem

#End Region
#Region " internal properties "
    ''' <summary>
    ''' True while code, not the user, resets the checkboxes. The CheckChanged handler then skips
    ''' its radio-group logic for those changes.
    ''' </summary>
    Private _IsIntern As Boolean = False
#End Region

    ''' <summary>
    ''' Builds four columns in a fixed order: NR, Text, Ktnr, KtBez. FillList adds cells to each row
    ''' in that same order, so reordering the columns here means reordering the cells there.
    ''' </summary>
    Private Sub InitList()
        Dim mCol As QuavitoCcListColumn
        Try
            ' Columns are added only when none exist yet. This keeps repeated QuavitoInitControl
            ' calls from adding duplicate columns.
            If lvwSel.Headers.Count = 0 Then
                With lvwSel
                    .ItemHeight = 20
                    .WithMouseHover = False
                    mCol = New QuavitoCcListColumn
                    With mCol
                        .ColumnWidth = 120
                        .ColumnName = "NR"
                        .ColumnDataType = quavitoCciListDataTypes.quavitoCciTypInt32
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .ColumnChecked = False
                        .Text = "Textnummer"
                        ' Shows at least one digit, so ID 0 displays as "0" and ID 42 as "42".
                        .DataFormat = "#####0"
                    End With
                    .Headers.Add(mCol)
                    mCol = New QuavitoCcListColumn
                    With mCol
                        .ColumnWidth = 450
                        .ColumnName = "Text"
                        .ColumnDataType = quavitoCciListDataTypes.quavitoCciTypString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Buchungstext"
                    End With
                    .Headers.Add(mCol)
                    mCol = New QuavitoCcListColumn
                    With mCol
                        .ColumnWidth = 120
                        .ColumnName = "Ktnr"
                        .ColumnDataType = quavitoCciListDataTypes.quavitoCciTypString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Kontonummer"
                    End With
                    .Headers.Add(mCol)
                    mCol = New QuavitoCcListColumn
                    With mCol
                        .ColumnWidth = 230
                        .ColumnName = "KtBez"
                        .ColumnDataType = quavitoCciListDataTypes.quavitoCciTypString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Kontobezeichnung"
                    End With
                    .Headers.Add(mCol)
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The gateway is stored first because FillList queries it; columns must exist before FillList
    ''' adds cells. Returns False only when one of these steps throws.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            InitList()
            FillList()
            Me.Refresh()
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function

    ''' <summary>
    ''' Only direct child controls are recoloured; checkboxes nested inside containers are not
    ''' reached by this loop.
    ''' </summary>
    Private Sub ucQuavariaManKmpl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim cCtl As Control
        For Each cCtl In Me.Controls
            If TypeOf cCtl Is ccQuavitoCheck Then
                cCtl.BackColor = Me.BackColor
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch on every call. Each row's Tag keeps its item, which the
    ''' double-click handler later loads back into the editor.
    ''' </summary>
    Private Sub FillList()
        Dim oColl As DataAcc.DataTransportClasses.Kasse.TmxQuavariaBtxtItemCol
        Dim ni As QuavitoCcListItem
        Dim ir As QuavitoCcListRow
        Dim cSr As DataAcc.DataTransportClasses.Kasse.TmxQuavariaBtxtItem
        With lvwSel
            ir = Nothing
            ni = Nothing
            .Rows.Clear()
            oColl = Nothing
            ' If the call fails, or succeeds with no result, an empty collection is used, so the
            ' list ends up empty rather than keeping stale rows.
            If _GtwAcc.QuavariaGetBtxtList Then
                If _GtwAcc.HasResult Then
                    oColl = _GtwAcc.Result
                Else
                    oColl = New DataAcc.DataTransportClasses.Kasse.TmxQuavariaBtxtItemCol
                End If
            Else
                oColl = New DataAcc.DataTransportClasses.Kasse.TmxQuavariaBtxtItemCol
            End If
            For Each cSr In oColl
                ir = lvwSel.Rows.Add
                ir.Tag = cSr
                ir.Add(cSr.ID)
                ir.Add(cSr.BText)
                ' Entries without an account show blank account cells, e.g. KtoID 0 gives "" and
                ' "" instead of the number and name.
                If cSr.KtoID < 1 Then
                    ir.Add("")
                    ir.Add("")
                Else
                    ir.Add(cSr.KtoNr.ToString)
                    ir.Add(cSr.KtoBez)
                End If
            Next
            .Refresh()
        End With
    End Sub
    Private Sub btnQuavito_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuavitoOk.Click, btnQuavitoDel.Click
    End Sub

    ''' <summary>
    ''' Resets the editor to a new-entry state. CcQuavitoCheck1 is unchecked too. A new _CnrtBtxt
    ''' means the next save starts from an empty item, not from the last one edited.
    ''' </summary>
    Private Sub Clear()
        Dim ctl As Control
        txtNr.Value = 0
        txtBTxt.Text = ""
        txtEinn.Value = 0
        txtAusg.Value = 0
        txtMwst.Value = 0
        txtKto.Value = 0
        txtKto.Tag = Nothing
        lblKtoInfo.Text = "Kein Konto"
        _IsIntern = True
        For Each ctl In Me.Controls
            If TypeOf ctl Is ccQuavitoCheck Then
                CType(ctl, ccQuavitoCheck).Checked = False
            End If
        Next
        _IsIntern = False
        _CnrtBtxt = New DataAcc.DataTransportClasses.Kasse.TmxQuavariaBtxtItem
        txtNr.Focus()

    End Sub

    ''' <summary>
    ''' Copies the row's item into the edit fields. The account is looked up by its ID in the
    ''' gateway's cash account list. If the ID is set but not found, e.g. KtoID 5 missing from the
    ''' list, txtKto becomes 0 with no Tag, so a following save writes KtoID 0.
    ''' </summary>
    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Try
            Dim ktoItem As DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto
            Dim ctl As Control
            If Not e.Row.Tag Is Nothing Then
                _CnrtBtxt = e.Row.Tag
                With _CnrtBtxt
                    txtNr.Value = .ID
                    txtBTxt.Text = .BText
                    txtAusg.Value = .Ausgang
                    txtEinn.Value = .Eingang
                    txtMwst.Value = .MwStSatz
                    If .KtoID > 0 Then
                        ktoItem = _GtwAcc.ListCashAccnts.GetKontoByID(.KtoID)
                        If ktoItem Is Nothing Then
                            lblKtoInfo.Text = "nicht gefunden!"
                            txtKto.Value = 0
                            txtKto.Tag = Nothing
                        Else
                            lblKtoInfo.Text = ktoItem.KtoBez
                            txtKto.Value = ktoItem.KtoNr
                            txtKto.Tag = ktoItem
                        End If
                    Else
                        txtKto.Value = 0
                        txtKto.Tag = Nothing
                        lblKtoInfo.Text = "Kein Konto"
                    End If
                    ' All boxes are cleared first under the guard. The one box chosen by FokusFeld
                    ' is then set outside the guard, so the group handler still runs for it. A
                    ' FokusFeld of 0, or any value outside 1 to 7, leaves every box unchecked.
                    _IsIntern = True
                    For Each ctl In Me.Controls
                        If TypeOf ctl Is ccQuavitoCheck Then
                            CType(ctl, ccQuavitoCheck).Checked = False
                        End If
                    Next
                    _IsIntern = False
                    Select Case .FokusFeld
                        Case 1 : CcQuavitoCheck2.Checked = True
                        Case 2 : CcQuavitoCheck3.Checked = True
                        Case 3 : CcQuavitoCheck4.Checked = True
                        Case 4 : CcQuavitoCheck5.Checked = True
                        Case 5 : CcQuavitoCheck6.Checked = True
                        Case 6 : CcQuavitoCheck7.Checked = True
                        Case 7 : CcQuavitoCheck8.Checked = True
                    End Select
                    txtBTxt.Focus()
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CcQuavitoChk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CcQuavitoCheck8.Click, CcQuavitoCheck7.Click, CcQuavitoCheck6.Click, CcQuavitoCheck5.Click, CcQuavitoCheck4.Click, CcQuavitoCheck3.Click, CcQuavitoCheck2.Click
    End Sub

    ''' <summary>
    ''' Makes CcQuavitoCheck2 to CcQuavitoCheck8 behave like a radio group: checking one unchecks
    ''' all others. Unchecking a box leaves the rest alone, so no box being checked is a valid
    ''' state.
    ''' </summary>
    Private Sub CcQuavitoCheck2_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles CcQuavitoCheck8.QuavitoCheckChanged, CcQuavitoCheck7.QuavitoCheckChanged, CcQuavitoCheck6.QuavitoCheckChanged, CcQuavitoCheck5.QuavitoCheckChanged, CcQuavitoCheck4.QuavitoCheckChanged, CcQuavitoCheck3.QuavitoCheckChanged, CcQuavitoCheck2.QuavitoCheckChanged
        Dim ctl As Control
        Try
            ' Unchecking the other boxes raises this handler again once for each. Those calls act
            ' only when their own box is checked, so they change nothing.
            If Not _IsIntern Then
                _IsIntern = True
                With CType(Sender, ccQuavitoCheck)
                    If .Checked Then
                        For Each ctl In Me.Controls
                            ' CcQuavitoCheck1 is not part of the focus group and keeps its own
                            ' state.
                            If Not ctl.Equals(CcQuavitoCheck1) And Not ctl.Equals(CType(Sender, ccQuavitoCheck)) Then
                                If TypeOf ctl Is ccQuavitoCheck Then
                                    CType(ctl, ccQuavitoCheck).Checked = False
                                End If
                            End If
                        Next
                    End If
                End With
            End If
        Catch ex As Exception

        Finally
            _IsIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the typed account number to an account object kept in txtKto.Tag, which is what the
    ''' save handler reads. A number found in the list is accepted directly. A number not found,
    ''' e.g. 123, opens FrmKtoSel pre-filled with 123. A value of 0 or less opens the dialog at
    ''' once.
    ''' </summary>
    Private Sub txtKto_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtKto.Validated
        Dim ktItem As DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto = Nothing
        Dim ownForm As FrmKtoSel
        Dim ownForm2 As FrmKtoSel
        If txtKto.Value > 0 Then
            ktItem = _GtwAcc.ListCashAccnts.GetKontoByKtoNr(txtKto.Value)
            If ktItem Is Nothing Then
                ownForm = New FrmKtoSel
                ownForm.QuavitoShowDialog(Me, _GtwAcc.ListCashAccnts, txtKto.Value)
                ' Cancelling the dialog clears both the number and the Tag, so no account is saved
                ' for this entry.
                If ownForm.DialogResult = DialogResult.OK Then
                    txtKto.Value = ownForm.QuavitoKtoResult.KtoNr
                    txtKto.Tag = ownForm.QuavitoKtoResult
                    lblKtoInfo.Text = ownForm.QuavitoKtoResult.KtoBez
                Else
                    txtKto.Value = 0
                    txtKto.Tag = Nothing
                    lblKtoInfo.Text = "kein Konto!"
                End If
            Else
                txtKto.Value = ktItem.KtoNr
                txtKto.Tag = ktItem
                lblKtoInfo.Text = ktItem.KtoBez
            End If
        Else
            ownForm2 = New FrmKtoSel
            ownForm2.QuavitoShowDialog(Me, _GtwAcc.ListCashAccnts, txtKto.Value)
            If ownForm2.DialogResult = Windows.Forms.DialogResult.OK Then
                txtKto.Value = ownForm2.QuavitoKtoResult.KtoNr
                txtKto.Tag = ownForm2.QuavitoKtoResult
                lblKtoInfo.Text = ownForm2.QuavitoKtoResult.KtoBez
            Else
                txtKto.Value = 0
                txtKto.Tag = Nothing
                lblKtoInfo.Text = "kein Konto!"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles both buttons. OK copies the edit fields into _CnrtBtxt. Delete only marks the
    ''' current item with IsToDel and does not copy the fields. Either way, the item then goes to
    ''' the gateway.
    ''' </summary>
    Private Sub btnQuavitoDel_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnQuavitoOk.QuavitoCtrlEvent, btnQuavitoDel.QuavitoCtrlEvent
        Dim ktoItem As DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto
        ' _CnrtBtxt must not be Nothing here, because the property assignments below write into
        ' it.
        If _CnrtBtxt Is Nothing Then _CnrtBtxt = New DataAcc.DataTransportClasses.Kasse.TmxQuavariaBtxtItem
        If Sender.Equals(btnQuavitoOk) Then
            With _CnrtBtxt
                .ID = txtNr.Value
                .BText = txtBTxt.Text
                .Eingang = txtEinn.Value
                .Ausgang = txtAusg.Value
                .MwStSatz = txtMwst.Value
                ' The account comes from txtKto.Tag, not txtKto.Value, so a typed number counts
                ' only once validation has stored the matching account object.
                If Not txtKto.Tag Is Nothing Then
                    ktoItem = txtKto.Tag
                    .KtoID = ktoItem.ID
                    .KtoNr = ktoItem.KtoNr
                    .KtoBez = ktoItem.KtoBez
                Else
                    .KtoID = 0
                    .KtoNr = 0
                    .KtoBez = String.Empty
                End If
                ' FokusFeld 0 means no focus box. Values 1 to 7 map to CcQuavitoCheck2 to
                ' CcQuavitoCheck8, the same mapping the double-click handler reads back. If more
                ' than one box is checked, the first in this chain wins.
                .FokusFeld = 0
                If True = CcQuavitoCheck2.Checked Then
                    .FokusFeld = 1
                ElseIf True = CcQuavitoCheck3.Checked Then
                    .FokusFeld = 2
                ElseIf True = CcQuavitoCheck4.Checked Then
                    .FokusFeld = 3
                ElseIf True = CcQuavitoCheck5.Checked Then
                    .FokusFeld = 4
                ElseIf True = CcQuavitoCheck6.Checked Then
                    .FokusFeld = 5
                ElseIf True = CcQuavitoCheck7.Checked Then
                    .FokusFeld = 6
                ElseIf True = CcQuavitoCheck8.Checked Then
                    .FokusFeld = 7
                End If
            End With
        Else
            _CnrtBtxt.IsToDel = True
        End If
        ' The order is save, then reload the list so it shows the gateway's current data, then
        ' reset the editor to a fresh item.
        _GtwAcc.QuavariaEditBkTxtItem(_CnrtBtxt)
        FillList()
        Clear()
    End Sub
End Class
