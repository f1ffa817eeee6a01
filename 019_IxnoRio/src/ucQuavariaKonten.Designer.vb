<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaKonten
    Inherits System.Windows.Forms.UserControl

    'Die Componentendeklaration nimmt der Windows Form-Designer vor.
    'Sie können sie mit dem Windows Form-Designer umstellen.
    'Nehmen Sie keine Änderungen am eigenständigen Code vor.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Erforderlich für den Windows Form-Designer
    Private components As System.ComponentModel.IContainer

    ' Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    ' Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    ' Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtKtoNr = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtKtoBez = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkDeakN = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkDeakY = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label4 = New System.Windows.Forms.Label
        Me.quavitoCmbReceive = New Weltenor.Common.Gui.ccQuavitoCombo
        Me.chkSysY = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkSysN = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label5 = New System.Windows.Forms.Label
        Me.quavitoBtnOk = New Weltenor.Common.Gui.ccQuavitoButton
        Me.quavitoBtnDel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.txtKtoDtv = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(25, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Kontonummer"
        '
        'txtKtoNr
        '
        Me.txtKtoNr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKtoNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKtoNr.FireEnterEvent = False
        Me.txtKtoNr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKtoNr.Format = "#0"
        Me.txtKtoNr.HandleTabInternal = False
        Me.txtKtoNr.IgnoreInpErrors = False
        Me.txtKtoNr.Location = New System.Drawing.Point(170, 35)
        Me.txtKtoNr.MaximumValue = 2147483647
        Me.txtKtoNr.MinimumValue = -2147483648
        Me.txtKtoNr.Name = "txtKtoNr"
        Me.txtKtoNr.ShowWarning = True
        Me.txtKtoNr.Size = New System.Drawing.Size(100, 22)
        Me.txtKtoNr.TabIndex = 1
        Me.txtKtoNr.Text = "0"
        Me.txtKtoNr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKtoNr.Value = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(25, 69)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(134, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Kontobezeichnung"
        '
        'txtKtoBez
        '
        Me.txtKtoBez.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKtoBez.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKtoBez.FireEnterEvent = False
        Me.txtKtoBez.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKtoBez.Location = New System.Drawing.Point(170, 67)
        Me.txtKtoBez.Name = "txtKtoBez"
        Me.txtKtoBez.Size = New System.Drawing.Size(757, 22)
        Me.txtKtoBez.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(25, 113)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(124, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Konto deaktiviert"
        '
        'chkDeakN
        '
        Me.chkDeakN.BackColor = System.Drawing.SystemColors.Control
        Me.chkDeakN.Checked = False
        Me.chkDeakN.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDeakN.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkDeakN.Location = New System.Drawing.Point(175, 113)
        Me.chkDeakN.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkDeakN.Name = "chkDeakN"
        Me.chkDeakN.Size = New System.Drawing.Size(75, 16)
        Me.chkDeakN.TabIndex = 8
        Me.chkDeakN.Text = "Nein"
        Me.chkDeakN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkDeakY
        '
        Me.chkDeakY.BackColor = System.Drawing.SystemColors.Control
        Me.chkDeakY.Checked = False
        Me.chkDeakY.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDeakY.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkDeakY.Location = New System.Drawing.Point(247, 113)
        Me.chkDeakY.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkDeakY.Name = "chkDeakY"
        Me.chkDeakY.Size = New System.Drawing.Size(75, 16)
        Me.chkDeakY.TabIndex = 9
        Me.chkDeakY.Text = "Ja"
        Me.chkDeakY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(25, 157)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(205, 16)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Empfängt aus Abrechnungen"
        Me.Label4.Visible = False
        '
        'quavitoCmbReceive
        '
        Me.quavitoCmbReceive.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoCmbReceive.ColumnSpace = 5
        Me.quavitoCmbReceive.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.quavitoCmbReceive.DontOpenOnEmpty = True
        Me.quavitoCmbReceive.DroppedDown = False
        Me.quavitoCmbReceive.ExpandOnFocus = True
        Me.quavitoCmbReceive.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.quavitoCmbReceive.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.quavitoCmbReceive.ItemHeight = 20
        Me.quavitoCmbReceive.Location = New System.Drawing.Point(247, 150)
        Me.quavitoCmbReceive.MinimumSize = New System.Drawing.Size(50, 10)
        Me.quavitoCmbReceive.Name = "quavitoCmbReceive"
        Me.quavitoCmbReceive.SelectedIndex = -1
        Me.quavitoCmbReceive.SelectedRow = Nothing
        Me.quavitoCmbReceive.Size = New System.Drawing.Size(680, 23)
        Me.quavitoCmbReceive.TabIndex = 14
        Me.quavitoCmbReceive.Text = "CcQuavitoCombo1"
        Me.quavitoCmbReceive.UseHeader = True
        Me.quavitoCmbReceive.Visible = False
        '
        'chkSysY
        '
        Me.chkSysY.BackColor = System.Drawing.SystemColors.Control
        Me.chkSysY.Checked = False
        Me.chkSysY.Enabled = False
        Me.chkSysY.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSysY.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkSysY.Location = New System.Drawing.Point(550, 113)
        Me.chkSysY.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkSysY.Name = "chkSysY"
        Me.chkSysY.Size = New System.Drawing.Size(75, 16)
        Me.chkSysY.TabIndex = 12
        Me.chkSysY.Text = "Ja"
        Me.chkSysY.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkSysN
        '
        Me.chkSysN.BackColor = System.Drawing.SystemColors.Control
        Me.chkSysN.Checked = False
        Me.chkSysN.Enabled = False
        Me.chkSysN.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkSysN.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkSysN.Location = New System.Drawing.Point(478, 113)
        Me.chkSysN.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkSysN.Name = "chkSysN"
        Me.chkSysN.Size = New System.Drawing.Size(75, 16)
        Me.chkSysN.TabIndex = 11
        Me.chkSysN.Text = "Nein"
        Me.chkSysN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(328, 113)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(117, 16)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Ist Systemkonto"
        '
        'quavitoBtnOk
        '
        Me.quavitoBtnOk.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnOk.FireEnterEvent = False
        Me.quavitoBtnOk.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnOk.Location = New System.Drawing.Point(621, 190)
        Me.quavitoBtnOk.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnOk.Name = "quavitoBtnOk"
        Me.quavitoBtnOk.Size = New System.Drawing.Size(150, 37)
        Me.quavitoBtnOk.TabIndex = 15
        Me.quavitoBtnOk.Text = "Speichern"
        Me.quavitoBtnOk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnOk.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnOk.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Back
        Me.quavitoBtnOk.QuavitoDrawFocusRect = True
        Me.quavitoBtnOk.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.quavitoBtnOk.QuavitoIsMover = False
        Me.quavitoBtnOk.QuavitoWithShaddow = True
        '
        'quavitoBtnDel
        '
        Me.quavitoBtnDel.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnDel.FireEnterEvent = False
        Me.quavitoBtnDel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnDel.Location = New System.Drawing.Point(777, 190)
        Me.quavitoBtnDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnDel.Name = "quavitoBtnDel"
        Me.quavitoBtnDel.Size = New System.Drawing.Size(150, 37)
        Me.quavitoBtnDel.TabIndex = 16
        Me.quavitoBtnDel.Text = "Löschen"
        Me.quavitoBtnDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Fore
        Me.quavitoBtnDel.QuavitoDrawFocusRect = True
        Me.quavitoBtnDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.quavitoBtnDel.QuavitoIsMover = False
        Me.quavitoBtnDel.QuavitoWithShaddow = True
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.ColumnSpace = 15
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(28, 250)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 120)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(899, 324)
        Me.lvwSel.TabIndex = 17
        Me.lvwSel.Text = "Angelegte Konten"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = True
        '
        'txtKtoDtv
        '
        Me.txtKtoDtv.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKtoDtv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKtoDtv.FireEnterEvent = False
        Me.txtKtoDtv.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKtoDtv.Format = "#0"
        Me.txtKtoDtv.HandleTabInternal = False
        Me.txtKtoDtv.IgnoreInpErrors = False
        Me.txtKtoDtv.Location = New System.Drawing.Point(460, 35)
        Me.txtKtoDtv.MaximumValue = 2147483647
        Me.txtKtoDtv.MinimumValue = -2147483648
        Me.txtKtoDtv.Name = "txtKtoDtv"
        Me.txtKtoDtv.ShowWarning = True
        Me.txtKtoDtv.Size = New System.Drawing.Size(100, 22)
        Me.txtKtoDtv.TabIndex = 4
        Me.txtKtoDtv.Text = "0"
        Me.txtKtoDtv.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKtoDtv.Value = 0
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(308, 37)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(146, 16)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Kontonummer Datev"
        '
        'ucQuavariaKonten
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtKtoDtv)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.quavitoBtnDel)
        Me.Controls.Add(Me.quavitoBtnOk)
        Me.Controls.Add(Me.chkSysY)
        Me.Controls.Add(Me.chkSysN)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.quavitoCmbReceive)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkDeakY)
        Me.Controls.Add(Me.chkDeakN)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtKtoBez)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtKtoNr)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucQuavariaKonten"
        Me.Size = New System.Drawing.Size(960, 600)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtKtoNr As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtKtoBez As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkDeakN As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkDeakY As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents quavitoCmbReceive As Weltenor.Common.Gui.ccQuavitoCombo
    Friend WithEvents chkSysY As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkSysN As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents quavitoBtnOk As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents txtKtoDtv As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
