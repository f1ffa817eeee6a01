Partial Public Class ucStdPers

    ''' <summary>
    ''' The selection and data pages stand below the driver label, 8 pixels under it.
    ''' </summary>
    Private Sub ucStdPers_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        _BaseLocation = New Point(lblFhr.Left, lblFhr.Top + lblFhr.Height + 8)
    End Sub

End Class
