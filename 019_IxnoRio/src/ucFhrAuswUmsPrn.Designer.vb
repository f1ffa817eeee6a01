<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFhrAuswUmsPrn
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucFhrAuswUmsPrn))
        Me.UcPSel2a1 = New IxnoRio.ucPSel2a()
        Me.quavitoLblTitle = New Weltenor.Common.Gui.ccTitleLable()
        Me.UcMonSel1 = New IxnoRio.ucMonSel()
        Me.quavitoBtnSum = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoBtnDetail = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoBtnArbZt = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.chkPause15 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.lblWarnPause = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'UcPSel2a1
        '
        Me.UcPSel2a1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UcPSel2a1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.UcPSel2a1.Location = New System.Drawing.Point(3, 97)
        Me.UcPSel2a1.Name = "UcPSel2a1"
        Me.UcPSel2a1.Size = New System.Drawing.Size(408, 573)
        Me.UcPSel2a1.TabIndex = 0
        '
        'quavitoLblTitle
        '
        Me.quavitoLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLblTitle.Location = New System.Drawing.Point(3, 29)
        Me.quavitoLblTitle.Name = "quavitoLblTitle"
        Me.quavitoLblTitle.Size = New System.Drawing.Size(994, 53)
        Me.quavitoLblTitle.TabIndex = 1
        Me.quavitoLblTitle.Text = "Fahrerauswertungen"
        '
        'UcMonSel1
        '
        Me.UcMonSel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UcMonSel1.Location = New System.Drawing.Point(417, 97)
        Me.UcMonSel1.Name = "UcMonSel1"
        Me.UcMonSel1.Size = New System.Drawing.Size(268, 590)
        Me.UcMonSel1.TabIndex = 2
        '
        'quavitoBtnSum
        '
        Me.quavitoBtnSum.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnSum.FireEnterEvent = False
        Me.quavitoBtnSum.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnSum.Location = New System.Drawing.Point(705, 97)
        Me.quavitoBtnSum.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnSum.Name = "quavitoBtnSum"
        Me.quavitoBtnSum.Size = New System.Drawing.Size(236, 50)
        Me.quavitoBtnSum.TabIndex = 3
        Me.quavitoBtnSum.Text = "Gesamtumsatz"
        Me.quavitoBtnSum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnSum.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnSum.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Standard
        Me.quavitoBtnSum.QuavitoDrawFocusRect = True
        Me.quavitoBtnSum.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.GUI_COMMON
        Me.quavitoBtnSum.QuavitoIsMover = False
        Me.quavitoBtnSum.QuavitoWithShaddow = True
        '
        'quavitoBtnDetail
        '
        Me.quavitoBtnDetail.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnDetail.FireEnterEvent = False
        Me.quavitoBtnDetail.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnDetail.Location = New System.Drawing.Point(705, 169)
        Me.quavitoBtnDetail.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnDetail.Name = "quavitoBtnDetail"
        Me.quavitoBtnDetail.Size = New System.Drawing.Size(236, 50)
        Me.quavitoBtnDetail.TabIndex = 4
        Me.quavitoBtnDetail.Text = "Schichtumsatz"
        Me.quavitoBtnDetail.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnDetail.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnDetail.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Standard
        Me.quavitoBtnDetail.QuavitoDrawFocusRect = True
        Me.quavitoBtnDetail.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.GUI_COMMON
        Me.quavitoBtnDetail.QuavitoIsMover = False
        Me.quavitoBtnDetail.QuavitoWithShaddow = True
        '
        'quavitoBtnArbZt
        '
        Me.quavitoBtnArbZt.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnArbZt.Enabled = False
        Me.quavitoBtnArbZt.FireEnterEvent = False
        Me.quavitoBtnArbZt.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnArbZt.Location = New System.Drawing.Point(705, 243)
        Me.quavitoBtnArbZt.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnArbZt.Name = "quavitoBtnArbZt"
        Me.quavitoBtnArbZt.Size = New System.Drawing.Size(236, 50)
        Me.quavitoBtnArbZt.TabIndex = 5
        Me.quavitoBtnArbZt.Text = "Arbeitszeitnachweise"
        Me.quavitoBtnArbZt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnArbZt.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnArbZt.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Standard
        Me.quavitoBtnArbZt.QuavitoDrawFocusRect = True
        Me.quavitoBtnArbZt.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.GUI_COMMON
        Me.quavitoBtnArbZt.QuavitoIsMover = False
        Me.quavitoBtnArbZt.QuavitoWithShaddow = True
        '
        'chkPause15
        '
        Me.chkPause15.BackColor = System.Drawing.SystemColors.Control
        Me.chkPause15.Checked = False
        Me.chkPause15.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.chkPause15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkPause15.Location = New System.Drawing.Point(764, 299)
        Me.chkPause15.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkPause15.Name = "chkPause15"
        Me.chkPause15.Size = New System.Drawing.Size(177, 19)
        Me.chkPause15.TabIndex = 6
        Me.chkPause15.Text = "mit kurzen Pausen"
        Me.chkPause15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblWarnPause
        '
        Me.lblWarnPause.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWarnPause.Location = New System.Drawing.Point(713, 344)
        Me.lblWarnPause.Name = "lblWarnPause"
        Me.lblWarnPause.Size = New System.Drawing.Size(260, 330)
        Me.lblWarnPause.TabIndex = 7
        Me.lblWarnPause.Text = resources.GetString("lblWarnPause.Text")
        Me.lblWarnPause.Visible = False
        '
        'ucFhrAuswUmsPrn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblWarnPause)
        Me.Controls.Add(Me.chkPause15)
        Me.Controls.Add(Me.quavitoBtnArbZt)
        Me.Controls.Add(Me.quavitoBtnDetail)
        Me.Controls.Add(Me.quavitoBtnSum)
        Me.Controls.Add(Me.UcMonSel1)
        Me.Controls.Add(Me.quavitoLblTitle)
        Me.Controls.Add(Me.UcPSel2a1)
        Me.Name = "ucFhrAuswUmsPrn"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UcPSel2a1 As IxnoRio.ucPSel2a
    Friend WithEvents quavitoLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents UcMonSel1 As IxnoRio.ucMonSel
    Friend WithEvents quavitoBtnSum As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnDetail As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnArbZt As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents chkPause15 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents lblWarnPause As Label
End Class
