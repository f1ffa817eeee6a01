<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChngDrv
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
        Me.quavitoTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblvon = New System.Windows.Forms.Label
        Me.lblBis = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.lblKonz = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblKennz = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblDrvr = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.PersSel = New IxnoRio.ucPSel2a
        Me.btnOK = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnCancel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lblNewDrv = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblHint = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'quavitoTitle
        '
        Me.quavitoTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTitle.Location = New System.Drawing.Point(2, 0)
        Me.quavitoTitle.Name = "quavitoTitle"
        Me.quavitoTitle.Size = New System.Drawing.Size(556, 36)
        Me.quavitoTitle.TabIndex = 0
        Me.quavitoTitle.Text = "Fahrer einer Schicht ändern"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 53)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Schicht vom"
        '
        'lblvon
        '
        Me.lblvon.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblvon.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblvon.ForeColor = System.Drawing.Color.Silver
        Me.lblvon.Location = New System.Drawing.Point(114, 51)
        Me.lblvon.Name = "lblvon"
        Me.lblvon.Size = New System.Drawing.Size(146, 20)
        Me.lblvon.TabIndex = 23
        Me.lblvon.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblBis
        '
        Me.lblBis.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblBis.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBis.ForeColor = System.Drawing.Color.Silver
        Me.lblBis.Location = New System.Drawing.Point(383, 51)
        Me.lblBis.Name = "lblBis"
        Me.lblBis.Size = New System.Drawing.Size(146, 20)
        Me.lblBis.TabIndex = 25
        Me.lblBis.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(316, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(57, 16)
        Me.Label3.TabIndex = 24
        Me.Label3.Text = "bis zum"
        '
        'lblKonz
        '
        Me.lblKonz.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKonz.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKonz.ForeColor = System.Drawing.Color.Silver
        Me.lblKonz.Location = New System.Drawing.Point(383, 83)
        Me.lblKonz.Name = "lblKonz"
        Me.lblKonz.Size = New System.Drawing.Size(146, 20)
        Me.lblKonz.TabIndex = 29
        Me.lblKonz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(297, 85)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(80, 16)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Konzession"
        '
        'lblKennz
        '
        Me.lblKennz.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKennz.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKennz.ForeColor = System.Drawing.Color.Silver
        Me.lblKennz.Location = New System.Drawing.Point(114, 83)
        Me.lblKennz.Name = "lblKennz"
        Me.lblKennz.Size = New System.Drawing.Size(146, 20)
        Me.lblKennz.TabIndex = 27
        Me.lblKennz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(18, 85)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(91, 16)
        Me.Label6.TabIndex = 26
        Me.Label6.Text = "Kennzeichen"
        '
        'lblDrvr
        '
        Me.lblDrvr.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblDrvr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDrvr.ForeColor = System.Drawing.Color.Silver
        Me.lblDrvr.Location = New System.Drawing.Point(114, 116)
        Me.lblDrvr.Name = "lblDrvr"
        Me.lblDrvr.Size = New System.Drawing.Size(415, 20)
        Me.lblDrvr.TabIndex = 31
        Me.lblDrvr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(18, 118)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 16)
        Me.Label8.TabIndex = 30
        Me.Label8.Text = "Fahrer"
        '
        'PersSel
        '
        Me.PersSel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.PersSel.Location = New System.Drawing.Point(21, 185)
        Me.PersSel.Name = "PersSel"
        Me.PersSel.Size = New System.Drawing.Size(508, 362)
        Me.PersSel.TabIndex = 32
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.Enabled = False
        Me.btnOK.FireEnterEvent = False
        Me.btnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnOK.Location = New System.Drawing.Point(64, 564)
        Me.btnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(183, 42)
        Me.btnOK.TabIndex = 33
        Me.btnOK.Text = "Fahrer ändern"
        Me.btnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.cciNoArrow
        Me.btnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.cciOK
        Me.btnOK.QuavitoDrawFocusRect = True
        Me.btnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGuiCmdEvenClickExtern
        Me.btnOK.QuavitoIsMover = False
        Me.btnOK.QuavitoWithShaddow = True
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.FireEnterEvent = False
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnCancel.Location = New System.Drawing.Point(300, 564)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(183, 42)
        Me.btnCancel.TabIndex = 34
        Me.btnCancel.Text = "Abbruch"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.cciNoArrow
        Me.btnCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.cciCancel
        Me.btnCancel.QuavitoDrawFocusRect = True
        Me.btnCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGuiCmdEvenClickExtern
        Me.btnCancel.QuavitoIsMover = False
        Me.btnCancel.QuavitoWithShaddow = True
        '
        'lblNewDrv
        '
        Me.lblNewDrv.BackColor = System.Drawing.SystemColors.Info
        Me.lblNewDrv.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewDrv.ForeColor = System.Drawing.Color.Silver
        Me.lblNewDrv.Location = New System.Drawing.Point(114, 147)
        Me.lblNewDrv.Name = "lblNewDrv"
        Me.lblNewDrv.Size = New System.Drawing.Size(415, 20)
        Me.lblNewDrv.TabIndex = 36
        Me.lblNewDrv.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(18, 149)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(92, 16)
        Me.Label5.TabIndex = 35
        Me.Label5.Text = "Neuer Fahrer"
        '
        'lblHint
        '
        Me.lblHint.BackColor = System.Drawing.SystemColors.Info
        Me.lblHint.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHint.ForeColor = System.Drawing.Color.Silver
        Me.lblHint.Location = New System.Drawing.Point(27, 609)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(502, 43)
        Me.lblHint.TabIndex = 37
        Me.lblHint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmChngDrv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(560, 670)
        Me.Controls.Add(Me.lblHint)
        Me.Controls.Add(Me.lblNewDrv)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.PersSel)
        Me.Controls.Add(Me.lblDrvr)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblKonz)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblKennz)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblBis)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblvon)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.quavitoTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmChngDrv"
        Me.Text = "frmChngDrv"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents quavitoTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblvon As System.Windows.Forms.Label
    Friend WithEvents lblBis As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblKonz As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblKennz As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblDrvr As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents PersSel As IxnoRio.ucPSel2a
    Friend WithEvents btnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnCancel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lblNewDrv As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblHint As System.Windows.Forms.Label

End Class
