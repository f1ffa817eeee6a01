<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldPersLohn2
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
        Me.LvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDteVon = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.txtDteBis = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.Label2 = New System.Windows.Forms.Label
        Me.grpAllg = New System.Windows.Forms.GroupBox
        Me.txtBtrMinKm = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkGering = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkUnt = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.grpShtAbr = New System.Windows.Forms.GroupBox
        Me.lblAbEinh = New System.Windows.Forms.Label
        Me.txtBetrAb = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.lblAbTxt = New System.Windows.Forms.Label
        Me.chkAbTyp5 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkAbTyp4 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkAbTyp3 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkAbTyp2 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkAbTyp1 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.grpBrt = New System.Windows.Forms.GroupBox
        Me.chkAddLhn2 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkAddLhn1 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.lblLhnTxt = New System.Windows.Forms.Label
        Me.txtBetrLohn = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.Label4 = New System.Windows.Forms.Label
        Me.chkLhnTyp4 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkLhnTyp3 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkLhnTyp2 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkLhnTyp1 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.btnOK = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnDel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lblDel = New System.Windows.Forms.Label
        Me.btnNew = New Weltenor.Common.Gui.ccQuavitoButton
        Me.grpAllg.SuspendLayout()
        Me.grpShtAbr.SuspendLayout()
        Me.grpBrt.SuspendLayout()
        Me.SuspendLayout()
        '
        'LvwSel
        '
        Me.LvwSel.ColumnSpace = 15
        Me.LvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.LvwSel.DisplayFromIndex = -1
        Me.LvwSel.EnterIsDblClick = True
        Me.LvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSel.ImageList = Nothing
        Me.LvwSel.ItemHeight = 20
        Me.LvwSel.Location = New System.Drawing.Point(17, 16)
        Me.LvwSel.MinimumSize = New System.Drawing.Size(150, 100)
        Me.LvwSel.Name = "LvwSel"
        Me.LvwSel.SearchCaseSensitive = False
        Me.LvwSel.SearchHeader = Nothing
        Me.LvwSel.SearchWrap = True
        Me.LvwSel.SelectedIndex = -1
        Me.LvwSel.SelectedRow = Nothing
        Me.LvwSel.Size = New System.Drawing.Size(276, 204)
        Me.LvwSel.TabIndex = 0
        Me.LvwSel.Text = "Angelegte Zeiträume"
        Me.LvwSel.UseFooter = False
        Me.LvwSel.UseHeader = True
        Me.LvwSel.UseTitle = True
        Me.LvwSel.WithMouseHover = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(341, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(103, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Zeitraum vom: "
        '
        'txtDteVon
        '
        Me.txtDteVon.AllowEmpty = True
        Me.txtDteVon.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDteVon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDteVon.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtDteVon.EmptyIsNow = True
        Me.txtDteVon.FireEnterEvent = False
        Me.txtDteVon.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDteVon.Format = "dd/MM/yyyy"
        Me.txtDteVon.HandleTabInternal = False
        Me.txtDteVon.IgnoreInpErrors = False
        Me.txtDteVon.Location = New System.Drawing.Point(450, 45)
        Me.txtDteVon.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteVon.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtDteVon.Name = "txtDteVon"
        Me.txtDteVon.ShowWarning = True
        Me.txtDteVon.Size = New System.Drawing.Size(100, 22)
        Me.txtDteVon.TabIndex = 2
        Me.txtDteVon.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtDteVon.WorkYear = 0
        '
        'txtDteBis
        '
        Me.txtDteBis.AllowEmpty = True
        Me.txtDteBis.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDteBis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDteBis.EmptyDate = New Date(2100, 12, 31, 0, 0, 0, 0)
        Me.txtDteBis.EmptyIsNow = False
        Me.txtDteBis.FireEnterEvent = False
        Me.txtDteBis.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDteBis.Format = "dd/MM/yyyy"
        Me.txtDteBis.HandleTabInternal = False
        Me.txtDteBis.IgnoreInpErrors = False
        Me.txtDteBis.Location = New System.Drawing.Point(645, 45)
        Me.txtDteBis.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteBis.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtDteBis.Name = "txtDteBis"
        Me.txtDteBis.ShowWarning = True
        Me.txtDteBis.Size = New System.Drawing.Size(100, 22)
        Me.txtDteBis.TabIndex = 4
        Me.txtDteBis.Value = New Date(2100, 12, 31, 0, 0, 0, 0)
        Me.txtDteBis.WorkYear = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(574, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(65, 16)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "bis zum: "
        '
        'grpAllg
        '
        Me.grpAllg.Controls.Add(Me.txtBtrMinKm)
        Me.grpAllg.Controls.Add(Me.Label3)
        Me.grpAllg.Controls.Add(Me.chkGering)
        Me.grpAllg.Controls.Add(Me.chkUnt)
        Me.grpAllg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grpAllg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpAllg.Location = New System.Drawing.Point(342, 88)
        Me.grpAllg.Name = "grpAllg"
        Me.grpAllg.Size = New System.Drawing.Size(563, 132)
        Me.grpAllg.TabIndex = 5
        Me.grpAllg.TabStop = False
        Me.grpAllg.Text = "Allgemeine Daten"
        '
        'txtBtrMinKm
        '
        Me.txtBtrMinKm.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBtrMinKm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBtrMinKm.FireEnterEvent = False
        Me.txtBtrMinKm.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBtrMinKm.Format = "#,##0.00"
        Me.txtBtrMinKm.HandleTabInternal = False
        Me.txtBtrMinKm.IgnoreInpErrors = False
        Me.txtBtrMinKm.Location = New System.Drawing.Point(415, 34)
        Me.txtBtrMinKm.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtBtrMinKm.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtBtrMinKm.Name = "txtBtrMinKm"
        Me.txtBtrMinKm.ShowWarning = True
        Me.txtBtrMinKm.Size = New System.Drawing.Size(100, 22)
        Me.txtBtrMinKm.TabIndex = 3
        Me.txtBtrMinKm.Text = "0,00"
        Me.txtBtrMinKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtBtrMinKm.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(232, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(168, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Mindest-Kilometerschnitt:"
        '
        'chkGering
        '
        Me.chkGering.BackColor = System.Drawing.SystemColors.Control
        Me.chkGering.Checked = False
        Me.chkGering.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkGering.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkGering.Location = New System.Drawing.Point(35, 58)
        Me.chkGering.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkGering.Name = "chkGering"
        Me.chkGering.Size = New System.Drawing.Size(192, 20)
        Me.chkGering.TabIndex = 1
        Me.chkGering.Text = "Geringverdiener"
        Me.chkGering.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkUnt
        '
        Me.chkUnt.BackColor = System.Drawing.SystemColors.Control
        Me.chkUnt.Checked = True
        Me.chkUnt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUnt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkUnt.Location = New System.Drawing.Point(6, 32)
        Me.chkUnt.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkUnt.Name = "chkUnt"
        Me.chkUnt.Size = New System.Drawing.Size(192, 20)
        Me.chkUnt.TabIndex = 0
        Me.chkUnt.Text = "Personal ist angestellt"
        Me.chkUnt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'grpShtAbr
        '
        Me.grpShtAbr.Controls.Add(Me.lblAbEinh)
        Me.grpShtAbr.Controls.Add(Me.txtBetrAb)
        Me.grpShtAbr.Controls.Add(Me.lblAbTxt)
        Me.grpShtAbr.Controls.Add(Me.chkAbTyp5)
        Me.grpShtAbr.Controls.Add(Me.chkAbTyp4)
        Me.grpShtAbr.Controls.Add(Me.chkAbTyp3)
        Me.grpShtAbr.Controls.Add(Me.chkAbTyp2)
        Me.grpShtAbr.Controls.Add(Me.chkAbTyp1)
        Me.grpShtAbr.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grpShtAbr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpShtAbr.Location = New System.Drawing.Point(21, 252)
        Me.grpShtAbr.Name = "grpShtAbr"
        Me.grpShtAbr.Size = New System.Drawing.Size(312, 213)
        Me.grpShtAbr.TabIndex = 6
        Me.grpShtAbr.TabStop = False
        Me.grpShtAbr.Text = "Schichtabrechnung"
        '
        'lblAbEinh
        '
        Me.lblAbEinh.AutoSize = True
        Me.lblAbEinh.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAbEinh.Location = New System.Drawing.Point(202, 180)
        Me.lblAbEinh.Name = "lblAbEinh"
        Me.lblAbEinh.Size = New System.Drawing.Size(18, 16)
        Me.lblAbEinh.TabIndex = 7
        Me.lblAbEinh.Text = "%"
        '
        'txtBetrAb
        '
        Me.txtBetrAb.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBetrAb.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBetrAb.FireEnterEvent = False
        Me.txtBetrAb.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBetrAb.Format = "#,##0.00"
        Me.txtBetrAb.HandleTabInternal = False
        Me.txtBetrAb.IgnoreInpErrors = False
        Me.txtBetrAb.Location = New System.Drawing.Point(111, 178)
        Me.txtBetrAb.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtBetrAb.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtBetrAb.Name = "txtBetrAb"
        Me.txtBetrAb.ShowWarning = True
        Me.txtBetrAb.Size = New System.Drawing.Size(80, 22)
        Me.txtBetrAb.TabIndex = 6
        Me.txtBetrAb.Text = "0,00"
        Me.txtBetrAb.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtBetrAb.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'lblAbTxt
        '
        Me.lblAbTxt.AutoSize = True
        Me.lblAbTxt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAbTxt.Location = New System.Drawing.Point(35, 180)
        Me.lblAbTxt.Name = "lblAbTxt"
        Me.lblAbTxt.Size = New System.Drawing.Size(70, 16)
        Me.lblAbTxt.TabIndex = 5
        Me.lblAbTxt.Text = "Abschlag:"
        '
        'chkAbTyp5
        '
        Me.chkAbTyp5.BackColor = System.Drawing.SystemColors.Control
        Me.chkAbTyp5.Checked = False
        Me.chkAbTyp5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAbTyp5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkAbTyp5.Location = New System.Drawing.Point(38, 143)
        Me.chkAbTyp5.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkAbTyp5.Name = "chkAbTyp5"
        Me.chkAbTyp5.Size = New System.Drawing.Size(268, 20)
        Me.chkAbTyp5.TabIndex = 4
        Me.chkAbTyp5.Text = "Abschlag fix pro Abrechnung (Euro)"
        Me.chkAbTyp5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAbTyp4
        '
        Me.chkAbTyp4.BackColor = System.Drawing.SystemColors.Control
        Me.chkAbTyp4.Checked = False
        Me.chkAbTyp4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAbTyp4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkAbTyp4.Location = New System.Drawing.Point(38, 117)
        Me.chkAbTyp4.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkAbTyp4.Name = "chkAbTyp4"
        Me.chkAbTyp4.Size = New System.Drawing.Size(268, 20)
        Me.chkAbTyp4.TabIndex = 3
        Me.chkAbTyp4.Text = "Abschlag fix pro Schicht (Euro)"
        Me.chkAbTyp4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAbTyp3
        '
        Me.chkAbTyp3.BackColor = System.Drawing.SystemColors.Control
        Me.chkAbTyp3.Checked = True
        Me.chkAbTyp3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAbTyp3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkAbTyp3.Location = New System.Drawing.Point(68, 91)
        Me.chkAbTyp3.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkAbTyp3.Name = "chkAbTyp3"
        Me.chkAbTyp3.Size = New System.Drawing.Size(168, 20)
        Me.chkAbTyp3.TabIndex = 2
        Me.chkAbTyp3.Text = "Abschlag vom Netto"
        Me.chkAbTyp3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAbTyp2
        '
        Me.chkAbTyp2.BackColor = System.Drawing.SystemColors.Control
        Me.chkAbTyp2.Checked = True
        Me.chkAbTyp2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAbTyp2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkAbTyp2.Location = New System.Drawing.Point(38, 65)
        Me.chkAbTyp2.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkAbTyp2.Name = "chkAbTyp2"
        Me.chkAbTyp2.Size = New System.Drawing.Size(168, 20)
        Me.chkAbTyp2.TabIndex = 1
        Me.chkAbTyp2.Text = "Abschlag in Prozent"
        Me.chkAbTyp2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAbTyp1
        '
        Me.chkAbTyp1.BackColor = System.Drawing.SystemColors.Control
        Me.chkAbTyp1.Checked = True
        Me.chkAbTyp1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAbTyp1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkAbTyp1.Location = New System.Drawing.Point(13, 39)
        Me.chkAbTyp1.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkAbTyp1.Name = "chkAbTyp1"
        Me.chkAbTyp1.Size = New System.Drawing.Size(168, 20)
        Me.chkAbTyp1.TabIndex = 0
        Me.chkAbTyp1.Text = "Abschläge auszahlen"
        Me.chkAbTyp1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'grpBrt
        '
        Me.grpBrt.Controls.Add(Me.chkAddLhn2)
        Me.grpBrt.Controls.Add(Me.chkAddLhn1)
        Me.grpBrt.Controls.Add(Me.lblLhnTxt)
        Me.grpBrt.Controls.Add(Me.txtBetrLohn)
        Me.grpBrt.Controls.Add(Me.Label4)
        Me.grpBrt.Controls.Add(Me.chkLhnTyp4)
        Me.grpBrt.Controls.Add(Me.chkLhnTyp3)
        Me.grpBrt.Controls.Add(Me.chkLhnTyp2)
        Me.grpBrt.Controls.Add(Me.chkLhnTyp1)
        Me.grpBrt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpBrt.Location = New System.Drawing.Point(342, 252)
        Me.grpBrt.Name = "grpBrt"
        Me.grpBrt.Size = New System.Drawing.Size(563, 213)
        Me.grpBrt.TabIndex = 7
        Me.grpBrt.TabStop = False
        Me.grpBrt.Text = "Bruttolohndaten"
        Me.grpBrt.Visible = False
        '
        'chkAddLhn2
        '
        Me.chkAddLhn2.BackColor = System.Drawing.SystemColors.Control
        Me.chkAddLhn2.Checked = False
        Me.chkAddLhn2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAddLhn2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkAddLhn2.Location = New System.Drawing.Point(15, 169)
        Me.chkAddLhn2.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkAddLhn2.Name = "chkAddLhn2"
        Me.chkAddLhn2.Size = New System.Drawing.Size(247, 20)
        Me.chkAddLhn2.TabIndex = 8
        Me.chkAddLhn2.Text = "Mehrverpflegungsaufwendungen"
        Me.chkAddLhn2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkAddLhn1
        '
        Me.chkAddLhn1.BackColor = System.Drawing.SystemColors.Control
        Me.chkAddLhn1.Checked = False
        Me.chkAddLhn1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAddLhn1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkAddLhn1.Location = New System.Drawing.Point(15, 143)
        Me.chkAddLhn1.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkAddLhn1.Name = "chkAddLhn1"
        Me.chkAddLhn1.Size = New System.Drawing.Size(171, 20)
        Me.chkAddLhn1.TabIndex = 7
        Me.chkAddLhn1.Text = "Steuerfreie Zulagen"
        Me.chkAddLhn1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLhnTxt
        '
        Me.lblLhnTxt.AutoSize = True
        Me.lblLhnTxt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLhnTxt.Location = New System.Drawing.Point(351, 56)
        Me.lblLhnTxt.Name = "lblLhnTxt"
        Me.lblLhnTxt.Size = New System.Drawing.Size(94, 16)
        Me.lblLhnTxt.TabIndex = 6
        Me.lblLhnTxt.Text = "Euro / Stunde"
        '
        'txtBetrLohn
        '
        Me.txtBetrLohn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBetrLohn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBetrLohn.FireEnterEvent = False
        Me.txtBetrLohn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBetrLohn.Format = "#,##0.00"
        Me.txtBetrLohn.HandleTabInternal = False
        Me.txtBetrLohn.IgnoreInpErrors = False
        Me.txtBetrLohn.Location = New System.Drawing.Point(245, 54)
        Me.txtBetrLohn.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtBetrLohn.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtBetrLohn.Name = "txtBetrLohn"
        Me.txtBetrLohn.ShowWarning = True
        Me.txtBetrLohn.Size = New System.Drawing.Size(100, 22)
        Me.txtBetrLohn.TabIndex = 5
        Me.txtBetrLohn.Text = "0,00"
        Me.txtBetrLohn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtBetrLohn.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(185, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Betrag:"
        '
        'chkLhnTyp4
        '
        Me.chkLhnTyp4.BackColor = System.Drawing.SystemColors.Control
        Me.chkLhnTyp4.Checked = True
        Me.chkLhnTyp4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLhnTyp4.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkLhnTyp4.Location = New System.Drawing.Point(40, 108)
        Me.chkLhnTyp4.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkLhnTyp4.Name = "chkLhnTyp4"
        Me.chkLhnTyp4.Size = New System.Drawing.Size(158, 20)
        Me.chkLhnTyp4.TabIndex = 3
        Me.chkLhnTyp4.Text = "vom Nettoumsatz"
        Me.chkLhnTyp4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkLhnTyp4.Visible = False
        '
        'chkLhnTyp3
        '
        Me.chkLhnTyp3.BackColor = System.Drawing.SystemColors.Control
        Me.chkLhnTyp3.Checked = False
        Me.chkLhnTyp3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLhnTyp3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkLhnTyp3.Location = New System.Drawing.Point(15, 82)
        Me.chkLhnTyp3.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkLhnTyp3.Name = "chkLhnTyp3"
        Me.chkLhnTyp3.Size = New System.Drawing.Size(158, 20)
        Me.chkLhnTyp3.TabIndex = 2
        Me.chkLhnTyp3.Text = "Provision"
        Me.chkLhnTyp3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkLhnTyp2
        '
        Me.chkLhnTyp2.BackColor = System.Drawing.SystemColors.Control
        Me.chkLhnTyp2.Checked = False
        Me.chkLhnTyp2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLhnTyp2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkLhnTyp2.Location = New System.Drawing.Point(15, 56)
        Me.chkLhnTyp2.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkLhnTyp2.Name = "chkLhnTyp2"
        Me.chkLhnTyp2.Size = New System.Drawing.Size(158, 20)
        Me.chkLhnTyp2.TabIndex = 1
        Me.chkLhnTyp2.Text = "Festgehalt"
        Me.chkLhnTyp2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkLhnTyp1
        '
        Me.chkLhnTyp1.BackColor = System.Drawing.SystemColors.Control
        Me.chkLhnTyp1.Checked = True
        Me.chkLhnTyp1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkLhnTyp1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkLhnTyp1.Location = New System.Drawing.Point(15, 30)
        Me.chkLhnTyp1.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkLhnTyp1.Name = "chkLhnTyp1"
        Me.chkLhnTyp1.Size = New System.Drawing.Size(158, 20)
        Me.chkLhnTyp1.TabIndex = 0
        Me.chkLhnTyp1.Text = "Stundenlohn"
        Me.chkLhnTyp1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.FireEnterEvent = False
        Me.btnOK.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(592, 475)
        Me.btnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(150, 46)
        Me.btnOK.TabIndex = 8
        Me.btnOK.Text = "Speichern"
        Me.btnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.QuavitoCciNoMove
        Me.btnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.QuavitoCciButtonOK
        Me.btnOK.QuavitoDrawFocusRect = True
        Me.btnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGui01BaseNoneDefined
        Me.btnOK.QuavitoIsMover = False
        Me.btnOK.QuavitoWithShaddow = True
        '
        'btnDel
        '
        Me.btnDel.BackColor = System.Drawing.SystemColors.Control
        Me.btnDel.FireEnterEvent = False
        Me.btnDel.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDel.Location = New System.Drawing.Point(755, 475)
        Me.btnDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Size = New System.Drawing.Size(150, 46)
        Me.btnDel.TabIndex = 9
        Me.btnDel.Text = "Löschen"
        Me.btnDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.QuavitoCciNoMove
        Me.btnDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.QuavitoCciButtonCancel
        Me.btnDel.QuavitoDrawFocusRect = True
        Me.btnDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGui01BaseNoneDefined
        Me.btnDel.QuavitoIsMover = False
        Me.btnDel.QuavitoWithShaddow = True
        '
        'lblDel
        '
        Me.lblDel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblDel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDel.ForeColor = System.Drawing.Color.DarkRed
        Me.lblDel.Location = New System.Drawing.Point(21, 475)
        Me.lblDel.Name = "lblDel"
        Me.lblDel.Size = New System.Drawing.Size(389, 58)
        Me.lblDel.TabIndex = 37
        Me.lblDel.Text = "Gelöschte Daten werden nur zur Information angezeigt und können nicht mehr bearbei" & _
            "tet werden!"
        Me.lblDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblDel.Visible = False
        '
        'btnNew
        '
        Me.btnNew.BackColor = System.Drawing.SystemColors.Control
        Me.btnNew.FireEnterEvent = False
        Me.btnNew.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnNew.Location = New System.Drawing.Point(431, 475)
        Me.btnNew.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(150, 46)
        Me.btnNew.TabIndex = 38
        Me.btnNew.Text = "Neuer Eintrag"
        Me.btnNew.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnNew.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.QuavitoCciNoMove
        Me.btnNew.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.QuavitoCciButtonNew
        Me.btnNew.QuavitoDrawFocusRect = True
        Me.btnNew.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGui01BaseNoneDefined
        Me.btnNew.QuavitoIsMover = False
        Me.btnNew.QuavitoWithShaddow = True
        '
        'ucChldPersLohn2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.lblDel)
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grpBrt)
        Me.Controls.Add(Me.grpShtAbr)
        Me.Controls.Add(Me.grpAllg)
        Me.Controls.Add(Me.txtDteBis)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtDteVon)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LvwSel)
        Me.Name = "ucChldPersLohn2"
        Me.Size = New System.Drawing.Size(960, 535)
        Me.grpAllg.ResumeLayout(False)
        Me.grpAllg.PerformLayout()
        Me.grpShtAbr.ResumeLayout(False)
        Me.grpShtAbr.PerformLayout()
        Me.grpBrt.ResumeLayout(False)
        Me.grpBrt.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDteVon As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents txtDteBis As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents grpAllg As System.Windows.Forms.GroupBox
    Friend WithEvents chkUnt As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents txtBtrMinKm As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkGering As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents grpShtAbr As System.Windows.Forms.GroupBox
    Friend WithEvents chkAbTyp2 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkAbTyp1 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents lblAbEinh As System.Windows.Forms.Label
    Friend WithEvents txtBetrAb As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblAbTxt As System.Windows.Forms.Label
    Friend WithEvents chkAbTyp5 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkAbTyp4 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkAbTyp3 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents grpBrt As System.Windows.Forms.GroupBox
    Friend WithEvents chkLhnTyp1 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkAddLhn1 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents lblLhnTxt As System.Windows.Forms.Label
    Friend WithEvents txtBetrLohn As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkLhnTyp4 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkLhnTyp3 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkLhnTyp2 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkAddLhn2 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents btnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lblDel As System.Windows.Forms.Label
    Friend WithEvents btnNew As Weltenor.Common.Gui.ccQuavitoButton

End Class
