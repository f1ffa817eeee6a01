<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChld_PrsData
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
        Me.lblBrf = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblKnr = New System.Windows.Forms.Label
        Me.lblAbl = New System.Windows.Forms.Label
        Me.txtWarte = New Weltenor.Common.Gui.ccQuavitoTextBoxTime
        Me.txtAbl = New Weltenor.Common.Gui.ccQuavitoTextBoxDate
        Me.txtKnr = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtBrf = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtKst = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtGast = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtZiel = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtStart = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtBuch = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.SuspendLayout()
        '
        'lblBrf
        '
        Me.lblBrf.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBrf.ForeColor = System.Drawing.Color.Black
        Me.lblBrf.Location = New System.Drawing.Point(613, 95)
        Me.lblBrf.Name = "lblBrf"
        Me.lblBrf.Size = New System.Drawing.Size(95, 23)
        Me.lblBrf.TabIndex = 12
        Me.lblBrf.Text = "BRF-Nr."
        Me.lblBrf.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(12, 95)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 23)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Kostenträger"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(498, 39)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(68, 23)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "nach"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(12, 39)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 23)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "von"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(12, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Buchungstext"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Black
        Me.Label5.Location = New System.Drawing.Point(15, 67)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 23)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Fahrgast"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Black
        Me.Label6.Location = New System.Drawing.Point(718, 66)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(170, 23)
        Me.Label6.TabIndex = 8
        Me.Label6.Text = "Wartezeit (Std : Min)"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblKnr
        '
        Me.lblKnr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKnr.ForeColor = System.Drawing.Color.Black
        Me.lblKnr.Location = New System.Drawing.Point(17, 123)
        Me.lblKnr.Name = "lblKnr"
        Me.lblKnr.Size = New System.Drawing.Size(95, 23)
        Me.lblKnr.TabIndex = 14
        Me.lblKnr.Text = "Kartennr."
        Me.lblKnr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblAbl
        '
        Me.lblAbl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAbl.ForeColor = System.Drawing.Color.Black
        Me.lblAbl.Location = New System.Drawing.Point(709, 123)
        Me.lblAbl.Name = "lblAbl"
        Me.lblAbl.Size = New System.Drawing.Size(111, 23)
        Me.lblAbl.TabIndex = 16
        Me.lblAbl.Text = "Ablaufdatum"
        Me.lblAbl.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtWarte
        '
        Me.txtWarte.AllowEmpty = True
        Me.txtWarte.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtWarte.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWarte.EmptyIsNow = False
        Me.txtWarte.FireEnterEvent = False
        Me.txtWarte.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWarte.HandleTabInternal = False
        Me.txtWarte.IgnoreInpErrors = False
        Me.txtWarte.IsEmpty = False
        Me.txtWarte.Location = New System.Drawing.Point(894, 67)
        Me.txtWarte.MaximumValue = System.TimeSpan.Parse("23:59:00")
        Me.txtWarte.Name = "txtWarte"
        Me.txtWarte.ShowWarning = True
        Me.txtWarte.Size = New System.Drawing.Size(43, 22)
        Me.txtWarte.TabIndex = 9
        Me.txtWarte.Value = System.TimeSpan.Parse("00:00:00")
        Me.txtWarte.WithSeconds = False
        '
        'txtAbl
        '
        Me.txtAbl.AllowEmpty = True
        Me.txtAbl.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtAbl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtAbl.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtAbl.EmptyIsNow = True
        Me.txtAbl.FireEnterEvent = False
        Me.txtAbl.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAbl.Format = "dd/MM/yyyy"
        Me.txtAbl.HandleTabInternal = False
        Me.txtAbl.IgnoreInpErrors = False
        Me.txtAbl.Location = New System.Drawing.Point(837, 123)
        Me.txtAbl.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtAbl.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtAbl.Name = "txtAbl"
        Me.txtAbl.ShowWarning = True
        Me.txtAbl.Size = New System.Drawing.Size(100, 22)
        Me.txtAbl.TabIndex = 17
        Me.txtAbl.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtAbl.WorkYear = 2011
        '
        'txtKnr
        '
        Me.txtKnr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKnr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKnr.FireEnterEvent = False
        Me.txtKnr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKnr.Location = New System.Drawing.Point(118, 125)
        Me.txtKnr.Name = "txtKnr"
        Me.txtKnr.Size = New System.Drawing.Size(514, 22)
        Me.txtKnr.TabIndex = 15
        '
        'txtBrf
        '
        Me.txtBrf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBrf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBrf.FireEnterEvent = False
        Me.txtBrf.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBrf.Location = New System.Drawing.Point(720, 96)
        Me.txtBrf.Name = "txtBrf"
        Me.txtBrf.Size = New System.Drawing.Size(217, 22)
        Me.txtBrf.TabIndex = 13
        '
        'txtKst
        '
        Me.txtKst.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKst.FireEnterEvent = False
        Me.txtKst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKst.Location = New System.Drawing.Point(118, 96)
        Me.txtKst.Name = "txtKst"
        Me.txtKst.Size = New System.Drawing.Size(514, 22)
        Me.txtKst.TabIndex = 11
        '
        'txtGast
        '
        Me.txtGast.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtGast.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtGast.FireEnterEvent = False
        Me.txtGast.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtGast.Location = New System.Drawing.Point(118, 67)
        Me.txtGast.Name = "txtGast"
        Me.txtGast.Size = New System.Drawing.Size(514, 22)
        Me.txtGast.TabIndex = 7
        '
        'txtZiel
        '
        Me.txtZiel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZiel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZiel.FireEnterEvent = False
        Me.txtZiel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZiel.Location = New System.Drawing.Point(572, 39)
        Me.txtZiel.Name = "txtZiel"
        Me.txtZiel.Size = New System.Drawing.Size(365, 22)
        Me.txtZiel.TabIndex = 5
        '
        'txtStart
        '
        Me.txtStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStart.FireEnterEvent = False
        Me.txtStart.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStart.Location = New System.Drawing.Point(118, 39)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(374, 22)
        Me.txtStart.TabIndex = 3
        '
        'txtBuch
        '
        Me.txtBuch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBuch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBuch.FireEnterEvent = False
        Me.txtBuch.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBuch.Location = New System.Drawing.Point(118, 11)
        Me.txtBuch.Name = "txtBuch"
        Me.txtBuch.Size = New System.Drawing.Size(819, 22)
        Me.txtBuch.TabIndex = 1
        '
        'ucChld_PrsData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtWarte)
        Me.Controls.Add(Me.txtAbl)
        Me.Controls.Add(Me.txtKnr)
        Me.Controls.Add(Me.txtBrf)
        Me.Controls.Add(Me.txtKst)
        Me.Controls.Add(Me.txtGast)
        Me.Controls.Add(Me.txtZiel)
        Me.Controls.Add(Me.txtStart)
        Me.Controls.Add(Me.txtBuch)
        Me.Controls.Add(Me.lblAbl)
        Me.Controls.Add(Me.lblKnr)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.lblBrf)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximumSize = New System.Drawing.Size(940, 150)
        Me.MinimumSize = New System.Drawing.Size(940, 150)
        Me.Name = "ucChld_PrsData"
        Me.Size = New System.Drawing.Size(940, 150)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblBrf As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblKnr As System.Windows.Forms.Label
    Friend WithEvents lblAbl As System.Windows.Forms.Label
    Friend WithEvents txtBuch As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtStart As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtZiel As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtGast As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtKst As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtBrf As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtKnr As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtAbl As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents txtWarte As Weltenor.Common.Gui.ccQuavitoTextBoxTime

End Class
