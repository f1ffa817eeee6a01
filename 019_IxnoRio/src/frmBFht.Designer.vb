<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBFht
    Inherits System.Windows.Forms.Form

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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.lblFhtLen = New System.Windows.Forms.Label
        Me.txtLen = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtTip = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.tmxCancel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxOK = New Weltenor.Common.Gui.ccQuavitoButton
        Me.cmbZhlg = New Weltenor.Common.Gui.ccQuavitoCombo
        Me.txtPrice = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtBrf = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtKst = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtZiel = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtStart = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtBuch = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.tmxTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.tmxDel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.txtTourPrice = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.lblFp = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Buchungstext"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 92)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "von"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 120)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "nach"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(14, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(94, 16)
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Kostenträger"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(14, 176)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(94, 16)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "BRF-Nummer"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(120, 229)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 16)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Ges.-Betrag"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(14, 283)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 16)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "Zahlungsart"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(226, 229)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(94, 16)
        Me.Label11.TabIndex = 15
        Me.Label11.Text = "Trinkgeld"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblFhtLen
        '
        Me.lblFhtLen.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFhtLen.Location = New System.Drawing.Point(14, 204)
        Me.lblFhtLen.Name = "lblFhtLen"
        Me.lblFhtLen.Size = New System.Drawing.Size(94, 16)
        Me.lblFhtLen.TabIndex = 11
        Me.lblFhtLen.Text = "Fahrtlänge"
        Me.lblFhtLen.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtLen
        '
        Me.txtLen.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtLen.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLen.FireEnterEvent = False
        Me.txtLen.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLen.Format = "#,##0.0"
        Me.txtLen.HandleTabInternal = False
        Me.txtLen.IgnoreInpErrors = False
        Me.txtLen.Location = New System.Drawing.Point(114, 202)
        Me.txtLen.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtLen.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtLen.Name = "txtLen"
        Me.txtLen.ShowWarning = True
        Me.txtLen.Size = New System.Drawing.Size(100, 22)
        Me.txtLen.TabIndex = 12
        Me.txtLen.Text = "0,0"
        Me.txtLen.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtLen.Value = New Decimal(New Integer() {0, 0, 0, 65536})
        '
        'txtTip
        '
        Me.txtTip.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTip.FireEnterEvent = False
        Me.txtTip.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTip.Format = "#,##0.00"
        Me.txtTip.HandleTabInternal = False
        Me.txtTip.IgnoreInpErrors = False
        Me.txtTip.Location = New System.Drawing.Point(229, 249)
        Me.txtTip.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTip.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTip.Name = "txtTip"
        Me.txtTip.ShowWarning = True
        Me.txtTip.Size = New System.Drawing.Size(91, 22)
        Me.txtTip.TabIndex = 16
        Me.txtTip.Text = "0,00"
        Me.txtTip.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTip.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'tmxCancel
        '
        Me.tmxCancel.BackColor = System.Drawing.SystemColors.Control
        Me.tmxCancel.FireEnterEvent = False
        Me.tmxCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxCancel.Location = New System.Drawing.Point(306, 323)
        Me.tmxCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxCancel.Name = "tmxCancel"
        Me.tmxCancel.Size = New System.Drawing.Size(150, 39)
        Me.tmxCancel.TabIndex = 22
        Me.tmxCancel.Text = "Abbrechen"
        Me.tmxCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.CciMove_None
        Me.tmxCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.CciCancelBtn
        Me.tmxCancel.QuavitoDrawFocusRect = True
        Me.tmxCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CciClick
        Me.tmxCancel.QuavitoIsMover = False
        Me.tmxCancel.QuavitoWithShaddow = True
        '
        'tmxOK
        '
        Me.tmxOK.BackColor = System.Drawing.SystemColors.Control
        Me.tmxOK.FireEnterEvent = False
        Me.tmxOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxOK.Location = New System.Drawing.Point(131, 323)
        Me.tmxOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxOK.Name = "tmxOK"
        Me.tmxOK.Size = New System.Drawing.Size(150, 39)
        Me.tmxOK.TabIndex = 21
        Me.tmxOK.Text = "Übernehmen"
        Me.tmxOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.CciMove_None
        Me.tmxOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.CciOkBtn
        Me.tmxOK.QuavitoDrawFocusRect = True
        Me.tmxOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CciClick
        Me.tmxOK.QuavitoIsMover = False
        Me.tmxOK.QuavitoWithShaddow = True
        '
        'cmbZhlg
        '
        Me.cmbZhlg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmbZhlg.ColumnSpace = 5
        Me.cmbZhlg.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.cmbZhlg.DontOpenOnEmpty = True
        Me.cmbZhlg.DroppedDown = False
        Me.cmbZhlg.ExpandOnFocus = True
        Me.cmbZhlg.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbZhlg.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbZhlg.ItemHeight = 20
        Me.cmbZhlg.Location = New System.Drawing.Point(114, 277)
        Me.cmbZhlg.MinimumSize = New System.Drawing.Size(50, 10)
        Me.cmbZhlg.Name = "cmbZhlg"
        Me.cmbZhlg.SelectedIndex = -1
        Me.cmbZhlg.SelectedRow = Nothing
        Me.cmbZhlg.Size = New System.Drawing.Size(312, 22)
        Me.cmbZhlg.TabIndex = 20
        Me.cmbZhlg.Text = "CcTmxCombo1"
        Me.cmbZhlg.UseHeader = True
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
        Me.txtPrice.Location = New System.Drawing.Point(114, 249)
        Me.txtPrice.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtPrice.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtPrice.Name = "txtPrice"
        Me.txtPrice.ShowWarning = True
        Me.txtPrice.Size = New System.Drawing.Size(100, 22)
        Me.txtPrice.TabIndex = 14
        Me.txtPrice.Text = "0,00"
        Me.txtPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtPrice.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtBrf
        '
        Me.txtBrf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBrf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBrf.FireEnterEvent = False
        Me.txtBrf.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBrf.Location = New System.Drawing.Point(114, 174)
        Me.txtBrf.Name = "txtBrf"
        Me.txtBrf.Size = New System.Drawing.Size(518, 22)
        Me.txtBrf.TabIndex = 10
        '
        'txtKst
        '
        Me.txtKst.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKst.FireEnterEvent = False
        Me.txtKst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKst.Location = New System.Drawing.Point(114, 146)
        Me.txtKst.Name = "txtKst"
        Me.txtKst.Size = New System.Drawing.Size(518, 22)
        Me.txtKst.TabIndex = 8
        '
        'txtZiel
        '
        Me.txtZiel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZiel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZiel.FireEnterEvent = False
        Me.txtZiel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZiel.Location = New System.Drawing.Point(114, 118)
        Me.txtZiel.Name = "txtZiel"
        Me.txtZiel.Size = New System.Drawing.Size(518, 22)
        Me.txtZiel.TabIndex = 6
        '
        'txtStart
        '
        Me.txtStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStart.FireEnterEvent = False
        Me.txtStart.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStart.Location = New System.Drawing.Point(114, 90)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(518, 22)
        Me.txtStart.TabIndex = 4
        '
        'txtBuch
        '
        Me.txtBuch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBuch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBuch.FireEnterEvent = False
        Me.txtBuch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBuch.Location = New System.Drawing.Point(114, 62)
        Me.txtBuch.Name = "txtBuch"
        Me.txtBuch.Size = New System.Drawing.Size(518, 22)
        Me.txtBuch.TabIndex = 2
        '
        'tmxTitle
        '
        Me.tmxTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.tmxTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.tmxTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxTitle.Location = New System.Drawing.Point(2, 0)
        Me.tmxTitle.Name = "tmxTitle"
        Me.tmxTitle.Size = New System.Drawing.Size(666, 36)
        Me.tmxTitle.TabIndex = 0
        Me.tmxTitle.Text = "Botenfahrten buchen"
        '
        'tmxDel
        '
        Me.tmxDel.BackColor = System.Drawing.SystemColors.Control
        Me.tmxDel.FireEnterEvent = False
        Me.tmxDel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxDel.Location = New System.Drawing.Point(482, 323)
        Me.tmxDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxDel.Name = "tmxDel"
        Me.tmxDel.Size = New System.Drawing.Size(150, 39)
        Me.tmxDel.TabIndex = 23
        Me.tmxDel.Text = "Entfernen"
        Me.tmxDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.CciMove_None
        Me.tmxDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.CciDeleteBtn
        Me.tmxDel.QuavitoDrawFocusRect = True
        Me.tmxDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CciClick
        Me.tmxDel.QuavitoIsMover = False
        Me.tmxDel.QuavitoWithShaddow = True
        '
        'txtTourPrice
        '
        Me.txtTourPrice.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTourPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTourPrice.FireEnterEvent = False
        Me.txtTourPrice.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTourPrice.Format = "#,##0.00"
        Me.txtTourPrice.HandleTabInternal = False
        Me.txtTourPrice.IgnoreInpErrors = False
        Me.txtTourPrice.Location = New System.Drawing.Point(335, 249)
        Me.txtTourPrice.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTourPrice.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTourPrice.Name = "txtTourPrice"
        Me.txtTourPrice.ShowWarning = True
        Me.txtTourPrice.Size = New System.Drawing.Size(91, 22)
        Me.txtTourPrice.TabIndex = 18
        Me.txtTourPrice.Text = "0,00"
        Me.txtTourPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTourPrice.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'lblFp
        '
        Me.lblFp.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFp.Location = New System.Drawing.Point(332, 229)
        Me.lblFp.Name = "lblFp"
        Me.lblFp.Size = New System.Drawing.Size(94, 16)
        Me.lblFp.TabIndex = 17
        Me.lblFp.Text = "Fahrpreis"
        Me.lblFp.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmBFht
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(670, 383)
        Me.Controls.Add(Me.txtTourPrice)
        Me.Controls.Add(Me.lblFp)
        Me.Controls.Add(Me.tmxDel)
        Me.Controls.Add(Me.txtLen)
        Me.Controls.Add(Me.lblFhtLen)
        Me.Controls.Add(Me.txtTip)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.tmxCancel)
        Me.Controls.Add(Me.tmxOK)
        Me.Controls.Add(Me.cmbZhlg)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPrice)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtBrf)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtKst)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtZiel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtStart)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtBuch)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tmxTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmBFht"
        Me.ShowInTaskbar = False
        Me.Text = "frmBFht"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmxTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtBuch As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtStart As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtZiel As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtKst As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtBrf As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPrice As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cmbZhlg As Weltenor.Common.Gui.ccQuavitoCombo
    Friend WithEvents tmxOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxCancel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents txtTip As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtLen As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblFhtLen As System.Windows.Forms.Label
    Friend WithEvents tmxDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents txtTourPrice As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblFp As System.Windows.Forms.Label
End Class
