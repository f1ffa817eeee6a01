<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMsg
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
        Me.quavitoLblTitle = New Weltenor.Common.Gui.ccTitleLable()
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.quavitoBtnClose = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'quavitoLblTitle
        '
        Me.quavitoLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLblTitle.Location = New System.Drawing.Point(2, 0)
        Me.quavitoLblTitle.Name = "quavitoLblTitle"
        Me.quavitoLblTitle.Size = New System.Drawing.Size(596, 36)
        Me.quavitoLblTitle.TabIndex = 0
        Me.quavitoLblTitle.Text = "weltenor - Systemmitteilung"
        '
        'lblMsg
        '
        Me.lblMsg.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(111, 69)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(430, 233)
        Me.lblMsg.TabIndex = 1
        Me.lblMsg.Text = "Label1"
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoBtnClose
        '
        Me.quavitoBtnClose.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnClose.FireEnterEvent = False
        Me.quavitoBtnClose.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnClose.Location = New System.Drawing.Point(221, 319)
        Me.quavitoBtnClose.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnClose.Name = "quavitoBtnClose"
        Me.quavitoBtnClose.Size = New System.Drawing.Size(150, 37)
        Me.quavitoBtnClose.TabIndex = 2
        Me.quavitoBtnClose.Text = "Schliessen"
        Me.quavitoBtnClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnClose.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.cMoveNone
        Me.quavitoBtnClose.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.CCI_bt_Text
        Me.quavitoBtnClose.QuavitoDrawFocusRect = True
        Me.quavitoBtnClose.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.MouseClick
        Me.quavitoBtnClose.QuavitoIsMover = False
        Me.quavitoBtnClose.QuavitoWithShaddow = True
        '
        'frmMsg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(600, 368)
        Me.Controls.Add(Me.quavitoBtnClose)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.quavitoLblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmMsg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmMsg"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents quavitoBtnClose As Weltenor.Common.Gui.ccQuavitoButton
    Private WithEvents lblMsg As System.Windows.Forms.Label
End Class
