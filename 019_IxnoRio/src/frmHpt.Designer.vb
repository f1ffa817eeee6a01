<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmHpt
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmHpt))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.tssConnState = New System.Windows.Forms.ToolStripStatusLabel
        Me.tssLogState = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsslClient = New System.Windows.Forms.ToolStripStatusLabel
        Me.tspbCountDown = New System.Windows.Forms.ToolStripProgressBar
        Me.tspbTransf = New System.Windows.Forms.ToolStripProgressBar
        Me.tsslCrntAction = New System.Windows.Forms.ToolStripStatusLabel
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.ucMainSelect = New Weltenor.Common.Gui.ccQuavitoSideBar
        Me.StatusStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1272, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        Me.ToolStrip1.Visible = False
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(1272, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        Me.MenuStrip1.Visible = False
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tssConnState, Me.tssLogState, Me.tsslClient, Me.tspbCountDown, Me.tspbTransf, Me.tsslCrntAction})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 688)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(1232, 25)
        Me.StatusStrip1.TabIndex = 2
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'tssConnState
        '
        Me.tssConnState.AutoSize = False
        Me.tssConnState.BackColor = System.Drawing.SystemColors.Control
        Me.tssConnState.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tssConnState.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tssConnState.Image = Global.IxnoRio.My.Resources.Resources.NoAction
        Me.tssConnState.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tssConnState.Name = "tssConnState"
        Me.tssConnState.Size = New System.Drawing.Size(20, 20)
        Me.tssConnState.Text = "ToolStripStatusLabel1"
        '
        'tssLogState
        '
        Me.tssLogState.BackColor = System.Drawing.SystemColors.Control
        Me.tssLogState.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tssLogState.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tssLogState.Image = Global.IxnoRio.My.Resources.Resources.NoAction
        Me.tssLogState.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.tssLogState.Name = "tssLogState"
        Me.tssLogState.Size = New System.Drawing.Size(33, 20)
        Me.tssLogState.Text = "?"
        '
        'tsslClient
        '
        Me.tsslClient.AutoSize = False
        Me.tsslClient.BackColor = System.Drawing.SystemColors.Control
        Me.tsslClient.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Right
        Me.tsslClient.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslClient.Name = "tsslClient"
        Me.tsslClient.Size = New System.Drawing.Size(350, 20)
        '
        'tspbCountDown
        '
        Me.tspbCountDown.BackColor = System.Drawing.SystemColors.Control
        Me.tspbCountDown.Name = "tspbCountDown"
        Me.tspbCountDown.Size = New System.Drawing.Size(100, 19)
        Me.tspbCountDown.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'tspbTransf
        '
        Me.tspbTransf.BackColor = System.Drawing.SystemColors.Control
        Me.tspbTransf.Name = "tspbTransf"
        Me.tspbTransf.Size = New System.Drawing.Size(100, 19)
        Me.tspbTransf.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'tsslCrntAction
        '
        Me.tsslCrntAction.AutoSize = False
        Me.tsslCrntAction.BackColor = System.Drawing.SystemColors.Control
        Me.tsslCrntAction.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.All
        Me.tsslCrntAction.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.tsslCrntAction.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsslCrntAction.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsslCrntAction.Name = "tsslCrntAction"
        Me.tsslCrntAction.Size = New System.Drawing.Size(350, 20)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.AutoScroll = True
        Me.SplitContainer1.Panel1.Controls.Add(Me.ucMainSelect)
        Me.SplitContainer1.Size = New System.Drawing.Size(1232, 688)
        Me.SplitContainer1.SplitterDistance = 230
        Me.SplitContainer1.TabIndex = 3
        '
        'ucMainSelect
        '
        Me.ucMainSelect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucMainSelect.Location = New System.Drawing.Point(0, 0)
        Me.ucMainSelect.Name = "ucMainSelect"
        Me.ucMainSelect.Size = New System.Drawing.Size(230, 688)
        Me.ucMainSelect.TabIndex = 0
        Me.ucMainSelect.Text = "CcQuavitoSideBar1"
        Me.ucMainSelect.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ucMainSelect.WithHelpItem = False
        '
        'frmHpt
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ClientSize = New System.Drawing.Size(1232, 713)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MinimumSize = New System.Drawing.Size(1240, 700)
        Me.Name = "frmHpt"
        Me.Text = "Form1"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents tssConnState As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tssLogState As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsslClient As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tspbCountDown As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tspbTransf As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents tsslCrntAction As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ucMainSelect As Weltenor.Common.Gui.ccQuavitoSideBar
End Class
