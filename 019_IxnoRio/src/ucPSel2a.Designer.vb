<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPSel2a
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
        Me.components = New System.ComponentModel.Container
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.cmsSel = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAktual = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiSep = New System.Windows.Forms.ToolStripSeparator
        Me.tsmiAll = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiInv = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiNoSel = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsSel.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.ColumnSpace = 15
        Me.lvwSel.ContextMenuStrip = Me.cmsSel
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 30
        Me.lvwSel.Location = New System.Drawing.Point(0, 0)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 180)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(343, 334)
        Me.lvwSel.TabIndex = 0
        Me.lvwSel.Text = "Fahrerauswahl"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'cmsSel
        '
        Me.cmsSel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAktual, Me.tsmiSep, Me.tsmiAll, Me.tsmiInv, Me.tsmiNoSel})
        Me.cmsSel.Name = "cmsSel"
        Me.cmsSel.Size = New System.Drawing.Size(202, 98)
        '
        'tsmiAktual
        '
        Me.tsmiAktual.Name = "tsmiAktual"
        Me.tsmiAktual.Size = New System.Drawing.Size(201, 22)
        Me.tsmiAktual.Text = "Aktualisieren"
        '
        'tsmiSep
        '
        Me.tsmiSep.Name = "tsmiSep"
        Me.tsmiSep.Size = New System.Drawing.Size(198, 6)
        '
        'tsmiAll
        '
        Me.tsmiAll.Name = "tsmiAll"
        Me.tsmiAll.Size = New System.Drawing.Size(201, 22)
        Me.tsmiAll.Text = "Alle markieren"
        '
        'tsmiInv
        '
        Me.tsmiInv.Name = "tsmiInv"
        Me.tsmiInv.Size = New System.Drawing.Size(201, 22)
        Me.tsmiInv.Text = "Markierung umkehren"
        '
        'tsmiNoSel
        '
        Me.tsmiNoSel.Name = "tsmiNoSel"
        Me.tsmiNoSel.Size = New System.Drawing.Size(201, 22)
        Me.tsmiNoSel.Text = "Markierungen entfernen"
        '
        'ucPSel2a
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.lvwSel)
        Me.Name = "ucPSel2a"
        Me.Size = New System.Drawing.Size(346, 346)
        Me.cmsSel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents cmsSel As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiAktual As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiSep As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiInv As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiNoSel As System.Windows.Forms.ToolStripMenuItem

End Class
