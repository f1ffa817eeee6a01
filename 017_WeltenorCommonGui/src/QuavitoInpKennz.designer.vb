<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QuavitoInpKennz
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
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtZ = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32
        Me.txtB = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtKrs = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.MediumBlue
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(8, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(20, 40)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "D"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'txtZ
        '
        Me.txtZ.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZ.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtZ.FireEnterEvent = False
        Me.txtZ.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZ.Format = "#0"
        Me.txtZ.HandleTabInternal = False
        Me.txtZ.IgnoreInpErrors = False
        Me.txtZ.Location = New System.Drawing.Point(174, 19)
        Me.txtZ.MaximumValue = 9999
        Me.txtZ.MinimumValue = 1
        Me.txtZ.Name = "txtZ"
        Me.txtZ.ShowWarning = True
        Me.txtZ.Size = New System.Drawing.Size(51, 22)
        Me.txtZ.TabIndex = 8
        Me.txtZ.Text = "1"
        Me.txtZ.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtZ.Value = 1
        '
        'txtB
        '
        Me.txtB.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtB.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtB.FireEnterEvent = False
        Me.txtB.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtB.Location = New System.Drawing.Point(124, 19)
        Me.txtB.MaxLength = 2
        Me.txtB.Name = "txtB"
        Me.txtB.Size = New System.Drawing.Size(44, 22)
        Me.txtB.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 27.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(101, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(25, 30)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "-"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.Label1.Visible = False
        '
        'txtKrs
        '
        Me.txtKrs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKrs.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtKrs.FireEnterEvent = False
        Me.txtKrs.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKrs.Location = New System.Drawing.Point(34, 19)
        Me.txtKrs.MaxLength = 3
        Me.txtKrs.Name = "txtKrs"
        Me.txtKrs.Size = New System.Drawing.Size(61, 22)
        Me.txtKrs.TabIndex = 5
        '
        'QuavitoInpKennz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtZ)
        Me.Controls.Add(Me.txtB)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtKrs)
        Me.Name = "QuavitoInpKennz"
        Me.Size = New System.Drawing.Size(248, 59)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtZ As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents txtB As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKrs As Weltenor.Common.Gui.ccQuavitoTextBox

End Class
