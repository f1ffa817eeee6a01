Public Class frmMoin

    ''' <summary>
    ''' Cleared after the first activation so the label is built only once, though Activated fires
    ''' whenever the form regains focus.
    ''' </summary>
    Dim _FirstCall As Boolean = True

#Region "Window Events"

    ''' <summary>
    ''' Form Activated Event
    ''' </summary>
    Private Sub frmMoin_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        If _FirstCall = True Then
            ' ToString(4) gives all four version fields, such as 1.2.0.0.
            Label2.Text = _
                "Version: " & Me.GetType.Assembly.GetName.Version.ToString(4) & vbCrLf & _
                Chr(169) & " 2011 by weltenor"

            Label2.Refresh()

            _FirstCall = False
            Me.Refresh()

        End If
    End Sub

    Private Sub frmMoin_Shown(sender As Object, e As EventArgs) Handles Me.Shown
    End Sub

#End Region

End Class
