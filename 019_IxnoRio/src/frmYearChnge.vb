' Presents a year picker that lists every year from next year down to 2010, each with a status
' derived from the current calendar year, and returns the chosen year through QuavitoNewYear. The
' caller presets QuavitoNewYear, calls QuavitoInitialize to build the columns and rows, shows the
' form, and reads QuavitoNewYear after an OK result. Return and Escape act as the OK and Cancel
' buttons.
Imports Weltenor.Common.Gui

Public Class frmYearChnge

    ''' <summary>
    ''' Until QuavitoNewYear is set, the dialog preselects and returns the calendar year at
    ''' construction time.
    ''' </summary>
    Private _CrntYear As Integer = Now.Year

    Friend Property QuavitoNewYear() As Integer
        Get
            Return _CrntYear
        End Get
        Set(ByVal Value As Integer)
            _CrntYear = Value
        End Set
    End Property

    ''' <summary>
    ''' The argument only fills lblYear. FillList preselects by QuavitoNewYear, so set that
    ''' property before this call. Headers and rows are appended, not replaced, so call this once
    ''' per instance.
    ''' </summary>
    Friend Sub QuavitoInitialize( _
                    ByVal CrntYear As Integer)

        Me.BackColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlWindowBackground
        Me.lblYear.Text = CrntYear.ToString
        Me.BackColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlWindowBackground
        Dim hdr = New Weltenor.Common.Gui.QuavitoCcListColumn
        With hdr
            .ColumnWidth = 70
            .ColumnName = "year"
            .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.quavitoTypeText
            .HeaderAlignment = ContentAlignment.MiddleLeft
            .RowAlignment = ContentAlignment.MiddleLeft
            .HeaderFont = Me.Font
            .Text = "Jahr"
            .ColumnChecked = False
        End With
        Me.lstYear.Headers.Add(hdr)
        hdr = New Weltenor.Common.Gui.QuavitoCcListColumn
        With hdr
            ' The status column takes whatever client width remains after the 70-pixel year
            ' column, so the two columns together span the list exactly.
            .ColumnWidth = Me.lstYear.ClientRectangle.Width - 70
            .ColumnName = "state"
            .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.quavitoTypeText
            .HeaderAlignment = ContentAlignment.MiddleLeft
            .RowAlignment = ContentAlignment.MiddleLeft
            .HeaderFont = Me.Font
            .Text = "Status"
            .ColumnChecked = False
        End With
        Me.lstYear.Headers.Add(hdr)
        Me.FillList()
    End Sub

    Private Sub frmYearChnge_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        Select Case e.KeyCode

            Case Keys.Return
                ' Routing the key through the button's own click path makes Return apply the same
                ' selection logic as a mouse click on OK.
                Me.btnOK.QuavitoClickExtern()
                e.Handled = True

            Case Keys.Escape
                Me.btnCancel.QuavitoClickExtern()
                e.Handled = True

            Case Else

        End Select
    End Sub

    Private Sub frmYearChnge_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlWindowBackground
        ' Only the form's direct children are checked, so labels inside nested containers are not
        ' recolored. Labels that already share the form's background keep their colors, and all
        ' other labels get the display scheme.
        For Each c As Control In Me.Controls
            If TypeOf c Is Label Then
                If c.BackColor <> Me.BackColor Then
                    c.ForeColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlLabelDisplFore
                    c.BackColor = Weltenor.Common.Gui.quavitoGuiColors.CtrlLabelDisplBack
                End If
            End If
        Next
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel leaves _CrntYear untouched, so QuavitoNewYear still returns the preset year or
        ' the year at construction time.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        ' Without a selection, the result falls back to the current calendar year rather than to
        ' the value QuavitoNewYear held before.
        If Me.lstYear.SelectedIndex = -1 Then
            _CrntYear = Now.Year
        Else
            ' Column 0 holds the four-digit year text added by FillList, which is converted back
            ' to Integer on assignment.
            _CrntYear = Me.lstYear.SelectedRow.ListItem(0).Value
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub FillList()

        ' The loop counts down so the newest year comes first. In 2025 it adds 17 rows, from 2026
        ' down to 2010.
        For iY As Integer = Now.Year + 1 To 2010 Step -1
            Dim r = Me.lstYear.Rows.Add
            r.Add(iY.ToString("0000"))
            ' The status comes only from comparing each year with the current calendar year: past
            ' years read as closed, the current year as in progress, and next year as not yet
            ' created.
            Select Case iY
                Case Is < Now.Year
                    r.Add("abgeschlossen")
                Case Is = Now.Year
                    r.Add("in Bearbeitung")
                Case Is > Now.Year
                    r.Add("noch nicht angelegt")
            End Select
        Next

        ' Selects the first row whose year equals _CrntYear. A year outside the listed range
        ' selects nothing, and OK then returns the current year.
        For i As Integer = 0 To Me.lstYear.Rows.Count - 1
            If _CrntYear = Me.lstYear.Rows(i).ListItem(0).Value Then
                Me.lstYear.SelectedIndex = i
                Exit For
            End If
        Next
        Me.lstYear.Refresh()
    End Sub
End Class
