<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucLohn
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.quavitoTabCont = New Weltenor.Common.Gui.ucTmxTabContainer
        Me.quavitoBtnCalc = New Weltenor.Common.Gui.ccQuavitoButton
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(17, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(217, 19)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Eingabe der Lohnabschläge"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoTabCont
        '
        Me.quavitoTabCont.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.quavitoTabCont.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoTabCont.CollapsedHeight = 30
        Me.quavitoTabCont.ExpandHeight = 150
        Me.quavitoTabCont.LabelWidth = 150
        Me.quavitoTabCont.Location = New System.Drawing.Point(4, 40)
        Me.quavitoTabCont.Margin = New System.Windows.Forms.Padding(4)
        Me.quavitoTabCont.Name = "quavitoTabCont"
        Me.quavitoTabCont.Size = New System.Drawing.Size(982, 523)
        Me.quavitoTabCont.TabIndex = 1
        '
        'quavitoBtnCalc
        '
        Me.quavitoBtnCalc.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoBtnCalc.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnCalc.FireEnterEvent = False
        Me.quavitoBtnCalc.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnCalc.Location = New System.Drawing.Point(825, 585)
        Me.quavitoBtnCalc.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnCalc.Name = "quavitoBtnCalc"
        Me.quavitoBtnCalc.Size = New System.Drawing.Size(150, 32)
        Me.quavitoBtnCalc.TabIndex = 2
        Me.quavitoBtnCalc.Text = "neu berechnen"
        Me.quavitoBtnCalc.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnCalc.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.quavitoBtnCalc.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Solid
        Me.quavitoBtnCalc.QuavitoDrawFocusRect = True
        Me.quavitoBtnCalc.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click_LeftUp
        Me.quavitoBtnCalc.QuavitoIsMover = False
        Me.quavitoBtnCalc.QuavitoWithShaddow = True
        '
        'ucLohn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.quavitoBtnCalc)
        Me.Controls.Add(Me.quavitoTabCont)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "ucLohn"
        Me.Size = New System.Drawing.Size(990, 620)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents quavitoTabCont As Weltenor.Common.Gui.ucTmxTabContainer
    Friend WithEvents quavitoBtnCalc As Weltenor.Common.Gui.ccQuavitoButton

End Class
