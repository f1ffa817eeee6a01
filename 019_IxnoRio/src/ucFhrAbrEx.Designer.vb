Imports Weltenor.Common.Gui


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFhrAbrEx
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
        Me.quavitoStep = New ccQuavitoTabBar()
        Me.SuspendLayout()
        '
        'quavitoStep
        '
        Me.quavitoStep.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoStep.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.quavitoStep.ItemWidth = CType(130, Long)
        Me.quavitoStep.Location = New System.Drawing.Point(3, 3)
        Me.quavitoStep.MaximumSize = New System.Drawing.Size(26000, 70)
        Me.quavitoStep.MinimumSize = New System.Drawing.Size(130, 70)
        Me.quavitoStep.Name = "quavitoStep"
        Me.quavitoStep.Size = New System.Drawing.Size(991, 70)
        Me.quavitoStep.TabIndex = 0
        Me.quavitoStep.Text = "CcQuavitoTabBar1"
        '
        'ucFhrAbrEx
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.quavitoStep)
        Me.Name = "ucFhrAbrEx"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoStep As Weltenor.Common.Gui.ccQuavitoTabBar
End Class
