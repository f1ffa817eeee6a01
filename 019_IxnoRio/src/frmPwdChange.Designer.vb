<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPwdChange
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPwdChange))
        Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable
        Me.lblHint = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtPwd1 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtPwd2 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnCancel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.SuspendLayout()
        '
        'CcTitleLable1
        '
        Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcTitleLable1.Location = New System.Drawing.Point(2, 0)
        Me.CcTitleLable1.Name = "CcTitleLable1"
        Me.CcTitleLable1.Size = New System.Drawing.Size(446, 36)
        Me.CcTitleLable1.TabIndex = 0
        Me.CcTitleLable1.Text = "Neues Passwort eingeben"
        '
        'lblHint
        '
        Me.lblHint.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHint.Location = New System.Drawing.Point(12, 49)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(405, 104)
        Me.lblHint.TabIndex = 1
        Me.lblHint.Text = resources.GetString("lblHint.Text")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 175)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(108, 16)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Neues Passwort"
        '
        'txtPwd1
        '
        Me.txtPwd1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPwd1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPwd1.FireEnterEvent = False
        Me.txtPwd1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPwd1.Location = New System.Drawing.Point(178, 173)
        Me.txtPwd1.Name = "txtPwd1"
        Me.txtPwd1.Size = New System.Drawing.Size(231, 22)
        Me.txtPwd1.TabIndex = 3
        Me.txtPwd1.UseSystemPasswordChar = True
        '
        'txtPwd2
        '
        Me.txtPwd2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPwd2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPwd2.FireEnterEvent = False
        Me.txtPwd2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPwd2.Location = New System.Drawing.Point(178, 201)
        Me.txtPwd2.Name = "txtPwd2"
        Me.txtPwd2.Size = New System.Drawing.Size(231, 22)
        Me.txtPwd2.TabIndex = 5
        Me.txtPwd2.UseSystemPasswordChar = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(19, 203)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(153, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Passwortwiederholung"
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.FireEnterEvent = False
        Me.btnSave.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnSave.Location = New System.Drawing.Point(22, 242)
        Me.btnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(184, 37)
        Me.btnSave.TabIndex = 6
        Me.btnSave.Text = "Passwort speichern"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.ctmxcmaNone
        Me.btnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.tmxcbtNormal
        Me.btnSave.QuavitoDrawFocusRect = True
        Me.btnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.tmxetmxOnMouseClick
        Me.btnSave.QuavitoIsMover = False
        Me.btnSave.QuavitoWithShaddow = True
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.FireEnterEvent = False
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnCancel.Location = New System.Drawing.Point(259, 242)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(150, 37)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.ctmxcmaNone
        Me.btnCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.tmxcbtAbort
        Me.btnCancel.QuavitoDrawFocusRect = True
        Me.btnCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.tmxetmxOnMouseClick
        Me.btnCancel.QuavitoIsMover = False
        Me.btnCancel.QuavitoWithShaddow = True
        '
        'frmPwdChange
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(450, 300)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.txtPwd2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtPwd1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblHint)
        Me.Controls.Add(Me.CcTitleLable1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmPwdChange"
        Me.ShowInTaskbar = False
        Me.Text = "frmPwdChange"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lblHint As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtPwd1 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtPwd2 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnCancel As Weltenor.Common.Gui.ccQuavitoButton
End Class
