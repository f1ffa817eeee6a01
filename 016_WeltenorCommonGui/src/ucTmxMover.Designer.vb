<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucTmxMover
    Inherits System.Windows.Forms.UserControl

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
        Me.tmxBtnPrev = New Weltenor.Common.Gui.ccQuavitoButton
        Me.tmxBtnNext = New Weltenor.Common.Gui.ccQuavitoButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'tmxBtnPrev
        '
        Me.tmxBtnPrev.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnPrev.FireEnterEvent = False
        Me.tmxBtnPrev.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnPrev.Location = New System.Drawing.Point(15, 11)
        Me.tmxBtnPrev.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnPrev.Name = "tmxBtnPrev"
        Me.tmxBtnPrev.Size = New System.Drawing.Size(150, 41)
        Me.tmxBtnPrev.TabIndex = 2
        Me.tmxBtnPrev.Text = "Zurück"
        Me.tmxBtnPrev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.tmxBtnPrev.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Left
        Me.tmxBtnPrev.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Normal
        Me.tmxBtnPrev.QuavitoDrawFocusRect = True
        Me.tmxBtnPrev.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Normal
        Me.tmxBtnPrev.QuavitoIsMover = False
        Me.tmxBtnPrev.QuavitoWithShaddow = True
        '
        'tmxBtnNext
        '
        Me.tmxBtnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tmxBtnNext.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnNext.FireEnterEvent = False
        Me.tmxBtnNext.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.tmxBtnNext.Location = New System.Drawing.Point(830, 11)
        Me.tmxBtnNext.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnNext.Name = "tmxBtnNext"
        Me.tmxBtnNext.Size = New System.Drawing.Size(150, 41)
        Me.tmxBtnNext.TabIndex = 3
        Me.tmxBtnNext.Text = "Weiter"
        Me.tmxBtnNext.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.tmxBtnNext.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Right
        Me.tmxBtnNext.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Normal
        Me.tmxBtnNext.QuavitoDrawFocusRect = True
        Me.tmxBtnNext.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Normal
        Me.tmxBtnNext.QuavitoIsMover = False
        Me.tmxBtnNext.QuavitoWithShaddow = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(180, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(634, 58)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Label1"
        '
        'ucTmxMover
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tmxBtnNext)
        Me.Controls.Add(Me.tmxBtnPrev)
        Me.Name = "ucTmxMover"
        Me.Size = New System.Drawing.Size(997, 62)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmxBtnPrev As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents tmxBtnNext As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
