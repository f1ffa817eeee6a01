<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucZuAb
    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.IContainer = Nothing

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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

    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.quavitoBtnDel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.quavitoBtnSave = New Weltenor.Common.Gui.ccQuavitoButton
        Me.cmbZhlg = New Weltenor.Common.Gui.ccQuavitoCombo
        Me.cmbZuord = New Weltenor.Common.Gui.ccQuavitoCombo
        Me.cmbArt = New Weltenor.Common.Gui.ccQuavitoCombo
        Me.txtBetr = New Weltenor.Common.Gui.ccQuavitoTextBoxDec
        Me.txtDat = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.quavitoBtnDel)
        Me.Panel1.Controls.Add(Me.quavitoBtnSave)
        Me.Panel1.Controls.Add(Me.cmbZhlg)
        Me.Panel1.Controls.Add(Me.cmbZuord)
        Me.Panel1.Controls.Add(Me.cmbArt)
        Me.Panel1.Controls.Add(Me.txtBetr)
        Me.Panel1.Controls.Add(Me.txtDat)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(3, 10)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(984, 267)
        Me.Panel1.TabIndex = 1
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(695, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(153, 23)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Zahlungsart"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(413, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(161, 23)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Zuordnung"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(98, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(161, 23)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Tourenart"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(327, 10)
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
        Me.Label2.Location = New System.Drawing.Point(11, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(60, 23)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Datum"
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
        Me.lvwSel.ItemHeight = 40
        Me.lvwSel.Location = New System.Drawing.Point(4, 283)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 240)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(983, 324)
        Me.lvwSel.TabIndex = 0
        Me.lvwSel.Text = "Erfasste Buchungen"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'quavitoBtnDel
        '
        Me.quavitoBtnDel.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnDel.FireEnterEvent = False
        Me.quavitoBtnDel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoBtnDel.Location = New System.Drawing.Point(867, 227)
        Me.quavitoBtnDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnDel.Name = "quavitoBtnDel"
        Me.quavitoBtnDel.Size = New System.Drawing.Size(114, 37)
        Me.quavitoBtnDel.TabIndex = 12
        Me.quavitoBtnDel.Text = "Löschen"
        Me.quavitoBtnDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.QuavitoCci_arrowNone
        Me.quavitoBtnDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.QuavitoCci_BT_Warning
        Me.quavitoBtnDel.QuavitoDrawFocusRect = True
        Me.quavitoBtnDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGuiCcCtrl_None
        Me.quavitoBtnDel.QuavitoIsMover = False
        Me.quavitoBtnDel.QuavitoWithShaddow = True
        '
        'quavitoBtnSave
        '
        Me.quavitoBtnSave.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnSave.FireEnterEvent = False
        Me.quavitoBtnSave.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoBtnSave.Location = New System.Drawing.Point(747, 227)
        Me.quavitoBtnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnSave.Name = "quavitoBtnSave"
        Me.quavitoBtnSave.Size = New System.Drawing.Size(114, 37)
        Me.quavitoBtnSave.TabIndex = 11
        Me.quavitoBtnSave.Text = "Übernehmen"
        Me.quavitoBtnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.QuavitoCci_arrowNone
        Me.quavitoBtnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.QuavitoCci_BT_ok
        Me.quavitoBtnSave.QuavitoDrawFocusRect = True
        Me.quavitoBtnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGuiCcCtrl_None
        Me.quavitoBtnSave.QuavitoIsMover = False
        Me.quavitoBtnSave.QuavitoWithShaddow = True
        '
        'cmbZhlg
        '
        Me.cmbZhlg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmbZhlg.ColumnSpace = 5
        Me.cmbZhlg.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.cmbZhlg.DontOpenOnEmpty = True
        Me.cmbZhlg.DroppedDown = False
        Me.cmbZhlg.ExpandOnFocus = True
        Me.cmbZhlg.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbZhlg.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbZhlg.ItemHeight = 20
        Me.cmbZhlg.Location = New System.Drawing.Point(698, 36)
        Me.cmbZhlg.MinimumSize = New System.Drawing.Size(50, 10)
        Me.cmbZhlg.Name = "cmbZhlg"
        Me.cmbZhlg.SelectedIndex = -1
        Me.cmbZhlg.SelectedRow = Nothing
        Me.cmbZhlg.Size = New System.Drawing.Size(260, 22)
        Me.cmbZhlg.TabIndex = 9
        Me.cmbZhlg.UseHeader = True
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
        Me.cmbZuord.Location = New System.Drawing.Point(416, 36)
        Me.cmbZuord.MinimumSize = New System.Drawing.Size(50, 10)
        Me.cmbZuord.Name = "cmbZuord"
        Me.cmbZuord.SelectedIndex = -1
        Me.cmbZuord.SelectedRow = Nothing
        Me.cmbZuord.Size = New System.Drawing.Size(276, 22)
        Me.cmbZuord.TabIndex = 7
        Me.cmbZuord.UseHeader = True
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
        Me.cmbArt.Location = New System.Drawing.Point(101, 36)
        Me.cmbArt.MinimumSize = New System.Drawing.Size(50, 10)
        Me.cmbArt.Name = "cmbArt"
        Me.cmbArt.SelectedIndex = -1
        Me.cmbArt.SelectedRow = Nothing
        Me.cmbArt.Size = New System.Drawing.Size(224, 22)
        Me.cmbArt.TabIndex = 3
        Me.cmbArt.UseHeader = True
        '
        'txtBetr
        '
        Me.txtBetr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBetr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBetr.FireEnterEvent = False
        Me.txtBetr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBetr.Format = "#,##0.00"
        Me.txtBetr.HandleTabInternal = False
        Me.txtBetr.IgnoreInpErrors = False
        Me.txtBetr.Location = New System.Drawing.Point(331, 36)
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
        'txtDat
        '
        Me.txtDat.AllowEmpty = True
        Me.txtDat.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDat.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtDat.EmptyIsNow = True
        Me.txtDat.FireEnterEvent = True
        Me.txtDat.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDat.Format = "dd/MM/yyyy"
        Me.txtDat.HandleTabInternal = True
        Me.txtDat.IgnoreInpErrors = True
        Me.txtDat.Location = New System.Drawing.Point(14, 36)
        Me.txtDat.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDat.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtDat.Name = "txtDat"
        Me.txtDat.ShowWarning = False
        Me.txtDat.Size = New System.Drawing.Size(81, 22)
        Me.txtDat.TabIndex = 1
        Me.txtDat.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtDat.WorkYear = 2011
        '
        'ucZuAb
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "ucZuAb"
        Me.Size = New System.Drawing.Size(990, 620)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents txtDat As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents txtBetr As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents cmbArt As Weltenor.Common.Gui.ccQuavitoCombo
    Friend WithEvents cmbZuord As Weltenor.Common.Gui.ccQuavitoCombo
    Friend WithEvents cmbZhlg As Weltenor.Common.Gui.ccQuavitoCombo
    Friend WithEvents quavitoBtnDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnSave As Weltenor.Common.Gui.ccQuavitoButton

End Class
