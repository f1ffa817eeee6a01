<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaExchge
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.components = New System.ComponentModel.Container()
        Me.LvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.quavitoBtnOK = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.cmsLvwSel = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiNo = New System.Windows.Forms.ToolStripMenuItem()
        Me.tsmiInv = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsLvwSel.SuspendLayout()
        Me.SuspendLayout()
        '
        'LvwSel
        '
        Me.LvwSel.ColumnSpace = 15
        Me.LvwSel.ContextMenuStrip = Me.cmsLvwSel
        Me.LvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.LvwSel.EnterIsDblClick = True
        Me.LvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.LvwSel.ImageList = Nothing
        Me.LvwSel.ItemHeight = 20
        Me.LvwSel.Location = New System.Drawing.Point(14, 15)
        Me.LvwSel.MinimumSize = New System.Drawing.Size(150, 120)
        Me.LvwSel.Name = "LvwSel"
        Me.LvwSel.SearchCaseSensitive = False
        Me.LvwSel.SearchHeader = Nothing
        Me.LvwSel.SearchWrap = True
        Me.LvwSel.SelectedIndex = -1
        Me.LvwSel.SelectedRow = Nothing
        Me.LvwSel.Size = New System.Drawing.Size(580, 344)
        Me.LvwSel.TabIndex = 2
        Me.LvwSel.Text = "übertragbare Schichtabrechnungen"
        Me.LvwSel.UseFooter = True
        Me.LvwSel.UseHeader = True
        Me.LvwSel.UseTitle = True
        Me.LvwSel.WithMouseHover = True
        '
        'quavitoBtnOK
        '
        Me.quavitoBtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnOK.FireEnterEvent = False
        Me.quavitoBtnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnOK.Location = New System.Drawing.Point(444, 366)
        Me.quavitoBtnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnOK.Name = "quavitoBtnOK"
        Me.quavitoBtnOK.Size = New System.Drawing.Size(150, 40)
        Me.quavitoBtnOK.TabIndex = 1
        Me.quavitoBtnOK.Text = "Übertragen"
        Me.quavitoBtnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NoArrow
        Me.quavitoBtnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.SelectionButton
        Me.quavitoBtnOK.QuavitoDrawFocusRect = True
        Me.quavitoBtnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoEvntKeyUp
        Me.quavitoBtnOK.QuavitoIsMover = False
        Me.quavitoBtnOK.QuavitoWithShaddow = True
        '
        'cmsLvwSel
        '
        Me.cmsLvwSel.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAll, Me.tsmiNo, Me.tsmiInv})
        Me.cmsLvwSel.Name = "cmsLvwSel"
        Me.cmsLvwSel.Size = New System.Drawing.Size(176, 70)
        '
        'tsmiAll
        '
        Me.tsmiAll.Name = "tsmiAll"
        Me.tsmiAll.Size = New System.Drawing.Size(175, 22)
        Me.tsmiAll.Text = "Alle markieren"
        '
        'tsmiNo
        '
        Me.tsmiNo.Name = "tsmiNo"
        Me.tsmiNo.Size = New System.Drawing.Size(175, 22)
        Me.tsmiNo.Text = "Auswahl aufheben"
        '
        'tsmiInv
        '
        Me.tsmiInv.Name = "tsmiInv"
        Me.tsmiInv.Size = New System.Drawing.Size(175, 22)
        Me.tsmiInv.Text = "Auswahl umkehren"
        '
        'ucQuavariaExchge
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LvwSel)
        Me.Controls.Add(Me.quavitoBtnOK)
        Me.Name = "ucQuavariaExchge"
        Me.Size = New System.Drawing.Size(614, 420)
        Me.cmsLvwSel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoBtnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents LvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents cmsLvwSel As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiNo As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiInv As System.Windows.Forms.ToolStripMenuItem

End Class
