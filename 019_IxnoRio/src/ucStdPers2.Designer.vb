<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucStdPers2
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
        Me.quavitoTab = New Weltenor.Common.Gui.ccQuavitoTabBar()
        Me.quavitoMover = New Weltenor.Common.Gui.ucTmxMover()
        Me.persSel = New IxnoRio.ucPSel2a()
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
        Me.quavitoTab.Text = "Kein Fahrer gewählt"
        '
        'quavitoMover
        '
        Me.quavitoMover.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.quavitoMover.Location = New System.Drawing.Point(3, 625)
        Me.quavitoMover.Name = "quavitoMover"
        Me.quavitoMover.Size = New System.Drawing.Size(990, 62)
        Me.quavitoMover.TabIndex = 1
        Me.quavitoMover.TmxNextEnabled = True
        Me.quavitoMover.TmxNextVisible = True
        Me.quavitoMover.TmxPrevEnabled = True
        Me.quavitoMover.TmxPrevVisible = True
        '
        'persSel
        '
        Me.persSel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.persSel.Location = New System.Drawing.Point(20, 93)
        Me.persSel.Name = "persSel"
        Me.persSel.Size = New System.Drawing.Size(461, 512)
        Me.persSel.TabIndex = 2
        '
        'ucStdPers2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.persSel)
        Me.Controls.Add(Me.quavitoMover)
        Me.Controls.Add(Me.quavitoTab)
        Me.Name = "ucStdPers2"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoTab As Weltenor.Common.Gui.ccQuavitoTabBar
    Friend WithEvents quavitoMover As Weltenor.Common.Gui.ucTmxMover
    Friend WithEvents persSel As IxnoRio.ucPSel2a

End Class
