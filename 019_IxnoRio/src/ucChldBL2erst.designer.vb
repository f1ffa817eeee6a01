<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldBL2erst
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChldBL2erst))
        Me.lblMonth = New System.Windows.Forms.Label
        Me.pnlData = New System.Windows.Forms.Panel
        Me.chkPause15 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.lblPers = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.lblZeitr = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.btnShowPrev = New Weltenor.Common.Gui.ccQuavitoButton
        Me.chkAddZuschl = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkZuMin2 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkNacht2306 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkUseZuBegr = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkUseMVA = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.txtTmeArbWeg = New Weltenor.Common.Gui.ccQuavitoTextBoxTime
        Me.lblUseAbrWeg = New System.Windows.Forms.Label
        Me.chkUseArbWeg = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.txtDecProv = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.lblUseProv = New System.Windows.Forms.Label
        Me.chkProvNtt = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkUseProv = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtDecStdLhn = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtZuMax = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtZuWeihn = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtZuFeier = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtZuSonn = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtZuNachPlus = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtZuNacht = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.Label1 = New System.Windows.Forms.Label
        Me.lvwShft = New Weltenor.Common.Gui.ccQuavitoList
        Me.cmsShifts = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAll = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiInv = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiNo = New System.Windows.Forms.ToolStripMenuItem
        Me.lvwDrvr = New Weltenor.Common.Gui.ccQuavitoList
        Me.btnMonAuf = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnMonAb = New Weltenor.Common.Gui.ccQuavitoButton
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlData.SuspendLayout()
        Me.cmsShifts.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMonth
        '
        Me.lblMonth.BackColor = System.Drawing.SystemColors.Window
        Me.lblMonth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMonth.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMonth.Location = New System.Drawing.Point(57, 11)
        Me.lblMonth.Name = "lblMonth"
        Me.lblMonth.Size = New System.Drawing.Size(172, 32)
        Me.lblMonth.TabIndex = 6
        Me.lblMonth.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pnlData
        '
        Me.pnlData.Controls.Add(Me.chkPause15)
        Me.pnlData.Controls.Add(Me.lblPers)
        Me.pnlData.Controls.Add(Me.Label11)
        Me.pnlData.Controls.Add(Me.lblZeitr)
        Me.pnlData.Controls.Add(Me.Label9)
        Me.pnlData.Controls.Add(Me.btnShowPrev)
        Me.pnlData.Controls.Add(Me.chkAddZuschl)
        Me.pnlData.Controls.Add(Me.chkZuMin2)
        Me.pnlData.Controls.Add(Me.chkNacht2306)
        Me.pnlData.Controls.Add(Me.chkUseZuBegr)
        Me.pnlData.Controls.Add(Me.chkUseMVA)
        Me.pnlData.Controls.Add(Me.txtTmeArbWeg)
        Me.pnlData.Controls.Add(Me.lblUseAbrWeg)
        Me.pnlData.Controls.Add(Me.chkUseArbWeg)
        Me.pnlData.Controls.Add(Me.txtDecProv)
        Me.pnlData.Controls.Add(Me.lblUseProv)
        Me.pnlData.Controls.Add(Me.chkProvNtt)
        Me.pnlData.Controls.Add(Me.chkUseProv)
        Me.pnlData.Controls.Add(Me.Label8)
        Me.pnlData.Controls.Add(Me.Label7)
        Me.pnlData.Controls.Add(Me.Label6)
        Me.pnlData.Controls.Add(Me.Label5)
        Me.pnlData.Controls.Add(Me.Label4)
        Me.pnlData.Controls.Add(Me.Label3)
        Me.pnlData.Controls.Add(Me.Label2)
        Me.pnlData.Controls.Add(Me.txtDecStdLhn)
        Me.pnlData.Controls.Add(Me.txtZuMax)
        Me.pnlData.Controls.Add(Me.txtZuWeihn)
        Me.pnlData.Controls.Add(Me.txtZuFeier)
        Me.pnlData.Controls.Add(Me.txtZuSonn)
        Me.pnlData.Controls.Add(Me.txtZuNachPlus)
        Me.pnlData.Controls.Add(Me.txtZuNacht)
        Me.pnlData.Controls.Add(Me.Label1)
        Me.pnlData.Location = New System.Drawing.Point(284, 11)
        Me.pnlData.Name = "pnlData"
        Me.pnlData.Size = New System.Drawing.Size(661, 257)
        Me.pnlData.TabIndex = 8
        '
        'chkPause15
        '
        Me.chkPause15.BackColor = System.Drawing.SystemColors.Control
        Me.chkPause15.Checked = False
        Me.chkPause15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPause15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkPause15.Location = New System.Drawing.Point(23, 177)
        Me.chkPause15.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkPause15.Name = "chkPause15"
        Me.chkPause15.Size = New System.Drawing.Size(200, 16)
        Me.chkPause15.TabIndex = 70
        Me.chkPause15.Text = "Kurze Pausen mit berechn."
        Me.chkPause15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.chkPause15, resources.GetString("chkPause15.ToolTip"))
        '
        'lblPers
        '
        Me.lblPers.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblPers.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPers.ForeColor = System.Drawing.Color.Silver
        Me.lblPers.Location = New System.Drawing.Point(370, 14)
        Me.lblPers.Name = "lblPers"
        Me.lblPers.Size = New System.Drawing.Size(280, 20)
        Me.lblPers.TabIndex = 69
        Me.lblPers.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(301, 16)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(68, 16)
        Me.Label11.TabIndex = 68
        Me.Label11.Text = "Personal:"
        '
        'lblZeitr
        '
        Me.lblZeitr.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblZeitr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZeitr.ForeColor = System.Drawing.Color.Silver
        Me.lblZeitr.Location = New System.Drawing.Point(103, 14)
        Me.lblZeitr.Name = "lblZeitr"
        Me.lblZeitr.Size = New System.Drawing.Size(178, 20)
        Me.lblZeitr.TabIndex = 67
        Me.lblZeitr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(20, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(68, 16)
        Me.Label9.TabIndex = 66
        Me.Label9.Text = "Zeitraum:"
        '
        'btnShowPrev
        '
        Me.btnShowPrev.BackColor = System.Drawing.SystemColors.Control
        Me.btnShowPrev.FireEnterEvent = False
        Me.btnShowPrev.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnShowPrev.Location = New System.Drawing.Point(567, 196)
        Me.btnShowPrev.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnShowPrev.Name = "btnShowPrev"
        Me.btnShowPrev.Size = New System.Drawing.Size(91, 49)
        Me.btnShowPrev.TabIndex = 65
        Me.btnShowPrev.Text = "Vorschau erstellen"
        Me.btnShowPrev.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnShowPrev.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.amvNone
        Me.btnShowPrev.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.SingleClick
        Me.btnShowPrev.QuavitoDrawFocusRect = True
        Me.btnShowPrev.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.EvClick
        Me.btnShowPrev.QuavitoIsMover = False
        Me.btnShowPrev.QuavitoWithShaddow = True
        '
        'chkAddZuschl
        '
        Me.chkAddZuschl.BackColor = System.Drawing.SystemColors.Control
        Me.chkAddZuschl.Checked = False
        Me.chkAddZuschl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAddZuschl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkAddZuschl.Location = New System.Drawing.Point(23, 207)
        Me.chkAddZuschl.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkAddZuschl.Name = "chkAddZuschl"
        Me.chkAddZuschl.Size = New System.Drawing.Size(176, 16)
        Me.chkAddZuschl.TabIndex = 63
        Me.chkAddZuschl.Text = "Zuschläge addieren"
        Me.chkAddZuschl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkZuMin2
        '
        Me.chkZuMin2.BackColor = System.Drawing.SystemColors.Control
        Me.chkZuMin2.Checked = False
        Me.chkZuMin2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkZuMin2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkZuMin2.Location = New System.Drawing.Point(238, 229)
        Me.chkZuMin2.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkZuMin2.Name = "chkZuMin2"
        Me.chkZuMin2.Size = New System.Drawing.Size(310, 16)
        Me.chkZuMin2.TabIndex = 62
        Me.chkZuMin2.Text = "Zuschläge nur wenn min. 2 Std. in der Zeit"
        Me.chkZuMin2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkNacht2306
        '
        Me.chkNacht2306.BackColor = System.Drawing.SystemColors.Control
        Me.chkNacht2306.Checked = False
        Me.chkNacht2306.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkNacht2306.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkNacht2306.Location = New System.Drawing.Point(238, 207)
        Me.chkNacht2306.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkNacht2306.Name = "chkNacht2306"
        Me.chkNacht2306.Size = New System.Drawing.Size(278, 16)
        Me.chkNacht2306.TabIndex = 61
        Me.chkNacht2306.Text = "Nachtzuschläge nur von 23:00 bis 6:00 Uhr"
        Me.chkNacht2306.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkUseZuBegr
        '
        Me.chkUseZuBegr.BackColor = System.Drawing.SystemColors.Control
        Me.chkUseZuBegr.Checked = False
        Me.chkUseZuBegr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseZuBegr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkUseZuBegr.Location = New System.Drawing.Point(23, 229)
        Me.chkUseZuBegr.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkUseZuBegr.Name = "chkUseZuBegr"
        Me.chkUseZuBegr.Size = New System.Drawing.Size(131, 16)
        Me.chkUseZuBegr.TabIndex = 60
        Me.chkUseZuBegr.Text = "Zuschlagsbegr."
        Me.chkUseZuBegr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkUseZuBegr.Visible = False
        '
        'chkUseMVA
        '
        Me.chkUseMVA.BackColor = System.Drawing.SystemColors.Control
        Me.chkUseMVA.Checked = False
        Me.chkUseMVA.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseMVA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkUseMVA.Location = New System.Drawing.Point(23, 155)
        Me.chkUseMVA.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkUseMVA.Name = "chkUseMVA"
        Me.chkUseMVA.Size = New System.Drawing.Size(200, 16)
        Me.chkUseMVA.TabIndex = 59
        Me.chkUseMVA.Text = "Mehrverpflegungsaufw."
        Me.chkUseMVA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTmeArbWeg
        '
        Me.txtTmeArbWeg.AllowEmpty = True
        Me.txtTmeArbWeg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTmeArbWeg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTmeArbWeg.EmptyIsNow = True
        Me.txtTmeArbWeg.FireEnterEvent = False
        Me.txtTmeArbWeg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTmeArbWeg.HandleTabInternal = False
        Me.txtTmeArbWeg.IgnoreInpErrors = False
        Me.txtTmeArbWeg.IsEmpty = False
        Me.txtTmeArbWeg.Location = New System.Drawing.Point(567, 165)
        Me.txtTmeArbWeg.MaximumValue = System.TimeSpan.Parse("23:59:59")
        Me.txtTmeArbWeg.Name = "txtTmeArbWeg"
        Me.txtTmeArbWeg.ShowWarning = True
        Me.txtTmeArbWeg.Size = New System.Drawing.Size(60, 22)
        Me.txtTmeArbWeg.TabIndex = 58
        Me.txtTmeArbWeg.Value = System.TimeSpan.Parse("00:00:00")
        Me.txtTmeArbWeg.Visible = False
        Me.txtTmeArbWeg.WithSeconds = False
        '
        'lblUseAbrWeg
        '
        Me.lblUseAbrWeg.AutoSize = True
        Me.lblUseAbrWeg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUseAbrWeg.Location = New System.Drawing.Point(383, 167)
        Me.lblUseAbrWeg.Name = "lblUseAbrWeg"
        Me.lblUseAbrWeg.Size = New System.Drawing.Size(178, 16)
        Me.lblUseAbrWeg.TabIndex = 57
        Me.lblUseAbrWeg.Text = "Arbeitsw. einfach (Std:Min)"
        Me.lblUseAbrWeg.Visible = False
        '
        'chkUseArbWeg
        '
        Me.chkUseArbWeg.BackColor = System.Drawing.SystemColors.Control
        Me.chkUseArbWeg.Checked = False
        Me.chkUseArbWeg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseArbWeg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkUseArbWeg.Location = New System.Drawing.Point(238, 167)
        Me.chkUseArbWeg.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkUseArbWeg.Name = "chkUseArbWeg"
        Me.chkUseArbWeg.Size = New System.Drawing.Size(143, 16)
        Me.chkUseArbWeg.TabIndex = 56
        Me.chkUseArbWeg.Text = "Arbeitsweg"
        Me.chkUseArbWeg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDecProv
        '
        Me.txtDecProv.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDecProv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDecProv.FireEnterEvent = False
        Me.txtDecProv.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDecProv.Format = "#,##0.00"
        Me.txtDecProv.HandleTabInternal = False
        Me.txtDecProv.IgnoreInpErrors = False
        Me.txtDecProv.Location = New System.Drawing.Point(567, 131)
        Me.txtDecProv.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtDecProv.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtDecProv.Name = "txtDecProv"
        Me.txtDecProv.ShowWarning = True
        Me.txtDecProv.Size = New System.Drawing.Size(60, 22)
        Me.txtDecProv.TabIndex = 55
        Me.txtDecProv.Text = "0,00"
        Me.txtDecProv.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDecProv.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        Me.txtDecProv.Visible = False
        '
        'lblUseProv
        '
        Me.lblUseProv.AutoSize = True
        Me.lblUseProv.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUseProv.Location = New System.Drawing.Point(425, 133)
        Me.lblUseProv.Name = "lblUseProv"
        Me.lblUseProv.Size = New System.Drawing.Size(136, 16)
        Me.lblUseProv.TabIndex = 54
        Me.lblUseProv.Text = "Provision in Prozent"
        Me.lblUseProv.Visible = False
        '
        'chkProvNtt
        '
        Me.chkProvNtt.BackColor = System.Drawing.SystemColors.Control
        Me.chkProvNtt.Checked = False
        Me.chkProvNtt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkProvNtt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkProvNtt.Location = New System.Drawing.Point(238, 139)
        Me.chkProvNtt.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkProvNtt.Name = "chkProvNtt"
        Me.chkProvNtt.Size = New System.Drawing.Size(143, 16)
        Me.chkProvNtt.TabIndex = 53
        Me.chkProvNtt.Text = "vom Nettoumsatz"
        Me.chkProvNtt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkProvNtt.Visible = False
        '
        'chkUseProv
        '
        Me.chkUseProv.BackColor = System.Drawing.SystemColors.Control
        Me.chkUseProv.Checked = False
        Me.chkUseProv.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseProv.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkUseProv.Location = New System.Drawing.Point(23, 133)
        Me.chkUseProv.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkUseProv.Name = "chkUseProv"
        Me.chkUseProv.Size = New System.Drawing.Size(176, 16)
        Me.chkUseProv.TabIndex = 52
        Me.chkUseProv.Text = "Umsatzprovision"
        Me.chkUseProv.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(564, 54)
        Me.Label8.Margin = New System.Windows.Forms.Padding(3)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(69, 32)
        Me.Label8.TabIndex = 51
        Me.Label8.Text = "Stunden-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "lohn"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(433, 54)
        Me.Label7.Margin = New System.Windows.Forms.Padding(3)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(95, 32)
        Me.Label7.TabIndex = 50
        Me.Label7.Text = "max. Summe" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Zuschläge"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.Label7.Visible = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(373, 54)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(55, 32)
        Me.Label6.TabIndex = 49
        Me.Label6.Text = "Weihn." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "1. Mai"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(301, 70)
        Me.Label5.Margin = New System.Windows.Forms.Padding(3)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(66, 16)
        Me.Label5.TabIndex = 48
        Me.Label5.Text = "Feiertag"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(235, 70)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(65, 16)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "Sonntag"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(172, 54)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(51, 32)
        Me.Label3.TabIndex = 46
        Me.Label3.Text = "Nacht" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "erhöht"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(103, 70)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 16)
        Me.Label2.TabIndex = 45
        Me.Label2.Text = "Nacht"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'txtDecStdLhn
        '
        Me.txtDecStdLhn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDecStdLhn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDecStdLhn.FireEnterEvent = False
        Me.txtDecStdLhn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDecStdLhn.Format = "#,##0.00"
        Me.txtDecStdLhn.HandleTabInternal = False
        Me.txtDecStdLhn.IgnoreInpErrors = False
        Me.txtDecStdLhn.Location = New System.Drawing.Point(567, 92)
        Me.txtDecStdLhn.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtDecStdLhn.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtDecStdLhn.Name = "txtDecStdLhn"
        Me.txtDecStdLhn.ShowWarning = True
        Me.txtDecStdLhn.Size = New System.Drawing.Size(60, 22)
        Me.txtDecStdLhn.TabIndex = 44
        Me.txtDecStdLhn.Text = "0,00"
        Me.txtDecStdLhn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtDecStdLhn.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtZuMax
        '
        Me.txtZuMax.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZuMax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZuMax.FireEnterEvent = False
        Me.txtZuMax.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZuMax.Format = "#,##0.00"
        Me.txtZuMax.HandleTabInternal = False
        Me.txtZuMax.IgnoreInpErrors = False
        Me.txtZuMax.Location = New System.Drawing.Point(436, 92)
        Me.txtZuMax.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtZuMax.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtZuMax.Name = "txtZuMax"
        Me.txtZuMax.ShowWarning = True
        Me.txtZuMax.Size = New System.Drawing.Size(60, 22)
        Me.txtZuMax.TabIndex = 43
        Me.txtZuMax.Text = "0,00"
        Me.txtZuMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtZuMax.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        Me.txtZuMax.Visible = False
        '
        'txtZuWeihn
        '
        Me.txtZuWeihn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZuWeihn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZuWeihn.FireEnterEvent = False
        Me.txtZuWeihn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZuWeihn.Format = "#,##0.00"
        Me.txtZuWeihn.HandleTabInternal = False
        Me.txtZuWeihn.IgnoreInpErrors = False
        Me.txtZuWeihn.Location = New System.Drawing.Point(370, 92)
        Me.txtZuWeihn.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtZuWeihn.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtZuWeihn.Name = "txtZuWeihn"
        Me.txtZuWeihn.ShowWarning = True
        Me.txtZuWeihn.Size = New System.Drawing.Size(60, 22)
        Me.txtZuWeihn.TabIndex = 40
        Me.txtZuWeihn.Text = "0,00"
        Me.txtZuWeihn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtZuWeihn.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtZuFeier
        '
        Me.txtZuFeier.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZuFeier.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZuFeier.FireEnterEvent = False
        Me.txtZuFeier.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZuFeier.Format = "#,##0.00"
        Me.txtZuFeier.HandleTabInternal = False
        Me.txtZuFeier.IgnoreInpErrors = False
        Me.txtZuFeier.Location = New System.Drawing.Point(304, 92)
        Me.txtZuFeier.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtZuFeier.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtZuFeier.Name = "txtZuFeier"
        Me.txtZuFeier.ShowWarning = True
        Me.txtZuFeier.Size = New System.Drawing.Size(60, 22)
        Me.txtZuFeier.TabIndex = 38
        Me.txtZuFeier.Text = "0,00"
        Me.txtZuFeier.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtZuFeier.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtZuSonn
        '
        Me.txtZuSonn.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZuSonn.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZuSonn.FireEnterEvent = False
        Me.txtZuSonn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZuSonn.Format = "#,##0.00"
        Me.txtZuSonn.HandleTabInternal = False
        Me.txtZuSonn.IgnoreInpErrors = False
        Me.txtZuSonn.Location = New System.Drawing.Point(238, 92)
        Me.txtZuSonn.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtZuSonn.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtZuSonn.Name = "txtZuSonn"
        Me.txtZuSonn.ShowWarning = True
        Me.txtZuSonn.Size = New System.Drawing.Size(60, 22)
        Me.txtZuSonn.TabIndex = 36
        Me.txtZuSonn.Text = "0,00"
        Me.txtZuSonn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtZuSonn.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtZuNachPlus
        '
        Me.txtZuNachPlus.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZuNachPlus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZuNachPlus.FireEnterEvent = False
        Me.txtZuNachPlus.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZuNachPlus.Format = "#,##0.00"
        Me.txtZuNachPlus.HandleTabInternal = False
        Me.txtZuNachPlus.IgnoreInpErrors = False
        Me.txtZuNachPlus.Location = New System.Drawing.Point(172, 92)
        Me.txtZuNachPlus.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtZuNachPlus.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtZuNachPlus.Name = "txtZuNachPlus"
        Me.txtZuNachPlus.ShowWarning = True
        Me.txtZuNachPlus.Size = New System.Drawing.Size(60, 22)
        Me.txtZuNachPlus.TabIndex = 34
        Me.txtZuNachPlus.Text = "0,00"
        Me.txtZuNachPlus.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtZuNachPlus.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtZuNacht
        '
        Me.txtZuNacht.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZuNacht.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZuNacht.FireEnterEvent = False
        Me.txtZuNacht.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZuNacht.Format = "#,##0.00"
        Me.txtZuNacht.HandleTabInternal = False
        Me.txtZuNacht.IgnoreInpErrors = False
        Me.txtZuNacht.Location = New System.Drawing.Point(106, 92)
        Me.txtZuNacht.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtZuNacht.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtZuNacht.Name = "txtZuNacht"
        Me.txtZuNacht.ShowWarning = True
        Me.txtZuNacht.Size = New System.Drawing.Size(60, 22)
        Me.txtZuNacht.TabIndex = 32
        Me.txtZuNacht.Text = "0,00"
        Me.txtZuNacht.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtZuNacht.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(20, 94)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Zuschläge"
        '
        'lvwShft
        '
        Me.lvwShft.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwShft.ColumnSpace = 15
        Me.lvwShft.ContextMenuStrip = Me.cmsShifts
        Me.lvwShft.DataFont = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwShft.DisplayFromIndex = -1
        Me.lvwShft.EnterIsDblClick = True
        Me.lvwShft.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwShft.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwShft.HeaderFont = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwShft.ImageList = Nothing
        Me.lvwShft.ItemHeight = 20
        Me.lvwShft.Location = New System.Drawing.Point(284, 274)
        Me.lvwShft.MinimumSize = New System.Drawing.Size(150, 80)
        Me.lvwShft.Name = "lvwShft"
        Me.lvwShft.SearchCaseSensitive = False
        Me.lvwShft.SearchHeader = Nothing
        Me.lvwShft.SearchWrap = True
        Me.lvwShft.SelectedIndex = -1
        Me.lvwShft.SelectedRow = Nothing
        Me.lvwShft.Size = New System.Drawing.Size(661, 324)
        Me.lvwShft.TabIndex = 9
        Me.lvwShft.Text = "CcQuavitoList1"
        Me.lvwShft.UseFooter = False
        Me.lvwShft.UseHeader = True
        Me.lvwShft.UseTitle = False
        Me.lvwShft.WithMouseHover = False
        '
        'cmsShifts
        '
        Me.cmsShifts.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAll, Me.tsmiInv, Me.tsmiNo})
        Me.cmsShifts.Name = "cmsShifts"
        Me.cmsShifts.Size = New System.Drawing.Size(177, 70)
        '
        'tsmiAll
        '
        Me.tsmiAll.Name = "tsmiAll"
        Me.tsmiAll.Size = New System.Drawing.Size(176, 22)
        Me.tsmiAll.Text = "Alle auswählen"
        '
        'tsmiInv
        '
        Me.tsmiInv.Name = "tsmiInv"
        Me.tsmiInv.Size = New System.Drawing.Size(176, 22)
        Me.tsmiInv.Text = "Auswahl umkehren"
        '
        'tsmiNo
        '
        Me.tsmiNo.Name = "tsmiNo"
        Me.tsmiNo.Size = New System.Drawing.Size(176, 22)
        Me.tsmiNo.Text = "Auswahl aufheben"
        '
        'lvwDrvr
        '
        Me.lvwDrvr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwDrvr.ColumnSpace = 15
        Me.lvwDrvr.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwDrvr.DisplayFromIndex = -1
        Me.lvwDrvr.EnterIsDblClick = True
        Me.lvwDrvr.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwDrvr.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwDrvr.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwDrvr.ImageList = Nothing
        Me.lvwDrvr.ItemHeight = 20
        Me.lvwDrvr.Location = New System.Drawing.Point(8, 49)
        Me.lvwDrvr.MinimumSize = New System.Drawing.Size(150, 100)
        Me.lvwDrvr.Name = "lvwDrvr"
        Me.lvwDrvr.SearchCaseSensitive = False
        Me.lvwDrvr.SearchHeader = Nothing
        Me.lvwDrvr.SearchWrap = True
        Me.lvwDrvr.SelectedIndex = -1
        Me.lvwDrvr.SelectedRow = Nothing
        Me.lvwDrvr.Size = New System.Drawing.Size(270, 544)
        Me.lvwDrvr.TabIndex = 7
        Me.lvwDrvr.Text = "Fahrer zur Abrechnung"
        Me.lvwDrvr.UseFooter = False
        Me.lvwDrvr.UseHeader = True
        Me.lvwDrvr.UseTitle = True
        Me.lvwDrvr.WithMouseHover = False
        '
        'btnMonAuf
        '
        Me.btnMonAuf.BackColor = System.Drawing.SystemColors.Control
        Me.btnMonAuf.FireEnterEvent = False
        Me.btnMonAuf.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnMonAuf.Location = New System.Drawing.Point(235, 11)
        Me.btnMonAuf.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnMonAuf.Name = "btnMonAuf"
        Me.btnMonAuf.Size = New System.Drawing.Size(43, 32)
        Me.btnMonAuf.TabIndex = 5
        Me.btnMonAuf.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnMonAuf.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.amvUp
        Me.btnMonAuf.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.SingleClick
        Me.btnMonAuf.QuavitoDrawFocusRect = True
        Me.btnMonAuf.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.EvClick
        Me.btnMonAuf.QuavitoIsMover = False
        Me.btnMonAuf.QuavitoWithShaddow = True
        '
        'btnMonAb
        '
        Me.btnMonAb.BackColor = System.Drawing.SystemColors.Control
        Me.btnMonAb.FireEnterEvent = False
        Me.btnMonAb.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnMonAb.Location = New System.Drawing.Point(8, 11)
        Me.btnMonAb.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnMonAb.Name = "btnMonAb"
        Me.btnMonAb.Size = New System.Drawing.Size(43, 32)
        Me.btnMonAb.TabIndex = 4
        Me.btnMonAb.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnMonAb.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.amvDown
        Me.btnMonAb.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.SingleClick
        Me.btnMonAb.QuavitoDrawFocusRect = True
        Me.btnMonAb.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.EvClick
        Me.btnMonAb.QuavitoIsMover = False
        Me.btnMonAb.QuavitoWithShaddow = True
        '
        'ucChldBL2erst
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lvwShft)
        Me.Controls.Add(Me.pnlData)
        Me.Controls.Add(Me.lvwDrvr)
        Me.Controls.Add(Me.lblMonth)
        Me.Controls.Add(Me.btnMonAuf)
        Me.Controls.Add(Me.btnMonAb)
        Me.Name = "ucChldBL2erst"
        Me.Size = New System.Drawing.Size(960, 610)
        Me.pnlData.ResumeLayout(False)
        Me.pnlData.PerformLayout()
        Me.cmsShifts.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMonth As System.Windows.Forms.Label
    Friend WithEvents btnMonAuf As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnMonAb As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lvwDrvr As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents pnlData As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtZuNacht As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtZuNachPlus As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtZuSonn As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtZuFeier As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtZuWeihn As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtZuMax As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtDecStdLhn As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents chkUseProv As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkProvNtt As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents txtDecProv As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblUseProv As System.Windows.Forms.Label
    Friend WithEvents chkUseArbWeg As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents txtTmeArbWeg As Weltenor.Common.Gui.ccQuavitoTextBoxTime
    Friend WithEvents lblUseAbrWeg As System.Windows.Forms.Label
    Friend WithEvents chkUseMVA As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkAddZuschl As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkZuMin2 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkNacht2306 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkUseZuBegr As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents lvwShft As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents btnShowPrev As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblZeitr As System.Windows.Forms.Label
    Friend WithEvents cmsShifts As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiInv As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiNo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblPers As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents chkPause15 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
