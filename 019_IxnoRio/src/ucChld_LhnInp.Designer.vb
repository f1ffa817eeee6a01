<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChld_LhnInp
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblUnit = New System.Windows.Forms.Label()
        Me.rbtnBrutto = New System.Windows.Forms.RadioButton()
        Me.rbtnNetto = New System.Windows.Forms.RadioButton()
        Me.txtVal = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(254, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 19)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Lohnabschlag:"
        '
        'lblUnit
        '
        Me.lblUnit.AutoSize = True
        Me.lblUnit.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUnit.Location = New System.Drawing.Point(425, 17)
        Me.lblUnit.Name = "lblUnit"
        Me.lblUnit.Size = New System.Drawing.Size(20, 16)
        Me.lblUnit.TabIndex = 4
        Me.lblUnit.Text = "%"
        '
        'rbtnBrutto
        '
        Me.rbtnBrutto.AutoSize = True
        Me.rbtnBrutto.Checked = True
        Me.rbtnBrutto.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnBrutto.Location = New System.Drawing.Point(19, 15)
        Me.rbtnBrutto.Name = "rbtnBrutto"
        Me.rbtnBrutto.Size = New System.Drawing.Size(88, 20)
        Me.rbtnBrutto.TabIndex = 0
        Me.rbtnBrutto.TabStop = True
        Me.rbtnBrutto.Text = "vom Brutto"
        Me.rbtnBrutto.UseVisualStyleBackColor = True
        '
        'rbtnNetto
        '
        Me.rbtnNetto.AutoSize = True
        Me.rbtnNetto.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbtnNetto.Location = New System.Drawing.Point(147, 15)
        Me.rbtnNetto.Name = "rbtnNetto"
        Me.rbtnNetto.Size = New System.Drawing.Size(84, 20)
        Me.rbtnNetto.TabIndex = 1
        Me.rbtnNetto.Text = "vom Netto"
        Me.rbtnNetto.UseVisualStyleBackColor = True
        '
        'txtVal
        '
        Me.txtVal.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtVal.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtVal.FireEnterEvent = False
        Me.txtVal.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtVal.Format = "#,##0.00"
        Me.txtVal.HandleTabInternal = False
        Me.txtVal.IgnoreInpErrors = False
        Me.txtVal.Location = New System.Drawing.Point(360, 15)
        Me.txtVal.MaximumValue = New Decimal(New Integer() {100, 0, 0, 0})
        Me.txtVal.MinimumValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtVal.Name = "txtVal"
        Me.txtVal.ShowWarning = True
        Me.txtVal.Size = New System.Drawing.Size(59, 22)
        Me.txtVal.TabIndex = 3
        Me.txtVal.Text = "0,00"
        Me.txtVal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtVal.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'ucChld_LhnInp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.rbtnNetto)
        Me.Controls.Add(Me.rbtnBrutto)
        Me.Controls.Add(Me.lblUnit)
        Me.Controls.Add(Me.txtVal)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChld_LhnInp"
        Me.Size = New System.Drawing.Size(528, 51)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtVal As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblUnit As System.Windows.Forms.Label
    Friend WithEvents rbtnBrutto As System.Windows.Forms.RadioButton
    Friend WithEvents rbtnNetto As System.Windows.Forms.RadioButton

End Class
