<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKommEdit
	Inherits System.Windows.Forms.Form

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
		Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable
		Me.Label1 = New System.Windows.Forms.Label
		Me.cmbType = New Weltenor.Common.Gui.ccQuavitoCombo
		Me.Label2 = New System.Windows.Forms.Label
		Me.txtData = New Weltenor.Common.Gui.ccQuavitoTextBox
		Me.chkFree = New Weltenor.Common.Gui.ccQuavitoCheck
		Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton
		Me.btnDel = New Weltenor.Common.Gui.ccQuavitoButton
		Me.btnCancel = New Weltenor.Common.Gui.ccQuavitoButton
		Me.txtBez = New Weltenor.Common.Gui.ccQuavitoTextBox
		Me.Label3 = New System.Windows.Forms.Label
		Me.SuspendLayout()
		'
		'CcTitleLable1
		'
		Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
		Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
		Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.CcTitleLable1.Location = New System.Drawing.Point(2, 0)
		Me.CcTitleLable1.Name = "CcTitleLable1"
		Me.CcTitleLable1.Size = New System.Drawing.Size(596, 36)
		Me.CcTitleLable1.TabIndex = 0
		Me.CcTitleLable1.Text = "Kommunkationsdaten bearbeiten"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(14, 55)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(138, 16)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "Kommunikationsart"
		'
		'cmbType
		'
		Me.cmbType.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.cmbType.ColumnSpace = 5
		Me.cmbType.DataFont = New System.Drawing.Font("Arial", 10.0!)
		Me.cmbType.DontOpenOnEmpty = True
		Me.cmbType.DroppedDown = False
		Me.cmbType.ExpandOnFocus = True
		Me.cmbType.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
		Me.cmbType.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
		Me.cmbType.ItemHeight = 20
		Me.cmbType.Location = New System.Drawing.Point(158, 55)
		Me.cmbType.MinimumSize = New System.Drawing.Size(50, 10)
		Me.cmbType.Name = "cmbType"
		Me.cmbType.SelectedIndex = -1
		Me.cmbType.SelectedRow = Nothing
		Me.cmbType.Size = New System.Drawing.Size(386, 22)
		Me.cmbType.TabIndex = 2
		Me.cmbType.UseHeader = True
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(20, 90)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(131, 16)
		Me.Label2.TabIndex = 3
		Me.Label2.Text = "Nummer, Mail etc."
		'
		'txtData
		'
		Me.txtData.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.txtData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtData.FireEnterEvent = False
		Me.txtData.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtData.Location = New System.Drawing.Point(158, 88)
		Me.txtData.Name = "txtData"
		Me.txtData.Size = New System.Drawing.Size(386, 22)
		Me.txtData.TabIndex = 4
		'
		'chkFree
		'
		Me.chkFree.BackColor = System.Drawing.SystemColors.Control
		Me.chkFree.Checked = False
		Me.chkFree.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.chkFree.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.chkFree.Location = New System.Drawing.Point(157, 154)
		Me.chkFree.MinimumSize = New System.Drawing.Size(50, 16)
		Me.chkFree.Name = "chkFree"
		Me.chkFree.Size = New System.Drawing.Size(161, 16)
		Me.chkFree.TabIndex = 7
		Me.chkFree.Text = "Eintrag freigeben"
		Me.chkFree.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
		'
		'btnSave
		'
		Me.btnSave.BackColor = System.Drawing.SystemColors.Control
		Me.btnSave.FireEnterEvent = False
		Me.btnSave.Font = New System.Drawing.Font("Arial", 12.0!)
		Me.btnSave.Location = New System.Drawing.Point(45, 209)
		Me.btnSave.MinimumSize = New System.Drawing.Size(24, 24)
		Me.btnSave.Name = "btnSave"
		Me.btnSave.Size = New System.Drawing.Size(150, 37)
		Me.btnSave.TabIndex = 8
		Me.btnSave.Text = "Übernehmen"
		Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.btnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.LeftArrow
		Me.btnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Default
		Me.btnSave.QuavitoDrawFocusRect = True
		Me.btnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.EvtDefault
		Me.btnSave.QuavitoIsMover = False
		Me.btnSave.QuavitoWithShaddow = True
		'
		'btnDel
		'
		Me.btnDel.BackColor = System.Drawing.SystemColors.Control
		Me.btnDel.FireEnterEvent = False
		Me.btnDel.Font = New System.Drawing.Font("Arial", 12.0!)
		Me.btnDel.Location = New System.Drawing.Point(218, 209)
		Me.btnDel.MinimumSize = New System.Drawing.Size(24, 24)
		Me.btnDel.Name = "btnDel"
		Me.btnDel.Size = New System.Drawing.Size(150, 37)
		Me.btnDel.TabIndex = 9
		Me.btnDel.Text = "Entfernen"
		Me.btnDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.btnDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.LeftArrow
		Me.btnDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.CancelNo
		Me.btnDel.QuavitoDrawFocusRect = True
		Me.btnDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.EvtDefault
		Me.btnDel.QuavitoIsMover = False
		Me.btnDel.QuavitoWithShaddow = True
		'
		'btnCancel
		'
		Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
		Me.btnCancel.FireEnterEvent = False
		Me.btnCancel.Font = New System.Drawing.Font("Arial", 12.0!)
		Me.btnCancel.Location = New System.Drawing.Point(394, 209)
		Me.btnCancel.MinimumSize = New System.Drawing.Size(24, 24)
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.Size = New System.Drawing.Size(150, 37)
		Me.btnCancel.TabIndex = 10
		Me.btnCancel.Text = "Abbruch"
		Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.btnCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.LeftArrow
		Me.btnCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.CancelCancel
		Me.btnCancel.QuavitoDrawFocusRect = True
		Me.btnCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.EvtDefault
		Me.btnCancel.QuavitoIsMover = False
		Me.btnCancel.QuavitoWithShaddow = True
		'
		'txtBez
		'
		Me.txtBez.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.txtBez.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.txtBez.FireEnterEvent = False
		Me.txtBez.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.txtBez.Location = New System.Drawing.Point(158, 116)
		Me.txtBez.Name = "txtBez"
		Me.txtBez.Size = New System.Drawing.Size(386, 22)
		Me.txtBez.TabIndex = 6
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label3.Location = New System.Drawing.Point(20, 118)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(96, 16)
		Me.Label3.TabIndex = 5
		Me.Label3.Text = "Bezeichnung"
		'
		'frmKommEdit
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(600, 296)
		Me.Controls.Add(Me.txtBez)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.btnDel)
		Me.Controls.Add(Me.btnSave)
		Me.Controls.Add(Me.chkFree)
		Me.Controls.Add(Me.txtData)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.cmbType)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.CcTitleLable1)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
		Me.Name = "frmKommEdit"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "frmKommEdit"
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents cmbType As Weltenor.Common.Gui.ccQuavitoCombo
	Friend WithEvents Label2 As System.Windows.Forms.Label
	Friend WithEvents txtData As Weltenor.Common.Gui.ccQuavitoTextBox
	Friend WithEvents chkFree As Weltenor.Common.Gui.ccQuavitoCheck
	Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton
	Friend WithEvents btnDel As Weltenor.Common.Gui.ccQuavitoButton
	Friend WithEvents btnCancel As Weltenor.Common.Gui.ccQuavitoButton
	Friend WithEvents txtBez As Weltenor.Common.Gui.ccQuavitoTextBox
	Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
