<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldBrtLPrn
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
        Me.components = New System.ComponentModel.Container
        Me.lblMonth = New System.Windows.Forms.Label
        Me.btnMonAuf = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnMonAb = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.btnPrnt = New Weltenor.Common.Gui.ccQuavitoButton
        Me.cmsList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiAll = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiInv = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiNone = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiAktAll = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiAktInv = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiAktNone = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.cmsList.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblMonth
        '
        Me.lblMonth.BackColor = System.Drawing.SystemColors.Window
        Me.lblMonth.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblMonth.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMonth.Location = New System.Drawing.Point(373, 12)
        Me.lblMonth.Name = "lblMonth"
        Me.lblMonth.Size = New System.Drawing.Size(172, 32)
        Me.lblMonth.TabIndex = 6
        Me.lblMonth.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnMonAuf
        '
        Me.btnMonAuf.BackColor = System.Drawing.SystemColors.Control
        Me.btnMonAuf.FireEnterEvent = False
        Me.btnMonAuf.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnMonAuf.Location = New System.Drawing.Point(551, 12)
        Me.btnMonAuf.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnMonAuf.Name = "btnMonAuf"
        Me.btnMonAuf.Size = New System.Drawing.Size(43, 32)
        Me.btnMonAuf.TabIndex = 5
        Me.btnMonAuf.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnMonAuf.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.RightArrow
        Me.btnMonAuf.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.GraphicalButton
        Me.btnMonAuf.QuavitoDrawFocusRect = True
        Me.btnMonAuf.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.NoEvent
        Me.btnMonAuf.QuavitoIsMover = False
        Me.btnMonAuf.QuavitoWithShaddow = True
        '
        'btnMonAb
        '
        Me.btnMonAb.BackColor = System.Drawing.SystemColors.Control
        Me.btnMonAb.FireEnterEvent = False
        Me.btnMonAb.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnMonAb.Location = New System.Drawing.Point(324, 12)
        Me.btnMonAb.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnMonAb.Name = "btnMonAb"
        Me.btnMonAb.Size = New System.Drawing.Size(43, 32)
        Me.btnMonAb.TabIndex = 4
        Me.btnMonAb.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnMonAb.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.LeftArrow
        Me.btnMonAb.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.GraphicalButton
        Me.btnMonAb.QuavitoDrawFocusRect = True
        Me.btnMonAb.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.NoEvent
        Me.btnMonAb.QuavitoIsMover = False
        Me.btnMonAb.QuavitoWithShaddow = True
        '
        'lvwSel
        '
        Me.lvwSel.ColumnSpace = 15
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.DisplayFromIndex = -1
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(19, 59)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 100)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(925, 484)
        Me.lvwSel.TabIndex = 7
        Me.lvwSel.Text = "Vorhandene Bruttolohnabrechnungen im Zeitraum"
        Me.lvwSel.UseFooter = False
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = True
        '
        'btnPrnt
        '
        Me.btnPrnt.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrnt.FireEnterEvent = False
        Me.btnPrnt.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnPrnt.Location = New System.Drawing.Point(373, 557)
        Me.btnPrnt.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnPrnt.Name = "btnPrnt"
        Me.btnPrnt.Size = New System.Drawing.Size(172, 41)
        Me.btnPrnt.TabIndex = 8
        Me.btnPrnt.Text = "Drucken"
        Me.btnPrnt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnPrnt.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NoArrow
        Me.btnPrnt.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.StandardButton
        Me.btnPrnt.QuavitoDrawFocusRect = True
        Me.btnPrnt.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.NoEvent
        Me.btnPrnt.QuavitoIsMover = False
        Me.btnPrnt.QuavitoWithShaddow = True
        '
        'cmsList
        '
        Me.cmsList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiAktAll, Me.tsmiAktInv, Me.tsmiAktNone, Me.ToolStripSeparator1, Me.tsmiAll, Me.tsmiInv, Me.tsmiNone})
        Me.cmsList.Name = "cmsList"
        Me.cmsList.Size = New System.Drawing.Size(240, 164)
        '
        'tsmiAll
        '
        Me.tsmiAll.Name = "tsmiAll"
        Me.tsmiAll.Size = New System.Drawing.Size(239, 22)
        Me.tsmiAll.Text = "Alle wählen"
        '
        'tsmiInv
        '
        Me.tsmiInv.Name = "tsmiInv"
        Me.tsmiInv.Size = New System.Drawing.Size(239, 22)
        Me.tsmiInv.Text = "Auswahl umkehren"
        '
        'tsmiNone
        '
        Me.tsmiNone.Name = "tsmiNone"
        Me.tsmiNone.Size = New System.Drawing.Size(239, 22)
        Me.tsmiNone.Text = "Auswahl aufheben"
        '
        'tsmiAktAll
        '
        Me.tsmiAktAll.Name = "tsmiAktAll"
        Me.tsmiAktAll.Size = New System.Drawing.Size(239, 22)
        Me.tsmiAktAll.Text = "Alle aktuelle Einträge wählen"
        '
        'tsmiAktInv
        '
        Me.tsmiAktInv.Name = "tsmiAktInv"
        Me.tsmiAktInv.Size = New System.Drawing.Size(239, 22)
        Me.tsmiAktInv.Text = "Ausw. akt. Einträge umkehren"
        '
        'tsmiAktNone
        '
        Me.tsmiAktNone.Name = "tsmiAktNone"
        Me.tsmiAktNone.Size = New System.Drawing.Size(239, 22)
        Me.tsmiAktNone.Text = "Auswahl akt. Einträge aufheben"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(236, 6)
        '
        'ucChldBrtLPrn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnPrnt)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.lblMonth)
        Me.Controls.Add(Me.btnMonAuf)
        Me.Controls.Add(Me.btnMonAb)
        Me.Name = "ucChldBrtLPrn"
        Me.Size = New System.Drawing.Size(960, 610)
        Me.cmsList.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblMonth As System.Windows.Forms.Label
    Friend WithEvents btnMonAuf As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnMonAb As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents btnPrnt As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents cmsList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiInv As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAktAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAktInv As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiAktNone As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator

End Class
