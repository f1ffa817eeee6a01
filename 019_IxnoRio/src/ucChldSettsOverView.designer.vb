<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldSettsOverView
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
        Me.quavitoBtnOK = New Weltenor.Common.Gui.ccQuavitoButton
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Label1.Font = New System.Drawing.Font("Arial", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(12, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(598, 215)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        '
        'quavitoBtnOK
        '
        Me.quavitoBtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnOK.FireEnterEvent = False
        Me.quavitoBtnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnOK.Location = New System.Drawing.Point(357, 192)
        Me.quavitoBtnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnOK.Name = "quavitoBtnOK"
        Me.quavitoBtnOK.Size = New System.Drawing.Size(233, 39)
        Me.quavitoBtnOK.TabIndex = 1
        Me.quavitoBtnOK.Text = "Einstellungen speichern"
        Me.quavitoBtnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NoArrow
        Me.quavitoBtnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.OkButton
        Me.quavitoBtnOK.QuavitoDrawFocusRect = True
        Me.quavitoBtnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.EventDefault
        Me.quavitoBtnOK.QuavitoIsMover = False
        Me.quavitoBtnOK.QuavitoWithShaddow = True
        '
        'ucChldSettsOverView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.quavitoBtnOK)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChldSettsOverView"
        Me.Size = New System.Drawing.Size(620, 245)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents quavitoBtnOK As Weltenor.Common.Gui.ccQuavitoButton

End Class
