<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCltComms
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.quavitoLblTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.lblMail1 = New System.Windows.Forms.Label
        Me.quavitoTxtMail1 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.quavitoTxtMail2 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.lblMail2 = New System.Windows.Forms.Label
        Me.quavitoTxtTel2 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.lblTel2 = New System.Windows.Forms.Label
        Me.quavitoTxtTel1 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.lblTel1 = New System.Windows.Forms.Label
        Me.quavitoTxtFax2 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.lblFax2 = New System.Windows.Forms.Label
        Me.quavitoTxtFax1 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.lblFax1 = New System.Windows.Forms.Label
        Me.quavitoTxtHdy2 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.lblHdy2 = New System.Windows.Forms.Label
        Me.quavitoTxtHdy1 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.lblHdy1 = New System.Windows.Forms.Label
        Me.lblHint = New System.Windows.Forms.Label
        Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton
        Me.SuspendLayout()
        '
        'quavitoLblTitle
        '
        Me.quavitoLblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLblTitle.Location = New System.Drawing.Point(3, 29)
        Me.quavitoLblTitle.Name = "quavitoLblTitle"
        Me.quavitoLblTitle.Size = New System.Drawing.Size(994, 53)
        Me.quavitoLblTitle.TabIndex = 1
        Me.quavitoLblTitle.Text = "Kommunikations-Daten"
        '
        'lblMail1
        '
        Me.lblMail1.AutoSize = True
        Me.lblMail1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMail1.Location = New System.Drawing.Point(39, 130)
        Me.lblMail1.Name = "lblMail1"
        Me.lblMail1.Size = New System.Drawing.Size(100, 16)
        Me.lblMail1.TabIndex = 2
        Me.lblMail1.Text = "Mail-Adresse 1"
        '
        'quavitoTxtMail1
        '
        Me.quavitoTxtMail1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtMail1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtMail1.FireEnterEvent = False
        Me.quavitoTxtMail1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtMail1.Location = New System.Drawing.Point(145, 128)
        Me.quavitoTxtMail1.Name = "quavitoTxtMail1"
        Me.quavitoTxtMail1.Size = New System.Drawing.Size(317, 22)
        Me.quavitoTxtMail1.TabIndex = 3
        '
        'quavitoTxtMail2
        '
        Me.quavitoTxtMail2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtMail2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtMail2.FireEnterEvent = False
        Me.quavitoTxtMail2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtMail2.Location = New System.Drawing.Point(613, 130)
        Me.quavitoTxtMail2.Name = "quavitoTxtMail2"
        Me.quavitoTxtMail2.Size = New System.Drawing.Size(317, 22)
        Me.quavitoTxtMail2.TabIndex = 5
        '
        'lblMail2
        '
        Me.lblMail2.AutoSize = True
        Me.lblMail2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMail2.Location = New System.Drawing.Point(507, 132)
        Me.lblMail2.Name = "lblMail2"
        Me.lblMail2.Size = New System.Drawing.Size(100, 16)
        Me.lblMail2.TabIndex = 4
        Me.lblMail2.Text = "Mail-Adresse 2"
        '
        'quavitoTxtTel2
        '
        Me.quavitoTxtTel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtTel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtTel2.FireEnterEvent = False
        Me.quavitoTxtTel2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtTel2.Location = New System.Drawing.Point(613, 167)
        Me.quavitoTxtTel2.Name = "quavitoTxtTel2"
        Me.quavitoTxtTel2.Size = New System.Drawing.Size(317, 22)
        Me.quavitoTxtTel2.TabIndex = 9
        '
        'lblTel2
        '
        Me.lblTel2.AutoSize = True
        Me.lblTel2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTel2.Location = New System.Drawing.Point(507, 169)
        Me.lblTel2.Name = "lblTel2"
        Me.lblTel2.Size = New System.Drawing.Size(72, 16)
        Me.lblTel2.TabIndex = 8
        Me.lblTel2.Text = "Festnetz 2"
        '
        'quavitoTxtTel1
        '
        Me.quavitoTxtTel1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtTel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtTel1.FireEnterEvent = False
        Me.quavitoTxtTel1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtTel1.Location = New System.Drawing.Point(145, 165)
        Me.quavitoTxtTel1.Name = "quavitoTxtTel1"
        Me.quavitoTxtTel1.Size = New System.Drawing.Size(317, 22)
        Me.quavitoTxtTel1.TabIndex = 7
        '
        'lblTel1
        '
        Me.lblTel1.AutoSize = True
        Me.lblTel1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTel1.Location = New System.Drawing.Point(39, 167)
        Me.lblTel1.Name = "lblTel1"
        Me.lblTel1.Size = New System.Drawing.Size(72, 16)
        Me.lblTel1.TabIndex = 6
        Me.lblTel1.Text = "Festnetz 1"
        '
        'quavitoTxtFax2
        '
        Me.quavitoTxtFax2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtFax2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtFax2.FireEnterEvent = False
        Me.quavitoTxtFax2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtFax2.Location = New System.Drawing.Point(613, 205)
        Me.quavitoTxtFax2.Name = "quavitoTxtFax2"
        Me.quavitoTxtFax2.Size = New System.Drawing.Size(317, 22)
        Me.quavitoTxtFax2.TabIndex = 13
        '
        'lblFax2
        '
        Me.lblFax2.AutoSize = True
        Me.lblFax2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFax2.Location = New System.Drawing.Point(507, 207)
        Me.lblFax2.Name = "lblFax2"
        Me.lblFax2.Size = New System.Drawing.Size(67, 16)
        Me.lblFax2.TabIndex = 12
        Me.lblFax2.Text = "Telefax 2"
        '
        'quavitoTxtFax1
        '
        Me.quavitoTxtFax1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtFax1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtFax1.FireEnterEvent = False
        Me.quavitoTxtFax1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtFax1.Location = New System.Drawing.Point(145, 203)
        Me.quavitoTxtFax1.Name = "quavitoTxtFax1"
        Me.quavitoTxtFax1.Size = New System.Drawing.Size(317, 22)
        Me.quavitoTxtFax1.TabIndex = 11
        '
        'lblFax1
        '
        Me.lblFax1.AutoSize = True
        Me.lblFax1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFax1.Location = New System.Drawing.Point(39, 205)
        Me.lblFax1.Name = "lblFax1"
        Me.lblFax1.Size = New System.Drawing.Size(67, 16)
        Me.lblFax1.TabIndex = 10
        Me.lblFax1.Text = "Telefax 1"
        '
        'quavitoTxtHdy2
        '
        Me.quavitoTxtHdy2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtHdy2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtHdy2.FireEnterEvent = False
        Me.quavitoTxtHdy2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtHdy2.Location = New System.Drawing.Point(613, 243)
        Me.quavitoTxtHdy2.Name = "quavitoTxtHdy2"
        Me.quavitoTxtHdy2.Size = New System.Drawing.Size(317, 22)
        Me.quavitoTxtHdy2.TabIndex = 17
        '
        'lblHdy2
        '
        Me.lblHdy2.AutoSize = True
        Me.lblHdy2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHdy2.Location = New System.Drawing.Point(507, 245)
        Me.lblHdy2.Name = "lblHdy2"
        Me.lblHdy2.Size = New System.Drawing.Size(54, 16)
        Me.lblHdy2.TabIndex = 16
        Me.lblHdy2.Text = "Mobil 2"
        '
        'quavitoTxtHdy1
        '
        Me.quavitoTxtHdy1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtHdy1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtHdy1.FireEnterEvent = False
        Me.quavitoTxtHdy1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtHdy1.Location = New System.Drawing.Point(145, 241)
        Me.quavitoTxtHdy1.Name = "quavitoTxtHdy1"
        Me.quavitoTxtHdy1.Size = New System.Drawing.Size(317, 22)
        Me.quavitoTxtHdy1.TabIndex = 15
        '
        'lblHdy1
        '
        Me.lblHdy1.AutoSize = True
        Me.lblHdy1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHdy1.Location = New System.Drawing.Point(39, 243)
        Me.lblHdy1.Name = "lblHdy1"
        Me.lblHdy1.Size = New System.Drawing.Size(54, 16)
        Me.lblHdy1.TabIndex = 14
        Me.lblHdy1.Text = "Mobil 1"
        '
        'lblHint
        '
        Me.lblHint.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblHint.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHint.Location = New System.Drawing.Point(42, 297)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(888, 52)
        Me.lblHint.TabIndex = 18
        Me.lblHint.Text = "Bitte vergessen Sie nicht, bei den Telefon- und Telefax-Nummern die Ortsnetz-Vorw" & _
            "ahl mit anzugeben."
        Me.lblHint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.FireEnterEvent = False
        Me.btnSave.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnSave.Location = New System.Drawing.Point(371, 384)
        Me.btnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(203, 45)
        Me.btnSave.TabIndex = 19
        Me.btnSave.Text = "Daten übernehmen"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Standard
        Me.btnSave.QuavitoDrawFocusRect = True
        Me.btnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.btnSave.QuavitoIsMover = False
        Me.btnSave.QuavitoWithShaddow = True
        '
        'ucCltComms
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.lblHint)
        Me.Controls.Add(Me.quavitoTxtHdy2)
        Me.Controls.Add(Me.lblHdy2)
        Me.Controls.Add(Me.quavitoTxtHdy1)
        Me.Controls.Add(Me.lblHdy1)
        Me.Controls.Add(Me.quavitoTxtFax2)
        Me.Controls.Add(Me.lblFax2)
        Me.Controls.Add(Me.quavitoTxtFax1)
        Me.Controls.Add(Me.lblFax1)
        Me.Controls.Add(Me.quavitoTxtTel2)
        Me.Controls.Add(Me.lblTel2)
        Me.Controls.Add(Me.quavitoTxtTel1)
        Me.Controls.Add(Me.lblTel1)
        Me.Controls.Add(Me.quavitoTxtMail2)
        Me.Controls.Add(Me.lblMail2)
        Me.Controls.Add(Me.quavitoTxtMail1)
        Me.Controls.Add(Me.lblMail1)
        Me.Controls.Add(Me.quavitoLblTitle)
        Me.Name = "ucCltComms"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents quavitoLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lblMail1 As System.Windows.Forms.Label
    Friend WithEvents quavitoTxtMail1 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents quavitoTxtMail2 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents lblMail2 As System.Windows.Forms.Label
    Friend WithEvents quavitoTxtTel2 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents lblTel2 As System.Windows.Forms.Label
    Friend WithEvents quavitoTxtTel1 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents lblTel1 As System.Windows.Forms.Label
    Friend WithEvents quavitoTxtFax2 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents lblFax2 As System.Windows.Forms.Label
    Friend WithEvents quavitoTxtFax1 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents lblFax1 As System.Windows.Forms.Label
    Friend WithEvents quavitoTxtHdy2 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents lblHdy2 As System.Windows.Forms.Label
    Friend WithEvents quavitoTxtHdy1 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents lblHdy1 As System.Windows.Forms.Label
    Friend WithEvents lblHint As System.Windows.Forms.Label
    Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton

End Class
