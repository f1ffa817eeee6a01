<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaAbschl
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.lblDate = New System.Windows.Forms.Label()
        Me.dtpClose = New System.Windows.Forms.DateTimePicker()
        Me.btnClose = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(3, 3)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.Size = New System.Drawing.Size(700, 520)
        Me.lvwSel.TabIndex = 0
        Me.lvwSel.Text = "Abschlüsse"
        Me.lvwSel.UseFooter = False
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        '
        'lblDate
        '
        Me.lblDate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDate.Location = New System.Drawing.Point(3, 536)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(180, 24)
        Me.lblDate.Text = "Abschluss bis einschließlich"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dtpClose
        '
        Me.dtpClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.dtpClose.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpClose.Location = New System.Drawing.Point(190, 536)
        Me.dtpClose.Name = "dtpClose"
        Me.dtpClose.Size = New System.Drawing.Size(130, 24)
        Me.dtpClose.TabIndex = 1
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnClose.Location = New System.Drawing.Point(340, 532)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(180, 32)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Abschluss erstellen"
        '
        'ucQuavariaAbschl
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.lblDate)
        Me.Controls.Add(Me.dtpClose)
        Me.Controls.Add(Me.btnClose)
        Me.Font = New System.Drawing.Font("Arial", 9.75!)
        Me.Name = "ucQuavariaAbschl"
        Me.Size = New System.Drawing.Size(706, 572)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents dtpClose As System.Windows.Forms.DateTimePicker
    Friend WithEvents btnClose As Weltenor.Common.Gui.ccQuavitoButton

End Class
