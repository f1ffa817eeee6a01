' Shows a list of the twelve months, then four quarters, two half-years and the whole year, each
' row tagged with a period number from 1 to 19. The list is filled when the control loads, and the
' current month is preselected. On each resize the list stretches to the bottom of the control,
' and its single column fills the data area. Marking changes in the list are passed on as this
' control's own event.
Imports Weltenor.Common.Gui

''' <summary>
''' Auswahl eines Monates
''' </summary>
Friend Class ucMonAusw


    ''' <summary>
    ''' Raised with this control as sender but with the list's own event args, so handlers get the
    ''' row data of lvwSel.
    ''' </summary>
    Friend Event QuavitoMarkingChanged As Weltenor.Common.Gui.QuavitoCcListRowEventHandler

    Friend Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Initialisierungen erst nach dem InitializeComponent()-Aufruf vornehmen.
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub

    Private Sub ucMonAusw_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim Zeile As QuavitoCcListRow

        ' ListView
        With Me.lvwSel
            ' One unsorted text column, so rows stay in the insertion order that matches their
            ' tags. Width 90 only holds until the first resize.
            .Headers.Add(New QuavitoCcListColumn With {.ColumnWidth = 90, .ColumnName = "Zeitr", _
                .ColumnDataType = quavitoCciListDataTypes.Text, .HeaderAlignment = ContentAlignment.MiddleLeft, _
                .RowAlignment = ContentAlignment.MiddleLeft, .HeaderFont = Me.Font, _
                .Text = "", .ColumnChecked = False, .SortMode = QuavitoCcListSortMode.NoSort})

            Zeile = Nothing
            ' Tag is the period number: 1 to 12 are months, 13 to 16 quarters, 17 and 18
            ' half-years, 19 the full year.
            Zeile = .Rows.Add : Zeile.Add("Januar") : Zeile.Tag = 1
            Zeile = .Rows.Add : Zeile.Add("Februar") : Zeile.Tag = 2
            Zeile = .Rows.Add : Zeile.Add("März") : Zeile.Tag = 3
            Zeile = .Rows.Add : Zeile.Add("April") : Zeile.Tag = 4
            Zeile = .Rows.Add : Zeile.Add("Mai") : Zeile.Tag = 5
            Zeile = .Rows.Add : Zeile.Add("Juni") : Zeile.Tag = 6
            Zeile = .Rows.Add : Zeile.Add("Juli") : Zeile.Tag = 7
            Zeile = .Rows.Add : Zeile.Add("August") : Zeile.Tag = 8
            Zeile = .Rows.Add : Zeile.Add("September") : Zeile.Tag = 9
            Zeile = .Rows.Add : Zeile.Add("Oktober") : Zeile.Tag = 10
            Zeile = .Rows.Add : Zeile.Add("November") : Zeile.Tag = 11
            Zeile = .Rows.Add : Zeile.Add("Dezember") : Zeile.Tag = 12
            Zeile = .Rows.Add : Zeile.Add("Erstes Quartal") : Zeile.Tag = 13
            Zeile = .Rows.Add : Zeile.Add("Zweites Quartal") : Zeile.Tag = 14
            Zeile = .Rows.Add : Zeile.Add("Drittes Quartal") : Zeile.Tag = 15
            Zeile = .Rows.Add : Zeile.Add("Viertes Quartal") : Zeile.Tag = 16
            Zeile = .Rows.Add : Zeile.Add("Erstes Halbjahr") : Zeile.Tag = 17
            Zeile = .Rows.Add : Zeile.Add("Zweites Halbjahr") : Zeile.Tag = 18
            Zeile = .Rows.Add : Zeile.Add("Komplettes Jahr") : Zeile.Tag = 19

            ' Months fill rows 0 to 11, so in March Now.Month is 3, which selects index 2, the
            ' "März" row.
            Me.lvwSel.DisplayedRows.SelectedIndex = Now.Month - 1
        End With
    End Sub

    ''' <summary>
    ''' Liefert bzw. setzt den Text des Steuereinelementes
    ''' </summary>
    <System.ComponentModel.Browsable(True), _
         System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Visible)> _
    Public Overrides Property Text() As String
        Get
            Return MyBase.Text
        End Get
        Set(ByVal value As String)
            MyBase.Text = value
            ' The list gets the value that was just stored in the base control.
            Me.lvwSel.Text = MyBase.Text
            Me.Refresh()
        End Set
    End Property
    Private Sub ucPersSel_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            ' The list keeps its top edge and ends at the bottom of the client area, e.g. client
            ' height 300 and top 20 give 280.
            Me.lvwSel.Height = Me.ClientSize.Height - Me.lvwSel.Top
            With Me.lvwSel
                .Headers(0).ColumnWidth = .DataRectangle.Width
            End With
            Me.lvwSel.Redraw()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lvwSel_QuavitoMarkingChanged(ByVal Sender As System.Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoMarkingChanged
        RaiseEvent QuavitoMarkingChanged(Me, e)
    End Sub

End Class
