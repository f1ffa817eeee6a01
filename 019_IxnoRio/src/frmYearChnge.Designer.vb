<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmYearChnge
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
        Me.quavitoTitleLbl = New Weltenor.Common.Gui.ccTitleLable
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblYear = New System.Windows.Forms.Label
        Me.btnOK = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnCancel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.lstYear = New Weltenor.Common.Gui.ccQuavitoList
        Me.SuspendLayout()
        '
        'quavitoTitleLbl
        '
        Me.quavitoTitleLbl.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoTitleLbl.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoTitleLbl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTitleLbl.Location = New System.Drawing.Point(0, 0)
        Me.quavitoTitleLbl.Name = "quavitoTitleLbl"
        Me.quavitoTitleLbl.Size = New System.Drawing.Size(633, 36)
        Me.quavitoTitleLbl.TabIndex = 0
        Me.quavitoTitleLbl.Text = "Bearbeitungsjahr wechseln"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(43, 59)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(198, 16)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Aktuelles Bearbeitungsjahr:"
        '
        'lblYear
        '
        Me.lblYear.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblYear.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblYear.Location = New System.Drawing.Point(247, 57)
        Me.lblYear.Name = "lblYear"
        Me.lblYear.Size = New System.Drawing.Size(53, 20)
        Me.lblYear.TabIndex = 2
        Me.lblYear.Tag = "clr"
        Me.lblYear.Text = "0"
        Me.lblYear.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnOK
        '
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.FireEnterEvent = False
        Me.btnOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnOK.Location = New System.Drawing.Point(109, 271)
        Me.btnOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(157, 40)
        Me.btnOK.TabIndex = 5
        Me.btnOK.Text = "Übernehmen"
        Me.btnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Mover_off
        Me.btnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Save
        Me.btnOK.QuavitoDrawFocusRect = True
        Me.btnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGUI_ClickCall
        Me.btnOK.QuavitoIsMover = False
        Me.btnOK.QuavitoWithShaddow = True
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
        Me.btnCancel.FireEnterEvent = False
        Me.btnCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnCancel.Location = New System.Drawing.Point(290, 271)
        Me.btnCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(157, 40)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Mover_off
        Me.btnCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Cancel
        Me.btnCancel.QuavitoDrawFocusRect = True
        Me.btnCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoGUI_ClickCall
        Me.btnCancel.QuavitoIsMover = False
        Me.btnCancel.QuavitoWithShaddow = True
        '
        'lstYear
        '
        Me.lstYear.ColumnSpace = 15
        Me.lstYear.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.lstYear.EnterIsDblClick = True
        Me.lstYear.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lstYear.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lstYear.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lstYear.ImageList = Nothing
        Me.lstYear.ItemHeight = 20
        Me.lstYear.Location = New System.Drawing.Point(109, 94)
        Me.lstYear.MinimumSize = New System.Drawing.Size(150, 100)
        Me.lstYear.Name = "lstYear"
        Me.lstYear.SearchCaseSensitive = False
        Me.lstYear.SearchHeader = Nothing
        Me.lstYear.SearchWrap = True
        Me.lstYear.SelectedIndex = -1
        Me.lstYear.SelectedRow = Nothing
        Me.lstYear.Size = New System.Drawing.Size(338, 164)
        Me.lstYear.TabIndex = 7
        Me.lstYear.Text = "Bearbeitungsjahr wählen"
        Me.lstYear.UseFooter = False
        Me.lstYear.UseHeader = True
        Me.lstYear.UseTitle = True
        Me.lstYear.WithMouseHover = True
        '
        'frmYearChnge
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(633, 339)
        Me.Controls.Add(Me.lstYear)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.lblYear)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.quavitoTitleLbl)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmYearChnge"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmYearChnge"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents quavitoTitleLbl As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblYear As System.Windows.Forms.Label
    Friend WithEvents btnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnCancel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lstYear As Weltenor.Common.Gui.ccQuavitoList
End Class
