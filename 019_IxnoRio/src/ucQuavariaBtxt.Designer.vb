<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaBtxt
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtNr = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32
        Me.CcQuavitoCheck1 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtBTxt = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtEinn = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtAusg = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtMwst = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtKto = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32
        Me.lblKtoInfo = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.CcQuavitoCheck2 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.CcQuavitoCheck3 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.CcQuavitoCheck4 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.CcQuavitoCheck5 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.CcQuavitoCheck6 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.CcQuavitoCheck7 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.btnQuavitoOk = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnQuavitoDel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.CcQuavitoCheck8 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(53, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Textnr."
        '
        'txtNr
        '
        Me.txtNr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNr.FireEnterEvent = False
        Me.txtNr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtNr.Format = "#0"
        Me.txtNr.HandleTabInternal = False
        Me.txtNr.IgnoreInpErrors = False
        Me.txtNr.Location = New System.Drawing.Point(22, 67)
        Me.txtNr.MaximumValue = System.Int32.MaxValue
        Me.txtNr.MinimumValue = System.Int32.MinValue
        Me.txtNr.Name = "txtNr"
        Me.txtNr.ShowWarning = True
        Me.txtNr.Size = New System.Drawing.Size(53, 22)
        Me.txtNr.TabIndex = 1
        Me.txtNr.Text = "0"
        Me.txtNr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNr.Value = 0
        '
        'CcQuavitoCheck1
        '
        Me.CcQuavitoCheck1.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck1.Checked = False
        Me.CcQuavitoCheck1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck1.Location = New System.Drawing.Point(22, 102)
        Me.CcQuavitoCheck1.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck1.Name = "CcQuavitoCheck1"
        Me.CcQuavitoCheck1.Size = New System.Drawing.Size(133, 22)
        Me.CcQuavitoCheck1.TabIndex = 2
        Me.CcQuavitoCheck1.Text = "Belegnr. autom."
        Me.CcQuavitoCheck1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CcQuavitoCheck1.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(164, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Buchungstext"
        '
        'txtBTxt
        '
        Me.txtBTxt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBTxt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBTxt.FireEnterEvent = False
        Me.txtBTxt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBTxt.Location = New System.Drawing.Point(167, 67)
        Me.txtBTxt.Multiline = True
        Me.txtBTxt.Name = "txtBTxt"
        Me.txtBTxt.Size = New System.Drawing.Size(460, 76)
        Me.txtBTxt.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(676, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(72, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Einnahme"
        '
        'txtEinn
        '
        Me.txtEinn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtEinn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtEinn.FireEnterEvent = False
        Me.txtEinn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtEinn.Format = "#,##0.00"
        Me.txtEinn.HandleTabInternal = False
        Me.txtEinn.IgnoreInpErrors = False
        Me.txtEinn.Location = New System.Drawing.Point(648, 72)
        Me.txtEinn.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtEinn.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtEinn.Name = "txtEinn"
        Me.txtEinn.ShowWarning = True
        Me.txtEinn.Size = New System.Drawing.Size(100, 22)
        Me.txtEinn.TabIndex = 6
        Me.txtEinn.Text = "0,00"
        Me.txtEinn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtEinn.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtAusg
        '
        Me.txtAusg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtAusg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAusg.FireEnterEvent = False
        Me.txtAusg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAusg.Format = "#,##0.00"
        Me.txtAusg.HandleTabInternal = False
        Me.txtAusg.IgnoreInpErrors = False
        Me.txtAusg.Location = New System.Drawing.Point(766, 72)
        Me.txtAusg.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtAusg.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtAusg.Name = "txtAusg"
        Me.txtAusg.ShowWarning = True
        Me.txtAusg.Size = New System.Drawing.Size(100, 22)
        Me.txtAusg.TabIndex = 8
        Me.txtAusg.Text = "0,00"
        Me.txtAusg.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtAusg.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(803, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(63, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Ausgabe"
        '
        'txtMwst
        '
        Me.txtMwst.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtMwst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMwst.FireEnterEvent = False
        Me.txtMwst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMwst.Format = "#,##0.00"
        Me.txtMwst.HandleTabInternal = False
        Me.txtMwst.IgnoreInpErrors = False
        Me.txtMwst.Location = New System.Drawing.Point(884, 72)
        Me.txtMwst.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtMwst.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtMwst.Name = "txtMwst"
        Me.txtMwst.ShowWarning = True
        Me.txtMwst.Size = New System.Drawing.Size(71, 22)
        Me.txtMwst.TabIndex = 10
        Me.txtMwst.Text = "0,00"
        Me.txtMwst.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtMwst.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(912, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(43, 16)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "MwSt"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(645, 102)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(45, 16)
        Me.Label6.TabIndex = 11
        Me.Label6.Text = "Konto"
        '
        'txtKto
        '
        Me.txtKto.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKto.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKto.FireEnterEvent = False
        Me.txtKto.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKto.Format = "#0"
        Me.txtKto.HandleTabInternal = False
        Me.txtKto.IgnoreInpErrors = False
        Me.txtKto.Location = New System.Drawing.Point(648, 121)
        Me.txtKto.MaximumValue = System.Int32.MaxValue
        Me.txtKto.MinimumValue = System.Int32.MinValue
        Me.txtKto.Name = "txtKto"
        Me.txtKto.ShowWarning = True
        Me.txtKto.Size = New System.Drawing.Size(100, 22)
        Me.txtKto.TabIndex = 12
        Me.txtKto.Text = "0"
        Me.txtKto.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKto.Value = 0
        '
        'lblKtoInfo
        '
        Me.lblKtoInfo.BackColor = System.Drawing.Color.White
        Me.lblKtoInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKtoInfo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKtoInfo.Location = New System.Drawing.Point(766, 121)
        Me.lblKtoInfo.Name = "lblKtoInfo"
        Me.lblKtoInfo.Size = New System.Drawing.Size(189, 23)
        Me.lblKtoInfo.TabIndex = 13
        Me.lblKtoInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(19, 171)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(133, 16)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Eingabe setzen auf:"
        '
        'CcQuavitoCheck2
        '
        Me.CcQuavitoCheck2.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck2.Checked = False
        Me.CcQuavitoCheck2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck2.Location = New System.Drawing.Point(169, 171)
        Me.CcQuavitoCheck2.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck2.Name = "CcQuavitoCheck2"
        Me.CcQuavitoCheck2.Size = New System.Drawing.Size(75, 16)
        Me.CcQuavitoCheck2.TabIndex = 15
        Me.CcQuavitoCheck2.Text = "Datum"
        Me.CcQuavitoCheck2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CcQuavitoCheck3
        '
        Me.CcQuavitoCheck3.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck3.Checked = False
        Me.CcQuavitoCheck3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck3.Location = New System.Drawing.Point(262, 171)
        Me.CcQuavitoCheck3.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck3.Name = "CcQuavitoCheck3"
        Me.CcQuavitoCheck3.Size = New System.Drawing.Size(118, 16)
        Me.CcQuavitoCheck3.TabIndex = 16
        Me.CcQuavitoCheck3.Text = "Buchungstext"
        Me.CcQuavitoCheck3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CcQuavitoCheck4
        '
        Me.CcQuavitoCheck4.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck4.Checked = False
        Me.CcQuavitoCheck4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck4.Location = New System.Drawing.Point(401, 171)
        Me.CcQuavitoCheck4.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck4.Name = "CcQuavitoCheck4"
        Me.CcQuavitoCheck4.Size = New System.Drawing.Size(94, 16)
        Me.CcQuavitoCheck4.TabIndex = 17
        Me.CcQuavitoCheck4.Text = "Einnahme"
        Me.CcQuavitoCheck4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CcQuavitoCheck5
        '
        Me.CcQuavitoCheck5.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck5.Checked = False
        Me.CcQuavitoCheck5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck5.Location = New System.Drawing.Point(523, 171)
        Me.CcQuavitoCheck5.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck5.Name = "CcQuavitoCheck5"
        Me.CcQuavitoCheck5.Size = New System.Drawing.Size(84, 16)
        Me.CcQuavitoCheck5.TabIndex = 18
        Me.CcQuavitoCheck5.Text = "Ausgabe"
        Me.CcQuavitoCheck5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CcQuavitoCheck6
        '
        Me.CcQuavitoCheck6.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck6.Checked = False
        Me.CcQuavitoCheck6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck6.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck6.Location = New System.Drawing.Point(639, 171)
        Me.CcQuavitoCheck6.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck6.Name = "CcQuavitoCheck6"
        Me.CcQuavitoCheck6.Size = New System.Drawing.Size(75, 16)
        Me.CcQuavitoCheck6.TabIndex = 19
        Me.CcQuavitoCheck6.Text = "Konto"
        Me.CcQuavitoCheck6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CcQuavitoCheck7
        '
        Me.CcQuavitoCheck7.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck7.Checked = False
        Me.CcQuavitoCheck7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck7.Location = New System.Drawing.Point(739, 171)
        Me.CcQuavitoCheck7.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck7.Name = "CcQuavitoCheck7"
        Me.CcQuavitoCheck7.Size = New System.Drawing.Size(68, 16)
        Me.CcQuavitoCheck7.TabIndex = 20
        Me.CcQuavitoCheck7.Text = "MwSt"
        Me.CcQuavitoCheck7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnQuavitoOk
        '
        Me.btnQuavitoOk.BackColor = System.Drawing.SystemColors.Control
        Me.btnQuavitoOk.FireEnterEvent = False
        Me.btnQuavitoOk.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnQuavitoOk.Location = New System.Drawing.Point(620, 209)
        Me.btnQuavitoOk.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnQuavitoOk.Name = "btnQuavitoOk"
        Me.btnQuavitoOk.Size = New System.Drawing.Size(150, 37)
        Me.btnQuavitoOk.TabIndex = 22
        Me.btnQuavitoOk.Text = "Speichern"
        Me.btnQuavitoOk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnQuavitoOk.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.mvNon
        Me.btnQuavitoOk.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.cmdNormal
        Me.btnQuavitoOk.QuavitoDrawFocusRect = True
        Me.btnQuavitoOk.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoEventNon
        Me.btnQuavitoOk.QuavitoIsMover = False
        Me.btnQuavitoOk.QuavitoWithShaddow = True
        '
        'btnQuavitoDel
        '
        Me.btnQuavitoDel.BackColor = System.Drawing.SystemColors.Control
        Me.btnQuavitoDel.FireEnterEvent = False
        Me.btnQuavitoDel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnQuavitoDel.Location = New System.Drawing.Point(805, 209)
        Me.btnQuavitoDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnQuavitoDel.Name = "btnQuavitoDel"
        Me.btnQuavitoDel.Size = New System.Drawing.Size(150, 37)
        Me.btnQuavitoDel.TabIndex = 23
        Me.btnQuavitoDel.Text = "Löschen"
        Me.btnQuavitoDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnQuavitoDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.mvNon
        Me.btnQuavitoDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.cmdDelete
        Me.btnQuavitoDel.QuavitoDrawFocusRect = True
        Me.btnQuavitoDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoEventNon
        Me.btnQuavitoDel.QuavitoIsMover = False
        Me.btnQuavitoDel.QuavitoWithShaddow = True
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.ColumnSpace = 15
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(22, 265)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 120)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(933, 324)
        Me.lvwSel.TabIndex = 24
        Me.lvwSel.Text = "Angelegte Buchungstexte"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = True
        '
        'CcQuavitoCheck8
        '
        Me.CcQuavitoCheck8.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck8.Checked = False
        Me.CcQuavitoCheck8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck8.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck8.Location = New System.Drawing.Point(839, 171)
        Me.CcQuavitoCheck8.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck8.Name = "CcQuavitoCheck8"
        Me.CcQuavitoCheck8.Size = New System.Drawing.Size(116, 16)
        Me.CcQuavitoCheck8.TabIndex = 21
        Me.CcQuavitoCheck8.Text = "Übernehmen"
        Me.CcQuavitoCheck8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucQuavariaBtxt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.CcQuavitoCheck8)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.btnQuavitoDel)
        Me.Controls.Add(Me.btnQuavitoOk)
        Me.Controls.Add(Me.CcQuavitoCheck7)
        Me.Controls.Add(Me.CcQuavitoCheck6)
        Me.Controls.Add(Me.CcQuavitoCheck5)
        Me.Controls.Add(Me.CcQuavitoCheck4)
        Me.Controls.Add(Me.CcQuavitoCheck3)
        Me.Controls.Add(Me.CcQuavitoCheck2)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblKtoInfo)
        Me.Controls.Add(Me.txtKto)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtMwst)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtAusg)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtEinn)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtBTxt)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CcQuavitoCheck1)
        Me.Controls.Add(Me.txtNr)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucQuavariaBtxt"
        Me.Size = New System.Drawing.Size(980, 596)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNr As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents CcQuavitoCheck1 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtBTxt As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtEinn As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtAusg As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtMwst As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtKto As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents lblKtoInfo As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoCheck2 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents CcQuavitoCheck3 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents CcQuavitoCheck4 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents CcQuavitoCheck5 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents CcQuavitoCheck6 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents CcQuavitoCheck7 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents btnQuavitoOk As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnQuavitoDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents CcQuavitoCheck8 As Weltenor.Common.Gui.ccQuavitoCheck

End Class
