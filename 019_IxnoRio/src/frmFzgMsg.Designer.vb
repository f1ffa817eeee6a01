<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFzgMsg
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
        Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable
        Me.txtMsg = New System.Windows.Forms.TextBox
        Me.btnOK = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnClose = New Weltenor.Common.Gui.ccQuavitoButton
        Me.SuspendLayout()
        '
        'CcTitleLable1
        '
        Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcTitleLable1.Location = New System.Drawing.Point(2, 0)
        Me.CcTitleLable1.Name = "CcTitleLable1"
        Me.CcTitleLable1.Size = New System.Drawing.Size(796, 36)
        Me.CcTitleLable1.TabIndex = 0
        Me.CcTitleLable1.Text = "Fahrzeug-Meldung des Obverio-Systems"
        '
        'txtMsg
        '
        Me.txtMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtMsg.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtMsg.Location = New System.Drawing.Point(11, 48)
        Me.txtMsg.Multiline = True
        Me.txtMsg.Name = "txtMsg"
        Me.txtMsg.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtMsg.Size = New System.Drawing.Size(777, 403)
        Me.txtMsg.TabIndex = 1
        Me.txtMsg.WordWrap = False
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.FireEnterEvent = False
        Me.btnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnOK.Location = New System.Drawing.Point(28, 457)
        Me.btnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(215, 49)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "Meldung bestätigen"
        Me.btnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.BtnStandard
        Me.btnOK.QuavitoDrawFocusRect = True
        Me.btnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoSingleClick
        Me.btnOK.QuavitoIsMover = False
        Me.btnOK.QuavitoWithShaddow = True
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.SystemColors.Control
        Me.btnClose.FireEnterEvent = False
        Me.btnClose.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnClose.Location = New System.Drawing.Point(541, 457)
        Me.btnClose.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(215, 49)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Fenster schließen"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnClose.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnClose.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.BtnEsc
        Me.btnClose.QuavitoDrawFocusRect = True
        Me.btnClose.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoSingleClick
        Me.btnClose.QuavitoIsMover = False
        Me.btnClose.QuavitoWithShaddow = True
        '
        'frmFzgMsg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 530)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.txtMsg)
        Me.Controls.Add(Me.CcTitleLable1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmFzgMsg"
        Me.Text = "frmFzgMsg"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents txtMsg As System.Windows.Forms.TextBox
    Friend WithEvents btnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnClose As Weltenor.Common.Gui.ccQuavitoButton
End Class
