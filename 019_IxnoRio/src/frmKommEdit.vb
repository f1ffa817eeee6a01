' Dialog for editing one communication entry: its type, data text, name and visibility flag.
' QuavitoInitCtrl fills the type list from the gateway's CommTypeList and should run before
' QuavitoSetData, which selects the row whose type ID matches the entry and copies its fields into
' the controls. After the dialog closes, QuavitoGetData writes the controls back into the same
' item, and the caller reads it through QuavitoComm. The buttons only set DialogResult, so the
' caller decides what to save or delete.
Option Strict On
Option Explicit On


Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Weltenor.Common.Gui

Public Class frmKommEdit
    Private _GtwAcc As QuavitoGateWayAccess
    Private _Komm As QuavitoCommItem

    Friend Function QuavitoInitCtrl(ByVal GtwAcc As QuavitoGateWayAccess, _
                                ByVal Comm As QuavitoCommItem _
                               ) As Boolean

        ' Any exception while filling the list is swallowed and reported to the caller as False.
        Try
            _GtwAcc = GtwAcc

            InitLists()
            Dim R As QuavitoCcListRow = Nothing
            Dim T As QuavitoSelectionItem

            ' Old rows are cleared first, so repeated initialisation does not duplicate the types.
            cmbType.Rows.Clear()
            For Each T In _GtwAcc.CommTypeList
                R = cmbType.Rows.Add()
                R.Add(T.ListLabel)
                R.Tag = T
            Next
            cmbType.SelectedIndex = 0
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Friend ReadOnly Property QuavitoComm() As QuavitoCommItem
        Get
            Return _Komm
        End Get
    End Property

    Friend Sub QuavitoSetData(ByVal Comm As QuavitoCommItem)
        ' A Nothing argument starts a new entry, so QuavitoComm is not Nothing afterwards.
        If Comm Is Nothing Then
            _Komm = New QuavitoCommItem
        Else
            _Komm = Comm
        End If

        Dim R As QuavitoCcListRow
        ' If no row's ID matches, the previous selection stays, normally the first row set during
        ' initialisation. A row whose Tag cannot be cast is skipped by the empty Catch.
        For Each R In cmbType.Rows
            Try
                Dim T As QuavitoSelectionItem = CType(R.Tag, QuavitoSelectionItem)
                If T.IDint32 = _Komm.CommTypeID Then
                    cmbType.SelectedIndex = R.Index
                    Exit For
                End If
            Catch ex As Exception
                'Ignore any errors
            End Try
        Next
        txtData.Text = _Komm.CommData
        txtBez.Text = _Komm.EntryName
        chkFree.Checked = _Komm.QuavitoVisibleFlagSet(QuavitoFlagType.CommVisFlag)
    End Sub

    Friend Sub QuavitoGetData()
        ' Without a prior QuavitoSetData call, the form's values go into a fresh item.
        If _Komm Is Nothing Then
            _Komm = New QuavitoCommItem
        End If

        _Komm.EntryName = txtBez.Text
        _Komm.CommData = txtData.Text
        ' Type ID and label come from the row Tag set in QuavitoInitCtrl, so a row must be
        ' selected here.
        _Komm.CommTypeID = CType(cmbType.SelectedRow.Tag, QuavitoSelectionItem).IDint32
        _Komm.CommTypeBez = CType(cmbType.SelectedRow.Tag, QuavitoSelectionItem).ListLabel
        _Komm.QuavitoVisibleFlagSet(QuavitoFlagType.CommVisFlag) = chkFree.Checked
    End Sub

    Friend Sub Clear()
        ' Only the controls are reset; the item held in _Komm keeps its values until
        ' QuavitoGetData runs.
        cmbType.SelectedIndex = 0
        txtBez.Text = String.Empty
        txtData.Text = String.Empty
        chkFree.Checked = False
        cmbType.Focus()
    End Sub

    Private Sub InitLists()
        ' The single column is added only once, so calling QuavitoInitCtrl again does not stack
        ' headers.
        If cmbType.Headers.Count = 0 Then
            With cmbType
                Dim C As QuavitoCcListColumn
                C = New QuavitoCcListColumn
                With C
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.listcitext
                    .ColumnName = "List"
                    ' For a list 200 pixels wide the column gets 180.
                    .ColumnWidth = cmbType.Width - 20
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                End With
                .Headers.Add(C)
            End With
        End If
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Setting DialogResult on a form shown with ShowDialog closes it and hands this value to
        ' the caller.
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        ' No is the caller's signal to delete the entry.
        DialogResult = Windows.Forms.DialogResult.No
    End Sub

    Private Sub frmKommEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BackColor = quavitoGuiColors.CtrlWindowBackground
        chkFree.BackColor = BackColor
    End Sub

    Private Sub frmKommEdit_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            ' The rectangle is moved in by 1 and shrunk by 2 so the 2-pixel border stays inside
            ' the client area, e.g. a 300x200 client gives a 298x198 rectangle at (1,1).
            Dim R As Rectangle = ClientRectangle
            R.X += 1
            R.Y += 1
            R.Height -= 2
            R.Width -= 2

            Using P As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(P, R)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refresh repaints the form, which redraws the border drawn in the Paint handler.
    ''' </summary>
    Private Sub cmbType_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbType.LostFocus
        Refresh()
    End Sub
End Class
