<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPersSel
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
        Me.components = New System.ComponentModel.Container()
        Me.rbtnNbr = New System.Windows.Forms.RadioButton()
        Me.rbtnName = New System.Windows.Forms.RadioButton()
        Me.cmsMain = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiActualize = New System.Windows.Forms.ToolStripMenuItem()
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.cmsMain.SuspendLayout()
        Me.SuspendLayout()
        '
        'rbtnNbr
        '
        Me.rbtnNbr.AutoSize = True
        Me.rbtnNbr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnNbr.ForeColor = System.Drawing.Color.Black
        Me.rbtnNbr.Location = New System.Drawing.Point(3, 10)
        Me.rbtnNbr.Name = "rbtnNbr"
        Me.rbtnNbr.Size = New System.Drawing.Size(241, 20)
        Me.rbtnNbr.TabIndex = 0
        Me.rbtnNbr.TabStop = True
        Me.rbtnNbr.Text = "Sortierung nach Personalnummer"
        Me.rbtnNbr.UseVisualStyleBackColor = True
        '
        'rbtnName
        '
        Me.rbtnName.AutoSize = True
        Me.rbtnName.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnName.ForeColor = System.Drawing.Color.Black
        Me.rbtnName.Location = New System.Drawing.Point(3, 36)
        Me.rbtnName.Name = "rbtnName"
        Me.rbtnName.Size = New System.Drawing.Size(177, 20)
        Me.rbtnName.TabIndex = 1
        Me.rbtnName.TabStop = True
        Me.rbtnName.Text = "Sortierung nach Namen"
        Me.rbtnName.UseVisualStyleBackColor = True
        '
        'cmsMain
        '
        Me.cmsMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiActualize})
        Me.cmsMain.Name = "cmsMain"
        Me.cmsMain.Size = New System.Drawing.Size(147, 26)
        '
        'tsmiActualize
        '
        Me.tsmiActualize.Name = "tsmiActualize"
        Me.tsmiActualize.Size = New System.Drawing.Size(146, 22)
        Me.tsmiActualize.Text = "Aktualisieren"
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.ColumnSpace = 15
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 30
        Me.lvwSel.Location = New System.Drawing.Point(0, 62)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 180)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(266, 274)
        Me.lvwSel.TabIndex = 2
        Me.lvwSel.Text = "Fahrerliste"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'ucPersSel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.rbtnName)
        Me.Controls.Add(Me.rbtnNbr)
        Me.Name = "ucPersSel"
        Me.Size = New System.Drawing.Size(269, 350)
        Me.cmsMain.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents rbtnNbr As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnName As System.Windows.Forms.RadioButton
    Friend WithEvents cmsMain As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiActualize As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
End Class
