Imports Weltenor.Common.Gui

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChld_ExpCsvOther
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucChld_ExpCsvOther))
        Me.pnlSel = New System.Windows.Forms.Panel
        Me.chkPause15 = New ccQuavitoCheck
        Me.pnlFmt = New System.Windows.Forms.Panel
        Me.chkFmtSepT = New ccQuavitoCheck
        Me.chkFmtSepK = New ccQuavitoCheck
        Me.chkFmtSepS = New ccQuavitoCheck
        Me.chkFmtNbrEng = New ccQuavitoCheck
        Me.chkFmtNbrDE = New ccQuavitoCheck
        Me.chkFmtDteAllg = New ccQuavitoCheck
        Me.chkFmtDteEng = New ccQuavitoCheck
        Me.chkFmtDteDE = New ccQuavitoCheck
        Me.chkFmtHdr = New ccQuavitoCheck
        Me.lblFmt = New System.Windows.Forms.Label
        Me.CcQuavitoCheck7 = New ccQuavitoCheck
        Me.chkPrgExcel = New ccQuavitoCheck
        Me.chkQuavitoUniversal = New ccQuavitoCheck
        Me.ChkRowData = New ccQuavitoCheck
        Me.CcQuavitoCheck3 = New ccQuavitoCheck
        Me.CcQuavitoCheck2 = New ccQuavitoCheck
        Me.chkPrgTCom2 = New ccQuavitoCheck
        Me.chkPrgTCom = New ccQuavitoCheck
        Me.lblSel = New System.Windows.Forms.Label
        Me.pnlExpTCom = New System.Windows.Forms.Panel
        Me.btnExpView = New ccQuavitoButton
        Me.btnExport = New ccQuavitoButton
        Me.ucFleSel = New ucFileFolderDlg
        Me.quavitoTxtFile = New ccQuavitoTextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkFzgSel = New ccQuavitoCheck
        Me.chkFzgAll = New ccQuavitoCheck
        Me.chkDataNew = New ccQuavitoCheck
        Me.chkDataAll = New ccQuavitoCheck
        Me.quavitoLbl = New ccTitleLable
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlSel.SuspendLayout()
        Me.pnlFmt.SuspendLayout()
        Me.pnlExpTCom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlSel
        '
        Me.pnlSel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSel.Controls.Add(Me.chkPause15)
        Me.pnlSel.Controls.Add(Me.pnlFmt)
        Me.pnlSel.Controls.Add(Me.CcQuavitoCheck7)
        Me.pnlSel.Controls.Add(Me.chkPrgExcel)
        Me.pnlSel.Controls.Add(Me.chkQuavitoUniversal)
        Me.pnlSel.Controls.Add(Me.ChkRowData)
        Me.pnlSel.Controls.Add(Me.CcQuavitoCheck3)
        Me.pnlSel.Controls.Add(Me.CcQuavitoCheck2)
        Me.pnlSel.Controls.Add(Me.chkPrgTCom2)
        Me.pnlSel.Controls.Add(Me.chkPrgTCom)
        Me.pnlSel.Controls.Add(Me.lblSel)
        Me.pnlSel.Location = New System.Drawing.Point(47, 86)
        Me.pnlSel.Name = "pnlSel"
        Me.pnlSel.Size = New System.Drawing.Size(726, 164)
        Me.pnlSel.TabIndex = 1
        '
        'chkPause15
        '
        Me.chkPause15.BackColor = System.Drawing.SystemColors.Control
        Me.chkPause15.Checked = False
        Me.chkPause15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPause15.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkPause15.Location = New System.Drawing.Point(81, 77)
        Me.chkPause15.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkPause15.Name = "chkPause15"
        Me.chkPause15.Size = New System.Drawing.Size(117, 16)
        Me.chkPause15.TabIndex = 10
        Me.chkPause15.Text = "Kurze Pausen"
        Me.chkPause15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.chkPause15, resources.GetString("chkPause15.ToolTip"))
        Me.chkPause15.Visible = False
        '
        'pnlFmt
        '
        Me.pnlFmt.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlFmt.Controls.Add(Me.chkFmtSepT)
        Me.pnlFmt.Controls.Add(Me.chkFmtSepK)
        Me.pnlFmt.Controls.Add(Me.chkFmtSepS)
        Me.pnlFmt.Controls.Add(Me.chkFmtNbrEng)
        Me.pnlFmt.Controls.Add(Me.chkFmtNbrDE)
        Me.pnlFmt.Controls.Add(Me.chkFmtDteAllg)
        Me.pnlFmt.Controls.Add(Me.chkFmtDteEng)
        Me.pnlFmt.Controls.Add(Me.chkFmtDteDE)
        Me.pnlFmt.Controls.Add(Me.chkFmtHdr)
        Me.pnlFmt.Controls.Add(Me.lblFmt)
        Me.pnlFmt.Location = New System.Drawing.Point(356, 12)
        Me.pnlFmt.Name = "pnlFmt"
        Me.pnlFmt.Size = New System.Drawing.Size(353, 140)
        Me.pnlFmt.TabIndex = 9
        Me.pnlFmt.Visible = False
        '
        'chkFmtSepT
        '
        Me.chkFmtSepT.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtSepT.Checked = False
        Me.chkFmtSepT.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtSepT.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtSepT.Location = New System.Drawing.Point(175, 117)
        Me.chkFmtSepT.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtSepT.Name = "chkFmtSepT"
        Me.chkFmtSepT.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtSepT.TabIndex = 14
        Me.chkFmtSepT.Text = "Trenner ""TAB"""
        Me.chkFmtSepT.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFmtSepK
        '
        Me.chkFmtSepK.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtSepK.Checked = False
        Me.chkFmtSepK.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtSepK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtSepK.Location = New System.Drawing.Point(175, 95)
        Me.chkFmtSepK.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtSepK.Name = "chkFmtSepK"
        Me.chkFmtSepK.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtSepK.TabIndex = 13
        Me.chkFmtSepK.Text = "Trenner "","""
        Me.chkFmtSepK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFmtSepS
        '
        Me.chkFmtSepS.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtSepS.Checked = True
        Me.chkFmtSepS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtSepS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtSepS.Location = New System.Drawing.Point(175, 73)
        Me.chkFmtSepS.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtSepS.Name = "chkFmtSepS"
        Me.chkFmtSepS.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtSepS.TabIndex = 12
        Me.chkFmtSepS.Text = "Trenner "";"""
        Me.chkFmtSepS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFmtNbrEng
        '
        Me.chkFmtNbrEng.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtNbrEng.Checked = False
        Me.chkFmtNbrEng.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtNbrEng.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtNbrEng.Location = New System.Drawing.Point(175, 42)
        Me.chkFmtNbrEng.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtNbrEng.Name = "chkFmtNbrEng"
        Me.chkFmtNbrEng.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtNbrEng.TabIndex = 11
        Me.chkFmtNbrEng.Text = "Zahlen englisch"
        Me.chkFmtNbrEng.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFmtNbrDE
        '
        Me.chkFmtNbrDE.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtNbrDE.Checked = True
        Me.chkFmtNbrDE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtNbrDE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtNbrDE.Location = New System.Drawing.Point(175, 20)
        Me.chkFmtNbrDE.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtNbrDE.Name = "chkFmtNbrDE"
        Me.chkFmtNbrDE.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtNbrDE.TabIndex = 10
        Me.chkFmtNbrDE.Text = "Zahlen deutsch"
        Me.chkFmtNbrDE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFmtDteAllg
        '
        Me.chkFmtDteAllg.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtDteAllg.Checked = False
        Me.chkFmtDteAllg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtDteAllg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtDteAllg.Location = New System.Drawing.Point(6, 117)
        Me.chkFmtDteAllg.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtDteAllg.Name = "chkFmtDteAllg"
        Me.chkFmtDteAllg.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtDteAllg.TabIndex = 9
        Me.chkFmtDteAllg.Text = "Datum allgemein"
        Me.chkFmtDteAllg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFmtDteEng
        '
        Me.chkFmtDteEng.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtDteEng.Checked = False
        Me.chkFmtDteEng.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtDteEng.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtDteEng.Location = New System.Drawing.Point(6, 95)
        Me.chkFmtDteEng.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtDteEng.Name = "chkFmtDteEng"
        Me.chkFmtDteEng.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtDteEng.TabIndex = 8
        Me.chkFmtDteEng.Text = "Datum englisch"
        Me.chkFmtDteEng.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFmtDteDE
        '
        Me.chkFmtDteDE.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtDteDE.Checked = True
        Me.chkFmtDteDE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtDteDE.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtDteDE.Location = New System.Drawing.Point(6, 73)
        Me.chkFmtDteDE.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtDteDE.Name = "chkFmtDteDE"
        Me.chkFmtDteDE.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtDteDE.TabIndex = 7
        Me.chkFmtDteDE.Text = "Datum deutsch"
        Me.chkFmtDteDE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFmtHdr
        '
        Me.chkFmtHdr.BackColor = System.Drawing.SystemColors.Control
        Me.chkFmtHdr.Checked = True
        Me.chkFmtHdr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFmtHdr.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFmtHdr.Location = New System.Drawing.Point(6, 42)
        Me.chkFmtHdr.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFmtHdr.Name = "chkFmtHdr"
        Me.chkFmtHdr.Size = New System.Drawing.Size(160, 16)
        Me.chkFmtHdr.TabIndex = 6
        Me.chkFmtHdr.Text = "Kopfzeile ausgeben"
        Me.chkFmtHdr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFmt
        '
        Me.lblFmt.AutoSize = True
        Me.lblFmt.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFmt.Location = New System.Drawing.Point(3, 5)
        Me.lblFmt.Name = "lblFmt"
        Me.lblFmt.Size = New System.Drawing.Size(143, 16)
        Me.lblFmt.TabIndex = 1
        Me.lblFmt.Text = "Formateinstellungen:"
        '
        'CcQuavitoCheck7
        '
        Me.CcQuavitoCheck7.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck7.Checked = False
        Me.CcQuavitoCheck7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck7.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck7.Location = New System.Drawing.Point(233, 99)
        Me.CcQuavitoCheck7.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck7.Name = "CcQuavitoCheck7"
        Me.CcQuavitoCheck7.Size = New System.Drawing.Size(117, 16)
        Me.CcQuavitoCheck7.TabIndex = 8
        Me.CcQuavitoCheck7.Text = "ExCel erw."
        Me.CcQuavitoCheck7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkPrgExcel
        '
        Me.chkPrgExcel.BackColor = System.Drawing.SystemColors.Control
        Me.chkPrgExcel.Checked = False
        Me.chkPrgExcel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrgExcel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkPrgExcel.Location = New System.Drawing.Point(233, 33)
        Me.chkPrgExcel.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkPrgExcel.Name = "chkPrgExcel"
        Me.chkPrgExcel.Size = New System.Drawing.Size(117, 16)
        Me.chkPrgExcel.TabIndex = 5
        Me.chkPrgExcel.Text = "ExCel stand."
        Me.chkPrgExcel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkQuavitoUniversal
        '
        Me.chkQuavitoUniversal.BackColor = System.Drawing.SystemColors.Control
        Me.chkQuavitoUniversal.Checked = False
        Me.chkQuavitoUniversal.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkQuavitoUniversal.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkQuavitoUniversal.Location = New System.Drawing.Point(233, 55)
        Me.chkQuavitoUniversal.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkQuavitoUniversal.Name = "chkQuavitoUniversal"
        Me.chkQuavitoUniversal.Size = New System.Drawing.Size(117, 16)
        Me.chkQuavitoUniversal.TabIndex = 6
        Me.chkQuavitoUniversal.Text = "CSV allg."
        Me.chkQuavitoUniversal.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChkRowData
        '
        Me.ChkRowData.BackColor = System.Drawing.SystemColors.Control
        Me.ChkRowData.Checked = False
        Me.ChkRowData.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkRowData.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.ChkRowData.Location = New System.Drawing.Point(233, 77)
        Me.ChkRowData.MinimumSize = New System.Drawing.Size(50, 16)
        Me.ChkRowData.Name = "ChkRowData"
        Me.ChkRowData.Size = New System.Drawing.Size(117, 16)
        Me.ChkRowData.TabIndex = 7
        Me.ChkRowData.Text = "Rohdaten"
        Me.ChkRowData.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CcQuavitoCheck3
        '
        Me.CcQuavitoCheck3.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck3.Checked = False
        Me.CcQuavitoCheck3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck3.Location = New System.Drawing.Point(56, 121)
        Me.CcQuavitoCheck3.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck3.Name = "CcQuavitoCheck3"
        Me.CcQuavitoCheck3.Size = New System.Drawing.Size(117, 16)
        Me.CcQuavitoCheck3.TabIndex = 4
        Me.CcQuavitoCheck3.Text = "HALE-Cab"
        Me.CcQuavitoCheck3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CcQuavitoCheck3.Visible = False
        '
        'CcQuavitoCheck2
        '
        Me.CcQuavitoCheck2.BackColor = System.Drawing.SystemColors.Control
        Me.CcQuavitoCheck2.Checked = False
        Me.CcQuavitoCheck2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoCheck2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.CcQuavitoCheck2.Location = New System.Drawing.Point(56, 99)
        Me.CcQuavitoCheck2.MinimumSize = New System.Drawing.Size(50, 16)
        Me.CcQuavitoCheck2.Name = "CcQuavitoCheck2"
        Me.CcQuavitoCheck2.Size = New System.Drawing.Size(117, 16)
        Me.CcQuavitoCheck2.TabIndex = 3
        Me.CcQuavitoCheck2.Text = "TaxiWin"
        Me.CcQuavitoCheck2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CcQuavitoCheck2.Visible = False
        '
        'chkPrgTCom2
        '
        Me.chkPrgTCom2.BackColor = System.Drawing.SystemColors.Control
        Me.chkPrgTCom2.Checked = False
        Me.chkPrgTCom2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrgTCom2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkPrgTCom2.Location = New System.Drawing.Point(56, 55)
        Me.chkPrgTCom2.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkPrgTCom2.Name = "chkPrgTCom2"
        Me.chkPrgTCom2.Size = New System.Drawing.Size(117, 16)
        Me.chkPrgTCom2.TabIndex = 2
        Me.chkPrgTCom2.Text = "TaxiCom V2"
        Me.chkPrgTCom2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkPrgTCom
        '
        Me.chkPrgTCom.BackColor = System.Drawing.SystemColors.Control
        Me.chkPrgTCom.Checked = True
        Me.chkPrgTCom.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPrgTCom.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkPrgTCom.Location = New System.Drawing.Point(56, 33)
        Me.chkPrgTCom.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkPrgTCom.Name = "chkPrgTCom"
        Me.chkPrgTCom.Size = New System.Drawing.Size(117, 16)
        Me.chkPrgTCom.TabIndex = 1
        Me.chkPrgTCom.Text = "TaxiCom"
        Me.chkPrgTCom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSel
        '
        Me.lblSel.AutoSize = True
        Me.lblSel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSel.Location = New System.Drawing.Point(15, 12)
        Me.lblSel.Name = "lblSel"
        Me.lblSel.Size = New System.Drawing.Size(158, 16)
        Me.lblSel.TabIndex = 0
        Me.lblSel.Text = "Zielprogramm / -format:"
        '
        'pnlExpTCom
        '
        Me.pnlExpTCom.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlExpTCom.Controls.Add(Me.btnExpView)
        Me.pnlExpTCom.Controls.Add(Me.btnExport)
        Me.pnlExpTCom.Controls.Add(Me.ucFleSel)
        Me.pnlExpTCom.Controls.Add(Me.quavitoTxtFile)
        Me.pnlExpTCom.Controls.Add(Me.Label1)
        Me.pnlExpTCom.Controls.Add(Me.chkFzgSel)
        Me.pnlExpTCom.Controls.Add(Me.chkFzgAll)
        Me.pnlExpTCom.Controls.Add(Me.chkDataNew)
        Me.pnlExpTCom.Controls.Add(Me.chkDataAll)
        Me.pnlExpTCom.Location = New System.Drawing.Point(47, 268)
        Me.pnlExpTCom.Name = "pnlExpTCom"
        Me.pnlExpTCom.Size = New System.Drawing.Size(726, 216)
        Me.pnlExpTCom.TabIndex = 2
        '
        'btnExpView
        '
        Me.btnExpView.BackColor = System.Drawing.SystemColors.Control
        Me.btnExpView.FireEnterEvent = False
        Me.btnExpView.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnExpView.Location = New System.Drawing.Point(288, 134)
        Me.btnExpView.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnExpView.Name = "btnExpView"
        Me.btnExpView.Size = New System.Drawing.Size(203, 59)
        Me.btnExpView.TabIndex = 10
        Me.btnExpView.Text = "Exportdatei ansehen"
        Me.btnExpView.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnExpView.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.ArrowNone
        Me.btnExpView.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.BtnTypeNormal
        Me.btnExpView.QuavitoDrawFocusRect = True
        Me.btnExpView.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CcArgEventShow
        Me.btnExpView.QuavitoIsMover = False
        Me.btnExpView.QuavitoWithShaddow = True
        '
        'btnExport
        '
        Me.btnExport.BackColor = System.Drawing.SystemColors.Control
        Me.btnExport.FireEnterEvent = False
        Me.btnExport.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnExport.Location = New System.Drawing.Point(58, 134)
        Me.btnExport.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(203, 59)
        Me.btnExport.TabIndex = 9
        Me.btnExport.Text = "Daten exportieren"
        Me.btnExport.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnExport.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.ArrowNone
        Me.btnExport.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.BtnTypeNormal
        Me.btnExport.QuavitoDrawFocusRect = True
        Me.btnExport.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CcArgEventShow
        Me.btnExport.QuavitoIsMover = False
        Me.btnExport.QuavitoWithShaddow = True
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
        Me.ucFleSel.DisplayMode = Weltenor.Common.Gui.ucFileFolderDlg.QuavitoFileFolderDlgMode.QuavitoCciFileFolderFolderModus
        Me.ucFleSel.FileName = ""
        Me.ucFleSel.Filter = ""
        Me.ucFleSel.FilterIndex = 1
        Me.ucFleSel.InitialDirectory = "C:\Dokumente und Einstellungen\Mustermann\Desktop"
        Me.ucFleSel.Location = New System.Drawing.Point(21, 76)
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
        Me.ucFleSel.TabIndex = 8
        Me.ucFleSel.ValidateNames = True
        '
        'quavitoTxtFile
        '
        Me.quavitoTxtFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoTxtFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTxtFile.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.quavitoTxtFile.FireEnterEvent = False
        Me.quavitoTxtFile.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoTxtFile.Location = New System.Drawing.Point(56, 86)
        Me.quavitoTxtFile.Name = "quavitoTxtFile"
        Me.quavitoTxtFile.Size = New System.Drawing.Size(651, 22)
        Me.quavitoTxtFile.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(53, 67)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(243, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Dateipfad und -name der Exportdatei"
        '
        'chkFzgSel
        '
        Me.chkFzgSel.BackColor = System.Drawing.SystemColors.Control
        Me.chkFzgSel.Checked = False
        Me.chkFzgSel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFzgSel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFzgSel.Location = New System.Drawing.Point(356, 37)
        Me.chkFzgSel.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFzgSel.Name = "chkFzgSel"
        Me.chkFzgSel.Size = New System.Drawing.Size(235, 16)
        Me.chkFzgSel.TabIndex = 3
        Me.chkFzgSel.Text = "gemäß vorheriger Auswahl"
        Me.chkFzgSel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkFzgAll
        '
        Me.chkFzgAll.BackColor = System.Drawing.SystemColors.Control
        Me.chkFzgAll.Checked = True
        Me.chkFzgAll.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkFzgAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkFzgAll.Location = New System.Drawing.Point(356, 15)
        Me.chkFzgAll.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkFzgAll.Name = "chkFzgAll"
        Me.chkFzgAll.Size = New System.Drawing.Size(235, 16)
        Me.chkFzgAll.TabIndex = 2
        Me.chkFzgAll.Text = "Alle Fahrzeuge / Fahrer"
        Me.chkFzgAll.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkDataNew
        '
        Me.chkDataNew.BackColor = System.Drawing.SystemColors.Control
        Me.chkDataNew.Checked = False
        Me.chkDataNew.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDataNew.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkDataNew.Location = New System.Drawing.Point(59, 37)
        Me.chkDataNew.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkDataNew.Name = "chkDataNew"
        Me.chkDataNew.Size = New System.Drawing.Size(249, 16)
        Me.chkDataNew.TabIndex = 1
        Me.chkDataNew.Text = "Nur noch nicht exportierte Daten"
        Me.chkDataNew.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkDataAll
        '
        Me.chkDataAll.BackColor = System.Drawing.SystemColors.Control
        Me.chkDataAll.Checked = True
        Me.chkDataAll.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkDataAll.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkDataAll.Location = New System.Drawing.Point(59, 15)
        Me.chkDataAll.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkDataAll.Name = "chkDataAll"
        Me.chkDataAll.Size = New System.Drawing.Size(114, 16)
        Me.chkDataAll.TabIndex = 0
        Me.chkDataAll.Text = "Alle Daten"
        Me.chkDataAll.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoLbl
        '
        Me.quavitoLbl.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLbl.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLbl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLbl.Location = New System.Drawing.Point(47, 29)
        Me.quavitoLbl.Name = "quavitoLbl"
        Me.quavitoLbl.Size = New System.Drawing.Size(726, 38)
        Me.quavitoLbl.TabIndex = 0
        Me.quavitoLbl.Text = "Datenexporte in andere Programme"
        '
        'ucChld_ExpCsvOther
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pnlExpTCom)
        Me.Controls.Add(Me.pnlSel)
        Me.Controls.Add(Me.quavitoLbl)
        Me.Name = "ucChld_ExpCsvOther"
        Me.Size = New System.Drawing.Size(800, 500)
        Me.pnlSel.ResumeLayout(False)
        Me.pnlSel.PerformLayout()
        Me.pnlFmt.ResumeLayout(False)
        Me.pnlFmt.PerformLayout()
        Me.pnlExpTCom.ResumeLayout(False)
        Me.pnlExpTCom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoLbl As ccTitleLable
    Friend WithEvents pnlSel As System.Windows.Forms.Panel
    Friend WithEvents CcQuavitoCheck7 As ccQuavitoCheck
    Friend WithEvents chkPrgExcel As ccQuavitoCheck
    Friend WithEvents chkQuavitoUniversal As ccQuavitoCheck
    Friend WithEvents ChkRowData As ccQuavitoCheck
    Friend WithEvents CcQuavitoCheck3 As ccQuavitoCheck
    Friend WithEvents CcQuavitoCheck2 As ccQuavitoCheck
    Friend WithEvents chkPrgTCom2 As ccQuavitoCheck
    Friend WithEvents chkPrgTCom As ccQuavitoCheck
    Friend WithEvents lblSel As System.Windows.Forms.Label
    Friend WithEvents pnlExpTCom As System.Windows.Forms.Panel
    Friend WithEvents chkFzgAll As ccQuavitoCheck
    Friend WithEvents chkDataNew As ccQuavitoCheck
    Friend WithEvents chkDataAll As ccQuavitoCheck
    Friend WithEvents chkFzgSel As ccQuavitoCheck
    Friend WithEvents btnExpView As ccQuavitoButton
    Friend WithEvents btnExport As ccQuavitoButton
    Friend WithEvents ucFleSel As ucFileFolderDlg
    Friend WithEvents quavitoTxtFile As ccQuavitoTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pnlFmt As System.Windows.Forms.Panel
    Friend WithEvents chkFmtHdr As ccQuavitoCheck
    Friend WithEvents lblFmt As System.Windows.Forms.Label
    Friend WithEvents chkFmtNbrEng As ccQuavitoCheck
    Friend WithEvents chkFmtNbrDE As ccQuavitoCheck
    Friend WithEvents chkFmtDteAllg As ccQuavitoCheck
    Friend WithEvents chkFmtDteEng As ccQuavitoCheck
    Friend WithEvents chkFmtDteDE As ccQuavitoCheck
    Friend WithEvents chkFmtSepT As ccQuavitoCheck
    Friend WithEvents chkFmtSepK As ccQuavitoCheck
    Friend WithEvents chkFmtSepS As ccQuavitoCheck
    Friend WithEvents chkPause15 As ccQuavitoCheck
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
