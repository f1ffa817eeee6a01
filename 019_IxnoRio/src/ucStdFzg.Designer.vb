<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucStdFzg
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
        Me.FzgBreak = New IxnoRio.ucFzgStandz()
        Me.FzgSel = New IxnoRio.ucFzgSel()
        Me.FzgMsg1 = New IxnoRio.ucFzgMsg()
        Me.FzgMsg2 = New IxnoRio.ucFzgMsg()
        Me.pnlMsg = New System.Windows.Forms.Panel()
        Me.lblKennz = New System.Windows.Forms.Label()
        Me.pnlMsg.SuspendLayout()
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
        Me.quavitoTab.Text = "kein Fahrzeug gewählt"
        '
        'quavitoMover
        '
        Me.quavitoMover.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.quavitoMover.Location = New System.Drawing.Point(2, 625)
        Me.quavitoMover.Name = "quavitoMover"
        Me.quavitoMover.Size = New System.Drawing.Size(996, 62)
        Me.quavitoMover.TabIndex = 1
        Me.quavitoMover.TmxNextEnabled = True
        Me.quavitoMover.TmxNextVisible = True
        Me.quavitoMover.TmxPrevEnabled = True
        Me.quavitoMover.TmxPrevVisible = True
        '
        'FzgBreak
        '
        Me.FzgBreak.Location = New System.Drawing.Point(3, 52)
        Me.FzgBreak.Name = "FzgBreak"
        Me.FzgBreak.Size = New System.Drawing.Size(500, 150)
        Me.FzgBreak.TabIndex = 3
        Me.FzgBreak.Visible = False
        '
        'FzgSel
        '
        Me.FzgSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FzgSel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.FzgSel.Location = New System.Drawing.Point(19, 79)
        Me.FzgSel.Name = "FzgSel"
        Me.FzgSel.Size = New System.Drawing.Size(463, 540)
        Me.FzgSel.TabIndex = 2
        '
        'FzgMsg1
        '
        Me.FzgMsg1.Location = New System.Drawing.Point(3, 208)
        Me.FzgMsg1.Name = "FzgMsg1"
        Me.FzgMsg1.Size = New System.Drawing.Size(500, 160)
        Me.FzgMsg1.TabIndex = 4
        Me.FzgMsg1.Visible = False
        '
        'FzgMsg2
        '
        Me.FzgMsg2.Location = New System.Drawing.Point(3, 374)
        Me.FzgMsg2.Name = "FzgMsg2"
        Me.FzgMsg2.Size = New System.Drawing.Size(500, 160)
        Me.FzgMsg2.TabIndex = 5
        Me.FzgMsg2.Visible = False
        '
        'pnlMsg
        '
        Me.pnlMsg.Controls.Add(Me.lblKennz)
        Me.pnlMsg.Controls.Add(Me.FzgBreak)
        Me.pnlMsg.Controls.Add(Me.FzgMsg2)
        Me.pnlMsg.Controls.Add(Me.FzgMsg1)
        Me.pnlMsg.Location = New System.Drawing.Point(488, 79)
        Me.pnlMsg.Name = "pnlMsg"
        Me.pnlMsg.Size = New System.Drawing.Size(507, 540)
        Me.pnlMsg.TabIndex = 6
        '
        'lblKennz
        '
        Me.lblKennz.BackColor = System.Drawing.Color.White
        Me.lblKennz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKennz.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKennz.Location = New System.Drawing.Point(170, 10)
        Me.lblKennz.Name = "lblKennz"
        Me.lblKennz.Size = New System.Drawing.Size(167, 34)
        Me.lblKennz.TabIndex = 6
        Me.lblKennz.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblKennz.Visible = False
        '
        'ucStdFzg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlMsg)
        Me.Controls.Add(Me.FzgSel)
        Me.Controls.Add(Me.quavitoMover)
        Me.Controls.Add(Me.quavitoTab)
        Me.Name = "ucStdFzg"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.pnlMsg.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents quavitoTab As Weltenor.Common.Gui.ccQuavitoTabBar
    Friend WithEvents quavitoMover As Weltenor.Common.Gui.ucTmxMover
    Friend WithEvents FzgSel As ucFzgSel
    Friend WithEvents FzgBreak As ucFzgStandz
    Friend WithEvents FzgMsg1 As ucFzgMsg
    Friend WithEvents FzgMsg2 As ucFzgMsg
    Friend WithEvents pnlMsg As System.Windows.Forms.Panel
    Friend WithEvents lblKennz As System.Windows.Forms.Label
End Class
