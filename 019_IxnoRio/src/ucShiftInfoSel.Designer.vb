<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucShiftInfoSel
    Inherits System.Windows.Forms.UserControl

    'UserControl1 überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.tmxTab = New Weltenor.Common.Gui.ccQuavitoTabBar
        Me.cmsList = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.tsmiWerkst = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiTmWechsel = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.tsmiBreakSelected = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiBreakAll = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.tsmiAct = New System.Windows.Forms.ToolStripMenuItem
        Me.tsmiFhrWechsel = New System.Windows.Forms.ToolStripMenuItem
        Me.cmsList.SuspendLayout()
        Me.SuspendLayout()
        '
        'tmxTab
        '
        Me.tmxTab.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.tmxTab.ItemWidth = 130
        Me.tmxTab.Location = New System.Drawing.Point(3, 3)
        Me.tmxTab.MaximumSize = New System.Drawing.Size(26000, 70)
        Me.tmxTab.MinimumSize = New System.Drawing.Size(130, 70)
        Me.tmxTab.Name = "tmxTab"
        Me.tmxTab.Size = New System.Drawing.Size(994, 70)
        Me.tmxTab.TabIndex = 0
        Me.tmxTab.Text = "Keine Auswahl"
        '
        'cmsList
        '
        Me.cmsList.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsmiWerkst, Me.tsmiTmWechsel, Me.tsmiFhrWechsel, Me.ToolStripSeparator1, Me.tsmiBreakSelected, Me.tsmiBreakAll, Me.ToolStripSeparator2, Me.tsmiAct})
        Me.cmsList.Name = "cmsList"
        Me.cmsList.Size = New System.Drawing.Size(283, 170)
        '
        'tsmiWerkst
        '
        Me.tsmiWerkst.Name = "tsmiWerkst"
        Me.tsmiWerkst.Size = New System.Drawing.Size(282, 22)
        Me.tsmiWerkst.Text = "Werkstatt-Schicht"
        '
        'tsmiTmWechsel
        '
        Me.tsmiTmWechsel.Name = "tsmiTmWechsel"
        Me.tsmiTmWechsel.Size = New System.Drawing.Size(282, 22)
        Me.tsmiTmWechsel.Text = "Taxameterfehler"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(279, 6)
        '
        'tsmiBreakSelected
        '
        Me.tsmiBreakSelected.Name = "tsmiBreakSelected"
        Me.tsmiBreakSelected.Size = New System.Drawing.Size(282, 22)
        Me.tsmiBreakSelected.Text = "Pausenzettel für gewählte Schicht"
        '
        'tsmiBreakAll
        '
        Me.tsmiBreakAll.Name = "tsmiBreakAll"
        Me.tsmiBreakAll.Size = New System.Drawing.Size(282, 22)
        Me.tsmiBreakAll.Text = "Pausenzettel für alle gelisteten Schichten"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(279, 6)
        '
        'tsmiAct
        '
        Me.tsmiAct.Name = "tsmiAct"
        Me.tsmiAct.Size = New System.Drawing.Size(282, 22)
        Me.tsmiAct.Text = "Aktualisieren"
        '
        'tsmiFhrWechsel
        '
        Me.tsmiFhrWechsel.Name = "tsmiFhrWechsel"
        Me.tsmiFhrWechsel.Size = New System.Drawing.Size(282, 22)
        Me.tsmiFhrWechsel.Text = "Fahrer ändern"
        '
        'ucShiftInfoSel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tmxTab)
        Me.Name = "ucShiftInfoSel"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.cmsList.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmxTab As Weltenor.Common.Gui.ccQuavitoTabBar
    Friend WithEvents cmsList As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents tsmiWerkst As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiTmWechsel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiAct As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiBreakSelected As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsmiBreakAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents tsmiFhrWechsel As System.Windows.Forms.ToolStripMenuItem

End Class
