<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFzgAuswUmsPrn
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
        Me.tmxLblTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.tmxBtnSum = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnDetail = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnTag = New Weltenor.Common.Gui.ccQuavitoButton
        Me.grpBxChk = New System.Windows.Forms.GroupBox
        Me.tmxBtnEmptyKmPDF = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnEmptyKm = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxEmptyMinKm = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.Label2 = New System.Windows.Forms.Label
        Me.tmxBtnZwShtPDF = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnZwSht = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxZwMinKm = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.Label1 = New System.Windows.Forms.Label
        Me.MonSel = New ucMonSel
        Me.FzgSel = New ucFzgSel
        Me.grpBxChk.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmxLblTitle
        '
        Me.tmxLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.tmxLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.tmxLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxLblTitle.Location = New System.Drawing.Point(3, 29)
        Me.tmxLblTitle.Name = "tmxLblTitle"
        Me.tmxLblTitle.Size = New System.Drawing.Size(994, 53)
        Me.tmxLblTitle.TabIndex = 0
        Me.tmxLblTitle.Text = "Fahrzeugauswertungen"
        '
        'tmxBtnSum
        '
        Me.tmxBtnSum.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnSum.FireEnterEvent = False
        Me.tmxBtnSum.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnSum.Location = New System.Drawing.Point(691, 88)
        Me.tmxBtnSum.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnSum.Name = "tmxBtnSum"
        Me.tmxBtnSum.Size = New System.Drawing.Size(239, 50)
        Me.tmxBtnSum.TabIndex = 3
        Me.tmxBtnSum.Text = "Gesamtumsatz"
        Me.tmxBtnSum.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnSum.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnSum.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.PushButton
        Me.tmxBtnSum.QuavitoDrawFocusRect = True
        Me.tmxBtnSum.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.tmxBtnSum.QuavitoIsMover = False
        Me.tmxBtnSum.QuavitoWithShaddow = True
        '
        'tmxBtnDetail
        '
        Me.tmxBtnDetail.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnDetail.FireEnterEvent = False
        Me.tmxBtnDetail.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnDetail.Location = New System.Drawing.Point(691, 154)
        Me.tmxBtnDetail.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnDetail.Name = "tmxBtnDetail"
        Me.tmxBtnDetail.Size = New System.Drawing.Size(239, 50)
        Me.tmxBtnDetail.TabIndex = 4
        Me.tmxBtnDetail.Text = "Schichtumsatz"
        Me.tmxBtnDetail.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnDetail.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnDetail.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.PushButton
        Me.tmxBtnDetail.QuavitoDrawFocusRect = True
        Me.tmxBtnDetail.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.tmxBtnDetail.QuavitoIsMover = False
        Me.tmxBtnDetail.QuavitoWithShaddow = True
        '
        'tmxBtnTag
        '
        Me.tmxBtnTag.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnTag.FireEnterEvent = False
        Me.tmxBtnTag.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnTag.Location = New System.Drawing.Point(691, 224)
        Me.tmxBtnTag.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnTag.Name = "tmxBtnTag"
        Me.tmxBtnTag.Size = New System.Drawing.Size(239, 50)
        Me.tmxBtnTag.TabIndex = 5
        Me.tmxBtnTag.Text = "Tagesumsatz"
        Me.tmxBtnTag.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnTag.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnTag.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.PushButton
        Me.tmxBtnTag.QuavitoDrawFocusRect = True
        Me.tmxBtnTag.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.tmxBtnTag.QuavitoIsMover = False
        Me.tmxBtnTag.QuavitoWithShaddow = True
        '
        'grpBxChk
        '
        Me.grpBxChk.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.grpBxChk.Controls.Add(Me.tmxBtnEmptyKmPDF)
        Me.grpBxChk.Controls.Add(Me.tmxBtnEmptyKm)
        Me.grpBxChk.Controls.Add(Me.tmxEmptyMinKm)
        Me.grpBxChk.Controls.Add(Me.Label2)
        Me.grpBxChk.Controls.Add(Me.tmxBtnZwShtPDF)
        Me.grpBxChk.Controls.Add(Me.tmxBtnZwSht)
        Me.grpBxChk.Controls.Add(Me.tmxZwMinKm)
        Me.grpBxChk.Controls.Add(Me.Label1)
        Me.grpBxChk.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.grpBxChk.Location = New System.Drawing.Point(683, 293)
        Me.grpBxChk.Name = "grpBxChk"
        Me.grpBxChk.Size = New System.Drawing.Size(294, 368)
        Me.grpBxChk.TabIndex = 6
        Me.grpBxChk.TabStop = False
        Me.grpBxChk.Text = "Prüfroutinen"
        '
        'tmxBtnEmptyKmPDF
        '
        Me.tmxBtnEmptyKmPDF.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnEmptyKmPDF.FireEnterEvent = False
        Me.tmxBtnEmptyKmPDF.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnEmptyKmPDF.Location = New System.Drawing.Point(19, 298)
        Me.tmxBtnEmptyKmPDF.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnEmptyKmPDF.Name = "tmxBtnEmptyKmPDF"
        Me.tmxBtnEmptyKmPDF.Size = New System.Drawing.Size(174, 46)
        Me.tmxBtnEmptyKmPDF.TabIndex = 7
        Me.tmxBtnEmptyKmPDF.Text = "Tourenleerkilometer als PDF"
        Me.tmxBtnEmptyKmPDF.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnEmptyKmPDF.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnEmptyKmPDF.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.PushButton
        Me.tmxBtnEmptyKmPDF.QuavitoDrawFocusRect = True
        Me.tmxBtnEmptyKmPDF.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.tmxBtnEmptyKmPDF.QuavitoIsMover = False
        Me.tmxBtnEmptyKmPDF.QuavitoWithShaddow = True
        '
        'tmxBtnEmptyKm
        '
        Me.tmxBtnEmptyKm.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnEmptyKm.FireEnterEvent = False
        Me.tmxBtnEmptyKm.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnEmptyKm.Location = New System.Drawing.Point(19, 246)
        Me.tmxBtnEmptyKm.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnEmptyKm.Name = "tmxBtnEmptyKm"
        Me.tmxBtnEmptyKm.Size = New System.Drawing.Size(174, 46)
        Me.tmxBtnEmptyKm.TabIndex = 6
        Me.tmxBtnEmptyKm.Text = "Tourenleerkilometer online"
        Me.tmxBtnEmptyKm.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnEmptyKm.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnEmptyKm.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.PushButton
        Me.tmxBtnEmptyKm.QuavitoDrawFocusRect = True
        Me.tmxBtnEmptyKm.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.tmxBtnEmptyKm.QuavitoIsMover = False
        Me.tmxBtnEmptyKm.QuavitoWithShaddow = True
        '
        'tmxEmptyMinKm
        '
        Me.tmxEmptyMinKm.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxEmptyMinKm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxEmptyMinKm.FireEnterEvent = False
        Me.tmxEmptyMinKm.Format = "#,##0.0"
        Me.tmxEmptyMinKm.HandleTabInternal = False
        Me.tmxEmptyMinKm.IgnoreInpErrors = False
        Me.tmxEmptyMinKm.Location = New System.Drawing.Point(211, 212)
        Me.tmxEmptyMinKm.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.tmxEmptyMinKm.MinimumValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tmxEmptyMinKm.Name = "tmxEmptyMinKm"
        Me.tmxEmptyMinKm.ShowWarning = True
        Me.tmxEmptyMinKm.Size = New System.Drawing.Size(77, 22)
        Me.tmxEmptyMinKm.TabIndex = 5
        Me.tmxEmptyMinKm.Text = "5,0"
        Me.tmxEmptyMinKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tmxEmptyMinKm.Value = New Decimal(New Integer() {50, 0, 0, 65536})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 202)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(138, 32)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Tourenleerkilometer" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "anzeigen ab"
        '
        'tmxBtnZwShtPDF
        '
        Me.tmxBtnZwShtPDF.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnZwShtPDF.FireEnterEvent = False
        Me.tmxBtnZwShtPDF.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnZwShtPDF.Location = New System.Drawing.Point(19, 134)
        Me.tmxBtnZwShtPDF.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnZwShtPDF.Name = "tmxBtnZwShtPDF"
        Me.tmxBtnZwShtPDF.Size = New System.Drawing.Size(174, 46)
        Me.tmxBtnZwShtPDF.TabIndex = 3
        Me.tmxBtnZwShtPDF.Text = "Zwischenschicht-Kilometer als PDF"
        Me.tmxBtnZwShtPDF.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnZwShtPDF.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnZwShtPDF.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.PushButton
        Me.tmxBtnZwShtPDF.QuavitoDrawFocusRect = True
        Me.tmxBtnZwShtPDF.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.tmxBtnZwShtPDF.QuavitoIsMover = False
        Me.tmxBtnZwShtPDF.QuavitoWithShaddow = True
        '
        'tmxBtnZwSht
        '
        Me.tmxBtnZwSht.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnZwSht.FireEnterEvent = False
        Me.tmxBtnZwSht.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnZwSht.Location = New System.Drawing.Point(19, 82)
        Me.tmxBtnZwSht.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnZwSht.Name = "tmxBtnZwSht"
        Me.tmxBtnZwSht.Size = New System.Drawing.Size(174, 46)
        Me.tmxBtnZwSht.TabIndex = 2
        Me.tmxBtnZwSht.Text = "Zwischenschicht-Kilometer online"
        Me.tmxBtnZwSht.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnZwSht.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnZwSht.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.PushButton
        Me.tmxBtnZwSht.QuavitoDrawFocusRect = True
        Me.tmxBtnZwSht.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.tmxBtnZwSht.QuavitoIsMover = False
        Me.tmxBtnZwSht.QuavitoWithShaddow = True
        '
        'tmxZwMinKm
        '
        Me.tmxZwMinKm.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxZwMinKm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxZwMinKm.FireEnterEvent = False
        Me.tmxZwMinKm.Format = "#,##0.0"
        Me.tmxZwMinKm.HandleTabInternal = False
        Me.tmxZwMinKm.IgnoreInpErrors = False
        Me.tmxZwMinKm.Location = New System.Drawing.Point(211, 44)
        Me.tmxZwMinKm.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.tmxZwMinKm.MinimumValue = New Decimal(New Integer() {1, 0, 0, 0})
        Me.tmxZwMinKm.Name = "tmxZwMinKm"
        Me.tmxZwMinKm.ShowWarning = True
        Me.tmxZwMinKm.Size = New System.Drawing.Size(77, 22)
        Me.tmxZwMinKm.TabIndex = 1
        Me.tmxZwMinKm.Text = "1,0"
        Me.tmxZwMinKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.tmxZwMinKm.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(16, 34)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(177, 32)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Zwischenschicht-Kilometer" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "anzeigen ab"
        '
        'MonSel
        '
        Me.MonSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MonSel.Location = New System.Drawing.Point(409, 88)
        Me.MonSel.Name = "MonSel"
        Me.MonSel.Size = New System.Drawing.Size(261, 588)
        Me.MonSel.TabIndex = 2
        '
        'FzgSel
        '
        Me.FzgSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.FzgSel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.FzgSel.Location = New System.Drawing.Point(3, 88)
        Me.FzgSel.Name = "FzgSel"
        Me.FzgSel.Size = New System.Drawing.Size(400, 573)
        Me.FzgSel.TabIndex = 1
        '
        'ucFzgAuswUmsPrn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpBxChk)
        Me.Controls.Add(Me.tmxBtnTag)
        Me.Controls.Add(Me.tmxBtnDetail)
        Me.Controls.Add(Me.tmxBtnSum)
        Me.Controls.Add(Me.MonSel)
        Me.Controls.Add(Me.FzgSel)
        Me.Controls.Add(Me.tmxLblTitle)
        Me.Name = "ucFzgAuswUmsPrn"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.grpBxChk.ResumeLayout(False)
        Me.grpBxChk.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmxLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents FzgSel As ucFzgSel
    Friend WithEvents MonSel As ucMonSel
    Friend WithEvents tmxBtnSum As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnDetail As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnTag As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents grpBxChk As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tmxEmptyMinKm As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tmxBtnZwShtPDF As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnZwSht As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxZwMinKm As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents tmxBtnEmptyKmPDF As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnEmptyKm As Weltenor.Common.Gui.ccQuavitoButton

End Class
