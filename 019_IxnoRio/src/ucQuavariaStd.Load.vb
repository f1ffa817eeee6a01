Partial Public Class ucQuavariaStd

    ''' <summary>
    ''' The group, account and text views stand below the stepper, 9 pixels under it.
    ''' </summary>
    Private Sub ucQuavariaStd_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        _BaseLocation = New Point(quavitoStpp.Left, quavitoStpp.Top + quavitoStpp.Height + 9)
    End Sub

End Class
