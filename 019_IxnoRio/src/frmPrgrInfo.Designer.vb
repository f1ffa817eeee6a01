<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPrgrInfo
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
        Me.lblMsg = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.quavitoDataSpeed = New Weltenor.Common.Gui.ucRangeDispl
        Me.Prg2 = New Weltenor.Common.Gui.UcQuavitoPrgBar
        Me.Prg1 = New Weltenor.Common.Gui.UcQuavitoPrgBar
        Me.btnCancel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.quavitoFormTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.Label2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblMsg
        '
        Me.lblMsg.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMsg.Location = New System.Drawing.Point(12, 51)
        Me.lblMsg.Name = "lblMsg"
        Me.lblMsg.Size = New System.Drawing.Size(376, 74)
        Me.lblMsg.TabIndex = 1
        Me.lblMsg.Text = "Label1"
        Me.lblMsg.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Location = New System.Drawing.Point(12, 212)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(122, 37)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Label1"
        Me.Label1.Visible = False
        '
        'quavitoDataSpeed
        '
        Me.quavitoDataSpeed.CurrentValue = 0
        Me.quavitoDataSpeed.EndColor = System.Drawing.Color.Green
        Me.quavitoDataSpeed.EndMiddle = 60
        Me.quavitoDataSpeed.EndSolidStart = 90
        Me.quavitoDataSpeed.Location = New System.Drawing.Point(12, 164)
        Me.quavitoDataSpeed.MaximumValue = 100
        Me.quavitoDataSpeed.MiddleColor = System.Drawing.Color.Yellow
        Me.quavitoDataSpeed.MinimumSize = New System.Drawing.Size(150, 40)
        Me.quavitoDataSpeed.MinimunValue = 0
        Me.quavitoDataSpeed.Name = "quavitoDataSpeed"
        Me.quavitoDataSpeed.Size = New System.Drawing.Size(378, 41)
        Me.quavitoDataSpeed.StartColor = System.Drawing.Color.Red
        Me.quavitoDataSpeed.StartMiddle = 40
        Me.quavitoDataSpeed.StartSolidEnd = 10
        Me.quavitoDataSpeed.TabIndex = 8
        Me.quavitoDataSpeed.Text = "UcRangeDispl1"
        Me.quavitoDataSpeed.Visible = False
        '
        'Prg2
        '
        Me.Prg2.CurrentValue = 0
        Me.Prg2.Location = New System.Drawing.Point(12, 164)
        Me.Prg2.MaximumValue = 100
        Me.Prg2.MinimumSize = New System.Drawing.Size(20, 10)
        Me.Prg2.MinimunValue = 0
        Me.Prg2.Name = "Prg2"
        Me.Prg2.Size = New System.Drawing.Size(376, 20)
        Me.Prg2.TabIndex = 6
        '
        'Prg1
        '
        Me.Prg1.CurrentValue = 0
        Me.Prg1.Location = New System.Drawing.Point(12, 138)
        Me.Prg1.MaximumValue = 100
        Me.Prg1.MinimumSize = New System.Drawing.Size(20, 10)
        Me.Prg1.MinimunValue = 0
        Me.Prg1.Name = "Prg1"
        Me.Prg1.Size = New System.Drawing.Size(376, 20)
        Me.Prg1.TabIndex = 5
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.FireEnterEvent = False
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnCancel.Location = New System.Drawing.Point(140, 212)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(116, 37)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Abbruch"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.MoveNone
        Me.btnCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.QuavitoQuit
        Me.btnCancel.QuavitoDrawFocusRect = True
        Me.btnCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoNoEvent
        Me.btnCancel.QuavitoIsMover = False
        Me.btnCancel.QuavitoWithShaddow = True
        '
        'quavitoFormTitle
        '
        Me.quavitoFormTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoFormTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoFormTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoFormTitle.Location = New System.Drawing.Point(2, 0)
        Me.quavitoFormTitle.Name = "quavitoFormTitle"
        Me.quavitoFormTitle.Size = New System.Drawing.Size(396, 36)
        Me.quavitoFormTitle.TabIndex = 0
        Me.quavitoFormTitle.Text = "Verarbeitungsfortschritt"
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(12, 250)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 20)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "Label2"
        Me.Label2.Visible = False
        '
        'frmPrgrInfo
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(400, 279)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.quavitoDataSpeed)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Prg2)
        Me.Controls.Add(Me.Prg1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.lblMsg)
        Me.Controls.Add(Me.quavitoFormTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmPrgrInfo"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmPrgrInfo"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoFormTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lblMsg As System.Windows.Forms.Label
    Friend WithEvents btnCancel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents Prg1 As Weltenor.Common.Gui.UcQuavitoPrgBar
    Friend WithEvents Prg2 As Weltenor.Common.Gui.UcQuavitoPrgBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents quavitoDataSpeed As Weltenor.Common.Gui.ucRangeDispl
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
