<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTermin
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTermin))
        Me.imgStates = New System.Windows.Forms.ImageList(Me.components)
        Me.btnClose = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable()
        Me.SuspendLayout()
        '
        'imgStates
        '
        Me.imgStates.ImageStream = CType(resources.GetObject("imgStates.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgStates.TransparentColor = System.Drawing.Color.Transparent
        Me.imgStates.Images.SetKeyName(0, "arz_rt")
        Me.imgStates.Images.SetKeyName(1, "amp_ge")
        Me.imgStates.Images.SetKeyName(2, "amp_gn")
        Me.imgStates.Images.SetKeyName(3, "amp_or")
        Me.imgStates.Images.SetKeyName(4, "amp_rt")
        '
        'btnClose
        '
        Me.btnClose.BackColor = System.Drawing.SystemColors.Control
        Me.btnClose.FireEnterEvent = False
        Me.btnClose.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnClose.Location = New System.Drawing.Point(403, 572)
        Me.btnClose.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(150, 41)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "Schließen"
        Me.btnClose.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnClose.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Auto
        Me.btnClose.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.DialogBtn
        Me.btnClose.QuavitoDrawFocusRect = True
        Me.btnClose.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGuiCommonEventNone
        Me.btnClose.QuavitoIsMover = False
        Me.btnClose.QuavitoWithShaddow = True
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
        Me.lvwSel.ImageList = Me.imgStates
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(12, 53)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 100)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(976, 504)
        Me.lvwSel.TabIndex = 1
        Me.lvwSel.Text = "Terminübersicht"
        Me.lvwSel.UseFooter = False
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'CcTitleLable1
        '
        Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcTitleLable1.Location = New System.Drawing.Point(2, 0)
        Me.CcTitleLable1.Name = "CcTitleLable1"
        Me.CcTitleLable1.Size = New System.Drawing.Size(996, 36)
        Me.CcTitleLable1.TabIndex = 0
        Me.CcTitleLable1.Text = "Derzeit oder demnächst anstehende Termine"
        '
        'frmTermin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1000, 625)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.CcTitleLable1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmTermin"
        Me.Text = "frmTermin"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents imgStates As System.Windows.Forms.ImageList
    Friend WithEvents btnClose As Weltenor.Common.Gui.ccQuavitoButton
End Class
