<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFzgAktiv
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFzgAktiv))
        Me.ImgStatus = New System.Windows.Forms.ImageList(Me.components)
        Me.quavitoBtnAktual = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.quavitoLblTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.ttpLvw = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'ImgStatus
        '
        Me.ImgStatus.ImageStream = CType(resources.GetObject("ImgStatus.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgStatus.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgStatus.Images.SetKeyName(0, "rot_x")
        Me.ImgStatus.Images.SetKeyName(1, "gelb_x")
        Me.ImgStatus.Images.SetKeyName(2, "gruen_x")
        Me.ImgStatus.Images.SetKeyName(3, "unknown_X")
        Me.ImgStatus.Images.SetKeyName(4, "arz_gruen")
        Me.ImgStatus.Images.SetKeyName(5, "gruen")
        Me.ImgStatus.Images.SetKeyName(6, "gelb")
        Me.ImgStatus.Images.SetKeyName(7, "rot")
        Me.ImgStatus.Images.SetKeyName(8, "arz_rot")
        Me.ImgStatus.Images.SetKeyName(9, "arz_gelb")
        Me.ImgStatus.Images.SetKeyName(10, "arz_orange")
        '
        'quavitoBtnAktual
        '
        Me.quavitoBtnAktual.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoBtnAktual.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnAktual.FireEnterEvent = False
        Me.quavitoBtnAktual.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnAktual.Location = New System.Drawing.Point(830, 635)
        Me.quavitoBtnAktual.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnAktual.Name = "quavitoBtnAktual"
        Me.quavitoBtnAktual.Size = New System.Drawing.Size(157, 38)
        Me.quavitoBtnAktual.TabIndex = 2
        Me.quavitoBtnAktual.Text = "Aktualisieren"
        Me.quavitoBtnAktual.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnAktual.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnAktual.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Normal
        Me.quavitoBtnAktual.QuavitoDrawFocusRect = True
        Me.quavitoBtnAktual.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoBtnAktual.QuavitoIsMover = False
        Me.quavitoBtnAktual.QuavitoWithShaddow = True
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.ColumnSpace = 15
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Me.ImgStatus
        Me.lvwSel.ItemHeight = 30
        Me.lvwSel.Location = New System.Drawing.Point(3, 97)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 180)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(994, 514)
        Me.lvwSel.TabIndex = 1
        Me.lvwSel.Text = "Aktivitäten"
        Me.ttpLvw.SetToolTip(Me.lvwSel, "Doppelklicken auf eine Zeile liefert weitere Informationen")
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'quavitoLblTitle
        '
        Me.quavitoLblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLblTitle.Location = New System.Drawing.Point(3, 29)
        Me.quavitoLblTitle.Name = "quavitoLblTitle"
        Me.quavitoLblTitle.Size = New System.Drawing.Size(994, 53)
        Me.quavitoLblTitle.TabIndex = 0
        Me.quavitoLblTitle.Text = "Fahrzeugaktivitäten"
        '
        'ttpLvw
        '
        Me.ttpLvw.AutoPopDelay = 5000
        Me.ttpLvw.InitialDelay = 300
        Me.ttpLvw.ReshowDelay = 100
        '
        'ucFzgAktiv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.quavitoBtnAktual)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.quavitoLblTitle)
        Me.Name = "ucFzgAktiv"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents quavitoBtnAktual As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents ImgStatus As System.Windows.Forms.ImageList
    Friend WithEvents ttpLvw As System.Windows.Forms.ToolTip

End Class
