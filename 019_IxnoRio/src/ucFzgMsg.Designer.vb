<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFzgMsg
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
        Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable()
        Me.lblType = New System.Windows.Forms.Label()
        Me.btnShow = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.picState = New System.Windows.Forms.PictureBox()
        CType(Me.picState, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'CcTitleLable1
        '
        Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcTitleLable1.Location = New System.Drawing.Point(2, 0)
        Me.CcTitleLable1.Name = "CcTitleLable1"
        Me.CcTitleLable1.Size = New System.Drawing.Size(496, 28)
        Me.CcTitleLable1.TabIndex = 0
        Me.CcTitleLable1.Text = "Fahrzeugmitteilung"
        '
        'lblType
        '
        Me.lblType.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblType.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblType.Location = New System.Drawing.Point(69, 44)
        Me.lblType.Name = "lblType"
        Me.lblType.Size = New System.Drawing.Size(417, 48)
        Me.lblType.TabIndex = 2
        Me.lblType.Text = "Label1"
        Me.lblType.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnShow
        '
        Me.btnShow.BackColor = System.Drawing.SystemColors.Control
        Me.btnShow.FireEnterEvent = False
        Me.btnShow.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnShow.Location = New System.Drawing.Point(108, 105)
        Me.btnShow.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnShow.Name = "btnShow"
        Me.btnShow.Size = New System.Drawing.Size(276, 42)
        Me.btnShow.TabIndex = 3
        Me.btnShow.Text = "Meldung komplett anzeigen"
        Me.btnShow.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnShow.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnShow.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.QuickLaunchAppButton
        Me.btnShow.QuavitoDrawFocusRect = True
        Me.btnShow.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoLeftMouseUp
        Me.btnShow.QuavitoIsMover = False
        Me.btnShow.QuavitoWithShaddow = True
        '
        'picState
        '
        Me.picState.Location = New System.Drawing.Point(15, 44)
        Me.picState.Name = "picState"
        Me.picState.Size = New System.Drawing.Size(48, 48)
        Me.picState.TabIndex = 1
        Me.picState.TabStop = False
        '
        'ucFzgMsg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnShow)
        Me.Controls.Add(Me.lblType)
        Me.Controls.Add(Me.picState)
        Me.Controls.Add(Me.CcTitleLable1)
        Me.Name = "ucFzgMsg"
        Me.Size = New System.Drawing.Size(500, 160)
        CType(Me.picState, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents picState As System.Windows.Forms.PictureBox
    Friend WithEvents lblType As System.Windows.Forms.Label
    Friend WithEvents btnShow As Weltenor.Common.Gui.ccQuavitoButton

End Class
