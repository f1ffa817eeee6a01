<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavitoMsg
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
        Me.lblMsg = New System.Windows.Forms.Label()
        Me.btn1 = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.btn2 = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.btn3 = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(158, 35)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(450, 299)
        Me.lblMsg.TabIndex = 0
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btn1
        '
        Me.btn1.BackColor = System.Drawing.SystemColors.Control
        Me.btn1.FireEnterEvent = False
        Me.btn1.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btn1.Location = New System.Drawing.Point(45, 364)
        Me.btn1.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btn1.Name = "btn1"
        Me.btn1.Size = New System.Drawing.Size(171, 42)
        Me.btn1.TabIndex = 1
        Me.btn1.Text = "CcQuavitoButton1"
        Me.btn1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn1.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btn1.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Normal
        Me.btn1.QuavitoDrawFocusRect = True
        Me.btn1.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Normal
        Me.btn1.QuavitoIsMover = False
        Me.btn1.QuavitoWithShaddow = True
        Me.btn1.Visible = False
        '
        'btn2
        '
        Me.btn2.BackColor = System.Drawing.SystemColors.Control
        Me.btn2.FireEnterEvent = False
        Me.btn2.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btn2.Location = New System.Drawing.Point(241, 364)
        Me.btn2.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btn2.Name = "btn2"
        Me.btn2.Size = New System.Drawing.Size(171, 42)
        Me.btn2.TabIndex = 2
        Me.btn2.Text = "CcQuavitoButton2"
        Me.btn2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn2.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btn2.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Normal
        Me.btn2.QuavitoDrawFocusRect = True
        Me.btn2.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Normal
        Me.btn2.QuavitoIsMover = False
        Me.btn2.QuavitoWithShaddow = True
        Me.btn2.Visible = False
        '
        'btn3
        '
        Me.btn3.BackColor = System.Drawing.SystemColors.Control
        Me.btn3.FireEnterEvent = False
        Me.btn3.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btn3.Location = New System.Drawing.Point(437, 364)
        Me.btn3.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btn3.Name = "btn3"
        Me.btn3.Size = New System.Drawing.Size(171, 42)
        Me.btn3.TabIndex = 3
        Me.btn3.Text = "CcQuavitoButton3"
        Me.btn3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btn3.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btn3.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Normal
        Me.btn3.QuavitoDrawFocusRect = True
        Me.btn3.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Normal
        Me.btn3.QuavitoIsMover = False
        Me.btn3.QuavitoWithShaddow = True
        Me.btn3.Visible = False
        '
        'ucQuavitoMsg
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.btn3)
        Me.Controls.Add(Me.btn2)
        Me.Controls.Add(Me.btn1)
        Me.Controls.Add(Me.lblMsg)
        Me.Name = "ucQuavitoMsg"
        Me.Size = New System.Drawing.Size(650, 409)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents btn1 As ccQuavitoButton
    Friend WithEvents btn2 As ccQuavitoButton
    Friend WithEvents btn3 As ccQuavitoButton

End Class
