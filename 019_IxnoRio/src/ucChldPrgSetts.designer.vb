<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldPrgSetts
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChldPrgSetts))
        Me.chkAutoUpd = New System.Windows.Forms.CheckBox
        Me.chkTipOfDay = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.ucFldr = New Weltenor.Common.Gui.ucFileFolderDlg
        Me.quavitoTxtBase = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.quavitoBtnOK = New Weltenor.Common.Gui.ccQuavitoButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.optAbrNew = New System.Windows.Forms.RadioButton
        Me.optAbrAlt = New System.Windows.Forms.RadioButton
        Me.chkUseLog = New System.Windows.Forms.CheckBox
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkAutoUpd
        '
        Me.chkAutoUpd.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkAutoUpd.ForeColor = System.Drawing.Color.Black
        Me.chkAutoUpd.Location = New System.Drawing.Point(49, 34)
        Me.chkAutoUpd.Name = "chkAutoUpd"
        Me.chkAutoUpd.Size = New System.Drawing.Size(293, 24)
        Me.chkAutoUpd.TabIndex = 0
        Me.chkAutoUpd.Text = "Automatisch nach Updates suchen"
        Me.chkAutoUpd.UseVisualStyleBackColor = True
        '
        'chkTipOfDay
        '
        Me.chkTipOfDay.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkTipOfDay.ForeColor = System.Drawing.Color.Black
        Me.chkTipOfDay.Location = New System.Drawing.Point(49, 64)
        Me.chkTipOfDay.Name = "chkTipOfDay"
        Me.chkTipOfDay.Size = New System.Drawing.Size(293, 24)
        Me.chkTipOfDay.TabIndex = 1
        Me.chkTipOfDay.Text = "Tip des Tages anzeigen"
        Me.chkTipOfDay.UseVisualStyleBackColor = True
        Me.chkTipOfDay.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(71, 96)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(203, 18)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Basispfad für Dateiausgabe"
        '
        'ucFldr
        '
        Me.ucFldr.AddExtention = True
        Me.ucFldr.BackgroundImage = CType(resources.GetObject("ucFldr.BackgroundImage"), System.Drawing.Image)
        Me.ucFldr.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ucFldr.CheckFileExists = True
        Me.ucFldr.CheckPathExists = True
        Me.ucFldr.DefaultExt = ""
        Me.ucFldr.Description = "Ordner auswählen"
        Me.ucFldr.DialogTitle = "Ausgabeverzeichnis wählen"
        Me.ucFldr.DisplayMode = Weltenor.Common.Gui.ucFileFolderDlg.QuavitoFileFolderDlgMode.Ordner_auswählen
        Me.ucFldr.FileName = ""
        Me.ucFldr.Filter = ""
        Me.ucFldr.FilterIndex = 1
        Me.ucFldr.InitialDirectory = "C:\Dokumente und Einstellungen\Benutzer1\Desktop"
        Me.ucFldr.Location = New System.Drawing.Point(22, 111)
        Me.ucFldr.MaximumSize = New System.Drawing.Size(300, 300)
        Me.ucFldr.MinimumSize = New System.Drawing.Size(32, 32)
        Me.ucFldr.MultiSelect = False
        Me.ucFldr.Name = "ucFldr"
        Me.ucFldr.ReadOnlyChecked = False
        Me.ucFldr.RootFolder = System.Environment.SpecialFolder.Desktop
        Me.ucFldr.SelectedPath = ""
        Me.ucFldr.ShowHelp = False
        Me.ucFldr.ShowNewFolderButton = True
        Me.ucFldr.ShowReadOnly = False
        Me.ucFldr.Size = New System.Drawing.Size(43, 43)
        Me.ucFldr.TabIndex = 3
        Me.ucFldr.ValidateNames = True
        '
        'quavitoTxtBase
        '
        Me.quavitoTxtBase.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtBase.FireEnterEvent = False
        Me.quavitoTxtBase.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtBase.Location = New System.Drawing.Point(74, 120)
        Me.quavitoTxtBase.Name = "quavitoTxtBase"
        Me.quavitoTxtBase.Size = New System.Drawing.Size(523, 25)
        Me.quavitoTxtBase.TabIndex = 4
        '
        'quavitoBtnOK
        '
        Me.quavitoBtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnOK.FireEnterEvent = False
        Me.quavitoBtnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnOK.Location = New System.Drawing.Point(364, 237)
        Me.quavitoBtnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnOK.Name = "quavitoBtnOK"
        Me.quavitoBtnOK.Size = New System.Drawing.Size(233, 39)
        Me.quavitoBtnOK.TabIndex = 5
        Me.quavitoBtnOK.Text = "Einstellungen speichern"
        Me.quavitoBtnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NoArrow
        Me.quavitoBtnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.OkButton
        Me.quavitoBtnOK.QuavitoDrawFocusRect = True
        Me.quavitoBtnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.EventDefault
        Me.quavitoBtnOK.QuavitoIsMover = False
        Me.quavitoBtnOK.QuavitoWithShaddow = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.optAbrNew)
        Me.Panel1.Controls.Add(Me.optAbrAlt)
        Me.Panel1.Location = New System.Drawing.Point(38, 167)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(457, 50)
        Me.Panel1.TabIndex = 6
        '
        'optAbrNew
        '
        Me.optAbrNew.AutoSize = True
        Me.optAbrNew.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAbrNew.Location = New System.Drawing.Point(36, 14)
        Me.optAbrNew.Name = "optAbrNew"
        Me.optAbrNew.Size = New System.Drawing.Size(178, 22)
        Me.optAbrNew.TabIndex = 0
        Me.optAbrNew.TabStop = True
        Me.optAbrNew.Text = "Abrechnung standard"
        Me.optAbrNew.UseVisualStyleBackColor = True
        '
        'optAbrAlt
        '
        Me.optAbrAlt.AutoSize = True
        Me.optAbrAlt.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.optAbrAlt.Location = New System.Drawing.Point(266, 14)
        Me.optAbrAlt.Name = "optAbrAlt"
        Me.optAbrAlt.Size = New System.Drawing.Size(133, 22)
        Me.optAbrAlt.TabIndex = 1
        Me.optAbrAlt.TabStop = True
        Me.optAbrAlt.Text = "Abrechnung alt"
        Me.optAbrAlt.UseVisualStyleBackColor = True
        '
        'chkUseLog
        '
        Me.chkUseLog.AutoSize = True
        Me.chkUseLog.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUseLog.Location = New System.Drawing.Point(45, 250)
        Me.chkUseLog.Name = "chkUseLog"
        Me.chkUseLog.Size = New System.Drawing.Size(194, 20)
        Me.chkUseLog.TabIndex = 7
        Me.chkUseLog.Text = "Protokolldatei schreiben..."
        Me.chkUseLog.UseVisualStyleBackColor = True
        '
        'ucChldPrgSetts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chkUseLog)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.quavitoBtnOK)
        Me.Controls.Add(Me.quavitoTxtBase)
        Me.Controls.Add(Me.ucFldr)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.chkTipOfDay)
        Me.Controls.Add(Me.chkAutoUpd)
        Me.Name = "ucChldPrgSetts"
        Me.Size = New System.Drawing.Size(620, 296)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkAutoUpd As System.Windows.Forms.CheckBox
    Friend WithEvents chkTipOfDay As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ucFldr As Weltenor.Common.Gui.ucFileFolderDlg
    Friend WithEvents quavitoTxtBase As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents quavitoBtnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents optAbrNew As System.Windows.Forms.RadioButton
    Friend WithEvents optAbrAlt As System.Windows.Forms.RadioButton
    Friend WithEvents chkUseLog As System.Windows.Forms.CheckBox

End Class
