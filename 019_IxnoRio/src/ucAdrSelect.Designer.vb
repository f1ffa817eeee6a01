<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAdrSelect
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
        Me.lvwSel = New System.Windows.Forms.ListView
        Me.clmAdrNme = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvwSel.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmAdrNme})
        Me.lvwSel.FullRowSelect = True
        Me.lvwSel.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwSel.HideSelection = False
        Me.lvwSel.Location = New System.Drawing.Point(3, 3)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.Size = New System.Drawing.Size(210, 351)
        Me.lvwSel.TabIndex = 0
        Me.lvwSel.UseCompatibleStateImageBehavior = False
        Me.lvwSel.View = System.Windows.Forms.View.Details
        '
        'clmAdrNme
        '
        Me.clmAdrNme.Text = "Adr.-Bezeichung"
        Me.clmAdrNme.Width = 180
        '
        'ucAdrSelect
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvwSel)
        Me.Name = "ucAdrSelect"
        Me.Size = New System.Drawing.Size(216, 357)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwSel As System.Windows.Forms.ListView
    Friend WithEvents clmAdrNme As System.Windows.Forms.ColumnHeader

End Class
