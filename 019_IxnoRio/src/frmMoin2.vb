Public Class frmMoin2

    Dim _FirstCall As Boolean = True
    Private _Splash As System.Drawing.Image = My.Resources.splashscreen_A_04

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.DoubleBuffered = True
        ' This is set after InitializeComponent, so it overrides the designer size.
        Me.Size = New System.Drawing.Size(675, 413)
    End Sub

#Region "Window Events"

    ''' <summary>
    ''' Form Activated Event
    ''' </summary>
    Private Sub frmMoin_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Activated fires every time the form regains focus, so the flag limits the label setup to
        ' the first time.
        If _FirstCall = True Then
            Label2.Text = _
                "Version: " & Me.GetType.Assembly.GetName.Version.ToString(4) & vbCrLf & _
                Chr(169) & " 2020 by weltenor"

            Label2.Refresh()

            _FirstCall = False
            Me.Refresh()

        End If
    End Sub

    Private Sub frmMoin2_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.DrawImage(_Splash, Me.ClientRectangle)
    End Sub

    Private Sub frmMoin2_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        If _Splash IsNot Nothing Then _Splash.Dispose()
    End Sub
#End Region

End Class
