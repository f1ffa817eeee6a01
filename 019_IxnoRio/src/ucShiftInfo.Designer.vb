<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucShiftInfo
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblKonz = New System.Windows.Forms.Label()
        Me.lblKennz = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblEnde = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblKmTot = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.lblKmBes = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblTour = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblUms = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblUmsStd = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lblUmsKm = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.lblFhr = New System.Windows.Forms.Label()
        Me.Fahrer = New System.Windows.Forms.Label()
        Me.quavitoBtnNext = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoBtnPrev = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.lblTitle = New Weltenor.Common.Gui.ccTitleLable()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(21, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(150, 20)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Konzessionsnummer"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKonz
        '
        Me.lblKonz.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKonz.ForeColor = System.Drawing.Color.Silver
        Me.lblKonz.Location = New System.Drawing.Point(193, 95)
        Me.lblKonz.Name = "lblKonz"
        Me.lblKonz.Size = New System.Drawing.Size(212, 20)
        Me.lblKonz.TabIndex = 2
        Me.lblKonz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKennz
        '
        Me.lblKennz.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKennz.ForeColor = System.Drawing.Color.Silver
        Me.lblKennz.Location = New System.Drawing.Point(193, 124)
        Me.lblKennz.Name = "lblKennz"
        Me.lblKennz.Size = New System.Drawing.Size(212, 20)
        Me.lblKennz.TabIndex = 4
        Me.lblKennz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(21, 124)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(150, 20)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Kennzeichen"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStart
        '
        Me.lblStart.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblStart.ForeColor = System.Drawing.Color.Silver
        Me.lblStart.Location = New System.Drawing.Point(718, 95)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(129, 20)
        Me.lblStart.TabIndex = 6
        Me.lblStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(517, 95)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(150, 20)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Schichtbeginn"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEnde
        '
        Me.lblEnde.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblEnde.ForeColor = System.Drawing.Color.Silver
        Me.lblEnde.Location = New System.Drawing.Point(718, 124)
        Me.lblEnde.Name = "lblEnde"
        Me.lblEnde.Size = New System.Drawing.Size(129, 20)
        Me.lblEnde.TabIndex = 8
        Me.lblEnde.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(517, 124)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(150, 20)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Schichtende"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKmTot
        '
        Me.lblKmTot.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmTot.ForeColor = System.Drawing.Color.Silver
        Me.lblKmTot.Location = New System.Drawing.Point(22, 226)
        Me.lblKmTot.Name = "lblKmTot"
        Me.lblKmTot.Size = New System.Drawing.Size(99, 20)
        Me.lblKmTot.TabIndex = 10
        Me.lblKmTot.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(22, 197)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(99, 20)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "Gesamt-Km"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKmBes
        '
        Me.lblKmBes.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmBes.ForeColor = System.Drawing.Color.Silver
        Me.lblKmBes.Location = New System.Drawing.Point(163, 226)
        Me.lblKmBes.Name = "lblKmBes"
        Me.lblKmBes.Size = New System.Drawing.Size(99, 20)
        Me.lblKmBes.TabIndex = 12
        Me.lblKmBes.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(163, 197)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(99, 20)
        Me.Label12.TabIndex = 11
        Me.Label12.Text = "Besetzt-Km"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTour
        '
        Me.lblTour.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTour.ForeColor = System.Drawing.Color.Silver
        Me.lblTour.Location = New System.Drawing.Point(307, 226)
        Me.lblTour.Name = "lblTour"
        Me.lblTour.Size = New System.Drawing.Size(99, 20)
        Me.lblTour.TabIndex = 14
        Me.lblTour.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(307, 197)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(99, 20)
        Me.Label14.TabIndex = 13
        Me.Label14.Text = "Touren"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUms
        '
        Me.lblUms.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUms.ForeColor = System.Drawing.Color.Silver
        Me.lblUms.Location = New System.Drawing.Point(517, 226)
        Me.lblUms.Name = "lblUms"
        Me.lblUms.Size = New System.Drawing.Size(99, 20)
        Me.lblUms.TabIndex = 16
        Me.lblUms.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(517, 197)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(99, 20)
        Me.Label16.TabIndex = 15
        Me.Label16.Text = "Umsatz"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUmsStd
        '
        Me.lblUmsStd.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUmsStd.ForeColor = System.Drawing.Color.Silver
        Me.lblUmsStd.Location = New System.Drawing.Point(632, 226)
        Me.lblUmsStd.Name = "lblUmsStd"
        Me.lblUmsStd.Size = New System.Drawing.Size(99, 20)
        Me.lblUmsStd.TabIndex = 18
        Me.lblUmsStd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(632, 197)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(99, 20)
        Me.Label18.TabIndex = 17
        Me.Label18.Text = "Umsatz / Std."
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUmsKm
        '
        Me.lblUmsKm.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUmsKm.ForeColor = System.Drawing.Color.Silver
        Me.lblUmsKm.Location = New System.Drawing.Point(749, 226)
        Me.lblUmsKm.Name = "lblUmsKm"
        Me.lblUmsKm.Size = New System.Drawing.Size(99, 20)
        Me.lblUmsKm.TabIndex = 20
        Me.lblUmsKm.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(749, 197)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(99, 20)
        Me.Label20.TabIndex = 19
        Me.Label20.Text = "Umsatz / Km"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFhr
        '
        Me.lblFhr.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblFhr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFhr.ForeColor = System.Drawing.Color.Silver
        Me.lblFhr.Location = New System.Drawing.Point(193, 153)
        Me.lblFhr.Name = "lblFhr"
        Me.lblFhr.Size = New System.Drawing.Size(212, 20)
        Me.lblFhr.TabIndex = 44
        Me.lblFhr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Fahrer
        '
        Me.Fahrer.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Fahrer.Location = New System.Drawing.Point(21, 153)
        Me.Fahrer.Name = "Fahrer"
        Me.Fahrer.Size = New System.Drawing.Size(117, 20)
        Me.Fahrer.TabIndex = 43
        Me.Fahrer.Text = "Fahrer"
        Me.Fahrer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoBtnNext
        '
        Me.quavitoBtnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoBtnNext.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnNext.FireEnterEvent = False
        Me.quavitoBtnNext.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnNext.Location = New System.Drawing.Point(563, 602)
        Me.quavitoBtnNext.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnNext.Name = "quavitoBtnNext"
        Me.quavitoBtnNext.Size = New System.Drawing.Size(196, 36)
        Me.quavitoBtnNext.TabIndex = 23
        Me.quavitoBtnNext.Text = "Nächste Schicht"
        Me.quavitoBtnNext.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.quavitoBtnNext.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.ArrowRight
        Me.quavitoBtnNext.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.HighLightButton
        Me.quavitoBtnNext.QuavitoDrawFocusRect = True
        Me.quavitoBtnNext.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoBtnNext.QuavitoIsMover = False
        Me.quavitoBtnNext.QuavitoWithShaddow = True
        '
        'quavitoBtnPrev
        '
        Me.quavitoBtnPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.quavitoBtnPrev.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnPrev.FireEnterEvent = False
        Me.quavitoBtnPrev.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnPrev.Location = New System.Drawing.Point(129, 602)
        Me.quavitoBtnPrev.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnPrev.Name = "quavitoBtnPrev"
        Me.quavitoBtnPrev.Size = New System.Drawing.Size(202, 36)
        Me.quavitoBtnPrev.TabIndex = 22
        Me.quavitoBtnPrev.Text = "Vorherige Schicht"
        Me.quavitoBtnPrev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.quavitoBtnPrev.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.ArrowLeft
        Me.quavitoBtnPrev.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.HighLightButton
        Me.quavitoBtnPrev.QuavitoDrawFocusRect = True
        Me.quavitoBtnPrev.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoBtnPrev.QuavitoIsMover = False
        Me.quavitoBtnPrev.QuavitoWithShaddow = True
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
        Me.lvwSel.Location = New System.Drawing.Point(20, 263)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 120)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(858, 324)
        Me.lvwSel.TabIndex = 21
        Me.lvwSel.Text = "Schichtereignisse"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'lblTitle
        '
        Me.lblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(19, 23)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(858, 52)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Schichtdetails"
        '
        'ucShiftInfo
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.lblFhr)
        Me.Controls.Add(Me.Fahrer)
        Me.Controls.Add(Me.quavitoBtnNext)
        Me.Controls.Add(Me.quavitoBtnPrev)
        Me.Controls.Add(Me.lvwSel)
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
        Me.Controls.Add(Me.lblTitle)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ucShiftInfo"
        Me.Size = New System.Drawing.Size(900, 650)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblKonz As System.Windows.Forms.Label
    Friend WithEvents lblKennz As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblEnde As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblKmTot As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblKmBes As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblTour As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblUms As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblUmsStd As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblUmsKm As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents quavitoBtnPrev As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnNext As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lblFhr As System.Windows.Forms.Label
    Friend WithEvents Fahrer As System.Windows.Forms.Label
End Class
