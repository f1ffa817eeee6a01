<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucTnkSonst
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
        Me.PnlMain = New System.Windows.Forms.Panel()
        Me.tmxBtnDel = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.tmxBtnSave = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.txtBetr = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.cmbArt = New Weltenor.Common.Gui.ccQuavitoCombo()
        Me.cmbZuord = New Weltenor.Common.Gui.ccQuavitoCombo()
        Me.pnlTnk = New System.Windows.Forms.Panel()
        Me.txtLiter = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtKm = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblEpL = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.PnlMain.SuspendLayout()
        Me.pnlTnk.SuspendLayout()
        Me.SuspendLayout()
        '
        'PnlMain
        '
        Me.PnlMain.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PnlMain.Controls.Add(Me.tmxBtnDel)
        Me.PnlMain.Controls.Add(Me.tmxBtnSave)
        Me.PnlMain.Controls.Add(Me.txtBetr)
        Me.PnlMain.Controls.Add(Me.cmbArt)
        Me.PnlMain.Controls.Add(Me.cmbZuord)
        Me.PnlMain.Controls.Add(Me.pnlTnk)
        Me.PnlMain.Controls.Add(Me.Label4)
        Me.PnlMain.Controls.Add(Me.Label3)
        Me.PnlMain.Controls.Add(Me.Label2)
        Me.PnlMain.Location = New System.Drawing.Point(4, 12)
        Me.PnlMain.Name = "PnlMain"
        Me.PnlMain.Size = New System.Drawing.Size(983, 300)
        Me.PnlMain.TabIndex = 0
        '
        'tmxBtnDel
        '
        Me.tmxBtnDel.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnDel.Enabled = False
        Me.tmxBtnDel.FireEnterEvent = False
        Me.tmxBtnDel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnDel.Location = New System.Drawing.Point(858, 254)
        Me.tmxBtnDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnDel.Name = "tmxBtnDel"
        Me.tmxBtnDel.Size = New System.Drawing.Size(122, 40)
        Me.tmxBtnDel.TabIndex = 9
        Me.tmxBtnDel.Text = "Löschen"
        Me.tmxBtnDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.TmxDeleteButton1
        Me.tmxBtnDel.QuavitoDrawFocusRect = True
        Me.tmxBtnDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Unspecified
        Me.tmxBtnDel.QuavitoIsMover = False
        Me.tmxBtnDel.QuavitoWithShaddow = True
        '
        'tmxBtnSave
        '
        Me.tmxBtnSave.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnSave.FireEnterEvent = False
        Me.tmxBtnSave.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnSave.Location = New System.Drawing.Point(730, 254)
        Me.tmxBtnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnSave.Name = "tmxBtnSave"
        Me.tmxBtnSave.Size = New System.Drawing.Size(122, 40)
        Me.tmxBtnSave.TabIndex = 8
        Me.tmxBtnSave.Text = "Übernehmen"
        Me.tmxBtnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.tmxBtnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.TmxSaveButton1
        Me.tmxBtnSave.QuavitoDrawFocusRect = True
        Me.tmxBtnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Unspecified
        Me.tmxBtnSave.QuavitoIsMover = False
        Me.tmxBtnSave.QuavitoWithShaddow = True
        '
        'txtBetr
        '
        Me.txtBetr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBetr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBetr.FireEnterEvent = False
        Me.txtBetr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBetr.Format = "#,##0.00"
        Me.txtBetr.HandleTabInternal = False
        Me.txtBetr.IgnoreInpErrors = False
        Me.txtBetr.Location = New System.Drawing.Point(569, 37)
        Me.txtBetr.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtBetr.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtBetr.Name = "txtBetr"
        Me.txtBetr.ShowWarning = True
        Me.txtBetr.Size = New System.Drawing.Size(79, 22)
        Me.txtBetr.TabIndex = 5
        Me.txtBetr.Text = "0,00"
        Me.txtBetr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtBetr.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'cmbArt
        '
        Me.cmbArt.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmbArt.ColumnSpace = 5
        Me.cmbArt.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.cmbArt.DontOpenOnEmpty = True
        Me.cmbArt.DroppedDown = False
        Me.cmbArt.ExpandOnFocus = True
        Me.cmbArt.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbArt.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbArt.ItemHeight = 20
        Me.cmbArt.Location = New System.Drawing.Point(345, 38)
        Me.cmbArt.MinimumSize = New System.Drawing.Size(50, 10)
        Me.cmbArt.Name = "cmbArt"
        Me.cmbArt.SelectedIndex = -1
        Me.cmbArt.SelectedRow = Nothing
        Me.cmbArt.Size = New System.Drawing.Size(208, 22)
        Me.cmbArt.TabIndex = 3
        Me.cmbArt.UseHeader = True
        '
        'cmbZuord
        '
        Me.cmbZuord.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmbZuord.ColumnSpace = 5
        Me.cmbZuord.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.cmbZuord.DontOpenOnEmpty = True
        Me.cmbZuord.DroppedDown = False
        Me.cmbZuord.ExpandOnFocus = True
        Me.cmbZuord.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbZuord.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbZuord.ItemHeight = 20
        Me.cmbZuord.Location = New System.Drawing.Point(14, 37)
        Me.cmbZuord.MinimumSize = New System.Drawing.Size(50, 10)
        Me.cmbZuord.Name = "cmbZuord"
        Me.cmbZuord.SelectedIndex = -1
        Me.cmbZuord.SelectedRow = Nothing
        Me.cmbZuord.Size = New System.Drawing.Size(319, 23)
        Me.cmbZuord.TabIndex = 1
        Me.cmbZuord.UseHeader = True
        '
        'pnlTnk
        '
        Me.pnlTnk.Controls.Add(Me.txtLiter)
        Me.pnlTnk.Controls.Add(Me.txtKm)
        Me.pnlTnk.Controls.Add(Me.Label7)
        Me.pnlTnk.Controls.Add(Me.lblEpL)
        Me.pnlTnk.Controls.Add(Me.Label6)
        Me.pnlTnk.Controls.Add(Me.Label5)
        Me.pnlTnk.Location = New System.Drawing.Point(658, 11)
        Me.pnlTnk.Name = "pnlTnk"
        Me.pnlTnk.Size = New System.Drawing.Size(195, 99)
        Me.pnlTnk.TabIndex = 6
        '
        'txtLiter
        '
        Me.txtLiter.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtLiter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtLiter.FireEnterEvent = False
        Me.txtLiter.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtLiter.Format = "#,##0.00"
        Me.txtLiter.HandleTabInternal = False
        Me.txtLiter.IgnoreInpErrors = False
        Me.txtLiter.Location = New System.Drawing.Point(0, 26)
        Me.txtLiter.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtLiter.MinimumValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtLiter.Name = "txtLiter"
        Me.txtLiter.ShowWarning = True
        Me.txtLiter.Size = New System.Drawing.Size(83, 22)
        Me.txtLiter.TabIndex = 1
        Me.txtLiter.Text = "0,00"
        Me.txtLiter.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtLiter.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtKm
        '
        Me.txtKm.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKm.FireEnterEvent = False
        Me.txtKm.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKm.Format = "#,##0.0"
        Me.txtKm.HandleTabInternal = False
        Me.txtKm.IgnoreInpErrors = False
        Me.txtKm.Location = New System.Drawing.Point(93, 26)
        Me.txtKm.MaximumValue = New Decimal(New Integer() {9999999, 0, 0, 65536})
        Me.txtKm.MinimumValue = New Decimal(New Integer() {0, 0, 0, 0})
        Me.txtKm.Name = "txtKm"
        Me.txtKm.ShowWarning = True
        Me.txtKm.Size = New System.Drawing.Size(91, 22)
        Me.txtKm.TabIndex = 3
        Me.txtKm.Text = "0,0"
        Me.txtKm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKm.Value = New Decimal(New Integer() {0, 0, 0, 65536})
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Black
        Me.Label7.Location = New System.Drawing.Point(90, 51)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(82, 23)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = "€/Liter"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEpL
        '
        Me.lblEpL.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblEpL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblEpL.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEpL.ForeColor = System.Drawing.Color.Silver
        Me.lblEpL.Location = New System.Drawing.Point(0, 52)
        Me.lblEpL.Name = "lblEpL"
        Me.lblEpL.Size = New System.Drawing.Size(83, 22)
        Me.lblEpL.TabIndex = 4
        Me.lblEpL.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(90, 4)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(82, 23)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "km-Stand"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(1, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(60, 23)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Liter"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(342, 11)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(161, 23)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Buchungsart"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(566, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 23)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Betrag"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(11, 11)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(199, 23)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Schicht vom"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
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
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 30
        Me.lvwSel.Location = New System.Drawing.Point(4, 318)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 180)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(983, 274)
        Me.lvwSel.TabIndex = 1
        Me.lvwSel.Text = "Erfasste Buchungen"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'ucTnkSonst
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.PnlMain)
        Me.Name = "ucTnkSonst"
        Me.Size = New System.Drawing.Size(990, 620)
        Me.PnlMain.ResumeLayout(False)
        Me.PnlMain.PerformLayout()
        Me.pnlTnk.ResumeLayout(False)
        Me.pnlTnk.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PnlMain As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlTnk As System.Windows.Forms.Panel
    Friend WithEvents lblEpL As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents txtBetr As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents cmbArt As Weltenor.Common.Gui.ccQuavitoCombo
    Friend WithEvents cmbZuord As Weltenor.Common.Gui.ccQuavitoCombo
    Friend WithEvents txtLiter As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtKm As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents tmxBtnDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnSave As Weltenor.Common.Gui.ccQuavitoButton
End Class
