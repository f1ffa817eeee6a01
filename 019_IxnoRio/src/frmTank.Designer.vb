<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTank
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.quavitoTitle = New Weltenor.Common.Gui.ccTitleLable()
        Me.txtBuch = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtKm = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.lblFhtLen = New System.Windows.Forms.Label()
        Me.txtLiter = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtPrice = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblFuelPrice = New System.Windows.Forms.Label()
        Me.quavitoDel = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoCancel = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoOK = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoChkMwSt00 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.quavitoChkMwSt19 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.quavitoChkMwSt07 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.SuspendLayout()
        '
        'quavitoTitle
        '
        Me.quavitoTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTitle.Location = New System.Drawing.Point(2, 0)
        Me.quavitoTitle.Name = "quavitoTitle"
        Me.quavitoTitle.Size = New System.Drawing.Size(666, 36)
        Me.quavitoTitle.TabIndex = 0
        Me.quavitoTitle.Text = "Tankbelege erfassen"
        '
        'txtBuch
        '
        Me.txtBuch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBuch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBuch.FireEnterEvent = False
        Me.txtBuch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBuch.Location = New System.Drawing.Point(122, 53)
        Me.txtBuch.Name = "txtBuch"
        Me.txtBuch.Size = New System.Drawing.Size(518, 22)
        Me.txtBuch.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 55)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Buchungstext"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtKm
        '
        Me.txtKm.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKm.FireEnterEvent = False
        Me.txtKm.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKm.Format = "#,##0.0"
        Me.txtKm.HandleTabInternal = False
        Me.txtKm.IgnoreInpErrors = False
        Me.txtKm.Location = New System.Drawing.Point(540, 105)
        Me.txtKm.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtKm.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtKm.Name = "txtKm"
        Me.txtKm.ShowWarning = True
        Me.txtKm.Size = New System.Drawing.Size(100, 22)
        Me.txtKm.TabIndex = 22
        Me.txtKm.Text = "0,0"
        Me.txtKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKm.Value = New Decimal(New Integer() {0, 0, 0, 65536})
        Me.txtKm.Visible = False
        '
        'lblFhtLen
        '
        Me.lblFhtLen.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFhtLen.Location = New System.Drawing.Point(440, 107)
        Me.lblFhtLen.Name = "lblFhtLen"
        Me.lblFhtLen.Size = New System.Drawing.Size(94, 16)
        Me.lblFhtLen.TabIndex = 21
        Me.lblFhtLen.Text = "Km-Stand"
        Me.lblFhtLen.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.lblFhtLen.Visible = False
        '
        'txtLiter
        '
        Me.txtLiter.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtLiter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLiter.FireEnterEvent = False
        Me.txtLiter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLiter.Format = "#,##0.00"
        Me.txtLiter.HandleTabInternal = False
        Me.txtLiter.IgnoreInpErrors = False
        Me.txtLiter.Location = New System.Drawing.Point(122, 109)
        Me.txtLiter.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtLiter.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtLiter.Name = "txtLiter"
        Me.txtLiter.ShowWarning = True
        Me.txtLiter.Size = New System.Drawing.Size(100, 22)
        Me.txtLiter.TabIndex = 20
        Me.txtLiter.Text = "0,00"
        Me.txtLiter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtLiter.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(22, 111)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(94, 16)
        Me.Label11.TabIndex = 19
        Me.Label11.Text = "Liter"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtPrice
        '
        Me.txtPrice.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPrice.FireEnterEvent = False
        Me.txtPrice.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrice.Format = "#,##0.00"
        Me.txtPrice.HandleTabInternal = False
        Me.txtPrice.IgnoreInpErrors = False
        Me.txtPrice.Location = New System.Drawing.Point(122, 81)
        Me.txtPrice.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtPrice.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtPrice.Name = "txtPrice"
        Me.txtPrice.ShowWarning = True
        Me.txtPrice.Size = New System.Drawing.Size(100, 22)
        Me.txtPrice.TabIndex = 18
        Me.txtPrice.Text = "0,00"
        Me.txtPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtPrice.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(22, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 16)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Betrag"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(234, 110)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 16)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "€ / Liter"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblFuelPrice
        '
        Me.lblFuelPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFuelPrice.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFuelPrice.Location = New System.Drawing.Point(334, 107)
        Me.lblFuelPrice.Name = "lblFuelPrice"
        Me.lblFuelPrice.Size = New System.Drawing.Size(100, 23)
        Me.lblFuelPrice.TabIndex = 24
        Me.lblFuelPrice.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'quavitoDel
        '
        Me.quavitoDel.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoDel.FireEnterEvent = False
        Me.quavitoDel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoDel.Location = New System.Drawing.Point(490, 152)
        Me.quavitoDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoDel.Name = "quavitoDel"
        Me.quavitoDel.Size = New System.Drawing.Size(150, 39)
        Me.quavitoDel.TabIndex = 27
        Me.quavitoDel.Text = "Entfernen"
        Me.quavitoDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.BtTypeError
        Me.quavitoDel.QuavitoDrawFocusRect = True
        Me.quavitoDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoDel.QuavitoIsMover = False
        Me.quavitoDel.QuavitoWithShaddow = True
        '
        'quavitoCancel
        '
        Me.quavitoCancel.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoCancel.FireEnterEvent = False
        Me.quavitoCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoCancel.Location = New System.Drawing.Point(314, 152)
        Me.quavitoCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoCancel.Name = "quavitoCancel"
        Me.quavitoCancel.Size = New System.Drawing.Size(150, 39)
        Me.quavitoCancel.TabIndex = 26
        Me.quavitoCancel.Text = "Abbrechen"
        Me.quavitoCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.BtTypeCancel
        Me.quavitoCancel.QuavitoDrawFocusRect = True
        Me.quavitoCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoCancel.QuavitoIsMover = False
        Me.quavitoCancel.QuavitoWithShaddow = True
        '
        'quavitoOK
        '
        Me.quavitoOK.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoOK.FireEnterEvent = False
        Me.quavitoOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoOK.Location = New System.Drawing.Point(139, 152)
        Me.quavitoOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoOK.Name = "quavitoOK"
        Me.quavitoOK.Size = New System.Drawing.Size(150, 39)
        Me.quavitoOK.TabIndex = 25
        Me.quavitoOK.Text = "Übernehmen"
        Me.quavitoOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.BtTypeOk
        Me.quavitoOK.QuavitoDrawFocusRect = True
        Me.quavitoOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoOK.QuavitoIsMover = False
        Me.quavitoOK.QuavitoWithShaddow = True
        '
        'quavitoChkMwSt00
        '
        Me.quavitoChkMwSt00.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkMwSt00.Checked = False
        Me.quavitoChkMwSt00.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkMwSt00.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkMwSt00.Location = New System.Drawing.Point(387, 83)
        Me.quavitoChkMwSt00.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkMwSt00.Name = "quavitoChkMwSt00"
        Me.quavitoChkMwSt00.Size = New System.Drawing.Size(60, 16)
        Me.quavitoChkMwSt00.TabIndex = 30
        Me.quavitoChkMwSt00.Text = "0 %"
        Me.quavitoChkMwSt00.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoChkMwSt19
        '
        Me.quavitoChkMwSt19.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkMwSt19.Checked = False
        Me.quavitoChkMwSt19.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkMwSt19.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkMwSt19.Location = New System.Drawing.Point(321, 83)
        Me.quavitoChkMwSt19.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkMwSt19.Name = "quavitoChkMwSt19"
        Me.quavitoChkMwSt19.Size = New System.Drawing.Size(60, 16)
        Me.quavitoChkMwSt19.TabIndex = 29
        Me.quavitoChkMwSt19.Text = "19 %"
        Me.quavitoChkMwSt19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoChkMwSt07
        '
        Me.quavitoChkMwSt07.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkMwSt07.Checked = False
        Me.quavitoChkMwSt07.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkMwSt07.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkMwSt07.Location = New System.Drawing.Point(255, 83)
        Me.quavitoChkMwSt07.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkMwSt07.Name = "quavitoChkMwSt07"
        Me.quavitoChkMwSt07.Size = New System.Drawing.Size(60, 16)
        Me.quavitoChkMwSt07.TabIndex = 28
        Me.quavitoChkMwSt07.Text = "7 %"
        Me.quavitoChkMwSt07.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmTank
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(670, 200)
        Me.Controls.Add(Me.quavitoChkMwSt00)
        Me.Controls.Add(Me.quavitoChkMwSt19)
        Me.Controls.Add(Me.quavitoChkMwSt07)
        Me.Controls.Add(Me.quavitoDel)
        Me.Controls.Add(Me.quavitoCancel)
        Me.Controls.Add(Me.quavitoOK)
        Me.Controls.Add(Me.lblFuelPrice)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtKm)
        Me.Controls.Add(Me.lblFhtLen)
        Me.Controls.Add(Me.txtLiter)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.txtPrice)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtBuch)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.quavitoTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmTank"
        Me.ShowInTaskbar = False
        Me.Text = "frmTank"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents quavitoTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents txtBuch As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKm As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblFhtLen As System.Windows.Forms.Label
    Friend WithEvents txtLiter As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtPrice As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblFuelPrice As System.Windows.Forms.Label
    Friend WithEvents quavitoDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoCancel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoChkMwSt00 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoChkMwSt19 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoChkMwSt07 As Weltenor.Common.Gui.ccQuavitoCheck
End Class
