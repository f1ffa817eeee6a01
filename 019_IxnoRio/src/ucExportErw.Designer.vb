<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucExportErw
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Me.quavitoTab = New Weltenor.Common.Gui.ccQuavitoTabBar
        Me.cmsSel = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAll = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiInv = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiNo = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsSel.SuspendLayout()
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
        Me.quavitoTab.TabIndex = 1
        Me.quavitoTab.Text = "CcQuavitoTabBar1"
        '
        'cmsSel
        '
        Me.cmsSel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAll, Me.tsmiInv, Me.tsmiNo})
        Me.cmsSel.Name = "cmsSel"
        Me.cmsSel.Size = New System.Drawing.Size(193, 70)
        '
        'tsmiAll
        '
        Me.tsmiAll.Name = "tsmiAll"
        Me.tsmiAll.Size = New System.Drawing.Size(192, 22)
        Me.tsmiAll.Text = "Alle markieren"
        '
        'tsmiInv
        '
        Me.tsmiInv.Name = "tsmiInv"
        Me.tsmiInv.Size = New System.Drawing.Size(192, 22)
        Me.tsmiInv.Text = "Markierung umkehren"
        '
        'tsmiNo
        '
        Me.tsmiNo.Name = "tsmiNo"
        Me.tsmiNo.Size = New System.Drawing.Size(192, 22)
        Me.tsmiNo.Text = "Markierung aufheben"
        '
        'ucExportErw
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(Me.quavitoTab)
        Me.Name = "ucExportErw"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.cmsSel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoTab As Weltenor.Common.Gui.ccQuavitoTabBar
    Friend WithEvents cmsSel As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiInv As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiNo As System.Windows.Forms.ToolStripMenuItem

End Class
