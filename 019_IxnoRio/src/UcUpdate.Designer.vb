<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcUpdate
    Inherits System.Windows.Forms.UserControl

    'Das UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.lblVersLoc = New System.Windows.Forms.Label
        Me.lblVersRem = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.quavitoLblTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.Label2 = New System.Windows.Forms.Label
        Me.updInfo = New Weltenor.Common.Gui.ucQuavitoTxtDispl
        Me.lblPrgr = New System.Windows.Forms.Label
        Me.PrgrBar = New Weltenor.Common.Gui.UcQuavitoPrgBar
        Me.btnDwn = New Weltenor.Common.Gui.ccQuavitoButton
        Me.btnStop = New Weltenor.Common.Gui.ccQuavitoButton
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(32, 109)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(154, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Ihre Programmversion:"
        '
        'lblVersLoc
        '
        Me.lblVersLoc.BackColor = System.Drawing.Color.White
        Me.lblVersLoc.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblVersLoc.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersLoc.Location = New System.Drawing.Point(192, 108)
        Me.lblVersLoc.Name = "lblVersLoc"
        Me.lblVersLoc.Size = New System.Drawing.Size(90, 23)
        Me.lblVersLoc.TabIndex = 7
        Me.lblVersLoc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblVersRem
        '
        Me.lblVersRem.BackColor = System.Drawing.Color.White
        Me.lblVersRem.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblVersRem.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersRem.Location = New System.Drawing.Point(551, 106)
        Me.lblVersRem.Name = "lblVersRem"
        Me.lblVersRem.Size = New System.Drawing.Size(90, 23)
        Me.lblVersRem.TabIndex = 9
        Me.lblVersRem.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(346, 109)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(199, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Gefundene Programmversion:"
        '
        'quavitoLblTitle
        '
        Me.quavitoLblTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.quavitoLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoLblTitle.Location = New System.Drawing.Point(3, 29)
        Me.quavitoLblTitle.Name = "quavitoLblTitle"
        Me.quavitoLblTitle.Size = New System.Drawing.Size(994, 53)
        Me.quavitoLblTitle.TabIndex = 1
        Me.quavitoLblTitle.Text = "Programm-Update - Informationen"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(32, 153)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(217, 16)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Informationen zur neuen Version"
        '
        'updInfo
        '
        Me.updInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.updInfo.BackColor = System.Drawing.Color.White
        Me.updInfo.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.updInfo.Location = New System.Drawing.Point(35, 173)
        Me.updInfo.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.updInfo.MinimumSize = New System.Drawing.Size(225, 196)
        Me.updInfo.Name = "updInfo"
        Me.updInfo.Size = New System.Drawing.Size(922, 399)
        Me.updInfo.TabIndex = 11
        '
        'lblPrgr
        '
        Me.lblPrgr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPrgr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblPrgr.Location = New System.Drawing.Point(32, 652)
        Me.lblPrgr.Name = "lblPrgr"
        Me.lblPrgr.Size = New System.Drawing.Size(171, 26)
        Me.lblPrgr.TabIndex = 12
        Me.lblPrgr.Text = "Fortschritt des Downloads"
        Me.lblPrgr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPrgr.Visible = False
        '
        'PrgrBar
        '
        Me.PrgrBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.PrgrBar.CurrentValue = 0
        Me.PrgrBar.Location = New System.Drawing.Point(209, 652)
        Me.PrgrBar.MaximumValue = 100
        Me.PrgrBar.MinimumSize = New System.Drawing.Size(20, 10)
        Me.PrgrBar.MinimunValue = 0
        Me.PrgrBar.Name = "PrgrBar"
        Me.PrgrBar.Size = New System.Drawing.Size(748, 26)
        Me.PrgrBar.TabIndex = 13
        Me.PrgrBar.Visible = False
        '
        'btnDwn
        '
        Me.btnDwn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDwn.BackColor = System.Drawing.SystemColors.Control
        Me.btnDwn.FireEnterEvent = False
        Me.btnDwn.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDwn.Location = New System.Drawing.Point(142, 590)
        Me.btnDwn.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnDwn.Name = "btnDwn"
        Me.btnDwn.Size = New System.Drawing.Size(338, 46)
        Me.btnDwn.TabIndex = 14
        Me.btnDwn.Text = "Download und Programmneustart"
        Me.btnDwn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnDwn.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NoArrow
        Me.btnDwn.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.ClassicButtonStandard
        Me.btnDwn.QuavitoDrawFocusRect = True
        Me.btnDwn.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.btnDwn.QuavitoIsMover = False
        Me.btnDwn.QuavitoWithShaddow = True
        Me.btnDwn.Visible = False
        '
        'btnStop
        '
        Me.btnStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnStop.BackColor = System.Drawing.SystemColors.Control
        Me.btnStop.FireEnterEvent = False
        Me.btnStop.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnStop.Location = New System.Drawing.Point(534, 590)
        Me.btnStop.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnStop.Name = "btnStop"
        Me.btnStop.Size = New System.Drawing.Size(185, 46)
        Me.btnStop.TabIndex = 15
        Me.btnStop.Text = "Nicht downloaden"
        Me.btnStop.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnStop.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.NoArrow
        Me.btnStop.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.ClassicButtonCancel
        Me.btnStop.QuavitoDrawFocusRect = True
        Me.btnStop.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.btnStop.QuavitoIsMover = False
        Me.btnStop.QuavitoWithShaddow = True
        '
        'UcUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnStop)
        Me.Controls.Add(Me.btnDwn)
        Me.Controls.Add(Me.PrgrBar)
        Me.Controls.Add(Me.lblPrgr)
        Me.Controls.Add(Me.updInfo)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.lblVersRem)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblVersLoc)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.quavitoLblTitle)
        Me.Name = "UcUpdate"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents quavitoLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblVersLoc As System.Windows.Forms.Label
    Friend WithEvents lblVersRem As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents updInfo As Weltenor.Common.Gui.ucQuavitoTxtDispl
    Friend WithEvents lblPrgr As System.Windows.Forms.Label
    Friend WithEvents PrgrBar As Weltenor.Common.Gui.UcQuavitoPrgBar
    Friend WithEvents btnDwn As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnStop As Weltenor.Common.Gui.ccQuavitoButton

End Class
