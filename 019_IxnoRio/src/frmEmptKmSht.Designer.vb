<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmptKmSht
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.lblTitle = New Weltenor.Common.Gui.ccTitleLable()
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.btnClose = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.lblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lblTitle.Location = New System.Drawing.Point(2, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(1096, 36)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Zwischenschicht-Kilometer-Auswertungen"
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
        Me.lvwSel.Location = New System.Drawing.Point(21, 50)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 100)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(1057, 484)
        Me.lvwSel.TabIndex = 1
        Me.lvwSel.Text = "Ermittelte Schichten mit Zwischenschicht-Kilometern"
        Me.lvwSel.UseFooter = False
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.SystemColors.Control
        Me.btnClose.FireEnterEvent = False
        Me.btnClose.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnClose.Location = New System.Drawing.Point(499, 540)
        Me.btnClose.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(150, 43)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Schließen"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnClose.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.uamtNoArrow
        Me.btnClose.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.tbtNormal
        Me.btnClose.QuavitoDrawFocusRect = True
        Me.btnClose.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.teitClick
        Me.btnClose.QuavitoIsMover = False
        Me.btnClose.QuavitoWithShaddow = True
        '
        'frmEmptKmSht
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1100, 600)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.lblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmEmptKmSht"
        Me.ShowInTaskbar = False
        Me.Text = "frmEmptKmSht"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents btnClose As Weltenor.Common.Gui.ccQuavitoButton
End Class
