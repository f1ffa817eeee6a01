<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChld_BFData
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.lblBrf = New System.Windows.Forms.Label
        Me.txtBuch = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtStart = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtZiel = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtKst = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtBrf = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Black
        Me.Label1.Location = New System.Drawing.Point(18, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Buchungstext"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.Black
        Me.Label2.Location = New System.Drawing.Point(18, 41)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 23)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "von"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.Black
        Me.Label3.Location = New System.Drawing.Point(18, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 23)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "nach"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Black
        Me.Label4.Location = New System.Drawing.Point(18, 97)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 23)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Kostenträger"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblBrf
        '
        Me.lblBrf.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBrf.ForeColor = System.Drawing.Color.Black
        Me.lblBrf.Location = New System.Drawing.Point(443, 97)
        Me.lblBrf.Name = "lblBrf"
        Me.lblBrf.Size = New System.Drawing.Size(95, 23)
        Me.lblBrf.TabIndex = 8
        Me.lblBrf.Text = "BRF-Nr."
        Me.lblBrf.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBuch
        '
        Me.txtBuch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBuch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBuch.FireEnterEvent = False
        Me.txtBuch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBuch.Location = New System.Drawing.Point(124, 14)
        Me.txtBuch.Name = "txtBuch"
        Me.txtBuch.Size = New System.Drawing.Size(643, 22)
        Me.txtBuch.TabIndex = 1
        '
        'txtStart
        '
        Me.txtStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStart.FireEnterEvent = False
        Me.txtStart.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStart.Location = New System.Drawing.Point(124, 42)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(643, 22)
        Me.txtStart.TabIndex = 3
        '
        'txtZiel
        '
        Me.txtZiel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZiel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZiel.FireEnterEvent = False
        Me.txtZiel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZiel.Location = New System.Drawing.Point(124, 69)
        Me.txtZiel.Name = "txtZiel"
        Me.txtZiel.Size = New System.Drawing.Size(643, 22)
        Me.txtZiel.TabIndex = 5
        '
        'txtKst
        '
        Me.txtKst.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKst.FireEnterEvent = False
        Me.txtKst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKst.Location = New System.Drawing.Point(124, 98)
        Me.txtKst.Name = "txtKst"
        Me.txtKst.Size = New System.Drawing.Size(295, 22)
        Me.txtKst.TabIndex = 7
        '
        'txtBrf
        '
        Me.txtBrf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBrf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBrf.FireEnterEvent = False
        Me.txtBrf.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBrf.Location = New System.Drawing.Point(544, 97)
        Me.txtBrf.Name = "txtBrf"
        Me.txtBrf.Size = New System.Drawing.Size(223, 22)
        Me.txtBrf.TabIndex = 9
        '
        'ucChld_BFData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtBrf)
        Me.Controls.Add(Me.txtKst)
        Me.Controls.Add(Me.txtZiel)
        Me.Controls.Add(Me.txtStart)
        Me.Controls.Add(Me.txtBuch)
        Me.Controls.Add(Me.lblBrf)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.MaximumSize = New System.Drawing.Size(940, 150)
        Me.MinimumSize = New System.Drawing.Size(940, 150)
        Me.Name = "ucChld_BFData"
        Me.Size = New System.Drawing.Size(940, 150)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblBrf As System.Windows.Forms.Label
    Friend WithEvents txtBuch As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtStart As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtZiel As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtKst As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtBrf As Weltenor.Common.Gui.ccQuavitoTextBox

End Class
