<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShiftBookDets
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
        Me.quavitoLblTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.SuspendLayout()
        '
        'quavitoLblTitle
        '
        Me.quavitoLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLblTitle.Location = New System.Drawing.Point(12, 12)
        Me.quavitoLblTitle.Name = "quavitoLblTitle"
        Me.quavitoLblTitle.Size = New System.Drawing.Size(736, 37)
        Me.quavitoLblTitle.TabIndex = 0
        Me.quavitoLblTitle.Text = "Buchungsdetails"
        '
        'lvwSel
        '
        Me.lvwSel.ColumnSpace = 15
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 25
        Me.lvwSel.Location = New System.Drawing.Point(12, 69)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 150)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(736, 454)
        Me.lvwSel.TabIndex = 1
        Me.lvwSel.Text = "Details"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = True
        '
        'frmShiftBookDets
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(760, 544)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.quavitoLblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmShiftBookDets"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Buchungsdetails"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
End Class
