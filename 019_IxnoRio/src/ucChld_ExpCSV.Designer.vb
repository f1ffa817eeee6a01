<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChld_ExpCSV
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChld_ExpCSV))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.quavitoTxtFile = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.quavitoBtnExp = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoBtnShow = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoLbl = New Weltenor.Common.Gui.ccTitleLable()
        Me.ucFleSel = New Weltenor.Common.Gui.ucFileFolderDlg()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(79, 111)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(243, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Dateipfad und -name der Exportdatei"
        '
        'quavitoTxtFile
        '
        Me.quavitoTxtFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoTxtFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtFile.FireEnterEvent = False
        Me.quavitoTxtFile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtFile.Location = New System.Drawing.Point(82, 130)
        Me.quavitoTxtFile.Name = "quavitoTxtFile"
        Me.quavitoTxtFile.Size = New System.Drawing.Size(658, 22)
        Me.quavitoTxtFile.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.quavitoTxtFile, "Für den Auswahldialog auf dieses Feld" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "doppelklicke" & _
                "n oder auf das grüne Ordner-" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "symbol links klicken.")
        '
        'quavitoBtnExp
        '
        Me.quavitoBtnExp.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnExp.FireEnterEvent = False
        Me.quavitoBtnExp.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnExp.Location = New System.Drawing.Point(50, 174)
        Me.quavitoBtnExp.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnExp.Name = "quavitoBtnExp"
        Me.quavitoBtnExp.Size = New System.Drawing.Size(189, 47)
        Me.quavitoBtnExp.TabIndex = 2
        Me.quavitoBtnExp.Text = "Datenexport"
        Me.quavitoBtnExp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnExp.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnExp.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.rectangle
        Me.quavitoBtnExp.QuavitoDrawFocusRect = True
        Me.quavitoBtnExp.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.quavitoBtnExp.QuavitoIsMover = False
        Me.quavitoBtnExp.QuavitoWithShaddow = True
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
        Me.quavitoBtnShow.TabIndex = 3
        Me.quavitoBtnShow.Text = "Datei anzeigen"
        Me.quavitoBtnShow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnShow.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnShow.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.rectangle
        Me.quavitoBtnShow.QuavitoDrawFocusRect = True
        Me.quavitoBtnShow.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.quavitoBtnShow.QuavitoIsMover = False
        Me.quavitoBtnShow.QuavitoWithShaddow = True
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
        Me.quavitoLbl.TabIndex = 4
        Me.quavitoLbl.Text = "CSV-Exportdatei erstellen"
        '
        'ucFleSel
        '
        Me.ucFleSel.AddExtention = True
        Me.ucFleSel.BackgroundImage = CType(resources.GetObject("ucFleSel.BackgroundImage"), System.Drawing.Image)
        Me.ucFleSel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ucFleSel.CheckFileExists = True
        Me.ucFleSel.CheckPathExists = True
        Me.ucFleSel.DefaultExt = ""
        Me.ucFleSel.Description = "Ordner auswählen"
        Me.ucFleSel.DialogTitle = "Datei öffnen"
        Me.ucFleSel.DisplayMode = Weltenor.Common.Gui.ucFileFolderDlg.QuavitoFileFolderDlgMode.OpenFile
        Me.ucFleSel.FileName = ""
        Me.ucFleSel.Filter = ""
        Me.ucFleSel.FilterIndex = 1
        Me.ucFleSel.InitialDirectory = "C:\Dokumente und Einstellungen\Nutzer\Desktop"
        Me.ucFleSel.Location = New System.Drawing.Point(47, 120)
        Me.ucFleSel.MaximumSize = New System.Drawing.Size(300, 300)
        Me.ucFleSel.MinimumSize = New System.Drawing.Size(32, 32)
        Me.ucFleSel.MultiSelect = False
        Me.ucFleSel.Name = "ucFleSel"
        Me.ucFleSel.ReadOnlyChecked = False
        Me.ucFleSel.RootFolder = System.Environment.SpecialFolder.Desktop
        Me.ucFleSel.SelectedPath = ""
        Me.ucFleSel.ShowHelp = False
        Me.ucFleSel.ShowNewFolderButton = True
        Me.ucFleSel.ShowReadOnly = False
        Me.ucFleSel.Size = New System.Drawing.Size(32, 32)
        Me.ucFleSel.TabIndex = 5
        Me.ucFleSel.ValidateNames = True
        '
        'ucChld_ExpCSV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ucFleSel)
        Me.Controls.Add(Me.quavitoLbl)
        Me.Controls.Add(Me.quavitoBtnShow)
        Me.Controls.Add(Me.quavitoBtnExp)
        Me.Controls.Add(Me.quavitoTxtFile)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChld_ExpCSV"
        Me.Size = New System.Drawing.Size(800, 487)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents quavitoTxtFile As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents quavitoBtnExp As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnShow As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoLbl As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents ucFleSel As Weltenor.Common.Gui.ucFileFolderDlg

End Class
