<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucShtAbrSel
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
        Me.AbrSel = New ucAbrSelect()
        Me.ShiftSel = New ucChldShiftAccountSelect()
        Me.SuspendLayout()
        '
        'AbrSel
        '
        Me.AbrSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AbrSel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.AbrSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AbrSel.ForeColor = System.Drawing.Color.Silver
        Me.AbrSel.Location = New System.Drawing.Point(554, 3)
        Me.AbrSel.Margin = New System.Windows.Forms.Padding(4)
        Me.AbrSel.Name = "AbrSel"
        Me.AbrSel.Size = New System.Drawing.Size(436, 577)
        Me.AbrSel.TabIndex = 3
        '
        'ShiftSel
        '
        Me.ShiftSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShiftSel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ShiftSel.Location = New System.Drawing.Point(3, 3)
        Me.ShiftSel.MinimumSize = New System.Drawing.Size(525, 400)
        Me.ShiftSel.Name = "ShiftSel"
        Me.ShiftSel.Size = New System.Drawing.Size(540, 614)
        Me.ShiftSel.TabIndex = 1
        '
        'ucShtAbrSel
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.AbrSel)
        Me.Controls.Add(Me.ShiftSel)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Silver
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "ucShtAbrSel"
        Me.Size = New System.Drawing.Size(990, 620)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ShiftSel As ucChldShiftAccountSelect
    Friend WithEvents AbrSel As ucAbrSelect

End Class
