<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldBrtAusgEdit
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
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList
        Me.btnPrint = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnEdit = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnDel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.ucPersSel = New IxnoRio.ucPSel2a
        Me.SuspendLayout()
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lvwSel.ColumnSpace = 15
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lvwSel.DisplayFromIndex = -1
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(310, 12)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 100)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(631, 524)
        Me.lvwSel.TabIndex = 1
        Me.lvwSel.Text = "Vorhandene Bruttolohnabrechnungen"
        Me.lvwSel.UseFooter = False
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnPrint.BackColor = System.Drawing.SystemColors.Control
        Me.btnPrint.Enabled = False
        Me.btnPrint.FireEnterEvent = False
        Me.btnPrint.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnPrint.Location = New System.Drawing.Point(310, 551)
        Me.btnPrint.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(161, 45)
        Me.btnPrint.TabIndex = 2
        Me.btnPrint.Text = "Ausdrucken"
        Me.btnPrint.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnPrint.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnPrint.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.ExportPDF
        Me.btnPrint.QuavitoDrawFocusRect = True
        Me.btnPrint.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Ok
        Me.btnPrint.QuavitoIsMover = False
        Me.btnPrint.QuavitoWithShaddow = True
        '
        'btnEdit
        '
        Me.btnEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnEdit.BackColor = System.Drawing.SystemColors.Control
        Me.btnEdit.Enabled = False
        Me.btnEdit.FireEnterEvent = False
        Me.btnEdit.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnEdit.Location = New System.Drawing.Point(488, 551)
        Me.btnEdit.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(161, 45)
        Me.btnEdit.TabIndex = 3
        Me.btnEdit.Text = "Bearbeiten"
        Me.btnEdit.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnEdit.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnEdit.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Edit
        Me.btnEdit.QuavitoDrawFocusRect = True
        Me.btnEdit.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Ok
        Me.btnEdit.QuavitoIsMover = False
        Me.btnEdit.QuavitoWithShaddow = True
        '
        'btnDel
        '
        Me.btnDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDel.BackColor = System.Drawing.SystemColors.Control
        Me.btnDel.Enabled = False
        Me.btnDel.FireEnterEvent = False
        Me.btnDel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnDel.Location = New System.Drawing.Point(668, 551)
        Me.btnDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Size = New System.Drawing.Size(161, 45)
        Me.btnDel.TabIndex = 4
        Me.btnDel.Text = "Löschen"
        Me.btnDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None
        Me.btnDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Delete
        Me.btnDel.QuavitoDrawFocusRect = True
        Me.btnDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Ok
        Me.btnDel.QuavitoIsMover = False
        Me.btnDel.QuavitoWithShaddow = True
        '
        'ucPersSel
        '
        Me.ucPersSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ucPersSel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ucPersSel.Location = New System.Drawing.Point(14, 12)
        Me.ucPersSel.Name = "ucPersSel"
        Me.ucPersSel.Size = New System.Drawing.Size(281, 584)
        Me.ucPersSel.TabIndex = 0
        '
        'ucChldBrtAusgEdit
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.btnEdit)
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.ucPersSel)
        Me.Name = "ucChldBrtAusgEdit"
        Me.Size = New System.Drawing.Size(960, 610)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ucPersSel As ucPSel2a
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents btnPrint As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnEdit As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnDel As Weltenor.Common.Gui.ccQuavitoButton

End Class
