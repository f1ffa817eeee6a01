<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA1726")> _
Partial Class frmShiftInfo_02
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
        Me.tmxLblTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.lblUmsKm = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.lblUmsStd = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.lblUms = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.lblTour = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblKmBes = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.lblKmTot = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblEnde = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.lblStart = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblKennz = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblKonz = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblFhr = New System.Windows.Forms.Label
        Me.Fahrer = New System.Windows.Forms.Label
        Me.lblZuAb = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblLohn = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblTank = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.lblSonst = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.tmxBtnDet = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.tmxBtnNext = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnPrev = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnPrn = New Weltenor.Common.Gui.ccQuavitoButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.btnTmxSetStates = New Weltenor.Common.Gui.ccQuavitoButton
        Me.ChkTmWchsl = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkWrkst = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.btnBreakTime = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lblBorrow = New System.Windows.Forms.Label
        Me.btnChngeDrv = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnZhl = New Weltenor.Common.Gui.ccQuavitoButton
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmxLblTitle
        '
        Me.tmxLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.tmxLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.tmxLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxLblTitle.Location = New System.Drawing.Point(15, 9)
        Me.tmxLblTitle.Name = "tmxLblTitle"
        Me.tmxLblTitle.Size = New System.Drawing.Size(977, 53)
        Me.tmxLblTitle.TabIndex = 0
        Me.tmxLblTitle.Text = "Schichtdetails"
        '
        'lblUmsKm
        '
        Me.lblUmsKm.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUmsKm.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUmsKm.ForeColor = System.Drawing.Color.Silver
        Me.lblUmsKm.Location = New System.Drawing.Point(550, 243)
        Me.lblUmsKm.Name = "lblUmsKm"
        Me.lblUmsKm.Size = New System.Drawing.Size(99, 20)
        Me.lblUmsKm.TabIndex = 40
        Me.lblUmsKm.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(550, 214)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(99, 20)
        Me.Label20.TabIndex = 39
        Me.Label20.Text = "Umsatz / Km"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUmsStd
        '
        Me.lblUmsStd.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUmsStd.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUmsStd.ForeColor = System.Drawing.Color.Silver
        Me.lblUmsStd.Location = New System.Drawing.Point(445, 243)
        Me.lblUmsStd.Name = "lblUmsStd"
        Me.lblUmsStd.Size = New System.Drawing.Size(99, 20)
        Me.lblUmsStd.TabIndex = 38
        Me.lblUmsStd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(445, 214)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(99, 20)
        Me.Label18.TabIndex = 37
        Me.Label18.Text = "Umsatz / Std."
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUms
        '
        Me.lblUms.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUms.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUms.ForeColor = System.Drawing.Color.Silver
        Me.lblUms.Location = New System.Drawing.Point(340, 243)
        Me.lblUms.Name = "lblUms"
        Me.lblUms.Size = New System.Drawing.Size(99, 20)
        Me.lblUms.TabIndex = 36
        Me.lblUms.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(340, 214)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(99, 20)
        Me.Label16.TabIndex = 35
        Me.Label16.Text = "Umsatz"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTour
        '
        Me.lblTour.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTour.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTour.ForeColor = System.Drawing.Color.Silver
        Me.lblTour.Location = New System.Drawing.Point(222, 243)
        Me.lblTour.Name = "lblTour"
        Me.lblTour.Size = New System.Drawing.Size(99, 20)
        Me.lblTour.TabIndex = 34
        Me.lblTour.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(222, 214)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(99, 20)
        Me.Label14.TabIndex = 33
        Me.Label14.Text = "Touren"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKmBes
        '
        Me.lblKmBes.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmBes.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmBes.ForeColor = System.Drawing.Color.Silver
        Me.lblKmBes.Location = New System.Drawing.Point(117, 243)
        Me.lblKmBes.Name = "lblKmBes"
        Me.lblKmBes.Size = New System.Drawing.Size(99, 20)
        Me.lblKmBes.TabIndex = 32
        Me.lblKmBes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(117, 214)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(99, 20)
        Me.Label12.TabIndex = 31
        Me.Label12.Text = "Besetzt-Km"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKmTot
        '
        Me.lblKmTot.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmTot.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmTot.ForeColor = System.Drawing.Color.Silver
        Me.lblKmTot.Location = New System.Drawing.Point(12, 243)
        Me.lblKmTot.Name = "lblKmTot"
        Me.lblKmTot.Size = New System.Drawing.Size(99, 20)
        Me.lblKmTot.TabIndex = 30
        Me.lblKmTot.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(12, 214)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(99, 20)
        Me.Label10.TabIndex = 29
        Me.Label10.Text = "Gesamt-Km"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEnde
        '
        Me.lblEnde.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblEnde.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnde.ForeColor = System.Drawing.Color.Silver
        Me.lblEnde.Location = New System.Drawing.Point(520, 116)
        Me.lblEnde.Name = "lblEnde"
        Me.lblEnde.Size = New System.Drawing.Size(129, 20)
        Me.lblEnde.TabIndex = 28
        Me.lblEnde.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(340, 116)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(150, 20)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Schichtende"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStart
        '
        Me.lblStart.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblStart.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStart.ForeColor = System.Drawing.Color.Silver
        Me.lblStart.Location = New System.Drawing.Point(520, 87)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(129, 20)
        Me.lblStart.TabIndex = 26
        Me.lblStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(340, 87)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 20)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Schichtbeginn"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKennz
        '
        Me.lblKennz.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKennz.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKennz.ForeColor = System.Drawing.Color.Silver
        Me.lblKennz.Location = New System.Drawing.Point(112, 116)
        Me.lblKennz.Name = "lblKennz"
        Me.lblKennz.Size = New System.Drawing.Size(209, 20)
        Me.lblKennz.TabIndex = 24
        Me.lblKennz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 116)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(99, 20)
        Me.Label4.TabIndex = 23
        Me.Label4.Text = "Kennzeichen"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKonz
        '
        Me.lblKonz.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKonz.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKonz.ForeColor = System.Drawing.Color.Silver
        Me.lblKonz.Location = New System.Drawing.Point(112, 87)
        Me.lblKonz.Name = "lblKonz"
        Me.lblKonz.Size = New System.Drawing.Size(209, 20)
        Me.lblKonz.TabIndex = 22
        Me.lblKonz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 87)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 20)
        Me.Label1.TabIndex = 21
        Me.Label1.Text = "Konz.-Nr.:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFhr
        '
        Me.lblFhr.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblFhr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFhr.ForeColor = System.Drawing.Color.Silver
        Me.lblFhr.Location = New System.Drawing.Point(112, 146)
        Me.lblFhr.Name = "lblFhr"
        Me.lblFhr.Size = New System.Drawing.Size(209, 20)
        Me.lblFhr.TabIndex = 42
        Me.lblFhr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Fahrer
        '
        Me.Fahrer.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Fahrer.Location = New System.Drawing.Point(12, 146)
        Me.Fahrer.Name = "Fahrer"
        Me.Fahrer.Size = New System.Drawing.Size(99, 20)
        Me.Fahrer.TabIndex = 41
        Me.Fahrer.Text = "Fahrer"
        Me.Fahrer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblZuAb
        '
        Me.lblZuAb.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblZuAb.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZuAb.ForeColor = System.Drawing.Color.Silver
        Me.lblZuAb.Location = New System.Drawing.Point(875, 87)
        Me.lblZuAb.Name = "lblZuAb"
        Me.lblZuAb.Size = New System.Drawing.Size(117, 20)
        Me.lblZuAb.TabIndex = 44
        Me.lblZuAb.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(727, 87)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(142, 20)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "Zu- / Abbuchungen"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLohn
        '
        Me.lblLohn.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblLohn.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblLohn.ForeColor = System.Drawing.Color.Silver
        Me.lblLohn.Location = New System.Drawing.Point(875, 116)
        Me.lblLohn.Name = "lblLohn"
        Me.lblLohn.Size = New System.Drawing.Size(117, 20)
        Me.lblLohn.TabIndex = 46
        Me.lblLohn.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(727, 116)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(142, 20)
        Me.Label7.TabIndex = 45
        Me.Label7.Text = "Lohnabschläge"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTank
        '
        Me.lblTank.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTank.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTank.ForeColor = System.Drawing.Color.Silver
        Me.lblTank.Location = New System.Drawing.Point(875, 146)
        Me.lblTank.Name = "lblTank"
        Me.lblTank.Size = New System.Drawing.Size(117, 20)
        Me.lblTank.TabIndex = 48
        Me.lblTank.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(727, 146)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(142, 20)
        Me.Label11.TabIndex = 47
        Me.Label11.Text = "Tankbelege"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSonst
        '
        Me.lblSonst.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblSonst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSonst.ForeColor = System.Drawing.Color.Silver
        Me.lblSonst.Location = New System.Drawing.Point(875, 175)
        Me.lblSonst.Name = "lblSonst"
        Me.lblSonst.Size = New System.Drawing.Size(117, 20)
        Me.lblSonst.TabIndex = 50
        Me.lblSonst.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(727, 175)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(142, 20)
        Me.Label15.TabIndex = 49
        Me.Label15.Text = "Sonstige Kosten"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tmxBtnDet
        '
        Me.tmxBtnDet.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnDet.FireEnterEvent = False
        Me.tmxBtnDet.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnDet.Location = New System.Drawing.Point(853, 228)
        Me.tmxBtnDet.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnDet.Name = "tmxBtnDet"
        Me.tmxBtnDet.Size = New System.Drawing.Size(139, 35)
        Me.tmxBtnDet.TabIndex = 51
        Me.tmxBtnDet.Text = "Buchungsdetails"
        Me.tmxBtnDet.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnDet.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnDet.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Std
        Me.tmxBtnDet.QuavitoDrawFocusRect = True
        Me.tmxBtnDet.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Std_Click
        Me.tmxBtnDet.QuavitoIsMover = False
        Me.tmxBtnDet.QuavitoWithShaddow = True
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.ColumnSpace = 10
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSel.DisplayFromIndex = -1
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(11, 283)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 120)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(981, 324)
        Me.lvwSel.TabIndex = 52
        Me.lvwSel.Text = "Schichtereignisse"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'tmxBtnNext
        '
        Me.tmxBtnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tmxBtnNext.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnNext.FireEnterEvent = False
        Me.tmxBtnNext.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnNext.Location = New System.Drawing.Point(818, 627)
        Me.tmxBtnNext.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnNext.Name = "tmxBtnNext"
        Me.tmxBtnNext.Size = New System.Drawing.Size(175, 36)
        Me.tmxBtnNext.TabIndex = 54
        Me.tmxBtnNext.Text = "Nächste Schicht"
        Me.tmxBtnNext.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tmxBtnNext.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Right
        Me.tmxBtnNext.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Navigate
        Me.tmxBtnNext.QuavitoDrawFocusRect = True
        Me.tmxBtnNext.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Std_Click
        Me.tmxBtnNext.QuavitoIsMover = False
        Me.tmxBtnNext.QuavitoWithShaddow = True
        '
        'tmxBtnPrev
        '
        Me.tmxBtnPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tmxBtnPrev.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnPrev.FireEnterEvent = False
        Me.tmxBtnPrev.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnPrev.Location = New System.Drawing.Point(15, 627)
        Me.tmxBtnPrev.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnPrev.Name = "tmxBtnPrev"
        Me.tmxBtnPrev.Size = New System.Drawing.Size(190, 36)
        Me.tmxBtnPrev.TabIndex = 53
        Me.tmxBtnPrev.Text = "Vorherige Schicht"
        Me.tmxBtnPrev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tmxBtnPrev.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Left
        Me.tmxBtnPrev.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Navigate
        Me.tmxBtnPrev.QuavitoDrawFocusRect = True
        Me.tmxBtnPrev.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Std_Click
        Me.tmxBtnPrev.QuavitoIsMover = False
        Me.tmxBtnPrev.QuavitoWithShaddow = True
        '
        'tmxBtnPrn
        '
        Me.tmxBtnPrn.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnPrn.FireEnterEvent = False
        Me.tmxBtnPrn.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnPrn.Location = New System.Drawing.Point(211, 627)
        Me.tmxBtnPrn.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnPrn.Name = "tmxBtnPrn"
        Me.tmxBtnPrn.Size = New System.Drawing.Size(187, 36)
        Me.tmxBtnPrn.TabIndex = 55
        Me.tmxBtnPrn.Text = "Schichtdaten drucken"
        Me.tmxBtnPrn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnPrn.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnPrn.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Std
        Me.tmxBtnPrn.QuavitoDrawFocusRect = True
        Me.tmxBtnPrn.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Std_Click
        Me.tmxBtnPrn.QuavitoIsMover = False
        Me.tmxBtnPrn.QuavitoWithShaddow = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.btnTmxSetStates)
        Me.Panel1.Controls.Add(Me.ChkTmWchsl)
        Me.Panel1.Controls.Add(Me.chkWrkst)
        Me.Panel1.Location = New System.Drawing.Point(327, 146)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(334, 65)
        Me.Panel1.TabIndex = 56
        '
        'btnTmxSetStates
        '
        Me.btnTmxSetStates.BackColor = System.Drawing.SystemColors.Control
        Me.btnTmxSetStates.FireEnterEvent = False
        Me.btnTmxSetStates.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnTmxSetStates.Location = New System.Drawing.Point(195, 10)
        Me.btnTmxSetStates.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnTmxSetStates.Name = "btnTmxSetStates"
        Me.btnTmxSetStates.Size = New System.Drawing.Size(126, 38)
        Me.btnTmxSetStates.TabIndex = 60
        Me.btnTmxSetStates.Text = "Übernehmen"
        Me.btnTmxSetStates.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnTmxSetStates.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnTmxSetStates.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Std
        Me.btnTmxSetStates.QuavitoDrawFocusRect = True
        Me.btnTmxSetStates.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Std_Click
        Me.btnTmxSetStates.QuavitoIsMover = False
        Me.btnTmxSetStates.QuavitoWithShaddow = True
        '
        'ChkTmWchsl
        '
        Me.ChkTmWchsl.BackColor = System.Drawing.SystemColors.Control
        Me.ChkTmWchsl.Checked = False
        Me.ChkTmWchsl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkTmWchsl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ChkTmWchsl.Location = New System.Drawing.Point(15, 32)
        Me.ChkTmWchsl.MinimumSize = New System.Drawing.Size(50, 16)
        Me.ChkTmWchsl.Name = "ChkTmWchsl"
        Me.ChkTmWchsl.Size = New System.Drawing.Size(158, 16)
        Me.ChkTmWchsl.TabIndex = 59
        Me.ChkTmWchsl.Text = "Taxameterfehler"
        Me.ChkTmWchsl.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkWrkst
        '
        Me.chkWrkst.BackColor = System.Drawing.SystemColors.Control
        Me.chkWrkst.Checked = False
        Me.chkWrkst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkWrkst.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkWrkst.Location = New System.Drawing.Point(15, 10)
        Me.chkWrkst.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkWrkst.Name = "chkWrkst"
        Me.chkWrkst.Size = New System.Drawing.Size(158, 16)
        Me.chkWrkst.TabIndex = 58
        Me.chkWrkst.Text = "Werkstattaufenthalt"
        Me.chkWrkst.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnBreakTime
        '
        Me.btnBreakTime.BackColor = System.Drawing.SystemColors.Control
        Me.btnBreakTime.FireEnterEvent = False
        Me.btnBreakTime.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnBreakTime.Location = New System.Drawing.Point(586, 627)
        Me.btnBreakTime.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnBreakTime.Name = "btnBreakTime"
        Me.btnBreakTime.Size = New System.Drawing.Size(217, 36)
        Me.btnBreakTime.TabIndex = 57
        Me.btnBreakTime.Text = "Pausenzettel ausgeben"
        Me.btnBreakTime.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnBreakTime.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnBreakTime.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Std
        Me.btnBreakTime.QuavitoDrawFocusRect = True
        Me.btnBreakTime.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Std_Click
        Me.btnBreakTime.QuavitoIsMover = False
        Me.btnBreakTime.QuavitoWithShaddow = True
        '
        'lblBorrow
        '
        Me.lblBorrow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblBorrow.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBorrow.ForeColor = System.Drawing.Color.Red
        Me.lblBorrow.Location = New System.Drawing.Point(15, 175)
        Me.lblBorrow.Name = "lblBorrow"
        Me.lblBorrow.Size = New System.Drawing.Size(306, 36)
        Me.lblBorrow.TabIndex = 58
        Me.lblBorrow.Text = "Label2"
        Me.lblBorrow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblBorrow.Visible = False
        '
        'btnChngeDrv
        '
        Me.btnChngeDrv.BackColor = System.Drawing.SystemColors.Control
        Me.btnChngeDrv.FireEnterEvent = False
        Me.btnChngeDrv.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnChngeDrv.Location = New System.Drawing.Point(415, 627)
        Me.btnChngeDrv.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnChngeDrv.Name = "btnChngeDrv"
        Me.btnChngeDrv.Size = New System.Drawing.Size(150, 36)
        Me.btnChngeDrv.TabIndex = 59
        Me.btnChngeDrv.Text = "Fahrernr. ändern"
        Me.btnChngeDrv.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnChngeDrv.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnChngeDrv.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Special1
        Me.btnChngeDrv.QuavitoDrawFocusRect = True
        Me.btnChngeDrv.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Std_Click
        Me.btnChngeDrv.QuavitoIsMover = False
        Me.btnChngeDrv.QuavitoWithShaddow = True
        '
        'tmxBtnZhl
        '
        Me.tmxBtnZhl.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnZhl.FireEnterEvent = False
        Me.tmxBtnZhl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnZhl.Location = New System.Drawing.Point(675, 228)
        Me.tmxBtnZhl.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnZhl.Name = "tmxBtnZhl"
        Me.tmxBtnZhl.Size = New System.Drawing.Size(139, 35)
        Me.tmxBtnZhl.TabIndex = 60
        Me.tmxBtnZhl.Text = "Zählerstände"
        Me.tmxBtnZhl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnZhl.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnZhl.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Std
        Me.tmxBtnZhl.QuavitoDrawFocusRect = True
        Me.tmxBtnZhl.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Std_Click
        Me.tmxBtnZhl.QuavitoIsMover = False
        Me.tmxBtnZhl.QuavitoWithShaddow = True
        '
        'frmShiftInfo_02
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1004, 675)
        Me.Controls.Add(Me.tmxBtnZhl)
        Me.Controls.Add(Me.btnChngeDrv)
        Me.Controls.Add(Me.lblBorrow)
        Me.Controls.Add(Me.btnBreakTime)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.tmxBtnPrn)
        Me.Controls.Add(Me.tmxBtnNext)
        Me.Controls.Add(Me.tmxBtnPrev)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.tmxBtnDet)
        Me.Controls.Add(Me.lblSonst)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.lblTank)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.lblLohn)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.lblZuAb)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblFhr)
        Me.Controls.Add(Me.Fahrer)
        Me.Controls.Add(Me.lblUmsKm)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.lblUmsStd)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.lblUms)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.lblTour)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lblKmBes)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.lblKmTot)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.lblEnde)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblStart)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblKennz)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblKonz)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tmxLblTitle)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShiftInfo_02"
        Me.ShowInTaskbar = False
        Me.Text = "Schichtinformationen"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmxLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lblUmsKm As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lblUmsStd As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblUms As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblTour As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblKmBes As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblKmTot As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblEnde As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblKennz As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblKonz As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblFhr As System.Windows.Forms.Label
    Friend WithEvents Fahrer As System.Windows.Forms.Label
    Friend WithEvents lblZuAb As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblLohn As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lblTank As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblSonst As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents tmxBtnDet As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents tmxBtnNext As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnPrev As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnPrn As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnTmxSetStates As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents ChkTmWchsl As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkWrkst As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents btnBreakTime As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lblBorrow As System.Windows.Forms.Label
    Friend WithEvents btnChngeDrv As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnZhl As Weltenor.Common.Gui.ccQuavitoButton
End Class
