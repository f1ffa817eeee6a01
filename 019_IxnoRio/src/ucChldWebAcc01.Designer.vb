Imports Weltenor.Common.Gui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldWebAcc01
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtUsrNme = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtPwd = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.chkPwdChge = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtDteUpTo = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.chkUsrLock = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblPersNme = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 75)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(206, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Benutzername (Anmeldename)"
        '
        'txtUsrNme
        '
        Me.txtUsrNme.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtUsrNme.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUsrNme.FireEnterEvent = False
        Me.txtUsrNme.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUsrNme.Location = New System.Drawing.Point(231, 73)
        Me.txtUsrNme.Name = "txtUsrNme"
        Me.txtUsrNme.Size = New System.Drawing.Size(361, 22)
        Me.txtUsrNme.TabIndex = 1
        '
        'txtPwd
        '
        Me.txtPwd.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPwd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPwd.FireEnterEvent = False
        Me.txtPwd.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPwd.Location = New System.Drawing.Point(231, 101)
        Me.txtPwd.Name = "txtPwd"
        Me.txtPwd.Size = New System.Drawing.Size(361, 22)
        Me.txtPwd.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(19, 103)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Paßwort"
        '
        'chkPwdChge
        '
        Me.chkPwdChge.BackColor = System.Drawing.SystemColors.Control
        Me.chkPwdChge.Checked = False
        Me.chkPwdChge.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkPwdChge.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkPwdChge.Location = New System.Drawing.Point(22, 168)
        Me.chkPwdChge.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkPwdChge.Name = "chkPwdChge"
        Me.chkPwdChge.Size = New System.Drawing.Size(229, 16)
        Me.chkPwdChge.TabIndex = 4
        Me.chkPwdChge.Text = "Paßwort muß geändert werden"
        Me.chkPwdChge.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.chkPwdChge.Visible = False
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(19, 131)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(137, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Paßwort läuft ab am"
        Me.Label3.Visible = False
        '
        'txtDteUpTo
        '
        Me.txtDteUpTo.AllowEmpty = True
        Me.txtDteUpTo.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDteUpTo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDteUpTo.EmptyDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteUpTo.EmptyIsNow = False
        Me.txtDteUpTo.FireEnterEvent = False
        Me.txtDteUpTo.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDteUpTo.Format = "dd/MM/yyyy"
        Me.txtDteUpTo.HandleTabInternal = False
        Me.txtDteUpTo.IgnoreInpErrors = False
        Me.txtDteUpTo.Location = New System.Drawing.Point(231, 129)
        Me.txtDteUpTo.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteUpTo.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtDteUpTo.Name = "txtDteUpTo"
        Me.txtDteUpTo.ShowWarning = True
        Me.txtDteUpTo.Size = New System.Drawing.Size(100, 22)
        Me.txtDteUpTo.TabIndex = 6
        Me.txtDteUpTo.Value = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteUpTo.Visible = False
        Me.txtDteUpTo.WorkYear = 2015
        '
        'chkUsrLock
        '
        Me.chkUsrLock.BackColor = System.Drawing.SystemColors.Control
        Me.chkUsrLock.Checked = False
        Me.chkUsrLock.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkUsrLock.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.chkUsrLock.Location = New System.Drawing.Point(22, 204)
        Me.chkUsrLock.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkUsrLock.Name = "chkUsrLock"
        Me.chkUsrLock.Size = New System.Drawing.Size(252, 16)
        Me.chkUsrLock.TabIndex = 7
        Me.chkUsrLock.Text = "Benutzer vorübergehend gesperrt"
        Me.chkUsrLock.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.FireEnterEvent = False
        Me.btnSave.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnSave.Location = New System.Drawing.Point(188, 248)
        Me.btnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(203, 46)
        Me.btnSave.TabIndex = 8
        Me.btnSave.Text = "Eingaben speichern"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSave.QuavitoArrowMode = ccQuavitoButton.QuavitoCciMoveArrow.Down
        Me.btnSave.QuavitoButtonType = QuavitoCciButtonTypes.CloseButton
        Me.btnSave.QuavitoDrawFocusRect = True
        Me.btnSave.QuavitoEventOnClick = QuavitoGuiCommonEventTypes.None
        Me.btnSave.QuavitoIsMover = False
        Me.btnSave.QuavitoWithShaddow = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(19, 30)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Fahrer:"
        '
        'lblPersNme
        '
        Me.lblPersNme.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblPersNme.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPersNme.Location = New System.Drawing.Point(231, 27)
        Me.lblPersNme.Name = "lblPersNme"
        Me.lblPersNme.Size = New System.Drawing.Size(361, 23)
        Me.lblPersNme.TabIndex = 10
        Me.lblPersNme.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucChldWebAcc01
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblPersNme)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.chkUsrLock)
        Me.Controls.Add(Me.txtDteUpTo)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkPwdChge)
        Me.Controls.Add(Me.txtPwd)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtUsrNme)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChldWebAcc01"
        Me.Size = New System.Drawing.Size(630, 535)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtUsrNme As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtPwd As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkPwdChge As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtDteUpTo As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents chkUsrLock As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblPersNme As System.Windows.Forms.Label

End Class
