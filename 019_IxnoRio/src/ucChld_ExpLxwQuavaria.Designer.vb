<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChld_ExpLxwQuavaria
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChld_ExpLxwQuavaria))
        Me.tmxLbl = New Weltenor.Common.Gui.ccTitleLable()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtNumKasse = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32()
        Me.txtNumUstVoll = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNumUstErm = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtNumUstOhne = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.chkKopfz = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtBtext = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.txtDteBDat = New Weltenor.Common.Gui.ccQuavitoTextBoxDate()
        Me.btnExport = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.tmxTxtFile = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ucFleSel = New Weltenor.Common.Gui.ucFileFolderDlg()
        Me.ctrlMonSel = New IxnoRio.ucMonSel()
        Me.chkDatUeber = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.chkMitKorr = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.SuspendLayout()
        '
        'tmxLbl
        '
        Me.tmxLbl.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.tmxLbl.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.tmxLbl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxLbl.Location = New System.Drawing.Point(47, 29)
        Me.tmxLbl.Name = "tmxLbl"
        Me.tmxLbl.Size = New System.Drawing.Size(817, 38)
        Me.tmxLbl.TabIndex = 0
        Me.tmxLbl.Text = "Export Kassendaten (insb. Lexware)"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(297, 88)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Kontonr. ""Kasse"""
        '
        'txtNumKasse
        '
        Me.txtNumKasse.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtNumKasse.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumKasse.FireEnterEvent = False
        Me.txtNumKasse.Format = "#0"
        Me.txtNumKasse.HandleTabInternal = False
        Me.txtNumKasse.IgnoreInpErrors = False
        Me.txtNumKasse.Location = New System.Drawing.Point(540, 84)
        Me.txtNumKasse.MaximumValue = 2147483647
        Me.txtNumKasse.MinimumValue = -2147483648
        Me.txtNumKasse.Name = "txtNumKasse"
        Me.txtNumKasse.ShowWarning = True
        Me.txtNumKasse.Size = New System.Drawing.Size(100, 24)
        Me.txtNumKasse.TabIndex = 3
        Me.txtNumKasse.Text = "0"
        Me.txtNumKasse.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNumKasse.Value = 0
        '
        'txtNumUstVoll
        '
        Me.txtNumUstVoll.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtNumUstVoll.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumUstVoll.FireEnterEvent = False
        Me.txtNumUstVoll.Format = "#0"
        Me.txtNumUstVoll.HandleTabInternal = False
        Me.txtNumUstVoll.IgnoreInpErrors = False
        Me.txtNumUstVoll.Location = New System.Drawing.Point(540, 114)
        Me.txtNumUstVoll.MaximumValue = 2147483647
        Me.txtNumUstVoll.MinimumValue = -2147483648
        Me.txtNumUstVoll.Name = "txtNumUstVoll"
        Me.txtNumUstVoll.ShowWarning = True
        Me.txtNumUstVoll.Size = New System.Drawing.Size(100, 24)
        Me.txtNumUstVoll.TabIndex = 5
        Me.txtNumUstVoll.Text = "0"
        Me.txtNumUstVoll.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNumUstVoll.Value = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(297, 118)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(214, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Kontonr. ""Einnahmen volle USt."""
        '
        'txtNumUstErm
        '
        Me.txtNumUstErm.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtNumUstErm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumUstErm.FireEnterEvent = False
        Me.txtNumUstErm.Format = "#0"
        Me.txtNumUstErm.HandleTabInternal = False
        Me.txtNumUstErm.IgnoreInpErrors = False
        Me.txtNumUstErm.Location = New System.Drawing.Point(540, 144)
        Me.txtNumUstErm.MaximumValue = 2147483647
        Me.txtNumUstErm.MinimumValue = -2147483648
        Me.txtNumUstErm.Name = "txtNumUstErm"
        Me.txtNumUstErm.ShowWarning = True
        Me.txtNumUstErm.Size = New System.Drawing.Size(100, 24)
        Me.txtNumUstErm.TabIndex = 7
        Me.txtNumUstErm.Text = "0"
        Me.txtNumUstErm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNumUstErm.Value = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(297, 148)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(212, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Kontonr. ""Einnahmen erm. USt."""
        '
        'txtNumUstOhne
        '
        Me.txtNumUstOhne.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtNumUstOhne.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNumUstOhne.FireEnterEvent = False
        Me.txtNumUstOhne.Format = "#0"
        Me.txtNumUstOhne.HandleTabInternal = False
        Me.txtNumUstOhne.IgnoreInpErrors = False
        Me.txtNumUstOhne.Location = New System.Drawing.Point(540, 174)
        Me.txtNumUstOhne.MaximumValue = 2147483647
        Me.txtNumUstOhne.MinimumValue = -2147483648
        Me.txtNumUstOhne.Name = "txtNumUstOhne"
        Me.txtNumUstOhne.ShowWarning = True
        Me.txtNumUstOhne.Size = New System.Drawing.Size(100, 24)
        Me.txtNumUstOhne.TabIndex = 9
        Me.txtNumUstOhne.Text = "0"
        Me.txtNumUstOhne.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtNumUstOhne.Value = 0
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(297, 178)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(215, 16)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Kontonr. ""Einnahmen ohne USt."""
        '
        'chkKopfz
        '
        Me.chkKopfz.BackColor = System.Drawing.SystemColors.Control
        Me.chkKopfz.Checked = False
        Me.chkKopfz.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKopfz.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkKopfz.Location = New System.Drawing.Point(540, 264)
        Me.chkKopfz.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKopfz.Name = "chkKopfz"
        Me.chkKopfz.Size = New System.Drawing.Size(201, 16)
        Me.chkKopfz.TabIndex = 14
        Me.chkKopfz.Text = "Kopfzeile ausgeben"
        Me.chkKopfz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(297, 208)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(94, 16)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Buchungstext"
        '
        'txtBtext
        '
        Me.txtBtext.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBtext.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBtext.FireEnterEvent = False
        Me.txtBtext.Location = New System.Drawing.Point(540, 204)
        Me.txtBtext.Name = "txtBtext"
        Me.txtBtext.Size = New System.Drawing.Size(337, 24)
        Me.txtBtext.TabIndex = 11
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(297, 238)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 16)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Buchungsdatum"
        '
        'txtDteBDat
        '
        Me.txtDteBDat.AllowEmpty = True
        Me.txtDteBDat.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDteBDat.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDteBDat.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtDteBDat.EmptyIsNow = True
        Me.txtDteBDat.FireEnterEvent = False
        Me.txtDteBDat.Format = "dd/MM/yyyy"
        Me.txtDteBDat.HandleTabInternal = False
        Me.txtDteBDat.IgnoreInpErrors = False
        Me.txtDteBDat.Location = New System.Drawing.Point(540, 234)
        Me.txtDteBDat.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteBDat.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtDteBDat.Name = "txtDteBDat"
        Me.txtDteBDat.ShowWarning = True
        Me.txtDteBDat.Size = New System.Drawing.Size(136, 24)
        Me.txtDteBDat.TabIndex = 13
        Me.txtDteBDat.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtDteBDat.WorkYear = 2018
        '
        'btnExport
        '
        Me.btnExport.BackColor = System.Drawing.SystemColors.Control
        Me.btnExport.FireEnterEvent = False
        Me.btnExport.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnExport.Location = New System.Drawing.Point(375, 374)
        Me.btnExport.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(203, 59)
        Me.btnExport.TabIndex = 20
        Me.btnExport.Text = "Daten exportieren"
        Me.btnExport.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnExport.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnExport.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.tbtPushButton
        Me.btnExport.QuavitoDrawFocusRect = True
        Me.btnExport.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.gceNone
        Me.btnExport.QuavitoIsMover = False
        Me.btnExport.QuavitoWithShaddow = True
        '
        'tmxTxtFile
        '
        Me.tmxTxtFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxTxtFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tmxTxtFile.FireEnterEvent = False
        Me.tmxTxtFile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxTxtFile.Location = New System.Drawing.Point(375, 346)
        Me.tmxTxtFile.Name = "tmxTxtFile"
        Me.tmxTxtFile.Size = New System.Drawing.Size(502, 22)
        Me.tmxTxtFile.TabIndex = 18
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(372, 327)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(243, 16)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Dateipfad und -name der Exportdatei"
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
        Me.ucFleSel.DisplayMode = Weltenor.Common.Gui.ucFileFolderDlg.QuavitoFileFolderDlgMode.GetFile
        Me.ucFleSel.FileName = ""
        Me.ucFleSel.Filter = ""
        Me.ucFleSel.FilterIndex = 1
        Me.ucFleSel.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ucFleSel.InitialDirectory = "C:\Dokumente und Einstellungen\Anwender\Desktop"
        Me.ucFleSel.Location = New System.Drawing.Point(312, 327)
        Me.ucFleSel.Margin = New System.Windows.Forms.Padding(5)
        Me.ucFleSel.MaximumSize = New System.Drawing.Size(579, 498)
        Me.ucFleSel.MinimumSize = New System.Drawing.Size(52, 43)
        Me.ucFleSel.MultiSelect = False
        Me.ucFleSel.Name = "ucFleSel"
        Me.ucFleSel.ReadOnlyChecked = False
        Me.ucFleSel.RootFolder = System.Environment.SpecialFolder.Desktop
        Me.ucFleSel.SelectedPath = ""
        Me.ucFleSel.ShowHelp = False
        Me.ucFleSel.ShowNewFolderButton = True
        Me.ucFleSel.ShowReadOnly = False
        Me.ucFleSel.Size = New System.Drawing.Size(52, 43)
        Me.ucFleSel.TabIndex = 16
        Me.ucFleSel.ValidateNames = True
        '
        'ctrlMonSel
        '
        Me.ctrlMonSel.Location = New System.Drawing.Point(47, 84)
        Me.ctrlMonSel.Name = "ctrlMonSel"
        Me.ctrlMonSel.Size = New System.Drawing.Size(234, 403)
        Me.ctrlMonSel.TabIndex = 1
        '
        'chkDatUeber
        '
        Me.chkDatUeber.BackColor = System.Drawing.SystemColors.Control
        Me.chkDatUeber.Checked = False
        Me.chkDatUeber.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDatUeber.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkDatUeber.Location = New System.Drawing.Point(644, 327)
        Me.chkDatUeber.Margin = New System.Windows.Forms.Padding(3, 0, 3, 0)
        Me.chkDatUeber.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkDatUeber.Name = "chkDatUeber"
        Me.chkDatUeber.Size = New System.Drawing.Size(220, 16)
        Me.chkDatUeber.TabIndex = 19
        Me.chkDatUeber.Text = "vorh. Datei überschreiben"
        Me.chkDatUeber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkMitKorr
        '
        Me.chkMitKorr.BackColor = System.Drawing.SystemColors.Control
        Me.chkMitKorr.Checked = False
        Me.chkMitKorr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkMitKorr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkMitKorr.Location = New System.Drawing.Point(540, 286)
        Me.chkMitKorr.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkMitKorr.Name = "chkMitKorr"
        Me.chkMitKorr.Size = New System.Drawing.Size(259, 16)
        Me.chkMitKorr.TabIndex = 15
        Me.chkMitKorr.Text = "Einnahmen mit Umsatzkorrektur"
        Me.chkMitKorr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucChld_ExpLxwQuavaria
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.chkMitKorr)
        Me.Controls.Add(Me.chkDatUeber)
        Me.Controls.Add(Me.ctrlMonSel)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.ucFleSel)
        Me.Controls.Add(Me.tmxTxtFile)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtDteBDat)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtBtext)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkKopfz)
        Me.Controls.Add(Me.txtNumUstOhne)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtNumUstErm)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtNumUstVoll)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtNumKasse)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tmxLbl)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ucChld_ExpLxwQuavaria"
        Me.Size = New System.Drawing.Size(900, 500)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tmxLbl As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtNumKasse As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents txtNumUstVoll As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtNumUstErm As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNumUstOhne As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkKopfz As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtBtext As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtDteBDat As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents btnExport As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents ucFleSel As Weltenor.Common.Gui.ucFileFolderDlg
    Friend WithEvents tmxTxtFile As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ctrlMonSel As IxnoRio.ucMonSel
    Friend WithEvents chkDatUeber As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkMitKorr As Weltenor.Common.Gui.ccQuavitoCheck

End Class
