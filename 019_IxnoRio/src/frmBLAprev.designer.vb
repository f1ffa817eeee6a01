<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBLAprev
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
        Me.txtPrev = New System.Windows.Forms.TextBox()
        Me.btnSavePdf = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.btnBack = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoLblTitle = New Weltenor.Common.Gui.ccTitleLable()
        Me.SuspendLayout()
        '
        'txtPrev
        '
        Me.txtPrev.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrev.Location = New System.Drawing.Point(21, 54)
        Me.txtPrev.MaxLength = 131072
        Me.txtPrev.Multiline = True
        Me.txtPrev.Name = "txtPrev"
        Me.txtPrev.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtPrev.Size = New System.Drawing.Size(1055, 506)
        Me.txtPrev.TabIndex = 2
        Me.txtPrev.WordWrap = False
        '
        'btnSavePdf
        '
        Me.btnSavePdf.BackColor = System.Drawing.SystemColors.Control
        Me.btnSavePdf.FireEnterEvent = False
        Me.btnSavePdf.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnSavePdf.Location = New System.Drawing.Point(673, 580)
        Me.btnSavePdf.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnSavePdf.Name = "btnSavePdf"
        Me.btnSavePdf.Size = New System.Drawing.Size(261, 48)
        Me.btnSavePdf.TabIndex = 5
        Me.btnSavePdf.Text = "Speichern und PDF-Ausgabe"
        Me.btnSavePdf.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSavePdf.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.tmaNone
        Me.btnSavePdf.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.tctImgChk
        Me.btnSavePdf.QuavitoDrawFocusRect = True
        Me.btnSavePdf.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.tctNone
        Me.btnSavePdf.QuavitoIsMover = False
        Me.btnSavePdf.QuavitoWithShaddow = True
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.FireEnterEvent = False
        Me.btnSave.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnSave.Location = New System.Drawing.Point(439, 580)
        Me.btnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(204, 48)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Speichern"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.tmaNone
        Me.btnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.tctImgChk
        Me.btnSave.QuavitoDrawFocusRect = True
        Me.btnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.tctNone
        Me.btnSave.QuavitoIsMover = False
        Me.btnSave.QuavitoWithShaddow = True
        '
        'btnBack
        '
        Me.btnBack.BackColor = System.Drawing.SystemColors.Control
        Me.btnBack.FireEnterEvent = False
        Me.btnBack.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnBack.Location = New System.Drawing.Point(167, 580)
        Me.btnBack.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(242, 48)
        Me.btnBack.TabIndex = 3
        Me.btnBack.Text = "Zurück (ohne speichern)"
        Me.btnBack.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnBack.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.tmaNone
        Me.btnBack.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.tctImgBack
        Me.btnBack.QuavitoDrawFocusRect = True
        Me.btnBack.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.tctNone
        Me.btnBack.QuavitoIsMover = False
        Me.btnBack.QuavitoWithShaddow = True
        '
        'quavitoLblTitle
        '
        Me.quavitoLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLblTitle.Location = New System.Drawing.Point(2, 2)
        Me.quavitoLblTitle.Name = "quavitoLblTitle"
        Me.quavitoLblTitle.Size = New System.Drawing.Size(1096, 36)
        Me.quavitoLblTitle.TabIndex = 1
        Me.quavitoLblTitle.Text = "weltenor - Bruttolohn-Vorschau"
        '
        'frmBLAprev
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1100, 640)
        Me.Controls.Add(Me.btnSavePdf)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnBack)
        Me.Controls.Add(Me.txtPrev)
        Me.Controls.Add(Me.quavitoLblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmBLAprev"
        Me.Text = "frmBLAprev"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents quavitoLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents txtPrev As System.Windows.Forms.TextBox
    Friend WithEvents btnBack As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnSavePdf As Weltenor.Common.Gui.ccQuavitoButton
End Class
