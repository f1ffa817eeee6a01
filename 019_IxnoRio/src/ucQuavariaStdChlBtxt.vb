''' <summary>
''' Keeps the ListView's two columns filling its client width whenever it resizes or a column is
''' dragged, with GrpNr fixed at 100 pixels and GrpBex taking the rest.
''' </summary>
Public Class ucQuavariaStdChlBtxt
    ''' <summary>
    ''' Set while widths are changed here, so the ColumnWidthChanged events those changes raise are
    ''' ignored instead of recursing.
    ''' </summary>
    Private _IsInternal As Boolean = False
    Private Sub ListView1_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles ListView1.ColumnWidthChanged
        If Not _IsInternal Then
            Try
                _IsInternal = True

                Me.GrpNr.Width = 100
                ' A 350-pixel client width gives GrpBex 250.
                Me.GrpBex.Width = Me.ListView1.ClientSize.Width - Me.GrpNr.Width

            Finally
                _IsInternal = False
            End Try
        End If
    End Sub
    Private Sub ListView1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.Resize
        Try
            ' Setting the flag here keeps these width changes from rerunning the
            ' ColumnWidthChanged handler.
            _IsInternal = True

            Me.GrpNr.Width = 100
            Me.GrpBex.Width = Me.ListView1.ClientSize.Width - Me.GrpNr.Width

        Finally
            _IsInternal = False
        End Try
    End Sub
End Class
