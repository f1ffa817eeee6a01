<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ucFzgStandz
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
		Me.CcTitleLable1 = New Weltenor.Common.Gui.ccTitleLable()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.tmxTxtDteVon = New Weltenor.Common.Gui.ccQuavitoTextBoxDate()
		Me.tmxTxtDteBis = New Weltenor.Common.Gui.ccQuavitoTextBoxDate()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.btnOK = New Weltenor.Common.Gui.ccQuavitoButton()
		Me.btnDel = New Weltenor.Common.Gui.ccQuavitoButton()
		Me.SuspendLayout()
		'
		'CcTitleLable1
		'
		Me.CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
		Me.CcTitleLable1.Font = New System.Drawing.Font("Arial", 14.0!)
		Me.CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.CcTitleLable1.Location = New System.Drawing.Point(2, 0)
		Me.CcTitleLable1.Name = "CcTitleLable1"
		Me.CcTitleLable1.Size = New System.Drawing.Size(496, 28)
		Me.CcTitleLable1.TabIndex = 0
		Me.CcTitleLable1.Text = "Fahrzeug Betriebspause"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label1.Location = New System.Drawing.Point(85, 47)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(37, 16)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "Vom"
		'
		'tmxTxtDteVon
		'
		Me.tmxTxtDteVon.AllowEmpty = True
		Me.tmxTxtDteVon.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.tmxTxtDteVon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tmxTxtDteVon.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
		Me.tmxTxtDteVon.EmptyIsNow = True
		Me.tmxTxtDteVon.FireEnterEvent = False
		Me.tmxTxtDteVon.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tmxTxtDteVon.Format = "dd/MM/yyyy"
		Me.tmxTxtDteVon.HandleTabInternal = False
		Me.tmxTxtDteVon.IgnoreInpErrors = False
		Me.tmxTxtDteVon.Location = New System.Drawing.Point(128, 45)
		Me.tmxTxtDteVon.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
		Me.tmxTxtDteVon.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
		Me.tmxTxtDteVon.Name = "tmxTxtDteVon"
		Me.tmxTxtDteVon.ShowWarning = True
		Me.tmxTxtDteVon.Size = New System.Drawing.Size(100, 22)
		Me.tmxTxtDteVon.TabIndex = 2
		Me.tmxTxtDteVon.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
		Me.tmxTxtDteVon.WorkYear = 2014
		'
		'tmxTxtDteBis
		'
		Me.tmxTxtDteBis.AllowEmpty = True
		Me.tmxTxtDteBis.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
		Me.tmxTxtDteBis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.tmxTxtDteBis.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
		Me.tmxTxtDteBis.EmptyIsNow = True
		Me.tmxTxtDteBis.FireEnterEvent = False
		Me.tmxTxtDteBis.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.tmxTxtDteBis.Format = "dd/MM/yyyy"
		Me.tmxTxtDteBis.HandleTabInternal = False
		Me.tmxTxtDteBis.IgnoreInpErrors = False
		Me.tmxTxtDteBis.Location = New System.Drawing.Point(308, 45)
		Me.tmxTxtDteBis.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
		Me.tmxTxtDteBis.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
		Me.tmxTxtDteBis.Name = "tmxTxtDteBis"
		Me.tmxTxtDteBis.ShowWarning = True
		Me.tmxTxtDteBis.Size = New System.Drawing.Size(100, 22)
		Me.tmxTxtDteBis.TabIndex = 4
		Me.tmxTxtDteBis.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
		Me.tmxTxtDteBis.WorkYear = 2014
		'
		'Label2
		'
		Me.Label2.AutoSize = True
		Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.Label2.Location = New System.Drawing.Point(245, 47)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(57, 16)
		Me.Label2.TabIndex = 3
		Me.Label2.Text = "bis zum"
		'
		'btnOK
		'
		Me.btnOK.BackColor = System.Drawing.SystemColors.Control
		Me.btnOK.FireEnterEvent = False
		Me.btnOK.Font = New System.Drawing.Font("Arial", 12.0!)
		Me.btnOK.Location = New System.Drawing.Point(88, 86)
		Me.btnOK.MinimumSize = New System.Drawing.Size(24, 24)
		Me.btnOK.Name = "btnOK"
		Me.btnOK.Size = New System.Drawing.Size(156, 39)
		Me.btnOK.TabIndex = 5
		Me.btnOK.Text = "Übernehmen"
		Me.btnOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.btnOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.MoveArrowNone
		Me.btnOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.TmxCciRectangle
		Me.btnOK.QuavitoDrawFocusRect = True
		Me.btnOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.TmxCtrlEvent
		Me.btnOK.QuavitoIsMover = False
		Me.btnOK.QuavitoWithShaddow = True
		'
		'btnDel
		'
		Me.btnDel.BackColor = System.Drawing.SystemColors.Control
		Me.btnDel.FireEnterEvent = False
		Me.btnDel.Font = New System.Drawing.Font("Arial", 12.0!)
		Me.btnDel.Location = New System.Drawing.Point(266, 85)
		Me.btnDel.MinimumSize = New System.Drawing.Size(24, 24)
		Me.btnDel.Name = "btnDel"
		Me.btnDel.Size = New System.Drawing.Size(150, 40)
		Me.btnDel.TabIndex = 6
		Me.btnDel.Text = "Löschen"
		Me.btnDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
		Me.btnDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.MoveArrowNone
		Me.btnDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.TmxCciCorner
		Me.btnDel.QuavitoDrawFocusRect = True
		Me.btnDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.TmxCtrlEvent
		Me.btnDel.QuavitoIsMover = False
		Me.btnDel.QuavitoWithShaddow = True
		'
		'ucFzgStandz
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.btnDel)
		Me.Controls.Add(Me.btnOK)
		Me.Controls.Add(Me.tmxTxtDteBis)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.tmxTxtDteVon)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.CcTitleLable1)
		Me.Name = "ucFzgStandz"
		Me.Size = New System.Drawing.Size(500, 150)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
    Friend WithEvents CcTitleLable1 As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tmxTxtDteVon As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents tmxTxtDteBis As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents btnDel As Weltenor.Common.Gui.ccQuavitoButton

End Class
