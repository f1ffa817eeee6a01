<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldNwSetts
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
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtAdr = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.txtPort = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32()
        Me.txtClt = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.quavitoBtnOK = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(15, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(206, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "IP/Domain initialer Server"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(15, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(206, 23)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Port des Servers"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(15, 82)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(206, 23)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Ihre weltenor-Kundennr."
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtAdr
        '
        Me.txtAdr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtAdr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAdr.FireEnterEvent = False
        Me.txtAdr.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAdr.Location = New System.Drawing.Point(226, 21)
        Me.txtAdr.Name = "txtAdr"
        Me.txtAdr.Size = New System.Drawing.Size(378, 24)
        Me.txtAdr.TabIndex = 6
        Me.txtAdr.Text = "Gtw1.datacenter.example"
        '
        'txtPort
        '
        Me.txtPort.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPort.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPort.FireEnterEvent = False
        Me.txtPort.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPort.Format = "#0"
        Me.txtPort.HandleTabInternal = False
        Me.txtPort.IgnoreInpErrors = False
        Me.txtPort.Location = New System.Drawing.Point(226, 51)
        Me.txtPort.MaximumValue = 65535
        Me.txtPort.MinimumValue = 0
        Me.txtPort.Name = "txtPort"
        Me.txtPort.ShowWarning = True
        Me.txtPort.Size = New System.Drawing.Size(54, 24)
        Me.txtPort.TabIndex = 7
        Me.txtPort.Text = "25552"
        Me.txtPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtPort.Value = 25552
        '
        'txtClt
        '
        Me.txtClt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtClt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtClt.FireEnterEvent = False
        Me.txtClt.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtClt.Location = New System.Drawing.Point(226, 81)
        Me.txtClt.Name = "txtClt"
        Me.txtClt.Size = New System.Drawing.Size(378, 24)
        Me.txtClt.TabIndex = 8
        '
        'quavitoBtnOK
        '
        Me.quavitoBtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnOK.FireEnterEvent = False
        Me.quavitoBtnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnOK.Location = New System.Drawing.Point(357, 192)
        Me.quavitoBtnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnOK.Name = "quavitoBtnOK"
        Me.quavitoBtnOK.Size = New System.Drawing.Size(233, 39)
        Me.quavitoBtnOK.TabIndex = 9
        Me.quavitoBtnOK.Text = "Einstellungen speichern"
        Me.quavitoBtnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.NotBorder
        Me.quavitoBtnOK.QuavitoDrawFocusRect = True
        Me.quavitoBtnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoBtnOK.QuavitoIsMover = False
        Me.quavitoBtnOK.QuavitoWithShaddow = True
        '
        'ucChldNwSetts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.quavitoBtnOK)
        Me.Controls.Add(Me.txtClt)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.txtAdr)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChldNwSetts"
        Me.Size = New System.Drawing.Size(620, 245)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtAdr As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtPort As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents txtClt As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents quavitoBtnOK As Weltenor.Common.Gui.ccQuavitoButton

End Class
