Partial Public Class ucFhrAbr

    ''' <summary>
    ''' The pages of the account (person, shifts, bookings …) all stand just below the tab bar.
    ''' </summary>
    Private Sub ucFhrAbr_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        _BaseLocation = New System.Drawing.Point(tmxStep.Left, tmxStep.Top + tmxStep.Height)
    End Sub

End Class
