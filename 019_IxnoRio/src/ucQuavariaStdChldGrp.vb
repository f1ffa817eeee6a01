''' <summary>
''' Keeps the list view's two columns filling its client width, recomputed on resize and whenever a
''' column width changes: the first stays at 100 pixels and the second takes the rest.
''' </summary>
Public Class ucQuavariaStdChldGrp

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Private _IsInternal As Boolean = False
    Private Sub ListView1_ColumnWidthChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles ListView1.ColumnWidthChanged
        ' Setting widths below raises ColumnWidthChanged again, so the flag stops that recursion.
        If _IsInternal Then Exit Sub
        Try
            _IsInternal = True
            Me.GrpNr.Width = 100
            ' A client width of 400 gives the second column 300.
            Me.GrpBex.Width = ListView1.ClientSize.Width - Me.GrpNr.Width
        Finally
            _IsInternal = False
        End Try
    End Sub

    Private Sub ListView1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.Resize
        Try
            _IsInternal = True
            Me.GrpNr.Width = 100
            Me.GrpBex.Width = ListView1.ClientSize.Width - Me.GrpNr.Width
        Finally
            _IsInternal = False
        End Try
    End Sub
End Class
