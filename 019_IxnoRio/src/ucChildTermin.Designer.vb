<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChildTermin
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
        Me.txtBez = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtDte = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.txtWrn1 = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32
        Me.txtWrn2 = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32
        Me.SuspendLayout()
        '
        'txtBez
        '
        Me.txtBez.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBez.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBez.FireEnterEvent = False
        Me.txtBez.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBez.Location = New System.Drawing.Point(3, 3)
        Me.txtBez.Name = "txtBez"
        Me.txtBez.Size = New System.Drawing.Size(289, 22)
        Me.txtBez.TabIndex = 0
        '
        'txtDte
        '
        Me.txtDte.AllowEmpty = True
        Me.txtDte.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDte.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDte.EmptyDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDte.EmptyIsNow = False
        Me.txtDte.FireEnterEvent = False
        Me.txtDte.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDte.Format = "dd/MM/yyyy"
        Me.txtDte.HandleTabInternal = False
        Me.txtDte.IgnoreInpErrors = False
        Me.txtDte.Location = New System.Drawing.Point(298, 3)
        Me.txtDte.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDte.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtDte.Name = "txtDte"
        Me.txtDte.ShowWarning = True
        Me.txtDte.Size = New System.Drawing.Size(100, 22)
        Me.txtDte.TabIndex = 1
        Me.txtDte.Value = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDte.WorkYear = 0
        '
        'txtWrn1
        '
        Me.txtWrn1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtWrn1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWrn1.FireEnterEvent = False
        Me.txtWrn1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWrn1.Format = "#0"
        Me.txtWrn1.HandleTabInternal = False
        Me.txtWrn1.IgnoreInpErrors = False
        Me.txtWrn1.Location = New System.Drawing.Point(404, 3)
        Me.txtWrn1.MaximumValue = 2147483647
        Me.txtWrn1.MinimumValue = 0
        Me.txtWrn1.Name = "txtWrn1"
        Me.txtWrn1.ShowWarning = True
        Me.txtWrn1.Size = New System.Drawing.Size(64, 22)
        Me.txtWrn1.TabIndex = 2
        Me.txtWrn1.Text = "0"
        Me.txtWrn1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtWrn1.Value = 0
        '
        'txtWrn2
        '
        Me.txtWrn2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtWrn2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWrn2.FireEnterEvent = False
        Me.txtWrn2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWrn2.Format = "#0"
        Me.txtWrn2.HandleTabInternal = False
        Me.txtWrn2.IgnoreInpErrors = False
        Me.txtWrn2.Location = New System.Drawing.Point(474, 3)
        Me.txtWrn2.MaximumValue = 2147483647
        Me.txtWrn2.MinimumValue = 0
        Me.txtWrn2.Name = "txtWrn2"
        Me.txtWrn2.ShowWarning = True
        Me.txtWrn2.Size = New System.Drawing.Size(64, 22)
        Me.txtWrn2.TabIndex = 3
        Me.txtWrn2.Text = "0"
        Me.txtWrn2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtWrn2.Value = 0
        '
        'ucChildTermin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtWrn2)
        Me.Controls.Add(Me.txtWrn1)
        Me.Controls.Add(Me.txtDte)
        Me.Controls.Add(Me.txtBez)
        Me.Name = "ucChildTermin"
        Me.Size = New System.Drawing.Size(544, 29)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtBez As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtDte As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents txtWrn1 As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents txtWrn2 As Weltenor.Common.Gui.ccQuavitoTextBoxInt32

End Class
