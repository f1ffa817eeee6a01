<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldBrtLhn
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
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChldBrtLhn))
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.txtDteBis = New Weltenor.Common.Gui.ccQuavitoTextBoxDate()
    Me.txtDteVon = New Weltenor.Common.Gui.ccQuavitoTextBoxDate()
    Me.LvwSel = New Weltenor.Common.Gui.ccQuavitoList()
    Me.tmxSave = New Weltenor.Common.Gui.ccQuavitoButton()
    Me.tmxDel = New Weltenor.Common.Gui.ccQuavitoButton()
    Me.pnlGrnd = New System.Windows.Forms.Panel()
    Me.chkPause15 = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.chkUseMVA = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.txtTmeArbWeg = New Weltenor.Common.Gui.ccQuavitoTextBoxTime()
    Me.lblUseAbrWeg = New System.Windows.Forms.Label()
    Me.chkUseArbWeg = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.chkProvNtt = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.txtDecProv = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
    Me.lblUseProv = New System.Windows.Forms.Label()
    Me.chkUseProv = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.txtDecStdLhn = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
    Me.lblStd = New System.Windows.Forms.Label()
    Me.lblHdrGrnd = New System.Windows.Forms.Label()
    Me.pnlZul = New System.Windows.Forms.Panel()
    Me.chkAddZuschl = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.lblHdrZul = New System.Windows.Forms.Label()
    Me.chkZuMin2 = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.chkNacht2306 = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.txtZuMax = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
    Me.lblUseProzZu = New System.Windows.Forms.Label()
    Me.chkUseZuBegr = New Weltenor.Common.Gui.ccQuavitoCheck()
    Me.txtZuWeihn = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.txtZuFeier = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.txtZuSonn = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.txtZuNachPlus = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.txtZuNacht = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.pnlGrnd.SuspendLayout()
    Me.pnlZul.SuspendLayout()
    Me.SuspendLayout()
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label2.Location = New System.Drawing.Point(547, 18)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(65, 16)
    Me.Label2.TabIndex = 3
    Me.Label2.Text = "bis zum: "
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label1.Location = New System.Drawing.Point(314, 18)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(103, 16)
    Me.Label1.TabIndex = 1
    Me.Label1.Text = "Zeitraum vom: "
    '
    'txtDteBis
    '
    Me.txtDteBis.AllowEmpty = True
    Me.txtDteBis.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
    Me.txtDteBis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.txtDteBis.EmptyDate = New Date(2100, 1, 1, 0, 0, 0, 0)
    Me.txtDteBis.EmptyIsNow = False
    Me.txtDteBis.FireEnterEvent = False
    Me.txtDteBis.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.txtDteBis.Format = "dd/MM/yyyy"
    Me.txtDteBis.HandleTabInternal = False
    Me.txtDteBis.IgnoreInpErrors = False
    Me.txtDteBis.Location = New System.Drawing.Point(618, 16)
    Me.txtDteBis.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
    Me.txtDteBis.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
    Me.txtDteBis.Name = "txtDteBis"
    Me.txtDteBis.ShowWarning = True
    Me.txtDteBis.Size = New System.Drawing.Size(100, 22)
    Me.txtDteBis.TabIndex = 4
    Me.ToolTip1.SetToolTip(Me.txtDteBis, "Ende des Zeitraumes für den die unten stehenden Daten enden sollen." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Wenn das Ende offen bleiben s" &
            "oll so lassen Sie dieses Feld frei.")
    Me.txtDteBis.Value = New Date(2100, 1, 1, 0, 0, 0, 0)
    Me.txtDteBis.WorkYear = 0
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
    Me.txtDteVon.Location = New System.Drawing.Point(423, 16)
    Me.txtDteVon.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
    Me.txtDteVon.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
    Me.txtDteVon.Name = "txtDteVon"
    Me.txtDteVon.ShowWarning = True
    Me.txtDteVon.Size = New System.Drawing.Size(100, 22)
    Me.txtDteVon.TabIndex = 2
    Me.ToolTip1.SetToolTip(Me.txtDteVon, "Beginn des Zeitraumes für den die unten stehenden Daten gelten sollen.")
    Me.txtDteVon.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
    Me.txtDteVon.WorkYear = 0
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
    Me.LvwSel.Location = New System.Drawing.Point(15, 16)
    Me.LvwSel.MinimumSize = New System.Drawing.Size(150, 100)
    Me.LvwSel.Name = "LvwSel"
    Me.LvwSel.SearchCaseSensitive = False
    Me.LvwSel.SearchHeader = Nothing
    Me.LvwSel.SearchWrap = True
    Me.LvwSel.SelectedIndex = -1
    Me.LvwSel.SelectedRow = Nothing
    Me.LvwSel.Size = New System.Drawing.Size(276, 404)
    Me.LvwSel.TabIndex = 0
    Me.LvwSel.Text = "Angelegte Zeiträume"
    Me.LvwSel.UseFooter = False
    Me.LvwSel.UseHeader = True
    Me.LvwSel.UseTitle = True
    Me.LvwSel.WithMouseHover = True
    '
    'tmxSave
    '
    Me.tmxSave.BackColor = System.Drawing.SystemColors.Control
    Me.tmxSave.FireEnterEvent = False
    Me.tmxSave.Font = New System.Drawing.Font("Arial", 12.0!)
    Me.tmxSave.Location = New System.Drawing.Point(294, 432)
    Me.tmxSave.MinimumSize = New System.Drawing.Size(24, 24)
    Me.tmxSave.Name = "tmxSave"
    Me.tmxSave.Size = New System.Drawing.Size(199, 46)
    Me.tmxSave.TabIndex = 30
    Me.tmxSave.Text = "Lohndaten speichern"
    Me.tmxSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.tmxSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
    Me.tmxSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.DefaultButton
    Me.tmxSave.QuavitoDrawFocusRect = True
    Me.tmxSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CancelOnClick
    Me.tmxSave.QuavitoIsMover = False
    Me.tmxSave.QuavitoWithShaddow = True
    '
    'tmxDel
    '
    Me.tmxDel.BackColor = System.Drawing.SystemColors.Control
    Me.tmxDel.FireEnterEvent = False
    Me.tmxDel.Font = New System.Drawing.Font("Arial", 12.0!)
    Me.tmxDel.Location = New System.Drawing.Point(519, 432)
    Me.tmxDel.MinimumSize = New System.Drawing.Size(24, 24)
    Me.tmxDel.Name = "tmxDel"
    Me.tmxDel.Size = New System.Drawing.Size(199, 46)
    Me.tmxDel.TabIndex = 31
    Me.tmxDel.Text = "Lohndaten löschen"
    Me.tmxDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
    Me.tmxDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
    Me.tmxDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.DeleteButton
    Me.tmxDel.QuavitoDrawFocusRect = True
    Me.tmxDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CancelOnClick
    Me.tmxDel.QuavitoIsMover = False
    Me.tmxDel.QuavitoWithShaddow = True
    '
    'pnlGrnd
    '
    Me.pnlGrnd.Controls.Add(Me.chkPause15)
    Me.pnlGrnd.Controls.Add(Me.chkUseMVA)
    Me.pnlGrnd.Controls.Add(Me.txtTmeArbWeg)
    Me.pnlGrnd.Controls.Add(Me.lblUseAbrWeg)
    Me.pnlGrnd.Controls.Add(Me.chkUseArbWeg)
    Me.pnlGrnd.Controls.Add(Me.chkProvNtt)
    Me.pnlGrnd.Controls.Add(Me.txtDecProv)
    Me.pnlGrnd.Controls.Add(Me.lblUseProv)
    Me.pnlGrnd.Controls.Add(Me.chkUseProv)
    Me.pnlGrnd.Controls.Add(Me.txtDecStdLhn)
    Me.pnlGrnd.Controls.Add(Me.lblStd)
    Me.pnlGrnd.Controls.Add(Me.lblHdrGrnd)
    Me.pnlGrnd.Location = New System.Drawing.Point(309, 55)
    Me.pnlGrnd.Name = "pnlGrnd"
    Me.pnlGrnd.Size = New System.Drawing.Size(284, 366)
    Me.pnlGrnd.TabIndex = 32
    '
    'chkPause15
    '
    Me.chkPause15.BackColor = System.Drawing.SystemColors.Control
    Me.chkPause15.Checked = False
    Me.chkPause15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkPause15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkPause15.Location = New System.Drawing.Point(22, 301)
    Me.chkPause15.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkPause15.Name = "chkPause15"
    Me.chkPause15.Size = New System.Drawing.Size(241, 16)
    Me.chkPause15.TabIndex = 21
    Me.chkPause15.Text = "Kurze Pausen mit berechnen"
    Me.chkPause15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkPause15, resources.GetString("chkPause15.ToolTip"))
    '
    'chkUseMVA
    '
    Me.chkUseMVA.BackColor = System.Drawing.SystemColors.Control
    Me.chkUseMVA.Checked = False
    Me.chkUseMVA.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkUseMVA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkUseMVA.Location = New System.Drawing.Point(22, 279)
    Me.chkUseMVA.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkUseMVA.Name = "chkUseMVA"
    Me.chkUseMVA.Size = New System.Drawing.Size(241, 16)
    Me.chkUseMVA.TabIndex = 20
    Me.chkUseMVA.Text = "Mehrverpflegungsaufwendungen "
    Me.chkUseMVA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkUseMVA, "Hier markieren wenn Mehrverpflegungsaufwendungen " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "gezahlt werden sollen.")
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
    Me.txtTmeArbWeg.Location = New System.Drawing.Point(213, 229)
    Me.txtTmeArbWeg.MaximumValue = System.TimeSpan.Parse("23:59:59")
    Me.txtTmeArbWeg.Name = "txtTmeArbWeg"
    Me.txtTmeArbWeg.ShowWarning = True
    Me.txtTmeArbWeg.Size = New System.Drawing.Size(60, 22)
    Me.txtTmeArbWeg.TabIndex = 19
    Me.ToolTip1.SetToolTip(Me.txtTmeArbWeg, "Arbeitsweg in Stunden:Minuten für eine Strecke")
    Me.txtTmeArbWeg.Value = System.TimeSpan.Parse("00:00:00")
    Me.txtTmeArbWeg.Visible = False
    Me.txtTmeArbWeg.WithSeconds = False
    '
    'lblUseAbrWeg
    '
    Me.lblUseAbrWeg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblUseAbrWeg.Location = New System.Drawing.Point(41, 220)
    Me.lblUseAbrWeg.Name = "lblUseAbrWeg"
    Me.lblUseAbrWeg.Size = New System.Drawing.Size(130, 42)
    Me.lblUseAbrWeg.TabIndex = 18
    Me.lblUseAbrWeg.Text = "Arbeitsweg einfach" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(Std:Min)"
    Me.lblUseAbrWeg.TextAlign = System.Drawing.ContentAlignment.TopRight
    Me.lblUseAbrWeg.Visible = False
    '
    'chkUseArbWeg
    '
    Me.chkUseArbWeg.BackColor = System.Drawing.SystemColors.Control
    Me.chkUseArbWeg.Checked = False
    Me.chkUseArbWeg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkUseArbWeg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkUseArbWeg.Location = New System.Drawing.Point(22, 192)
    Me.chkUseArbWeg.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkUseArbWeg.Name = "chkUseArbWeg"
    Me.chkUseArbWeg.Size = New System.Drawing.Size(219, 16)
    Me.chkUseArbWeg.TabIndex = 17
    Me.chkUseArbWeg.Text = "Arbeitsweg berücksichtigen"
    Me.chkUseArbWeg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkUseArbWeg, "Hier markieren wenn der Arbeitsweg bei der Berechnung" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "der Zeit für den Mehrverpflegun" &
            "gsaufwand mit berechnet" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "werden soll.")
    '
    'chkProvNtt
    '
    Me.chkProvNtt.BackColor = System.Drawing.SystemColors.Control
    Me.chkProvNtt.Checked = False
    Me.chkProvNtt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkProvNtt.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkProvNtt.Location = New System.Drawing.Point(45, 157)
    Me.chkProvNtt.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkProvNtt.Name = "chkProvNtt"
    Me.chkProvNtt.Size = New System.Drawing.Size(176, 16)
    Me.chkProvNtt.TabIndex = 16
    Me.chkProvNtt.Text = "vom Nettoumsatz"
    Me.chkProvNtt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkProvNtt, "Setzen Sie hier einen Haken wenn der Prozentsatz der " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Provision auf den Nettoumsatz gezahlt " &
            "werden soll.")
    Me.chkProvNtt.Visible = False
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
    Me.txtDecProv.Location = New System.Drawing.Point(213, 126)
    Me.txtDecProv.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
    Me.txtDecProv.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
    Me.txtDecProv.Name = "txtDecProv"
    Me.txtDecProv.ShowWarning = True
    Me.txtDecProv.Size = New System.Drawing.Size(60, 22)
    Me.txtDecProv.TabIndex = 15
    Me.txtDecProv.Text = "0,00"
    Me.txtDecProv.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.ToolTip1.SetToolTip(Me.txtDecProv, "Geben Sie bei umsatzabhängiger Entlohnung hier den " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Anteil vom Umsatz an der als Gru" &
            "ndlohn gezahlt werden soll.")
    Me.txtDecProv.Value = New Decimal(New Integer() {0, 0, 0, 131072})
    Me.txtDecProv.Visible = False
    '
    'lblUseProv
    '
    Me.lblUseProv.AutoSize = True
    Me.lblUseProv.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblUseProv.Location = New System.Drawing.Point(19, 128)
    Me.lblUseProv.Name = "lblUseProv"
    Me.lblUseProv.Size = New System.Drawing.Size(136, 16)
    Me.lblUseProv.TabIndex = 14
    Me.lblUseProv.Text = "Provision in Prozent"
    Me.lblUseProv.Visible = False
    '
    'chkUseProv
    '
    Me.chkUseProv.BackColor = System.Drawing.SystemColors.Control
    Me.chkUseProv.Checked = False
    Me.chkUseProv.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkUseProv.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkUseProv.Location = New System.Drawing.Point(22, 100)
    Me.chkUseProv.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkUseProv.Name = "chkUseProv"
    Me.chkUseProv.Size = New System.Drawing.Size(176, 16)
    Me.chkUseProv.TabIndex = 13
    Me.chkUseProv.Text = "Umsatzprovision"
    Me.chkUseProv.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkUseProv, "Setzen Sie hier einen Haken wenn Sie eine umsatzabhänglge" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Entlohnung vornehmen möchten.")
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
    Me.txtDecStdLhn.Location = New System.Drawing.Point(213, 69)
    Me.txtDecStdLhn.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
    Me.txtDecStdLhn.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
    Me.txtDecStdLhn.Name = "txtDecStdLhn"
    Me.txtDecStdLhn.ShowWarning = True
    Me.txtDecStdLhn.Size = New System.Drawing.Size(60, 22)
    Me.txtDecStdLhn.TabIndex = 12
    Me.txtDecStdLhn.Text = "0,00"
    Me.txtDecStdLhn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.ToolTip1.SetToolTip(Me.txtDecStdLhn, "Grundlohn der pro Stunde gezahlt wird. Beachten Sie dabei " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "den ggf. geltenden gesetzlichen " &
            "Mindestlohn!")
    Me.txtDecStdLhn.Value = New Decimal(New Integer() {0, 0, 0, 131072})
    '
    'lblStd
    '
    Me.lblStd.AutoSize = True
    Me.lblStd.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblStd.Location = New System.Drawing.Point(19, 71)
    Me.lblStd.Name = "lblStd"
    Me.lblStd.Size = New System.Drawing.Size(89, 16)
    Me.lblStd.TabIndex = 11
    Me.lblStd.Text = "Stundenlohn"
    '
    'lblHdrGrnd
    '
    Me.lblHdrGrnd.AutoSize = True
    Me.lblHdrGrnd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblHdrGrnd.Location = New System.Drawing.Point(61, 14)
    Me.lblHdrGrnd.Name = "lblHdrGrnd"
    Me.lblHdrGrnd.Size = New System.Drawing.Size(162, 16)
    Me.lblHdrGrnd.TabIndex = 0
    Me.lblHdrGrnd.Text = "Bruttolohn-Grunddaten"
    '
    'pnlZul
    '
    Me.pnlZul.Controls.Add(Me.chkAddZuschl)
    Me.pnlZul.Controls.Add(Me.lblHdrZul)
    Me.pnlZul.Controls.Add(Me.chkZuMin2)
    Me.pnlZul.Controls.Add(Me.chkNacht2306)
    Me.pnlZul.Controls.Add(Me.txtZuMax)
    Me.pnlZul.Controls.Add(Me.lblUseProzZu)
    Me.pnlZul.Controls.Add(Me.chkUseZuBegr)
    Me.pnlZul.Controls.Add(Me.txtZuWeihn)
    Me.pnlZul.Controls.Add(Me.Label7)
    Me.pnlZul.Controls.Add(Me.txtZuFeier)
    Me.pnlZul.Controls.Add(Me.Label6)
    Me.pnlZul.Controls.Add(Me.txtZuSonn)
    Me.pnlZul.Controls.Add(Me.Label5)
    Me.pnlZul.Controls.Add(Me.txtZuNachPlus)
    Me.pnlZul.Controls.Add(Me.Label4)
    Me.pnlZul.Controls.Add(Me.txtZuNacht)
    Me.pnlZul.Controls.Add(Me.Label3)
    Me.pnlZul.Location = New System.Drawing.Point(612, 57)
    Me.pnlZul.Name = "pnlZul"
    Me.pnlZul.Size = New System.Drawing.Size(327, 364)
    Me.pnlZul.TabIndex = 33
    '
    'chkAddZuschl
    '
    Me.chkAddZuschl.BackColor = System.Drawing.SystemColors.Control
    Me.chkAddZuschl.Checked = False
    Me.chkAddZuschl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkAddZuschl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkAddZuschl.Location = New System.Drawing.Point(9, 218)
    Me.chkAddZuschl.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkAddZuschl.Name = "chkAddZuschl"
    Me.chkAddZuschl.Size = New System.Drawing.Size(176, 16)
    Me.chkAddZuschl.TabIndex = 46
    Me.chkAddZuschl.Text = "Zuschläge addieren"
    Me.chkAddZuschl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkAddZuschl, "Hier markieren wenn die Zuschlagsprozente" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "addiert werden sollen (z.B. wenn ei" &
            "n Feiertag" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "auf einen Sonntag fällt)")
    '
    'lblHdrZul
    '
    Me.lblHdrZul.AutoSize = True
    Me.lblHdrZul.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblHdrZul.Location = New System.Drawing.Point(123, 12)
    Me.lblHdrZul.Name = "lblHdrZul"
    Me.lblHdrZul.Size = New System.Drawing.Size(80, 16)
    Me.lblHdrZul.TabIndex = 45
    Me.lblHdrZul.Text = "Zuschläge"
    '
    'chkZuMin2
    '
    Me.chkZuMin2.BackColor = System.Drawing.SystemColors.Control
    Me.chkZuMin2.Checked = False
    Me.chkZuMin2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkZuMin2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkZuMin2.Location = New System.Drawing.Point(10, 334)
    Me.chkZuMin2.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkZuMin2.Name = "chkZuMin2"
    Me.chkZuMin2.Size = New System.Drawing.Size(310, 16)
    Me.chkZuMin2.TabIndex = 44
    Me.chkZuMin2.Text = "Zuschläge nur wenn min. 2 Std. in der Zeit"
    Me.chkZuMin2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkZuMin2, "Nur dann Nachtzuschläge zahlen wenn" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mindestens zwei Stunden Arbeitszeit in" &
            " " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "der gesetzlichen Nachtzeit liegen " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(§2 Abs. 4 ArbZG)")
    '
    'chkNacht2306
    '
    Me.chkNacht2306.BackColor = System.Drawing.SystemColors.Control
    Me.chkNacht2306.Checked = False
    Me.chkNacht2306.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkNacht2306.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkNacht2306.Location = New System.Drawing.Point(10, 312)
    Me.chkNacht2306.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkNacht2306.Name = "chkNacht2306"
    Me.chkNacht2306.Size = New System.Drawing.Size(310, 16)
    Me.chkNacht2306.TabIndex = 43
    Me.chkNacht2306.Text = "Nachtzuschläge nur von 23:00 bis 6:00 Uhr"
    Me.chkNacht2306.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkNacht2306, resources.GetString("chkNacht2306.ToolTip"))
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
    Me.txtZuMax.Location = New System.Drawing.Point(242, 271)
    Me.txtZuMax.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
    Me.txtZuMax.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
    Me.txtZuMax.Name = "txtZuMax"
    Me.txtZuMax.ShowWarning = True
    Me.txtZuMax.Size = New System.Drawing.Size(60, 22)
    Me.txtZuMax.TabIndex = 42
    Me.txtZuMax.Text = "0,00"
    Me.txtZuMax.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.ToolTip1.SetToolTip(Me.txtZuMax, "Prozentobergrenze wenn die " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Begrenzung angewendet werden" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "soll.")
    Me.txtZuMax.Value = New Decimal(New Integer() {0, 0, 0, 131072})
    Me.txtZuMax.Visible = False
    '
    'lblUseProzZu
    '
    Me.lblUseProzZu.AutoSize = True
    Me.lblUseProzZu.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.lblUseProzZu.Location = New System.Drawing.Point(7, 273)
    Me.lblUseProzZu.Name = "lblUseProzZu"
    Me.lblUseProzZu.Size = New System.Drawing.Size(202, 16)
    Me.lblUseProzZu.TabIndex = 41
    Me.lblUseProzZu.Text = "Max. Prozente aus Zuschlägen"
    Me.lblUseProzZu.Visible = False
    '
    'chkUseZuBegr
    '
    Me.chkUseZuBegr.BackColor = System.Drawing.SystemColors.Control
    Me.chkUseZuBegr.Checked = False
    Me.chkUseZuBegr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.chkUseZuBegr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.chkUseZuBegr.Location = New System.Drawing.Point(10, 244)
    Me.chkUseZuBegr.MinimumSize = New System.Drawing.Size(50, 16)
    Me.chkUseZuBegr.Name = "chkUseZuBegr"
    Me.chkUseZuBegr.Size = New System.Drawing.Size(176, 16)
    Me.chkUseZuBegr.TabIndex = 40
    Me.chkUseZuBegr.Text = "Zuschlagsbegrenzung"
    Me.chkUseZuBegr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.ToolTip1.SetToolTip(Me.chkUseZuBegr, "Begrenzung der Zuschläge auf einen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "maximalen prozentualen Wert. Wir " &
            "empfehlen" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "nicht unter den allgemeinen Wert für den" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Nachtzuschlag zu gehen.")
    Me.chkUseZuBegr.Visible = False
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
    Me.txtZuWeihn.Location = New System.Drawing.Point(242, 179)
    Me.txtZuWeihn.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
    Me.txtZuWeihn.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
    Me.txtZuWeihn.Name = "txtZuWeihn"
    Me.txtZuWeihn.ShowWarning = True
    Me.txtZuWeihn.Size = New System.Drawing.Size(60, 22)
    Me.txtZuWeihn.TabIndex = 39
    Me.txtZuWeihn.Text = "0,00"
    Me.txtZuWeihn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.ToolTip1.SetToolTip(Me.txtZuWeihn, "Zuschläge für die Feiertage" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Weihnachten und erster Mai" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(optional)")
    Me.txtZuWeihn.Value = New Decimal(New Integer() {0, 0, 0, 131072})
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label7.Location = New System.Drawing.Point(6, 181)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(202, 16)
    Me.Label7.TabIndex = 38
    Me.Label7.Text = "Zuschlag Weihnachten / 1. Mai"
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
    Me.txtZuFeier.Location = New System.Drawing.Point(242, 151)
    Me.txtZuFeier.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
    Me.txtZuFeier.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
    Me.txtZuFeier.Name = "txtZuFeier"
    Me.txtZuFeier.ShowWarning = True
    Me.txtZuFeier.Size = New System.Drawing.Size(60, 22)
    Me.txtZuFeier.TabIndex = 37
    Me.txtZuFeier.Text = "0,00"
    Me.txtZuFeier.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.ToolTip1.SetToolTip(Me.txtZuFeier, "Prozentsatz für Feiertagszuschläge" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "(gesetzliche Feiertage, optional)")
    Me.txtZuFeier.Value = New Decimal(New Integer() {0, 0, 0, 131072})
    '
    'Label6
    '
    Me.Label6.AutoSize = True
    Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label6.Location = New System.Drawing.Point(6, 153)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(123, 16)
    Me.Label6.TabIndex = 36
    Me.Label6.Text = "Feiertagszuschlag"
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
    Me.txtZuSonn.Location = New System.Drawing.Point(242, 123)
    Me.txtZuSonn.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
    Me.txtZuSonn.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
    Me.txtZuSonn.Name = "txtZuSonn"
    Me.txtZuSonn.ShowWarning = True
    Me.txtZuSonn.Size = New System.Drawing.Size(60, 22)
    Me.txtZuSonn.TabIndex = 35
    Me.txtZuSonn.Text = "0,00"
    Me.txtZuSonn.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.ToolTip1.SetToolTip(Me.txtZuSonn, "Prozentsatz des" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Sonntagszuschlages (optional)")
    Me.txtZuSonn.Value = New Decimal(New Integer() {0, 0, 0, 131072})
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label5.Location = New System.Drawing.Point(6, 125)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(123, 16)
    Me.Label5.TabIndex = 34
    Me.Label5.Text = "Sonntagszuschlag"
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
    Me.txtZuNachPlus.Location = New System.Drawing.Point(242, 95)
    Me.txtZuNachPlus.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
    Me.txtZuNachPlus.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
    Me.txtZuNachPlus.Name = "txtZuNachPlus"
    Me.txtZuNachPlus.ShowWarning = True
    Me.txtZuNachPlus.Size = New System.Drawing.Size(60, 22)
    Me.txtZuNachPlus.TabIndex = 33
    Me.txtZuNachPlus.Text = "0,00"
    Me.txtZuNachPlus.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.ToolTip1.SetToolTip(Me.txtZuNachPlus, "Prozentsatz der erhöhten" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Nachtzuschläge (optional)")
    Me.txtZuNachPlus.Value = New Decimal(New Integer() {0, 0, 0, 131072})
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label4.Location = New System.Drawing.Point(6, 97)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(158, 16)
    Me.Label4.TabIndex = 32
    Me.Label4.Text = "erhöhter Nachtzuschlag"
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
    Me.txtZuNacht.Location = New System.Drawing.Point(242, 67)
    Me.txtZuNacht.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
    Me.txtZuNacht.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
    Me.txtZuNacht.Name = "txtZuNacht"
    Me.txtZuNacht.ShowWarning = True
    Me.txtZuNacht.Size = New System.Drawing.Size(60, 22)
    Me.txtZuNacht.TabIndex = 31
    Me.txtZuNacht.Text = "0,00"
    Me.txtZuNacht.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
    Me.ToolTip1.SetToolTip(Me.txtZuNacht, "Prozentsatz der Nachtzuschläge")
    Me.txtZuNacht.Value = New Decimal(New Integer() {0, 0, 0, 131072})
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.Label3.Location = New System.Drawing.Point(6, 69)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(100, 16)
    Me.Label3.TabIndex = 30
    Me.Label3.Text = "Nachtzuschlag"
    '
    'ucChldBrtLhn
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me.pnlZul)
    Me.Controls.Add(Me.pnlGrnd)
    Me.Controls.Add(Me.tmxDel)
    Me.Controls.Add(Me.tmxSave)
    Me.Controls.Add(Me.txtDteBis)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.txtDteVon)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.LvwSel)
    Me.Name = "ucChldBrtLhn"
    Me.Size = New System.Drawing.Size(960, 535)
    Me.pnlGrnd.ResumeLayout(False)
    Me.pnlGrnd.PerformLayout()
    Me.pnlZul.ResumeLayout(False)
    Me.pnlZul.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents LvwSel As Weltenor.Common.Gui.ccQuavitoList
  Friend WithEvents txtDteBis As Weltenor.Common.Gui.ccQuavitoTextBoxDate
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents txtDteVon As Weltenor.Common.Gui.ccQuavitoTextBoxDate
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents tmxSave As Weltenor.Common.Gui.ccQuavitoButton
  Friend WithEvents tmxDel As Weltenor.Common.Gui.ccQuavitoButton
  Friend WithEvents pnlGrnd As System.Windows.Forms.Panel
  Friend WithEvents chkUseMVA As Weltenor.Common.Gui.ccQuavitoCheck
  Friend WithEvents txtTmeArbWeg As Weltenor.Common.Gui.ccQuavitoTextBoxTime
  Friend WithEvents lblUseAbrWeg As System.Windows.Forms.Label
  Friend WithEvents chkUseArbWeg As Weltenor.Common.Gui.ccQuavitoCheck
  Friend WithEvents chkProvNtt As Weltenor.Common.Gui.ccQuavitoCheck
  Friend WithEvents txtDecProv As Weltenor.Common.Gui.ccQuavitoTextBoxDec
  Friend WithEvents lblUseProv As System.Windows.Forms.Label
  Friend WithEvents chkUseProv As Weltenor.Common.Gui.ccQuavitoCheck
  Friend WithEvents txtDecStdLhn As Weltenor.Common.Gui.ccQuavitoTextBoxDec
  Friend WithEvents lblStd As System.Windows.Forms.Label
  Friend WithEvents lblHdrGrnd As System.Windows.Forms.Label
  Friend WithEvents pnlZul As System.Windows.Forms.Panel
  Friend WithEvents chkZuMin2 As Weltenor.Common.Gui.ccQuavitoCheck
  Friend WithEvents chkNacht2306 As Weltenor.Common.Gui.ccQuavitoCheck
  Friend WithEvents txtZuMax As Weltenor.Common.Gui.ccQuavitoTextBoxDec
  Friend WithEvents lblUseProzZu As System.Windows.Forms.Label
  Friend WithEvents chkUseZuBegr As Weltenor.Common.Gui.ccQuavitoCheck
  Friend WithEvents txtZuWeihn As Weltenor.Common.Gui.ccQuavitoTextBoxDec
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents txtZuFeier As Weltenor.Common.Gui.ccQuavitoTextBoxDec
  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents txtZuSonn As Weltenor.Common.Gui.ccQuavitoTextBoxDec
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents txtZuNachPlus As Weltenor.Common.Gui.ccQuavitoTextBoxDec
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents txtZuNacht As Weltenor.Common.Gui.ccQuavitoTextBoxDec
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents lblHdrZul As System.Windows.Forms.Label
  Friend WithEvents chkAddZuschl As Weltenor.Common.Gui.ccQuavitoCheck
  Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents chkPause15 As Weltenor.Common.Gui.ccQuavitoCheck

End Class
