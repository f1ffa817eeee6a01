' On load, gives each ccQuavitoCheck placed directly on this control or directly inside Panel1 the
' control's own background colour.
Imports Weltenor.Common.Gui

Public Class ucChldPersLohn
    Private Sub ucChldPersLohn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            For Each ctl As Control In Controls()
                If TypeOf ctl Is ccQuavitoCheck Then
                    ctl.BackColor = Me.BackColor
                End If
            Next

            ' Controls() holds only direct children, so checks inside Panel1 need this second
            ' pass.
            For Each ctl As Control In Panel1.Controls()
                If TypeOf ctl Is ccQuavitoCheck Then
                    ctl.BackColor = Me.BackColor
                End If
            Next

        Catch ex As Exception

        End Try
    End Sub

End Class
