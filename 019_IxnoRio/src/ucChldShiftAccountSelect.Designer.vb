<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldShiftAccountSelect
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.lblSum = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ItemHeight = 24
        Me.lvwSel.Location = New System.Drawing.Point(3, 3)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.Size = New System.Drawing.Size(534, 570)
        Me.lvwSel.TabIndex = 0
        Me.lvwSel.Text = "Schichten zur Abrechnung"
        Me.lvwSel.UseFooter = False
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        '
        'lblSum
        '
        Me.lblSum.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSum.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblSum.Location = New System.Drawing.Point(3, 580)
        Me.lblSum.Name = "lblSum"
        Me.lblSum.Size = New System.Drawing.Size(534, 24)
        Me.lblSum.TabIndex = 1
        Me.lblSum.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucChldShiftAccountSelect
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.lblSum)
        Me.Name = "ucChldShiftAccountSelect"
        Me.Size = New System.Drawing.Size(540, 614)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents lblSum As System.Windows.Forms.Label

End Class
