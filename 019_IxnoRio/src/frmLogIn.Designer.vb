<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogIn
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogIn))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtCltId = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtUsrNme = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtPwd = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.BtnLogIn = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnCancel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable
        Me.btnExtend = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lstYear = New Weltenor.Common.Gui.ccQuavitoList
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(18, 74)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(142, 19)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Kundennummer"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.Control
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(18, 101)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(142, 19)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "Benutzername"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.SystemColors.Control
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(18, 130)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(142, 19)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Passwort"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtCltId
        '
        Me.txtCltId.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtCltId.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtCltId.FireEnterEvent = False
        Me.txtCltId.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtCltId.Location = New System.Drawing.Point(166, 73)
        Me.txtCltId.Name = "txtCltId"
        Me.txtCltId.Size = New System.Drawing.Size(204, 22)
        Me.txtCltId.TabIndex = 2
        '
        'txtUsrNme
        '
        Me.txtUsrNme.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtUsrNme.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUsrNme.FireEnterEvent = False
        Me.txtUsrNme.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUsrNme.Location = New System.Drawing.Point(166, 101)
        Me.txtUsrNme.Name = "txtUsrNme"
        Me.txtUsrNme.Size = New System.Drawing.Size(204, 22)
        Me.txtUsrNme.TabIndex = 4
        '
        'txtPwd
        '
        Me.txtPwd.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPwd.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPwd.FireEnterEvent = False
        Me.txtPwd.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPwd.Location = New System.Drawing.Point(166, 129)
        Me.txtPwd.Name = "txtPwd"
        Me.txtPwd.Size = New System.Drawing.Size(204, 22)
        Me.txtPwd.TabIndex = 6
        Me.txtPwd.UseSystemPasswordChar = True
        '
        'BtnLogIn
        '
        Me.BtnLogIn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnLogIn.BackColor = System.Drawing.SystemColors.Control
        Me.BtnLogIn.FireEnterEvent = False
        Me.BtnLogIn.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.BtnLogIn.Location = New System.Drawing.Point(39, 375)
        Me.BtnLogIn.MinimumSize = New System.Drawing.Size(24, 24)
        Me.BtnLogIn.Name = "BtnLogIn"
        Me.BtnLogIn.Size = New System.Drawing.Size(172, 49)
        Me.BtnLogIn.TabIndex = 8
        Me.BtnLogIn.Text = "Anmelden"
        Me.BtnLogIn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.BtnLogIn.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.BtnLogIn.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoCciButtonDfltOK
        Me.BtnLogIn.QuavitoDrawFocusRect = True
        Me.BtnLogIn.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoGuiLastTag
        Me.BtnLogIn.QuavitoIsMover = False
        Me.BtnLogIn.QuavitoWithShaddow = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.FireEnterEvent = False
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnCancel.Location = New System.Drawing.Point(217, 375)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(164, 49)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoCciButtonDfltCancel
        Me.btnCancel.QuavitoDrawFocusRect = True
        Me.btnCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoGuiLastTag
        Me.btnCancel.QuavitoIsMover = False
        Me.btnCancel.QuavitoWithShaddow = True
        '
        'CcTitleLable1
        '
        Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcTitleLable1.Location = New System.Drawing.Point(2, 0)
        Me.CcTitleLable1.Name = "CcTitleLable1"
        Me.CcTitleLable1.Size = New System.Drawing.Size(623, 36)
        Me.CcTitleLable1.TabIndex = 0
        Me.CcTitleLable1.Text = "Anmeldung am Weltenor-Server"
        '
        'btnExtend
        '
        Me.btnExtend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnExtend.BackColor = System.Drawing.SystemColors.Control
        Me.btnExtend.FireEnterEvent = False
        Me.btnExtend.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnExtend.Location = New System.Drawing.Point(387, 375)
        Me.btnExtend.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnExtend.Name = "btnExtend"
        Me.btnExtend.Size = New System.Drawing.Size(164, 49)
        Me.btnExtend.TabIndex = 11
        Me.btnExtend.Text = "mehr ..."
        Me.btnExtend.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnExtend.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.VDown
        Me.btnExtend.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoCciButtonMover
        Me.btnExtend.QuavitoDrawFocusRect = True
        Me.btnExtend.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoGuiLastTag
        Me.btnExtend.QuavitoIsMover = False
        Me.btnExtend.QuavitoWithShaddow = True
        '
        'lstYear
        '
        Me.lstYear.ColumnSpace = 15
        Me.lstYear.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lstYear.DisplayFromIndex = -1
        Me.lstYear.EnterIsDblClick = True
        Me.lstYear.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lstYear.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lstYear.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lstYear.ImageList = Nothing
        Me.lstYear.ItemHeight = 20
        Me.lstYear.Location = New System.Drawing.Point(166, 157)
        Me.lstYear.MinimumSize = New System.Drawing.Size(150, 120)
        Me.lstYear.Name = "lstYear"
        Me.lstYear.SearchCaseSensitive = False
        Me.lstYear.SearchHeader = Nothing
        Me.lstYear.SearchWrap = True
        Me.lstYear.SelectedIndex = -1
        Me.lstYear.SelectedRow = Nothing
        Me.lstYear.Size = New System.Drawing.Size(300, 184)
        Me.lstYear.TabIndex = 7
        Me.lstYear.Text = "Bearbeitungsjahr"
        Me.lstYear.UseFooter = True
        Me.lstYear.UseHeader = True
        Me.lstYear.UseTitle = True
        Me.lstYear.WithMouseHover = True
        '
        'frmLogIn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(627, 436)
        Me.Controls.Add(Me.lstYear)
        Me.Controls.Add(Me.btnExtend)
        Me.Controls.Add(Me.CcTitleLable1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.BtnLogIn)
        Me.Controls.Add(Me.txtPwd)
        Me.Controls.Add(Me.txtUsrNme)
        Me.Controls.Add(Me.txtCltId)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmLogIn"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Anmeldung am weltenor-Server"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtCltId As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtUsrNme As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtPwd As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents BtnLogIn As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnCancel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents btnExtend As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lstYear As Weltenor.Common.Gui.ccQuavitoList
End Class
