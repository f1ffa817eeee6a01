<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChld_ExpInsika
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChld_ExpInsika))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.fbDExp = New System.Windows.Forms.FolderBrowserDialog()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.quavitoTxtFile = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.quavitoBtnChk = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.ucFldSel = New Weltenor.Common.Gui.ucFileFolderDlg()
        Me.quavitoLbl = New Weltenor.Common.Gui.ccTitleLable()
        Me.quavitoBtnShow = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoBtnExp = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.btnSeqExp = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(88, 111)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 16)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Pfad für Dateiexport"
        '
        'quavitoTxtFile
        '
        Me.quavitoTxtFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoTxtFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtFile.FireEnterEvent = False
        Me.quavitoTxtFile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtFile.Location = New System.Drawing.Point(91, 130)
        Me.quavitoTxtFile.Name = "quavitoTxtFile"
        Me.quavitoTxtFile.Size = New System.Drawing.Size(649, 22)
        Me.quavitoTxtFile.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.quavitoTxtFile, "Für Ordnerauswahl-Dialog entweder" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "auf dieses Feld doppelklicken oder" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "auf den grünen " & _
                "Ordner links klicken")
        '
        'quavitoBtnChk
        '
        Me.quavitoBtnChk.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnChk.FireEnterEvent = False
        Me.quavitoBtnChk.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnChk.Location = New System.Drawing.Point(524, 174)
        Me.quavitoBtnChk.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnChk.Name = "quavitoBtnChk"
        Me.quavitoBtnChk.Size = New System.Drawing.Size(189, 47)
        Me.quavitoBtnChk.TabIndex = 12
        Me.quavitoBtnChk.Text = "Daten prüfen"
        Me.quavitoBtnChk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnChk.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.cmaWithoutArrow
        Me.quavitoBtnChk.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Action
        Me.quavitoBtnChk.QuavitoDrawFocusRect = True
        Me.quavitoBtnChk.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.quavitoBtnChk.QuavitoIsMover = False
        Me.quavitoBtnChk.QuavitoWithShaddow = True
        Me.quavitoBtnChk.Visible = False
        '
        'ucFldSel
        '
        Me.ucFldSel.AddExtention = True
        Me.ucFldSel.BackgroundImage = CType(resources.GetObject("ucFldSel.BackgroundImage"), System.Drawing.Image)
        Me.ucFldSel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ucFldSel.CheckFileExists = True
        Me.ucFldSel.CheckPathExists = True
        Me.ucFldSel.DefaultExt = ""
        Me.ucFldSel.Description = "Ordner auswählen"
        Me.ucFldSel.DialogTitle = "Datei öffnen"
        Me.ucFldSel.DisplayMode = Weltenor.Common.Gui.ucFileFolderDlg.QuavitoFileFolderDlgMode.fodFileDirectories
        Me.ucFldSel.FileName = ""
        Me.ucFldSel.Filter = ""
        Me.ucFldSel.FilterIndex = 1
        Me.ucFldSel.InitialDirectory = "C:\Dokumente und Einstellungen\Anwender\Desktop"
        Me.ucFldSel.Location = New System.Drawing.Point(53, 120)
        Me.ucFldSel.MaximumSize = New System.Drawing.Size(300, 300)
        Me.ucFldSel.MinimumSize = New System.Drawing.Size(32, 32)
        Me.ucFldSel.MultiSelect = False
        Me.ucFldSel.Name = "ucFldSel"
        Me.ucFldSel.ReadOnlyChecked = False
        Me.ucFldSel.RootFolder = System.Environment.SpecialFolder.Desktop
        Me.ucFldSel.SelectedPath = ""
        Me.ucFldSel.ShowHelp = False
        Me.ucFldSel.ShowNewFolderButton = True
        Me.ucFldSel.ShowReadOnly = False
        Me.ucFldSel.Size = New System.Drawing.Size(32, 32)
        Me.ucFldSel.TabIndex = 11
        Me.ucFldSel.ValidateNames = True
        '
        'quavitoLbl
        '
        Me.quavitoLbl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoLbl.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLbl.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLbl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLbl.Location = New System.Drawing.Point(47, 29)
        Me.quavitoLbl.Name = "quavitoLbl"
        Me.quavitoLbl.Size = New System.Drawing.Size(693, 38)
        Me.quavitoLbl.TabIndex = 9
        Me.quavitoLbl.Text = "INSIKA-Exportdateien erstellen"
        '
        'quavitoBtnShow
        '
        Me.quavitoBtnShow.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnShow.FireEnterEvent = False
        Me.quavitoBtnShow.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnShow.Location = New System.Drawing.Point(284, 174)
        Me.quavitoBtnShow.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnShow.Name = "quavitoBtnShow"
        Me.quavitoBtnShow.Size = New System.Drawing.Size(189, 47)
        Me.quavitoBtnShow.TabIndex = 8
        Me.quavitoBtnShow.Text = "Dateien anzeigen"
        Me.quavitoBtnShow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnShow.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.cmaWithoutArrow
        Me.quavitoBtnShow.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Action
        Me.quavitoBtnShow.QuavitoDrawFocusRect = True
        Me.quavitoBtnShow.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.quavitoBtnShow.QuavitoIsMover = False
        Me.quavitoBtnShow.QuavitoWithShaddow = True
        '
        'quavitoBtnExp
        '
        Me.quavitoBtnExp.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnExp.FireEnterEvent = False
        Me.quavitoBtnExp.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnExp.Location = New System.Drawing.Point(284, 264)
        Me.quavitoBtnExp.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnExp.Name = "quavitoBtnExp"
        Me.quavitoBtnExp.Size = New System.Drawing.Size(189, 47)
        Me.quavitoBtnExp.TabIndex = 7
        Me.quavitoBtnExp.Text = "Datenexport (alt)"
        Me.quavitoBtnExp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnExp.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.cmaWithoutArrow
        Me.quavitoBtnExp.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Action
        Me.quavitoBtnExp.QuavitoDrawFocusRect = True
        Me.quavitoBtnExp.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.quavitoBtnExp.QuavitoIsMover = False
        Me.quavitoBtnExp.QuavitoWithShaddow = True
        Me.quavitoBtnExp.Visible = False
        '
        'btnSeqExp
        '
        Me.btnSeqExp.BackColor = System.Drawing.SystemColors.Control
        Me.btnSeqExp.FireEnterEvent = False
        Me.btnSeqExp.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnSeqExp.Location = New System.Drawing.Point(53, 174)
        Me.btnSeqExp.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnSeqExp.Name = "btnSeqExp"
        Me.btnSeqExp.Size = New System.Drawing.Size(189, 47)
        Me.btnSeqExp.TabIndex = 13
        Me.btnSeqExp.Text = "Datenexport"
        Me.btnSeqExp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSeqExp.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.cmaWithoutArrow
        Me.btnSeqExp.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Action
        Me.btnSeqExp.QuavitoDrawFocusRect = True
        Me.btnSeqExp.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.btnSeqExp.QuavitoIsMover = False
        Me.btnSeqExp.QuavitoWithShaddow = True
        '
        'ucChld_ExpInsika
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnSeqExp)
        Me.Controls.Add(Me.quavitoBtnChk)
        Me.Controls.Add(Me.ucFldSel)
        Me.Controls.Add(Me.quavitoLbl)
        Me.Controls.Add(Me.quavitoBtnShow)
        Me.Controls.Add(Me.quavitoBtnExp)
        Me.Controls.Add(Me.quavitoTxtFile)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChld_ExpInsika"
        Me.Size = New System.Drawing.Size(800, 500)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents quavitoLbl As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents quavitoBtnShow As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnExp As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoTxtFile As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents fbDExp As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ucFldSel As Weltenor.Common.Gui.ucFileFolderDlg
    Friend WithEvents quavitoBtnChk As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnSeqExp As Weltenor.Common.Gui.ccQuavitoButton

End Class
