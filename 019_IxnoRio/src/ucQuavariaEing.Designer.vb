<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaEing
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucQuavariaEing))
        Me.lblTag = New System.Windows.Forms.Label
        Me.lvwSel = New System.Windows.Forms.ListView
        Me.clmBez = New System.Windows.Forms.ColumnHeader
        Me.clmEin = New System.Windows.Forms.ColumnHeader
        Me.clmAus = New System.Windows.Forms.ColumnHeader
        Me.clmBst = New System.Windows.Forms.ColumnHeader
        Me.clmMwst = New System.Windows.Forms.ColumnHeader
        Me.clmGKTO = New System.Windows.Forms.ColumnHeader
        Me.quavitoBtnAbschl = New Weltenor.Common.Gui.ucQuavitoButton
        Me.quavitoBtnImp = New Weltenor.Common.Gui.ucQuavitoButton
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lblTag
        '
        Me.lblTag.BackColor = System.Drawing.Color.Silver
        Me.lblTag.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblTag.Location = New System.Drawing.Point(18, 18)
        Me.lblTag.Name = "lblTag"
        Me.lblTag.Size = New System.Drawing.Size(215, 20)
        Me.lblTag.TabIndex = 0
        Me.lblTag.Text = "Buchungstag:"
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmBez, Me.clmEin, Me.clmAus, Me.clmBst, Me.clmMwst, Me.clmGKTO})
        Me.lvwSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSel.FullRowSelect = True
        Me.lvwSel.GridLines = True
        Me.lvwSel.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwSel.Location = New System.Drawing.Point(21, 50)
        Me.lvwSel.MultiSelect = False
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.Size = New System.Drawing.Size(962, 560)
        Me.lvwSel.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.lvwSel, "Auf eine leere Stelle in der Liste klicken zum Eingeben einer neuen Buchung." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Doppelkli" & _
                "cken auf vorhandenen Eintrag zum Bearbeiten." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Mit <STR" & _
                "G>+<ENTER> Bearbeitung beenden.")
        Me.lvwSel.UseCompatibleStateImageBehavior = False
        Me.lvwSel.View = System.Windows.Forms.View.Details
        '
        'clmBez
        '
        Me.clmBez.Text = "Buchungstext"
        Me.clmBez.Width = 400
        '
        'clmEin
        '
        Me.clmEin.Text = "Eingang"
        Me.clmEin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.clmEin.Width = 100
        '
        'clmAus
        '
        Me.clmAus.Text = "Ausgang"
        Me.clmAus.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.clmAus.Width = 100
        '
        'clmBst
        '
        Me.clmBst.Text = "Bestand"
        Me.clmBst.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.clmBst.Width = 100
        '
        'clmMwst
        '
        Me.clmMwst.Text = "% MwSt"
        Me.clmMwst.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.clmMwst.Width = 80
        '
        'clmGKTO
        '
        Me.clmGKTO.Text = "Gegenkonto"
        Me.clmGKTO.Width = 150
        '
        'quavitoBtnAbschl
        '
        Me.quavitoBtnAbschl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoBtnAbschl.BackgroundImage = CType(resources.GetObject("quavitoBtnAbschl.BackgroundImage"), System.Drawing.Image)
        Me.quavitoBtnAbschl.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.quavitoBtnAbschl.Location = New System.Drawing.Point(822, 616)
        Me.quavitoBtnAbschl.Name = "quavitoBtnAbschl"
        Me.quavitoBtnAbschl.Size = New System.Drawing.Size(161, 71)
        Me.quavitoBtnAbschl.TabIndex = 3
        Me.quavitoBtnAbschl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnAbschl.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.ButtonType_Text
        Me.quavitoBtnAbschl.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.Display_Image
        Me.quavitoBtnAbschl.QuavitoFunctionDescription = ""
        Me.quavitoBtnAbschl.QuavitoFunctionID = -1
        Me.quavitoBtnAbschl.QuavitoImageAction = CType(resources.GetObject("quavitoBtnAbschl.QuavitoImageAction"), System.Drawing.Image)
        Me.quavitoBtnAbschl.QuavitoImageHoover = CType(resources.GetObject("quavitoBtnAbschl.QuavitoImageHoover"), System.Drawing.Image)
        Me.quavitoBtnAbschl.QuavitoImageNormal = CType(resources.GetObject("quavitoBtnAbschl.QuavitoImageNormal"), System.Drawing.Image)
        Me.quavitoBtnAbschl.QuavitoIsDefault = False
        Me.quavitoBtnAbschl.QuavitoText = "Tagesabschluß"
        '
        'quavitoBtnImp
        '
        Me.quavitoBtnImp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoBtnImp.BackgroundImage = CType(resources.GetObject("quavitoBtnImp.BackgroundImage"), System.Drawing.Image)
        Me.quavitoBtnImp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.quavitoBtnImp.Location = New System.Drawing.Point(587, 616)
        Me.quavitoBtnImp.Name = "quavitoBtnImp"
        Me.quavitoBtnImp.Size = New System.Drawing.Size(199, 71)
        Me.quavitoBtnImp.TabIndex = 2
        Me.quavitoBtnImp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnImp.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.ButtonType_Text
        Me.quavitoBtnImp.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.Display_Image
        Me.quavitoBtnImp.QuavitoFunctionDescription = ""
        Me.quavitoBtnImp.QuavitoFunctionID = -1
        Me.quavitoBtnImp.QuavitoImageAction = CType(resources.GetObject("quavitoBtnImp.QuavitoImageAction"), System.Drawing.Image)
        Me.quavitoBtnImp.QuavitoImageHoover = CType(resources.GetObject("quavitoBtnImp.QuavitoImageHoover"), System.Drawing.Image)
        Me.quavitoBtnImp.QuavitoImageNormal = CType(resources.GetObject("quavitoBtnImp.QuavitoImageNormal"), System.Drawing.Image)
        Me.quavitoBtnImp.QuavitoIsDefault = False
        Me.quavitoBtnImp.QuavitoText = "Import Schichtabrechnungen"
        '
        'ucQuavariaEing
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Controls.Add(Me.quavitoBtnImp)
        Me.Controls.Add(Me.quavitoBtnAbschl)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.lblTag)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Silver
        Me.Name = "ucQuavariaEing"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTag As System.Windows.Forms.Label
    Friend WithEvents lvwSel As System.Windows.Forms.ListView
    Friend WithEvents clmBez As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmEin As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmAus As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmMwst As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmGKTO As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmBst As System.Windows.Forms.ColumnHeader
    Friend WithEvents quavitoBtnAbschl As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents quavitoBtnImp As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
