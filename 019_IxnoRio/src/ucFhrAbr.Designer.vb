<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFhrAbr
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
        Me.tmxStep = New Weltenor.Common.Gui.ccQuavitoTabBar
        Me.tmxMove = New Weltenor.Common.Gui.ucTmxMover
        Me.SuspendLayout()
        '
        'tmxStep
        '
        Me.tmxStep.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tmxStep.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.tmxStep.ItemWidth = 130
        Me.tmxStep.Location = New System.Drawing.Point(3, 3)
        Me.tmxStep.MaximumSize = New System.Drawing.Size(26000, 70)
        Me.tmxStep.MinimumSize = New System.Drawing.Size(130, 70)
        Me.tmxStep.Name = "tmxStep"
        Me.tmxStep.Size = New System.Drawing.Size(991, 70)
        Me.tmxStep.TabIndex = 4
        Me.tmxStep.Text = "CcTmxTabBar1"
        '
        'tmxMove
        '
        Me.tmxMove.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tmxMove.Location = New System.Drawing.Point(3, 623)
        Me.tmxMove.Name = "tmxMove"
        Me.tmxMove.Size = New System.Drawing.Size(991, 62)
        Me.tmxMove.TabIndex = 3
        Me.tmxMove.TmxNextVisible = True
        Me.tmxMove.TmxPrevVisible = True
        Me.tmxMove.TmxNextEnabled = True
        Me.tmxMove.TmxPrevEnabled = True
        '
        'ucFhrAbr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Controls.Add(Me.tmxStep)
        Me.Controls.Add(Me.tmxMove)
        Me.Name = "ucFhrAbr"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmxMove As Weltenor.Common.Gui.ucTmxMover
    Friend WithEvents tmxStep As Weltenor.Common.Gui.ccQuavitoTabBar
End Class
