<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShiftRepair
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
        Me.ccTitel = New Weltenor.Common.Gui.ccTitleLable
        Me.ShftRep = New IxnoRio.ucShiftRepS
        Me.quavitoBtnNext = New Weltenor.Common.Gui.ccQuavitoButton
        Me.quavitoBtnPrev = New Weltenor.Common.Gui.ccQuavitoButton
        Me.quavitoBtnOk = New Weltenor.Common.Gui.ccQuavitoButton
        Me.quavitoBtnClose = New Weltenor.Common.Gui.ccQuavitoButton
        Me.SuspendLayout()
        '
        'ccTitel
        '
        Me.ccTitel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ccTitel.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.ccTitel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ccTitel.Location = New System.Drawing.Point(2, 0)
        Me.ccTitel.Name = "ccTitel"
        Me.ccTitel.Size = New System.Drawing.Size(996, 36)
        Me.ccTitel.TabIndex = 0
        Me.ccTitel.Text = "Schichtreparatur"
        '
        'ShftRep
        '
        Me.ShftRep.Location = New System.Drawing.Point(10, 68)
        Me.ShftRep.Name = "ShftRep"
        Me.ShftRep.Size = New System.Drawing.Size(981, 154)
        Me.ShftRep.TabIndex = 1
        '
        'quavitoBtnNext
        '
        Me.quavitoBtnNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoBtnNext.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnNext.FireEnterEvent = False
        Me.quavitoBtnNext.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnNext.Location = New System.Drawing.Point(792, 252)
        Me.quavitoBtnNext.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnNext.Name = "quavitoBtnNext"
        Me.quavitoBtnNext.Size = New System.Drawing.Size(196, 36)
        Me.quavitoBtnNext.TabIndex = 56
        Me.quavitoBtnNext.Text = "Nächste Schicht"
        Me.quavitoBtnNext.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.quavitoBtnNext.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.ArrowRight
        Me.quavitoBtnNext.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.MainButtonClose
        Me.quavitoBtnNext.QuavitoDrawFocusRect = True
        Me.quavitoBtnNext.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoOk
        Me.quavitoBtnNext.QuavitoIsMover = False
        Me.quavitoBtnNext.QuavitoWithShaddow = True
        '
        'quavitoBtnPrev
        '
        Me.quavitoBtnPrev.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.quavitoBtnPrev.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnPrev.FireEnterEvent = False
        Me.quavitoBtnPrev.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnPrev.Location = New System.Drawing.Point(12, 252)
        Me.quavitoBtnPrev.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnPrev.Name = "quavitoBtnPrev"
        Me.quavitoBtnPrev.Size = New System.Drawing.Size(202, 36)
        Me.quavitoBtnPrev.TabIndex = 55
        Me.quavitoBtnPrev.Text = "Vorherige Schicht"
        Me.quavitoBtnPrev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.quavitoBtnPrev.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.ArrowLeft
        Me.quavitoBtnPrev.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.MainButtonClose
        Me.quavitoBtnPrev.QuavitoDrawFocusRect = True
        Me.quavitoBtnPrev.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoOk
        Me.quavitoBtnPrev.QuavitoIsMover = False
        Me.quavitoBtnPrev.QuavitoWithShaddow = True
        '
        'quavitoBtnOk
        '
        Me.quavitoBtnOk.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnOk.FireEnterEvent = False
        Me.quavitoBtnOk.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnOk.Location = New System.Drawing.Point(267, 244)
        Me.quavitoBtnOk.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnOk.Name = "quavitoBtnOk"
        Me.quavitoBtnOk.Size = New System.Drawing.Size(150, 44)
        Me.quavitoBtnOk.TabIndex = 57
        Me.quavitoBtnOk.Text = "Übernehmen"
        Me.quavitoBtnOk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnOk.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NONE
        Me.quavitoBtnOk.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.MainButtonOk
        Me.quavitoBtnOk.QuavitoDrawFocusRect = True
        Me.quavitoBtnOk.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoOk
        Me.quavitoBtnOk.QuavitoIsMover = False
        Me.quavitoBtnOk.QuavitoWithShaddow = True
        '
        'quavitoBtnClose
        '
        Me.quavitoBtnClose.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnClose.FireEnterEvent = False
        Me.quavitoBtnClose.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnClose.Location = New System.Drawing.Point(547, 244)
        Me.quavitoBtnClose.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnClose.Name = "quavitoBtnClose"
        Me.quavitoBtnClose.Size = New System.Drawing.Size(150, 44)
        Me.quavitoBtnClose.TabIndex = 58
        Me.quavitoBtnClose.Text = "Schließen"
        Me.quavitoBtnClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnClose.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NONE
        Me.quavitoBtnClose.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.MainButtonClose
        Me.quavitoBtnClose.QuavitoDrawFocusRect = True
        Me.quavitoBtnClose.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoOk
        Me.quavitoBtnClose.QuavitoIsMover = False
        Me.quavitoBtnClose.QuavitoWithShaddow = True
        '
        'frmShiftRepair
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 300)
        Me.Controls.Add(Me.quavitoBtnClose)
        Me.Controls.Add(Me.quavitoBtnOk)
        Me.Controls.Add(Me.quavitoBtnNext)
        Me.Controls.Add(Me.quavitoBtnPrev)
        Me.Controls.Add(Me.ShftRep)
        Me.Controls.Add(Me.ccTitel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "frmShiftRepair"
        Me.ShowInTaskbar = False
        Me.Text = "frmShiftRepair"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ccTitel As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents ShftRep As IxnoRio.ucShiftRepS
    Friend WithEvents quavitoBtnNext As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnPrev As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnOk As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnClose As Weltenor.Common.Gui.ccQuavitoButton

End Class
