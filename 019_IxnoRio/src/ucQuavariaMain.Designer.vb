<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaMain
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.quavitoTab = New Weltenor.Common.Gui.ccQuavitoTabBar
        Me.SuspendLayout()
        '
        'quavitoTab
        '
        Me.quavitoTab.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.quavitoTab.ItemWidth = 130
        Me.quavitoTab.Location = New System.Drawing.Point(3, 3)
        Me.quavitoTab.MaximumSize = New System.Drawing.Size(26000, 70)
        Me.quavitoTab.MinimumSize = New System.Drawing.Size(130, 70)
        Me.quavitoTab.Name = "quavitoTab"
        Me.quavitoTab.Size = New System.Drawing.Size(994, 70)
        Me.quavitoTab.TabIndex = 0
        Me.quavitoTab.Text = "CcQuavitoTabBar1"
        '
        'ucQuavariaMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.quavitoTab)
        Me.Name = "ucQuavariaMain"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoTab As Weltenor.Common.Gui.ccQuavitoTabBar
End Class
