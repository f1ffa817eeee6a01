<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldPersLohn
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
        Me.CcQuavitoCheck1 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.txtFestBetr = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.CcQuavitoTextBoxDec1 = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.CcQuavitoCheck2 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.CcQuavitoTextBoxDec2 = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.CcQuavitoCheck3 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CcQuavitoTextBoxDec3 = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.chkNacht = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.CcQuavitoTextBoxDec4 = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.chkNachtErh = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CcQuavitoTextBoxDec5 = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.chkSo = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CcQuavitoTextBoxDec6 = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.chkFT = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CcQuavitoTextBoxDec7 = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.chkXmas = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CcQuavitoTextBoxDec8 = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.CcQuavitoCheck9 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.quavitoBtnSave = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(23, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Lohndaten:"
        '
        'CcQuavitoCheck1
        '
        Me.CcQuavitoCheck1.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck1.Checked = False
        Me.CcQuavitoCheck1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck1.Location = New System.Drawing.Point(29, 59)
        Me.CcQuavitoCheck1.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck1.Name = "CcQuavitoCheck1"
        Me.CcQuavitoCheck1.Size = New System.Drawing.Size(195, 16)
        Me.CcQuavitoCheck1.TabIndex = 1
        Me.CcQuavitoCheck1.Text = "Festgehalt, Betrag:"
        Me.CcQuavitoCheck1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFestBetr
        '
        Me.txtFestBetr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtFestBetr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFestBetr.FireEnterEvent = False
        Me.txtFestBetr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFestBetr.Format = "#,##0.00"
        Me.txtFestBetr.HandleTabInternal = False
        Me.txtFestBetr.IgnoreInpErrors = False
        Me.txtFestBetr.Location = New System.Drawing.Point(230, 56)
        Me.txtFestBetr.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtFestBetr.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtFestBetr.Name = "txtFestBetr"
        Me.txtFestBetr.ShowWarning = True
        Me.txtFestBetr.Size = New System.Drawing.Size(100, 22)
        Me.txtFestBetr.TabIndex = 2
        Me.txtFestBetr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtFestBetr.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'CcQuavitoTextBoxDec1
        '
        Me.CcQuavitoTextBoxDec1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDec1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDec1.FireEnterEvent = False
        Me.CcQuavitoTextBoxDec1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDec1.Format = "#,##0.00"
        Me.CcQuavitoTextBoxDec1.HandleTabInternal = False
        Me.CcQuavitoTextBoxDec1.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDec1.Location = New System.Drawing.Point(230, 84)
        Me.CcQuavitoTextBoxDec1.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.CcQuavitoTextBoxDec1.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.CcQuavitoTextBoxDec1.Name = "CcQuavitoTextBoxDec1"
        Me.CcQuavitoTextBoxDec1.ShowWarning = True
        Me.CcQuavitoTextBoxDec1.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDec1.TabIndex = 4
        Me.CcQuavitoTextBoxDec1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CcQuavitoTextBoxDec1.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'CcQuavitoCheck2
        '
        Me.CcQuavitoCheck2.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck2.Checked = False
        Me.CcQuavitoCheck2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck2.Location = New System.Drawing.Point(29, 87)
        Me.CcQuavitoCheck2.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck2.Name = "CcQuavitoCheck2"
        Me.CcQuavitoCheck2.Size = New System.Drawing.Size(195, 16)
        Me.CcQuavitoCheck2.TabIndex = 3
        Me.CcQuavitoCheck2.Text = "Festgehalt, Stundenlohn:"
        Me.CcQuavitoCheck2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CcQuavitoTextBoxDec2
        '
        Me.CcQuavitoTextBoxDec2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDec2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDec2.FireEnterEvent = False
        Me.CcQuavitoTextBoxDec2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDec2.Format = "#,##0.00"
        Me.CcQuavitoTextBoxDec2.HandleTabInternal = False
        Me.CcQuavitoTextBoxDec2.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDec2.Location = New System.Drawing.Point(230, 112)
        Me.CcQuavitoTextBoxDec2.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.CcQuavitoTextBoxDec2.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.CcQuavitoTextBoxDec2.Name = "CcQuavitoTextBoxDec2"
        Me.CcQuavitoTextBoxDec2.ShowWarning = True
        Me.CcQuavitoTextBoxDec2.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDec2.TabIndex = 6
        Me.CcQuavitoTextBoxDec2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CcQuavitoTextBoxDec2.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'CcQuavitoCheck3
        '
        Me.CcQuavitoCheck3.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck3.Checked = False
        Me.CcQuavitoCheck3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck3.Location = New System.Drawing.Point(29, 115)
        Me.CcQuavitoCheck3.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck3.Name = "CcQuavitoCheck3"
        Me.CcQuavitoCheck3.Size = New System.Drawing.Size(195, 16)
        Me.CcQuavitoCheck3.TabIndex = 5
        Me.CcQuavitoCheck3.Text = "Prozentual, Anteil:"
        Me.CcQuavitoCheck3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(336, 115)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(21, 16)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "%"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton1.Location = New System.Drawing.Point(373, 115)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(65, 20)
        Me.RadioButton1.TabIndex = 8
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "brutto"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Checked = True
        Me.RadioButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton2.Location = New System.Drawing.Point(444, 115)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(60, 20)
        Me.RadioButton2.TabIndex = 9
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "netto"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.CcQuavitoTextBoxDec8)
        Me.Panel1.Controls.Add(Me.CcQuavitoCheck9)
        Me.Panel1.Controls.Add(Me.RadioButton3)
        Me.Panel1.Controls.Add(Me.RadioButton4)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.CcQuavitoTextBoxDec7)
        Me.Panel1.Controls.Add(Me.chkXmas)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.CcQuavitoTextBoxDec6)
        Me.Panel1.Controls.Add(Me.chkFT)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.CcQuavitoTextBoxDec5)
        Me.Panel1.Controls.Add(Me.chkSo)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.CcQuavitoTextBoxDec4)
        Me.Panel1.Controls.Add(Me.chkNachtErh)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.CcQuavitoTextBoxDec3)
        Me.Panel1.Controls.Add(Me.chkNacht)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Location = New System.Drawing.Point(15, 166)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(563, 259)
        Me.Panel1.TabIndex = 10
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(8, 11)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(84, 16)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Zuschläge:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(321, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(21, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "%"
        '
        'CcQuavitoTextBoxDec3
        '
        Me.CcQuavitoTextBoxDec3.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDec3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDec3.FireEnterEvent = False
        Me.CcQuavitoTextBoxDec3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDec3.Format = "#,##0.00"
        Me.CcQuavitoTextBoxDec3.HandleTabInternal = False
        Me.CcQuavitoTextBoxDec3.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDec3.Location = New System.Drawing.Point(215, 45)
        Me.CcQuavitoTextBoxDec3.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.CcQuavitoTextBoxDec3.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.CcQuavitoTextBoxDec3.Name = "CcQuavitoTextBoxDec3"
        Me.CcQuavitoTextBoxDec3.ShowWarning = True
        Me.CcQuavitoTextBoxDec3.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDec3.TabIndex = 9
        Me.CcQuavitoTextBoxDec3.Text = "25,00"
        Me.CcQuavitoTextBoxDec3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CcQuavitoTextBoxDec3.Value = New Decimal(New Integer() {2500, 0, 0, 131072})
        '
        'chkNacht
        '
        Me.chkNacht.BackColor = System.Drawing.SystemColors.Control
        Me.chkNacht.Checked = False
        Me.chkNacht.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNacht.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkNacht.Location = New System.Drawing.Point(14, 48)
        Me.chkNacht.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkNacht.Name = "chkNacht"
        Me.chkNacht.Size = New System.Drawing.Size(195, 16)
        Me.chkNacht.TabIndex = 8
        Me.chkNacht.Text = "Nachtzuschlag:"
        Me.chkNacht.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(321, 76)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(21, 16)
        Me.Label5.TabIndex = 13
        Me.Label5.Text = "%"
        '
        'CcQuavitoTextBoxDec4
        '
        Me.CcQuavitoTextBoxDec4.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDec4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDec4.FireEnterEvent = False
        Me.CcQuavitoTextBoxDec4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDec4.Format = "#,##0.00"
        Me.CcQuavitoTextBoxDec4.HandleTabInternal = False
        Me.CcQuavitoTextBoxDec4.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDec4.Location = New System.Drawing.Point(215, 73)
        Me.CcQuavitoTextBoxDec4.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.CcQuavitoTextBoxDec4.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.CcQuavitoTextBoxDec4.Name = "CcQuavitoTextBoxDec4"
        Me.CcQuavitoTextBoxDec4.ShowWarning = True
        Me.CcQuavitoTextBoxDec4.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDec4.TabIndex = 12
        Me.CcQuavitoTextBoxDec4.Text = "40,00"
        Me.CcQuavitoTextBoxDec4.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CcQuavitoTextBoxDec4.Value = New Decimal(New Integer() {4000, 0, 0, 131072})
        '
        'chkNachtErh
        '
        Me.chkNachtErh.BackColor = System.Drawing.SystemColors.Control
        Me.chkNachtErh.Checked = False
        Me.chkNachtErh.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNachtErh.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkNachtErh.Location = New System.Drawing.Point(14, 76)
        Me.chkNachtErh.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkNachtErh.Name = "chkNachtErh"
        Me.chkNachtErh.Size = New System.Drawing.Size(195, 16)
        Me.chkNachtErh.TabIndex = 11
        Me.chkNachtErh.Text = "erhöhter Nachtzuschlag:"
        Me.chkNachtErh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(321, 104)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(21, 16)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "%"
        '
        'CcQuavitoTextBoxDec5
        '
        Me.CcQuavitoTextBoxDec5.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDec5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDec5.FireEnterEvent = False
        Me.CcQuavitoTextBoxDec5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDec5.Format = "#,##0.00"
        Me.CcQuavitoTextBoxDec5.HandleTabInternal = False
        Me.CcQuavitoTextBoxDec5.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDec5.Location = New System.Drawing.Point(215, 101)
        Me.CcQuavitoTextBoxDec5.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.CcQuavitoTextBoxDec5.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.CcQuavitoTextBoxDec5.Name = "CcQuavitoTextBoxDec5"
        Me.CcQuavitoTextBoxDec5.ShowWarning = True
        Me.CcQuavitoTextBoxDec5.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDec5.TabIndex = 15
        Me.CcQuavitoTextBoxDec5.Text = "50,00"
        Me.CcQuavitoTextBoxDec5.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CcQuavitoTextBoxDec5.Value = New Decimal(New Integer() {5000, 0, 0, 131072})
        '
        'chkSo
        '
        Me.chkSo.BackColor = System.Drawing.SystemColors.Control
        Me.chkSo.Checked = False
        Me.chkSo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkSo.Location = New System.Drawing.Point(14, 104)
        Me.chkSo.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkSo.Name = "chkSo"
        Me.chkSo.Size = New System.Drawing.Size(195, 16)
        Me.chkSo.TabIndex = 14
        Me.chkSo.Text = "Sonntagszuschlag:"
        Me.chkSo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(321, 132)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(21, 16)
        Me.Label7.TabIndex = 19
        Me.Label7.Text = "%"
        '
        'CcQuavitoTextBoxDec6
        '
        Me.CcQuavitoTextBoxDec6.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDec6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDec6.FireEnterEvent = False
        Me.CcQuavitoTextBoxDec6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDec6.Format = "#,##0.00"
        Me.CcQuavitoTextBoxDec6.HandleTabInternal = False
        Me.CcQuavitoTextBoxDec6.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDec6.Location = New System.Drawing.Point(215, 129)
        Me.CcQuavitoTextBoxDec6.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.CcQuavitoTextBoxDec6.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.CcQuavitoTextBoxDec6.Name = "CcQuavitoTextBoxDec6"
        Me.CcQuavitoTextBoxDec6.ShowWarning = True
        Me.CcQuavitoTextBoxDec6.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDec6.TabIndex = 18
        Me.CcQuavitoTextBoxDec6.Text = "125,00"
        Me.CcQuavitoTextBoxDec6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CcQuavitoTextBoxDec6.Value = New Decimal(New Integer() {12500, 0, 0, 131072})
        '
        'chkFT
        '
        Me.chkFT.BackColor = System.Drawing.SystemColors.Control
        Me.chkFT.Checked = False
        Me.chkFT.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFT.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFT.Location = New System.Drawing.Point(14, 132)
        Me.chkFT.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFT.Name = "chkFT"
        Me.chkFT.Size = New System.Drawing.Size(195, 16)
        Me.chkFT.TabIndex = 17
        Me.chkFT.Text = "Feiertagszuschlag:"
        Me.chkFT.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(321, 160)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(21, 16)
        Me.Label8.TabIndex = 22
        Me.Label8.Text = "%"
        '
        'CcQuavitoTextBoxDec7
        '
        Me.CcQuavitoTextBoxDec7.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDec7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDec7.FireEnterEvent = False
        Me.CcQuavitoTextBoxDec7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDec7.Format = "#,##0.00"
        Me.CcQuavitoTextBoxDec7.HandleTabInternal = False
        Me.CcQuavitoTextBoxDec7.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDec7.Location = New System.Drawing.Point(215, 157)
        Me.CcQuavitoTextBoxDec7.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.CcQuavitoTextBoxDec7.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.CcQuavitoTextBoxDec7.Name = "CcQuavitoTextBoxDec7"
        Me.CcQuavitoTextBoxDec7.ShowWarning = True
        Me.CcQuavitoTextBoxDec7.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDec7.TabIndex = 21
        Me.CcQuavitoTextBoxDec7.Text = "150,00"
        Me.CcQuavitoTextBoxDec7.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CcQuavitoTextBoxDec7.Value = New Decimal(New Integer() {15000, 0, 0, 131072})
        '
        'chkXmas
        '
        Me.chkXmas.BackColor = System.Drawing.SystemColors.Control
        Me.chkXmas.Checked = False
        Me.chkXmas.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkXmas.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkXmas.Location = New System.Drawing.Point(14, 160)
        Me.chkXmas.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkXmas.Name = "chkXmas"
        Me.chkXmas.Size = New System.Drawing.Size(195, 16)
        Me.chkXmas.TabIndex = 20
        Me.chkXmas.Text = "Weihnachten, 1. Mai:"
        Me.chkXmas.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(11, 190)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(304, 16)
        Me.Label9.TabIndex = 23
        Me.Label9.Text = "Berechnung der Zuschläge je:"
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton3.Location = New System.Drawing.Point(429, 186)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(76, 20)
        Me.RadioButton3.TabIndex = 25
        Me.RadioButton3.TabStop = True
        Me.RadioButton3.Text = "Schicht"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Checked = True
        Me.RadioButton4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton4.Location = New System.Drawing.Point(358, 186)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(58, 20)
        Me.RadioButton4.TabIndex = 24
        Me.RadioButton4.TabStop = True
        Me.RadioButton4.Text = "Tour"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(321, 212)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(21, 16)
        Me.Label10.TabIndex = 28
        Me.Label10.Text = "%"
        '
        'CcQuavitoTextBoxDec8
        '
        Me.CcQuavitoTextBoxDec8.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDec8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDec8.FireEnterEvent = False
        Me.CcQuavitoTextBoxDec8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDec8.Format = "#,##0.00"
        Me.CcQuavitoTextBoxDec8.HandleTabInternal = False
        Me.CcQuavitoTextBoxDec8.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDec8.Location = New System.Drawing.Point(215, 209)
        Me.CcQuavitoTextBoxDec8.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.CcQuavitoTextBoxDec8.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.CcQuavitoTextBoxDec8.Name = "CcQuavitoTextBoxDec8"
        Me.CcQuavitoTextBoxDec8.ShowWarning = True
        Me.CcQuavitoTextBoxDec8.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDec8.TabIndex = 27
        Me.CcQuavitoTextBoxDec8.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.CcQuavitoTextBoxDec8.Value = New Decimal(New Integer() {0, 0, 0, 0})
        '
        'CcQuavitoCheck9
        '
        Me.CcQuavitoCheck9.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck9.Checked = False
        Me.CcQuavitoCheck9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck9.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck9.Location = New System.Drawing.Point(14, 212)
        Me.CcQuavitoCheck9.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck9.Name = "CcQuavitoCheck9"
        Me.CcQuavitoCheck9.Size = New System.Drawing.Size(195, 16)
        Me.CcQuavitoCheck9.TabIndex = 26
        Me.CcQuavitoCheck9.Text = "Max. Anteil am Lohn:"
        Me.CcQuavitoCheck9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoBtnSave
        '
        Me.quavitoBtnSave.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnSave.FireEnterEvent = False
        Me.quavitoBtnSave.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnSave.Location = New System.Drawing.Point(798, 480)
        Me.quavitoBtnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnSave.Name = "quavitoBtnSave"
        Me.quavitoBtnSave.Size = New System.Drawing.Size(150, 41)
        Me.quavitoBtnSave.TabIndex = 37
        Me.quavitoBtnSave.Text = "Speichern"
        Me.quavitoBtnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.MenuButMain
        Me.quavitoBtnSave.QuavitoDrawFocusRect = True
        Me.quavitoBtnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CCI_None
        Me.quavitoBtnSave.QuavitoIsMover = False
        Me.quavitoBtnSave.QuavitoWithShaddow = True
        '
        'ucChldPersLohn
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.quavitoBtnSave)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CcQuavitoTextBoxDec2)
        Me.Controls.Add(Me.CcQuavitoCheck3)
        Me.Controls.Add(Me.CcQuavitoTextBoxDec1)
        Me.Controls.Add(Me.CcQuavitoCheck2)
        Me.Controls.Add(Me.txtFestBetr)
        Me.Controls.Add(Me.CcQuavitoCheck1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChldPersLohn"
        Me.Size = New System.Drawing.Size(960, 535)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoCheck1 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents txtFestBetr As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents CcQuavitoTextBoxDec1 As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents CcQuavitoCheck2 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents CcQuavitoTextBoxDec2 As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents CcQuavitoCheck3 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBoxDec8 As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents CcQuavitoCheck9 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBoxDec7 As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents chkXmas As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBoxDec6 As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents chkFT As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBoxDec5 As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents chkSo As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBoxDec4 As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents chkNachtErh As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBoxDec3 As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents chkNacht As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoBtnSave As Weltenor.Common.Gui.ccQuavitoButton

End Class
