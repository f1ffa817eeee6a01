Imports Weltenor.Common.Gui

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmKtoSel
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
        Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable()
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.quavitoBtnOK = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoBtnCancel = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'CcTitleLable1
        '
        Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcTitleLable1.Location = New System.Drawing.Point(2, 0)
        Me.CcTitleLable1.Name = "CcTitleLable1"
        Me.CcTitleLable1.Size = New System.Drawing.Size(666, 36)
        Me.CcTitleLable1.TabIndex = 0
        Me.CcTitleLable1.Text = "Kontenauswahl"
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
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(12, 42)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 120)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(646, 344)
        Me.lvwSel.TabIndex = 1
        Me.lvwSel.Text = "Kontenliste"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = True
        '
        'quavitoBtnOK
        '
        Me.quavitoBtnOK.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnOK.FireEnterEvent = False
        Me.quavitoBtnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnOK.Location = New System.Drawing.Point(180, 401)
        Me.quavitoBtnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnOK.Name = "quavitoBtnOK"
        Me.quavitoBtnOK.Size = New System.Drawing.Size(150, 37)
        Me.quavitoBtnOK.TabIndex = 2
        Me.quavitoBtnOK.Text = "Übernehmen"
        Me.quavitoBtnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.MoveNothing
        Me.quavitoBtnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoButtonOPEN
        Me.quavitoBtnOK.QuavitoDrawFocusRect = True
        Me.quavitoBtnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoBtnOK.QuavitoIsMover = False
        Me.quavitoBtnOK.QuavitoWithShaddow = True
        '
        'quavitoBtnCancel
        '
        Me.quavitoBtnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnCancel.FireEnterEvent = False
        Me.quavitoBtnCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnCancel.Location = New System.Drawing.Point(336, 401)
        Me.quavitoBtnCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnCancel.Name = "quavitoBtnCancel"
        Me.quavitoBtnCancel.Size = New System.Drawing.Size(150, 37)
        Me.quavitoBtnCancel.TabIndex = 3
        Me.quavitoBtnCancel.Text = "Schließen"
        Me.quavitoBtnCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.MoveNothing
        Me.quavitoBtnCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoButtonSTD
        Me.quavitoBtnCancel.QuavitoDrawFocusRect = True
        Me.quavitoBtnCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.None
        Me.quavitoBtnCancel.QuavitoIsMover = False
        Me.quavitoBtnCancel.QuavitoWithShaddow = True
        '
        'FrmKtoSel
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(670, 450)
        Me.Controls.Add(Me.quavitoBtnCancel)
        Me.Controls.Add(Me.quavitoBtnOK)
        Me.Controls.Add(Me.lvwSel)
        Me.Controls.Add(Me.CcTitleLable1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "FrmKtoSel"
        Me.Text = "FrmKtoSel"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents quavitoBtnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnCancel As Weltenor.Common.Gui.ccQuavitoButton
End Class
