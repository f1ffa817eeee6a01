<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBkAddInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblSht = New System.Windows.Forms.Label()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblEnde = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblLang = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lblPreis = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable()
        Me.tmxBtnClose = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(43, 72)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(124, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Schicht vom:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSht
        '
        Me.lblSht.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblSht.Location = New System.Drawing.Point(175, 72)
        Me.lblSht.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblSht.Name = "lblSht"
        Me.lblSht.Size = New System.Drawing.Size(126, 23)
        Me.lblSht.TabIndex = 1
        Me.lblSht.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStart
        '
        Me.lblStart.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblStart.Location = New System.Drawing.Point(175, 105)
        Me.lblStart.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(126, 23)
        Me.lblStart.TabIndex = 3
        Me.lblStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(46, 105)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(121, 23)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Fahrtbeginn:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEnde
        '
        Me.lblEnde.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblEnde.Location = New System.Drawing.Point(175, 137)
        Me.lblEnde.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblEnde.Name = "lblEnde"
        Me.lblEnde.Size = New System.Drawing.Size(126, 23)
        Me.lblEnde.TabIndex = 5
        Me.lblEnde.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(46, 137)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(121, 23)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "Fahrtende:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblLang
        '
        Me.lblLang.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblLang.Location = New System.Drawing.Point(175, 169)
        Me.lblLang.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblLang.Name = "lblLang"
        Me.lblLang.Size = New System.Drawing.Size(126, 23)
        Me.lblLang.TabIndex = 7
        Me.lblLang.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.ForeColor = System.Drawing.Color.Black
        Me.Label8.Location = New System.Drawing.Point(46, 169)
        Me.Label8.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(121, 23)
        Me.Label8.TabIndex = 6
        Me.Label8.Text = "Fahrlänge:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblPreis
        '
        Me.lblPreis.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblPreis.Location = New System.Drawing.Point(175, 201)
        Me.lblPreis.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblPreis.Name = "lblPreis"
        Me.lblPreis.Size = New System.Drawing.Size(126, 23)
        Me.lblPreis.TabIndex = 9
        Me.lblPreis.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(46, 201)
        Me.Label10.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(121, 23)
        Me.Label10.TabIndex = 8
        Me.Label10.Text = "Fahrpreis:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CcTitleLable1
        '
        Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcTitleLable1.Location = New System.Drawing.Point(0, 0)
        Me.CcTitleLable1.Name = "CcTitleLable1"
        Me.CcTitleLable1.Size = New System.Drawing.Size(360, 40)
        Me.CcTitleLable1.TabIndex = 11
        Me.CcTitleLable1.Text = "Fahrtinformationen zur Buchung"
        '
        'tmxBtnClose
        '
        Me.tmxBtnClose.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnClose.FireEnterEvent = False
        Me.tmxBtnClose.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnClose.Location = New System.Drawing.Point(99, 242)
        Me.tmxBtnClose.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnClose.Name = "tmxBtnClose"
        Me.tmxBtnClose.Size = New System.Drawing.Size(150, 37)
        Me.tmxBtnClose.TabIndex = 12
        Me.tmxBtnClose.Text = "Schliessen"
        Me.tmxBtnClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnClose.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.toNone
        Me.tmxBtnClose.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.tOK
        Me.tmxBtnClose.QuavitoDrawFocusRect = True
        Me.tmxBtnClose.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.CommonUser
        Me.tmxBtnClose.QuavitoIsMover = False
        Me.tmxBtnClose.QuavitoWithShaddow = True
        '
        'frmBkAddInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(360, 300)
        Me.Controls.Add(Me.tmxBtnClose)
        Me.Controls.Add(Me.CcTitleLable1)
        Me.Controls.Add(Me.lblPreis)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.lblLang)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.lblEnde)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblStart)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblSht)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Silver
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "frmBkAddInfo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Buchungszusatzinfo"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblSht As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblEnde As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblLang As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lblPreis As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents tmxBtnClose As Weltenor.Common.Gui.ccQuavitoButton
End Class
