<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChld_PersMainData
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblCap1 = New System.Windows.Forms.Label()
        Me.txtPersNr = New System.Windows.Forms.TextBox()
        Me.lblCap2 = New System.Windows.Forms.Label()
        Me.cmbSex = New System.Windows.Forms.ComboBox()
        Me.lblCap3 = New System.Windows.Forms.Label()
        Me.txtTitel = New System.Windows.Forms.TextBox()
        Me.lblCap4 = New System.Windows.Forms.Label()
        Me.txtNachname = New System.Windows.Forms.TextBox()
        Me.lblCap5 = New System.Windows.Forms.Label()
        Me.txtVornamen = New System.Windows.Forms.TextBox()
        Me.lblCap6 = New System.Windows.Forms.Label()
        Me.txtRufname = New System.Windows.Forms.TextBox()
        Me.lblCap7 = New System.Windows.Forms.Label()
        Me.dtpGebDat = New System.Windows.Forms.DateTimePicker()
        Me.lblCap8 = New System.Windows.Forms.Label()
        Me.txtGebOrt = New System.Windows.Forms.TextBox()
        Me.lblCap9 = New System.Windows.Forms.Label()
        Me.txtGebName = New System.Windows.Forms.TextBox()
        Me.lblCap10 = New System.Windows.Forms.Label()
        Me.cmbNat = New System.Windows.Forms.ComboBox()
        Me.lblCap11 = New System.Windows.Forms.Label()
        Me.dtpEintritt = New System.Windows.Forms.DateTimePicker()
        Me.lblCap12 = New System.Windows.Forms.Label()
        Me.dtpAustritt = New System.Windows.Forms.DateTimePicker()
        Me.lblCap13 = New System.Windows.Forms.Label()
        Me.txtStPflID = New System.Windows.Forms.TextBox()
        Me.lblCap14 = New System.Windows.Forms.Label()
        Me.txtSvNr = New System.Windows.Forms.TextBox()
        Me.lblCap15 = New System.Windows.Forms.Label()
        Me.txtBem = New System.Windows.Forms.TextBox()
        Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Location = New System.Drawing.Point(17, 8)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(500, 24)
        Me.lblTitle.Text = "Allgemeine Daten"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblCap1
        '
        Me.lblCap1.Location = New System.Drawing.Point(20, 40)
        Me.lblCap1.Name = "lblCap1"
        Me.lblCap1.Size = New System.Drawing.Size(160, 24)
        Me.lblCap1.Text = "Personal-Nr."
        Me.lblCap1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtPersNr
        '
        Me.txtPersNr.Location = New System.Drawing.Point(190, 40)
        Me.txtPersNr.Name = "txtPersNr"
        Me.txtPersNr.Size = New System.Drawing.Size(100, 24)
        Me.txtPersNr.TabIndex = 0
        '
        'lblCap2
        '
        Me.lblCap2.Location = New System.Drawing.Point(20, 72)
        Me.lblCap2.Name = "lblCap2"
        Me.lblCap2.Size = New System.Drawing.Size(160, 24)
        Me.lblCap2.Text = "Anrede"
        Me.lblCap2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbSex
        '
        Me.cmbSex.Location = New System.Drawing.Point(190, 72)
        Me.cmbSex.Name = "cmbSex"
        Me.cmbSex.Size = New System.Drawing.Size(150, 24)
        Me.cmbSex.TabIndex = 1
        Me.cmbSex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'lblCap3
        '
        Me.lblCap3.Location = New System.Drawing.Point(20, 104)
        Me.lblCap3.Name = "lblCap3"
        Me.lblCap3.Size = New System.Drawing.Size(160, 24)
        Me.lblCap3.Text = "Titel"
        Me.lblCap3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTitel
        '
        Me.txtTitel.Location = New System.Drawing.Point(190, 104)
        Me.txtTitel.Name = "txtTitel"
        Me.txtTitel.Size = New System.Drawing.Size(150, 24)
        Me.txtTitel.TabIndex = 2
        '
        'lblCap4
        '
        Me.lblCap4.Location = New System.Drawing.Point(20, 136)
        Me.lblCap4.Name = "lblCap4"
        Me.lblCap4.Size = New System.Drawing.Size(160, 24)
        Me.lblCap4.Text = "Nachname"
        Me.lblCap4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtNachname
        '
        Me.txtNachname.Location = New System.Drawing.Point(190, 136)
        Me.txtNachname.Name = "txtNachname"
        Me.txtNachname.Size = New System.Drawing.Size(250, 24)
        Me.txtNachname.TabIndex = 3
        '
        'lblCap5
        '
        Me.lblCap5.Location = New System.Drawing.Point(20, 168)
        Me.lblCap5.Name = "lblCap5"
        Me.lblCap5.Size = New System.Drawing.Size(160, 24)
        Me.lblCap5.Text = "Vornamen"
        Me.lblCap5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtVornamen
        '
        Me.txtVornamen.Location = New System.Drawing.Point(190, 168)
        Me.txtVornamen.Name = "txtVornamen"
        Me.txtVornamen.Size = New System.Drawing.Size(250, 24)
        Me.txtVornamen.TabIndex = 4
        '
        'lblCap6
        '
        Me.lblCap6.Location = New System.Drawing.Point(20, 200)
        Me.lblCap6.Name = "lblCap6"
        Me.lblCap6.Size = New System.Drawing.Size(160, 24)
        Me.lblCap6.Text = "Rufname"
        Me.lblCap6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtRufname
        '
        Me.txtRufname.Location = New System.Drawing.Point(190, 200)
        Me.txtRufname.Name = "txtRufname"
        Me.txtRufname.Size = New System.Drawing.Size(250, 24)
        Me.txtRufname.TabIndex = 5
        '
        'lblCap7
        '
        Me.lblCap7.Location = New System.Drawing.Point(20, 232)
        Me.lblCap7.Name = "lblCap7"
        Me.lblCap7.Size = New System.Drawing.Size(160, 24)
        Me.lblCap7.Text = "Geburtsdatum"
        Me.lblCap7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpGebDat
        '
        Me.dtpGebDat.Location = New System.Drawing.Point(190, 232)
        Me.dtpGebDat.Name = "dtpGebDat"
        Me.dtpGebDat.Size = New System.Drawing.Size(150, 24)
        Me.dtpGebDat.TabIndex = 6
        Me.dtpGebDat.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpGebDat.ShowCheckBox = True
        '
        'lblCap8
        '
        Me.lblCap8.Location = New System.Drawing.Point(20, 264)
        Me.lblCap8.Name = "lblCap8"
        Me.lblCap8.Size = New System.Drawing.Size(160, 24)
        Me.lblCap8.Text = "Geburtsort"
        Me.lblCap8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtGebOrt
        '
        Me.txtGebOrt.Location = New System.Drawing.Point(190, 264)
        Me.txtGebOrt.Name = "txtGebOrt"
        Me.txtGebOrt.Size = New System.Drawing.Size(250, 24)
        Me.txtGebOrt.TabIndex = 7
        '
        'lblCap9
        '
        Me.lblCap9.Location = New System.Drawing.Point(20, 296)
        Me.lblCap9.Name = "lblCap9"
        Me.lblCap9.Size = New System.Drawing.Size(160, 24)
        Me.lblCap9.Text = "Geburtsname"
        Me.lblCap9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtGebName
        '
        Me.txtGebName.Location = New System.Drawing.Point(190, 296)
        Me.txtGebName.Name = "txtGebName"
        Me.txtGebName.Size = New System.Drawing.Size(250, 24)
        Me.txtGebName.TabIndex = 8
        '
        'lblCap10
        '
        Me.lblCap10.Location = New System.Drawing.Point(20, 328)
        Me.lblCap10.Name = "lblCap10"
        Me.lblCap10.Size = New System.Drawing.Size(160, 24)
        Me.lblCap10.Text = "Nationalität"
        Me.lblCap10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbNat
        '
        Me.cmbNat.Location = New System.Drawing.Point(190, 328)
        Me.cmbNat.Name = "cmbNat"
        Me.cmbNat.Size = New System.Drawing.Size(250, 24)
        Me.cmbNat.TabIndex = 9
        Me.cmbNat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'lblCap11
        '
        Me.lblCap11.Location = New System.Drawing.Point(20, 360)
        Me.lblCap11.Name = "lblCap11"
        Me.lblCap11.Size = New System.Drawing.Size(160, 24)
        Me.lblCap11.Text = "Eintritt"
        Me.lblCap11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpEintritt
        '
        Me.dtpEintritt.Location = New System.Drawing.Point(190, 360)
        Me.dtpEintritt.Name = "dtpEintritt"
        Me.dtpEintritt.Size = New System.Drawing.Size(150, 24)
        Me.dtpEintritt.TabIndex = 10
        Me.dtpEintritt.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpEintritt.ShowCheckBox = True
        '
        'lblCap12
        '
        Me.lblCap12.Location = New System.Drawing.Point(20, 392)
        Me.lblCap12.Name = "lblCap12"
        Me.lblCap12.Size = New System.Drawing.Size(160, 24)
        Me.lblCap12.Text = "Austritt"
        Me.lblCap12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpAustritt
        '
        Me.dtpAustritt.Location = New System.Drawing.Point(190, 392)
        Me.dtpAustritt.Name = "dtpAustritt"
        Me.dtpAustritt.Size = New System.Drawing.Size(150, 24)
        Me.dtpAustritt.TabIndex = 11
        Me.dtpAustritt.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpAustritt.ShowCheckBox = True
        '
        'lblCap13
        '
        Me.lblCap13.Location = New System.Drawing.Point(20, 424)
        Me.lblCap13.Name = "lblCap13"
        Me.lblCap13.Size = New System.Drawing.Size(160, 24)
        Me.lblCap13.Text = "Steuer-ID"
        Me.lblCap13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStPflID
        '
        Me.txtStPflID.Location = New System.Drawing.Point(190, 424)
        Me.txtStPflID.Name = "txtStPflID"
        Me.txtStPflID.Size = New System.Drawing.Size(250, 24)
        Me.txtStPflID.TabIndex = 12
        '
        'lblCap14
        '
        Me.lblCap14.Location = New System.Drawing.Point(20, 456)
        Me.lblCap14.Name = "lblCap14"
        Me.lblCap14.Size = New System.Drawing.Size(160, 24)
        Me.lblCap14.Text = "SV-Nummer"
        Me.lblCap14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtSvNr
        '
        Me.txtSvNr.Location = New System.Drawing.Point(190, 456)
        Me.txtSvNr.Name = "txtSvNr"
        Me.txtSvNr.Size = New System.Drawing.Size(250, 24)
        Me.txtSvNr.TabIndex = 13
        '
        'lblCap15
        '
        Me.lblCap15.Location = New System.Drawing.Point(20, 488)
        Me.lblCap15.Name = "lblCap15"
        Me.lblCap15.Size = New System.Drawing.Size(160, 24)
        Me.lblCap15.Text = "Bemerkung"
        Me.lblCap15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBem
        '
        Me.txtBem.Location = New System.Drawing.Point(190, 488)
        Me.txtBem.Name = "txtBem"
        Me.txtBem.Size = New System.Drawing.Size(450, 24)
        Me.txtBem.TabIndex = 14
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(660, 484)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(160, 32)
        Me.btnSave.TabIndex = 15
        Me.btnSave.Text = "Speichern"
        '
        'ucChld_PersMainData
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblCap1)
        Me.Controls.Add(Me.txtPersNr)
        Me.Controls.Add(Me.lblCap2)
        Me.Controls.Add(Me.cmbSex)
        Me.Controls.Add(Me.lblCap3)
        Me.Controls.Add(Me.txtTitel)
        Me.Controls.Add(Me.lblCap4)
        Me.Controls.Add(Me.txtNachname)
        Me.Controls.Add(Me.lblCap5)
        Me.Controls.Add(Me.txtVornamen)
        Me.Controls.Add(Me.lblCap6)
        Me.Controls.Add(Me.txtRufname)
        Me.Controls.Add(Me.lblCap7)
        Me.Controls.Add(Me.dtpGebDat)
        Me.Controls.Add(Me.lblCap8)
        Me.Controls.Add(Me.txtGebOrt)
        Me.Controls.Add(Me.lblCap9)
        Me.Controls.Add(Me.txtGebName)
        Me.Controls.Add(Me.lblCap10)
        Me.Controls.Add(Me.cmbNat)
        Me.Controls.Add(Me.lblCap11)
        Me.Controls.Add(Me.dtpEintritt)
        Me.Controls.Add(Me.lblCap12)
        Me.Controls.Add(Me.dtpAustritt)
        Me.Controls.Add(Me.lblCap13)
        Me.Controls.Add(Me.txtStPflID)
        Me.Controls.Add(Me.lblCap14)
        Me.Controls.Add(Me.txtSvNr)
        Me.Controls.Add(Me.lblCap15)
        Me.Controls.Add(Me.txtBem)
        Me.Controls.Add(Me.btnSave)
        Me.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.Name = "ucChld_PersMainData"
        Me.Size = New System.Drawing.Size(990, 600)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblCap1 As System.Windows.Forms.Label
    Friend WithEvents txtPersNr As System.Windows.Forms.TextBox
    Friend WithEvents lblCap2 As System.Windows.Forms.Label
    Friend WithEvents cmbSex As System.Windows.Forms.ComboBox
    Friend WithEvents lblCap3 As System.Windows.Forms.Label
    Friend WithEvents txtTitel As System.Windows.Forms.TextBox
    Friend WithEvents lblCap4 As System.Windows.Forms.Label
    Friend WithEvents txtNachname As System.Windows.Forms.TextBox
    Friend WithEvents lblCap5 As System.Windows.Forms.Label
    Friend WithEvents txtVornamen As System.Windows.Forms.TextBox
    Friend WithEvents lblCap6 As System.Windows.Forms.Label
    Friend WithEvents txtRufname As System.Windows.Forms.TextBox
    Friend WithEvents lblCap7 As System.Windows.Forms.Label
    Friend WithEvents dtpGebDat As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblCap8 As System.Windows.Forms.Label
    Friend WithEvents txtGebOrt As System.Windows.Forms.TextBox
    Friend WithEvents lblCap9 As System.Windows.Forms.Label
    Friend WithEvents txtGebName As System.Windows.Forms.TextBox
    Friend WithEvents lblCap10 As System.Windows.Forms.Label
    Friend WithEvents cmbNat As System.Windows.Forms.ComboBox
    Friend WithEvents lblCap11 As System.Windows.Forms.Label
    Friend WithEvents dtpEintritt As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblCap12 As System.Windows.Forms.Label
    Friend WithEvents dtpAustritt As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblCap13 As System.Windows.Forms.Label
    Friend WithEvents txtStPflID As System.Windows.Forms.TextBox
    Friend WithEvents lblCap14 As System.Windows.Forms.Label
    Friend WithEvents txtSvNr As System.Windows.Forms.TextBox
    Friend WithEvents lblCap15 As System.Windows.Forms.Label
    Friend WithEvents txtBem As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton

End Class
