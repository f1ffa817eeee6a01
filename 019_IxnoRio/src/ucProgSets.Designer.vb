<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucProgSets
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
        Me.tmxTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.tmxMove = New Weltenor.Common.Gui.ucTmxMover
        Me.tmxStep = New Weltenor.Common.Gui.ccQuavitoTabBar
        Me.SuspendLayout()
        '
        'tmxTitle
        '
        Me.tmxTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tmxTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.tmxTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.tmxTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxTitle.Location = New System.Drawing.Point(17, 29)
        Me.tmxTitle.Name = "tmxTitle"
        Me.tmxTitle.Size = New System.Drawing.Size(627, 44)
        Me.tmxTitle.TabIndex = 0
        Me.tmxTitle.Text = "Programmeinstellungen"
        '
        'tmxMove
        '
        Me.tmxMove.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tmxMove.Location = New System.Drawing.Point(17, 496)
        Me.tmxMove.Name = "tmxMove"
        Me.tmxMove.Size = New System.Drawing.Size(627, 62)
        Me.tmxMove.TabIndex = 1
        Me.tmxMove.TmxNextVisible = True
        Me.tmxMove.TmxPrevVisible = True
        Me.tmxMove.TmxNextEnabled = True
        Me.tmxMove.TmxPrevEnabled = True
        '
        'tmxStep
        '
        Me.tmxStep.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tmxStep.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.tmxStep.ItemWidth = 130
        Me.tmxStep.Location = New System.Drawing.Point(17, 96)
        Me.tmxStep.MaximumSize = New System.Drawing.Size(26000, 70)
        Me.tmxStep.MinimumSize = New System.Drawing.Size(130, 70)
        Me.tmxStep.Name = "tmxStep"
        Me.tmxStep.Size = New System.Drawing.Size(627, 70)
        Me.tmxStep.TabIndex = 2
        '
        'ucProgSets
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.ButtonShadow
        Me.Controls.Add(Me.tmxStep)
        Me.Controls.Add(Me.tmxMove)
        Me.Controls.Add(Me.tmxTitle)
        Me.Name = "ucProgSets"
        Me.Size = New System.Drawing.Size(647, 561)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmxTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents tmxMove As Weltenor.Common.Gui.ucTmxMover
    Friend WithEvents tmxStep As Weltenor.Common.Gui.ccQuavitoTabBar

End Class
