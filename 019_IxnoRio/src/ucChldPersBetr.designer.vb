<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldPersBetr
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.quavitoBtnDel = New Weltenor.Common.Gui.ccQuavitoButton
        Me.quavitoBtnSave = New Weltenor.Common.Gui.ccQuavitoButton
        Me.CcQuavitoTextBoxDate2 = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.CcQuavitoTextBox2 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.CcQuavitoTextBoxDate1 = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.CcQuavitoTextBox1 = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.UcChldDrvLic1 = New IxnoRio.ucChldDrvLic
        Me.CcQuavitoEinsatz1 = New IxnoRio.ccQuavitoEinsatz
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Führerschein"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(22, 361)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(152, 18)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "P.-Schein Nummer:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(372, 361)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(77, 18)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "gültig bis:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(372, 389)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(77, 18)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "gültig bis:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(22, 389)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(152, 18)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Funkschein Nummer:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(619, 14)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(200, 16)
        Me.Label6.TabIndex = 40
        Me.Label6.Text = "Einsatzzeiten, bevorzugt"
        '
        'quavitoBtnDel
        '
        Me.quavitoBtnDel.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnDel.FireEnterEvent = False
        Me.quavitoBtnDel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnDel.Location = New System.Drawing.Point(798, 480)
        Me.quavitoBtnDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnDel.Name = "quavitoBtnDel"
        Me.quavitoBtnDel.Size = New System.Drawing.Size(150, 41)
        Me.quavitoBtnDel.TabIndex = 39
        Me.quavitoBtnDel.Text = "Löschen"
        Me.quavitoBtnDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.quavitoArrowNone
        Me.quavitoBtnDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoCancelButton
        Me.quavitoBtnDel.QuavitoDrawFocusRect = True
        Me.quavitoBtnDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoNotSet
        Me.quavitoBtnDel.QuavitoIsMover = False
        Me.quavitoBtnDel.QuavitoWithShaddow = True
        '
        'quavitoBtnSave
        '
        Me.quavitoBtnSave.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoBtnSave.FireEnterEvent = False
        Me.quavitoBtnSave.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoBtnSave.Location = New System.Drawing.Point(591, 480)
        Me.quavitoBtnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoBtnSave.Name = "quavitoBtnSave"
        Me.quavitoBtnSave.Size = New System.Drawing.Size(150, 41)
        Me.quavitoBtnSave.TabIndex = 38
        Me.quavitoBtnSave.Text = "Speichern"
        Me.quavitoBtnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoBtnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.quavitoArrowNone
        Me.quavitoBtnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.quavitoSaveButton
        Me.quavitoBtnSave.QuavitoDrawFocusRect = True
        Me.quavitoBtnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.quavitoNotSet
        Me.quavitoBtnSave.QuavitoIsMover = False
        Me.quavitoBtnSave.QuavitoWithShaddow = True
        '
        'CcQuavitoTextBoxDate2
        '
        Me.CcQuavitoTextBoxDate2.AllowEmpty = True
        Me.CcQuavitoTextBoxDate2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDate2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDate2.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.CcQuavitoTextBoxDate2.EmptyIsNow = True
        Me.CcQuavitoTextBoxDate2.FireEnterEvent = False
        Me.CcQuavitoTextBoxDate2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDate2.Format = "dd/MM/yyyy"
        Me.CcQuavitoTextBoxDate2.HandleTabInternal = False
        Me.CcQuavitoTextBoxDate2.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDate2.Location = New System.Drawing.Point(455, 388)
        Me.CcQuavitoTextBoxDate2.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.CcQuavitoTextBoxDate2.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.CcQuavitoTextBoxDate2.Name = "CcQuavitoTextBoxDate2"
        Me.CcQuavitoTextBoxDate2.ShowWarning = True
        Me.CcQuavitoTextBoxDate2.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDate2.TabIndex = 9
        Me.CcQuavitoTextBoxDate2.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.CcQuavitoTextBoxDate2.WorkYear = 0
        '
        'CcQuavitoTextBox2
        '
        Me.CcQuavitoTextBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBox2.FireEnterEvent = False
        Me.CcQuavitoTextBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBox2.Location = New System.Drawing.Point(180, 388)
        Me.CcQuavitoTextBox2.Name = "CcQuavitoTextBox2"
        Me.CcQuavitoTextBox2.Size = New System.Drawing.Size(171, 22)
        Me.CcQuavitoTextBox2.TabIndex = 7
        '
        'CcQuavitoTextBoxDate1
        '
        Me.CcQuavitoTextBoxDate1.AllowEmpty = True
        Me.CcQuavitoTextBoxDate1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBoxDate1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBoxDate1.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.CcQuavitoTextBoxDate1.EmptyIsNow = True
        Me.CcQuavitoTextBoxDate1.FireEnterEvent = False
        Me.CcQuavitoTextBoxDate1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBoxDate1.Format = "dd/MM/yyyy"
        Me.CcQuavitoTextBoxDate1.HandleTabInternal = False
        Me.CcQuavitoTextBoxDate1.IgnoreInpErrors = False
        Me.CcQuavitoTextBoxDate1.Location = New System.Drawing.Point(455, 360)
        Me.CcQuavitoTextBoxDate1.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.CcQuavitoTextBoxDate1.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.CcQuavitoTextBoxDate1.Name = "CcQuavitoTextBoxDate1"
        Me.CcQuavitoTextBoxDate1.ShowWarning = True
        Me.CcQuavitoTextBoxDate1.Size = New System.Drawing.Size(100, 22)
        Me.CcQuavitoTextBoxDate1.TabIndex = 5
        Me.CcQuavitoTextBoxDate1.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.CcQuavitoTextBoxDate1.WorkYear = 0
        '
        'CcQuavitoTextBox1
        '
        Me.CcQuavitoTextBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CcQuavitoTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CcQuavitoTextBox1.FireEnterEvent = False
        Me.CcQuavitoTextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CcQuavitoTextBox1.Location = New System.Drawing.Point(180, 360)
        Me.CcQuavitoTextBox1.Name = "CcQuavitoTextBox1"
        Me.CcQuavitoTextBox1.Size = New System.Drawing.Size(171, 22)
        Me.CcQuavitoTextBox1.TabIndex = 3
        '
        'UcChldDrvLic1
        '
        Me.UcChldDrvLic1.BackColor = System.Drawing.Color.White
        Me.UcChldDrvLic1.Location = New System.Drawing.Point(18, 43)
        Me.UcChldDrvLic1.Name = "UcChldDrvLic1"
        Me.UcChldDrvLic1.Size = New System.Drawing.Size(594, 292)
        Me.UcChldDrvLic1.TabIndex = 1
        '
        'CcQuavitoEinsatz1
        '
        Me.CcQuavitoEinsatz1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Bold)
        Me.CcQuavitoEinsatz1.Location = New System.Drawing.Point(622, 33)
        Me.CcQuavitoEinsatz1.MaximumSize = New System.Drawing.Size(320, 312)
        Me.CcQuavitoEinsatz1.MinimumSize = New System.Drawing.Size(320, 312)
        Me.CcQuavitoEinsatz1.Name = "CcQuavitoEinsatz1"
        Me.CcQuavitoEinsatz1.Size = New System.Drawing.Size(320, 312)
        Me.CcQuavitoEinsatz1.TabIndex = 41
        Me.CcQuavitoEinsatz1.Text = "CcQuavitoEinsatz1"
        '
        'ucChldPersBetr
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.CcQuavitoEinsatz1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.quavitoBtnDel)
        Me.Controls.Add(Me.quavitoBtnSave)
        Me.Controls.Add(Me.CcQuavitoTextBoxDate2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CcQuavitoTextBox2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CcQuavitoTextBoxDate1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CcQuavitoTextBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.UcChldDrvLic1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChldPersBetr"
        Me.Size = New System.Drawing.Size(960, 535)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents UcChldDrvLic1 As IxnoRio.ucChldDrvLic
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBox1 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBoxDate1 As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents CcQuavitoTextBoxDate2 As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoTextBox2 As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents quavitoBtnDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoBtnSave As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CcQuavitoEinsatz1 As IxnoRio.ccQuavitoEinsatz

End Class
