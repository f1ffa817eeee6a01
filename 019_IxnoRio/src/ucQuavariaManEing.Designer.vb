<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaManEing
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
        Me.lblDte = New System.Windows.Forms.Label
        Me.tmxTxtDte = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.Label1 = New System.Windows.Forms.Label
        Me.tmxTxtBlg = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.tmxTxtBTxt = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.lblBtxt = New System.Windows.Forms.Label
        Me.lblEin = New System.Windows.Forms.Label
        Me.tmxDecEin = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.tmxDecAus = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.lblAusg = New System.Windows.Forms.Label
        Me.tmxDecMwst = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.lblMwst = New System.Windows.Forms.Label
        Me.lblGKTO = New System.Windows.Forms.Label
        Me.tmxIntGKTO = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32
        Me.lblKtoInfo = New System.Windows.Forms.Label
        Me.tmxBtnOK = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnStrn = New Weltenor.Common.Gui.ccQuavitoButton
        Me.SuspendLayout()
        '
        'lblDte
        '
        Me.lblDte.AutoSize = True
        Me.lblDte.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDte.Location = New System.Drawing.Point(17, 26)
        Me.lblDte.Name = "lblDte"
        Me.lblDte.Size = New System.Drawing.Size(49, 16)
        Me.lblDte.TabIndex = 0
        Me.lblDte.Text = "Datum"
        '
        'tmxTxtDte
        '
        Me.tmxTxtDte.AllowEmpty = True
        Me.tmxTxtDte.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxTxtDte.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxTxtDte.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.tmxTxtDte.EmptyIsNow = True
        Me.tmxTxtDte.FireEnterEvent = False
        Me.tmxTxtDte.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxTxtDte.Format = "dd/MM/yyyy"
        Me.tmxTxtDte.HandleTabInternal = False
        Me.tmxTxtDte.IgnoreInpErrors = False
        Me.tmxTxtDte.Location = New System.Drawing.Point(20, 45)
        Me.tmxTxtDte.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.tmxTxtDte.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.tmxTxtDte.Name = "tmxTxtDte"
        Me.tmxTxtDte.ShowWarning = True
        Me.tmxTxtDte.Size = New System.Drawing.Size(100, 22)
        Me.tmxTxtDte.TabIndex = 1
        Me.tmxTxtDte.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.tmxTxtDte.WorkYear = 2012
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 78)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Belegnummer"
        '
        'tmxTxtBlg
        '
        Me.tmxTxtBlg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxTxtBlg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxTxtBlg.FireEnterEvent = False
        Me.tmxTxtBlg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxTxtBlg.Location = New System.Drawing.Point(20, 97)
        Me.tmxTxtBlg.Name = "tmxTxtBlg"
        Me.tmxTxtBlg.Size = New System.Drawing.Size(100, 22)
        Me.tmxTxtBlg.TabIndex = 3
        '
        'tmxTxtBTxt
        '
        Me.tmxTxtBTxt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxTxtBTxt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxTxtBTxt.FireEnterEvent = False
        Me.tmxTxtBTxt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxTxtBTxt.Location = New System.Drawing.Point(136, 45)
        Me.tmxTxtBTxt.Multiline = True
        Me.tmxTxtBTxt.Name = "tmxTxtBTxt"
        Me.tmxTxtBTxt.Size = New System.Drawing.Size(448, 74)
        Me.tmxTxtBTxt.TabIndex = 5
        '
        'lblBtxt
        '
        Me.lblBtxt.AutoSize = True
        Me.lblBtxt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBtxt.Location = New System.Drawing.Point(133, 26)
        Me.lblBtxt.Name = "lblBtxt"
        Me.lblBtxt.Size = New System.Drawing.Size(94, 16)
        Me.lblBtxt.TabIndex = 4
        Me.lblBtxt.Text = "Buchungstext"
        '
        'lblEin
        '
        Me.lblEin.AutoSize = True
        Me.lblEin.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEin.Location = New System.Drawing.Point(630, 26)
        Me.lblEin.Name = "lblEin"
        Me.lblEin.Size = New System.Drawing.Size(72, 16)
        Me.lblEin.TabIndex = 6
        Me.lblEin.Text = "Einnahme"
        '
        'tmxDecEin
        '
        Me.tmxDecEin.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxDecEin.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxDecEin.FireEnterEvent = False
        Me.tmxDecEin.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxDecEin.Format = "#,##0.00"
        Me.tmxDecEin.HandleTabInternal = False
        Me.tmxDecEin.IgnoreInpErrors = False
        Me.tmxDecEin.Location = New System.Drawing.Point(602, 45)
        Me.tmxDecEin.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.tmxDecEin.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.tmxDecEin.Name = "tmxDecEin"
        Me.tmxDecEin.ShowWarning = True
        Me.tmxDecEin.Size = New System.Drawing.Size(100, 22)
        Me.tmxDecEin.TabIndex = 7
        Me.tmxDecEin.Text = "0,00"
        Me.tmxDecEin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tmxDecEin.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'tmxDecAus
        '
        Me.tmxDecAus.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxDecAus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxDecAus.FireEnterEvent = False
        Me.tmxDecAus.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxDecAus.Format = "#,##0.00"
        Me.tmxDecAus.HandleTabInternal = False
        Me.tmxDecAus.IgnoreInpErrors = False
        Me.tmxDecAus.Location = New System.Drawing.Point(723, 45)
        Me.tmxDecAus.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.tmxDecAus.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.tmxDecAus.Name = "tmxDecAus"
        Me.tmxDecAus.ShowWarning = True
        Me.tmxDecAus.Size = New System.Drawing.Size(100, 22)
        Me.tmxDecAus.TabIndex = 9
        Me.tmxDecAus.Text = "0,00"
        Me.tmxDecAus.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tmxDecAus.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'lblAusg
        '
        Me.lblAusg.AutoSize = True
        Me.lblAusg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAusg.Location = New System.Drawing.Point(760, 26)
        Me.lblAusg.Name = "lblAusg"
        Me.lblAusg.Size = New System.Drawing.Size(63, 16)
        Me.lblAusg.TabIndex = 8
        Me.lblAusg.Text = "Ausgabe"
        '
        'tmxDecMwst
        '
        Me.tmxDecMwst.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxDecMwst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxDecMwst.FireEnterEvent = False
        Me.tmxDecMwst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxDecMwst.Format = "#,##0.00"
        Me.tmxDecMwst.HandleTabInternal = False
        Me.tmxDecMwst.IgnoreInpErrors = False
        Me.tmxDecMwst.Location = New System.Drawing.Point(845, 45)
        Me.tmxDecMwst.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.tmxDecMwst.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.tmxDecMwst.Name = "tmxDecMwst"
        Me.tmxDecMwst.ShowWarning = True
        Me.tmxDecMwst.Size = New System.Drawing.Size(76, 22)
        Me.tmxDecMwst.TabIndex = 11
        Me.tmxDecMwst.Text = "0,00"
        Me.tmxDecMwst.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tmxDecMwst.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'lblMwst
        '
        Me.lblMwst.AutoSize = True
        Me.lblMwst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMwst.Location = New System.Drawing.Point(842, 26)
        Me.lblMwst.Name = "lblMwst"
        Me.lblMwst.Size = New System.Drawing.Size(79, 16)
        Me.lblMwst.TabIndex = 10
        Me.lblMwst.Text = "MwSt.-Satz"
        '
        'lblGKTO
        '
        Me.lblGKTO.AutoSize = True
        Me.lblGKTO.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGKTO.Location = New System.Drawing.Point(599, 78)
        Me.lblGKTO.Name = "lblGKTO"
        Me.lblGKTO.Size = New System.Drawing.Size(85, 16)
        Me.lblGKTO.TabIndex = 12
        Me.lblGKTO.Text = "Gegenkonto"
        '
        'tmxIntGKTO
        '
        Me.tmxIntGKTO.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxIntGKTO.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxIntGKTO.FireEnterEvent = False
        Me.tmxIntGKTO.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxIntGKTO.Format = "#0"
        Me.tmxIntGKTO.HandleTabInternal = False
        Me.tmxIntGKTO.IgnoreInpErrors = False
        Me.tmxIntGKTO.Location = New System.Drawing.Point(602, 97)
        Me.tmxIntGKTO.MaximumValue = Integer.MaxValue
        Me.tmxIntGKTO.MinimumValue = Integer.MinValue
        Me.tmxIntGKTO.Name = "tmxIntGKTO"
        Me.tmxIntGKTO.ShowWarning = True
        Me.tmxIntGKTO.Size = New System.Drawing.Size(100, 22)
        Me.tmxIntGKTO.TabIndex = 13
        Me.tmxIntGKTO.Text = "0"
        Me.tmxIntGKTO.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tmxIntGKTO.Value = 0
        '
        'lblKtoInfo
        '
        Me.lblKtoInfo.BackColor = System.Drawing.Color.White
        Me.lblKtoInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKtoInfo.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKtoInfo.Location = New System.Drawing.Point(723, 95)
        Me.lblKtoInfo.Name = "lblKtoInfo"
        Me.lblKtoInfo.Size = New System.Drawing.Size(198, 23)
        Me.lblKtoInfo.TabIndex = 14
        Me.lblKtoInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tmxBtnOK
        '
        Me.tmxBtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnOK.FireEnterEvent = False
        Me.tmxBtnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnOK.Location = New System.Drawing.Point(602, 140)
        Me.tmxBtnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnOK.Name = "tmxBtnOK"
        Me.tmxBtnOK.Size = New System.Drawing.Size(150, 36)
        Me.tmxBtnOK.TabIndex = 15
        Me.tmxBtnOK.Text = "Speichern"
        Me.tmxBtnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NONE
        Me.tmxBtnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.TmxOkButton
        Me.tmxBtnOK.QuavitoDrawFocusRect = True
        Me.tmxBtnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.TmxNoEvents
        Me.tmxBtnOK.QuavitoIsMover = False
        Me.tmxBtnOK.QuavitoWithShaddow = True
        '
        'tmxBtnStrn
        '
        Me.tmxBtnStrn.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnStrn.FireEnterEvent = False
        Me.tmxBtnStrn.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnStrn.Location = New System.Drawing.Point(771, 140)
        Me.tmxBtnStrn.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnStrn.Name = "tmxBtnStrn"
        Me.tmxBtnStrn.Size = New System.Drawing.Size(150, 36)
        Me.tmxBtnStrn.TabIndex = 16
        Me.tmxBtnStrn.Text = "Stornieren"
        Me.tmxBtnStrn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnStrn.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NONE
        Me.tmxBtnStrn.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.TmxCloseButton
        Me.tmxBtnStrn.QuavitoDrawFocusRect = True
        Me.tmxBtnStrn.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.TmxNoEvents
        Me.tmxBtnStrn.QuavitoIsMover = False
        Me.tmxBtnStrn.QuavitoWithShaddow = True
        '
        'ucQuavariaManEing
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tmxBtnStrn)
        Me.Controls.Add(Me.tmxBtnOK)
        Me.Controls.Add(Me.lblKtoInfo)
        Me.Controls.Add(Me.tmxIntGKTO)
        Me.Controls.Add(Me.lblGKTO)
        Me.Controls.Add(Me.tmxDecMwst)
        Me.Controls.Add(Me.lblMwst)
        Me.Controls.Add(Me.tmxDecAus)
        Me.Controls.Add(Me.lblAusg)
        Me.Controls.Add(Me.tmxDecEin)
        Me.Controls.Add(Me.lblEin)
        Me.Controls.Add(Me.tmxTxtBTxt)
        Me.Controls.Add(Me.lblBtxt)
        Me.Controls.Add(Me.tmxTxtBlg)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tmxTxtDte)
        Me.Controls.Add(Me.lblDte)
        Me.Name = "ucQuavariaManEing"
        Me.Size = New System.Drawing.Size(980, 190)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDte As System.Windows.Forms.Label
    Friend WithEvents tmxTxtDte As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tmxTxtBlg As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents tmxTxtBTxt As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents lblBtxt As System.Windows.Forms.Label
    Friend WithEvents lblEin As System.Windows.Forms.Label
    Friend WithEvents tmxDecEin As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents tmxDecAus As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblAusg As System.Windows.Forms.Label
    Friend WithEvents tmxDecMwst As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblMwst As System.Windows.Forms.Label
    Friend WithEvents lblGKTO As System.Windows.Forms.Label
    Friend WithEvents tmxIntGKTO As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents lblKtoInfo As System.Windows.Forms.Label
    Friend WithEvents tmxBtnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnStrn As Weltenor.Common.Gui.ccQuavitoButton

End Class
