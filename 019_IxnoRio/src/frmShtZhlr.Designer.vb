<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmShtZhlr
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.tmxLblTitle = New Weltenor.Common.Gui.ccTitleLable()
        Me.lblZschlB = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lblUmsB = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lblTourB = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.lblKmBesB = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.lblKmTotB = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lblStart = New System.Windows.Forms.Label()
        Me.lblEnde = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblZschlE = New System.Windows.Forms.Label()
        Me.lblUmsE = New System.Windows.Forms.Label()
        Me.lblTourE = New System.Windows.Forms.Label()
        Me.lblKmBesE = New System.Windows.Forms.Label()
        Me.lblKmTotE = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblZschlS = New System.Windows.Forms.Label()
        Me.lblUmsS = New System.Windows.Forms.Label()
        Me.lblTourS = New System.Windows.Forms.Label()
        Me.lblKmBesS = New System.Windows.Forms.Label()
        Me.lblKmTotS = New System.Windows.Forms.Label()
        Me.lblTimUst1 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblTimUst6 = New System.Windows.Forms.Label()
        Me.lblTimUst5 = New System.Windows.Forms.Label()
        Me.lblTimUst3 = New System.Windows.Forms.Label()
        Me.lblTimUst4 = New System.Windows.Forms.Label()
        Me.lblTimUst2 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.tmxBtnZhl = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.lblUmsG = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'tmxLblTitle
        '
        Me.tmxLblTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.tmxLblTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.tmxLblTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tmxLblTitle.Location = New System.Drawing.Point(14, 12)
        Me.tmxLblTitle.Name = "tmxLblTitle"
        Me.tmxLblTitle.Size = New System.Drawing.Size(766, 38)
        Me.tmxLblTitle.TabIndex = 1
        Me.tmxLblTitle.Text = "Zählerstände (Taxameter / TIM)"
        '
        'lblZschlB
        '
        Me.lblZschlB.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblZschlB.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZschlB.ForeColor = System.Drawing.Color.White
        Me.lblZschlB.Location = New System.Drawing.Point(681, 102)
        Me.lblZschlB.Margin = New System.Windows.Forms.Padding(3)
        Me.lblZschlB.Name = "lblZschlB"
        Me.lblZschlB.Size = New System.Drawing.Size(99, 20)
        Me.lblZschlB.TabIndex = 48
        Me.lblZschlB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(681, 73)
        Me.Label18.Margin = New System.Windows.Forms.Padding(3)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(99, 20)
        Me.Label18.TabIndex = 47
        Me.Label18.Text = "Zuschläge"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUmsB
        '
        Me.lblUmsB.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUmsB.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUmsB.ForeColor = System.Drawing.Color.White
        Me.lblUmsB.Location = New System.Drawing.Point(576, 102)
        Me.lblUmsB.Margin = New System.Windows.Forms.Padding(3)
        Me.lblUmsB.Name = "lblUmsB"
        Me.lblUmsB.Size = New System.Drawing.Size(99, 20)
        Me.lblUmsB.TabIndex = 46
        Me.lblUmsB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.Location = New System.Drawing.Point(576, 73)
        Me.Label16.Margin = New System.Windows.Forms.Padding(3)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(99, 20)
        Me.Label16.TabIndex = 45
        Me.Label16.Text = "Umsatz"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTourB
        '
        Me.lblTourB.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTourB.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTourB.ForeColor = System.Drawing.Color.White
        Me.lblTourB.Location = New System.Drawing.Point(458, 102)
        Me.lblTourB.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTourB.Name = "lblTourB"
        Me.lblTourB.Size = New System.Drawing.Size(99, 20)
        Me.lblTourB.TabIndex = 44
        Me.lblTourB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(458, 73)
        Me.Label14.Margin = New System.Windows.Forms.Padding(3)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(99, 20)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "Touren"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKmBesB
        '
        Me.lblKmBesB.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmBesB.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmBesB.ForeColor = System.Drawing.Color.White
        Me.lblKmBesB.Location = New System.Drawing.Point(353, 102)
        Me.lblKmBesB.Margin = New System.Windows.Forms.Padding(3)
        Me.lblKmBesB.Name = "lblKmBesB"
        Me.lblKmBesB.Size = New System.Drawing.Size(99, 20)
        Me.lblKmBesB.TabIndex = 42
        Me.lblKmBesB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(353, 73)
        Me.Label12.Margin = New System.Windows.Forms.Padding(3)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(99, 20)
        Me.Label12.TabIndex = 41
        Me.Label12.Text = "Besetzt-Km"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKmTotB
        '
        Me.lblKmTotB.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmTotB.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmTotB.ForeColor = System.Drawing.Color.White
        Me.lblKmTotB.Location = New System.Drawing.Point(248, 102)
        Me.lblKmTotB.Margin = New System.Windows.Forms.Padding(3)
        Me.lblKmTotB.Name = "lblKmTotB"
        Me.lblKmTotB.Size = New System.Drawing.Size(99, 20)
        Me.lblKmTotB.TabIndex = 40
        Me.lblKmTotB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(248, 73)
        Me.Label10.Margin = New System.Windows.Forms.Padding(3)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(99, 20)
        Me.Label10.TabIndex = 39
        Me.Label10.Text = "Gesamt-Km"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(21, 102)
        Me.Label1.Margin = New System.Windows.Forms.Padding(3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 20)
        Me.Label1.TabIndex = 49
        Me.Label1.Text = "Abfahrt"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStart
        '
        Me.lblStart.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblStart.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStart.ForeColor = System.Drawing.Color.White
        Me.lblStart.Location = New System.Drawing.Point(131, 102)
        Me.lblStart.Margin = New System.Windows.Forms.Padding(3)
        Me.lblStart.Name = "lblStart"
        Me.lblStart.Size = New System.Drawing.Size(99, 20)
        Me.lblStart.TabIndex = 50
        Me.lblStart.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblEnde
        '
        Me.lblEnde.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblEnde.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblEnde.ForeColor = System.Drawing.Color.White
        Me.lblEnde.Location = New System.Drawing.Point(131, 128)
        Me.lblEnde.Margin = New System.Windows.Forms.Padding(3)
        Me.lblEnde.Name = "lblEnde"
        Me.lblEnde.Size = New System.Drawing.Size(99, 20)
        Me.lblEnde.TabIndex = 57
        Me.lblEnde.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(21, 128)
        Me.Label3.Margin = New System.Windows.Forms.Padding(3)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(99, 20)
        Me.Label3.TabIndex = 56
        Me.Label3.Text = "Ankunft"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblZschlE
        '
        Me.lblZschlE.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblZschlE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZschlE.ForeColor = System.Drawing.Color.White
        Me.lblZschlE.Location = New System.Drawing.Point(681, 128)
        Me.lblZschlE.Margin = New System.Windows.Forms.Padding(3)
        Me.lblZschlE.Name = "lblZschlE"
        Me.lblZschlE.Size = New System.Drawing.Size(99, 20)
        Me.lblZschlE.TabIndex = 55
        Me.lblZschlE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUmsE
        '
        Me.lblUmsE.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUmsE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUmsE.ForeColor = System.Drawing.Color.White
        Me.lblUmsE.Location = New System.Drawing.Point(576, 128)
        Me.lblUmsE.Margin = New System.Windows.Forms.Padding(3)
        Me.lblUmsE.Name = "lblUmsE"
        Me.lblUmsE.Size = New System.Drawing.Size(99, 20)
        Me.lblUmsE.TabIndex = 54
        Me.lblUmsE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTourE
        '
        Me.lblTourE.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTourE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTourE.ForeColor = System.Drawing.Color.White
        Me.lblTourE.Location = New System.Drawing.Point(458, 128)
        Me.lblTourE.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTourE.Name = "lblTourE"
        Me.lblTourE.Size = New System.Drawing.Size(99, 20)
        Me.lblTourE.TabIndex = 53
        Me.lblTourE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblKmBesE
        '
        Me.lblKmBesE.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmBesE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmBesE.ForeColor = System.Drawing.Color.White
        Me.lblKmBesE.Location = New System.Drawing.Point(353, 128)
        Me.lblKmBesE.Margin = New System.Windows.Forms.Padding(3)
        Me.lblKmBesE.Name = "lblKmBesE"
        Me.lblKmBesE.Size = New System.Drawing.Size(99, 20)
        Me.lblKmBesE.TabIndex = 52
        Me.lblKmBesE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblKmTotE
        '
        Me.lblKmTotE.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmTotE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmTotE.ForeColor = System.Drawing.Color.White
        Me.lblKmTotE.Location = New System.Drawing.Point(248, 128)
        Me.lblKmTotE.Margin = New System.Windows.Forms.Padding(3)
        Me.lblKmTotE.Name = "lblKmTotE"
        Me.lblKmTotE.Size = New System.Drawing.Size(99, 20)
        Me.lblKmTotE.TabIndex = 51
        Me.lblKmTotE.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(131, 168)
        Me.Label2.Margin = New System.Windows.Forms.Padding(3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(99, 20)
        Me.Label2.TabIndex = 64
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label2.Visible = False
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(21, 168)
        Me.Label4.Margin = New System.Windows.Forms.Padding(3)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(99, 20)
        Me.Label4.TabIndex = 63
        Me.Label4.Text = "Schichtwerte:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblZschlS
        '
        Me.lblZschlS.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblZschlS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZschlS.ForeColor = System.Drawing.Color.White
        Me.lblZschlS.Location = New System.Drawing.Point(681, 168)
        Me.lblZschlS.Margin = New System.Windows.Forms.Padding(3)
        Me.lblZschlS.Name = "lblZschlS"
        Me.lblZschlS.Size = New System.Drawing.Size(99, 20)
        Me.lblZschlS.TabIndex = 62
        Me.lblZschlS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUmsS
        '
        Me.lblUmsS.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUmsS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUmsS.ForeColor = System.Drawing.Color.White
        Me.lblUmsS.Location = New System.Drawing.Point(576, 168)
        Me.lblUmsS.Margin = New System.Windows.Forms.Padding(3)
        Me.lblUmsS.Name = "lblUmsS"
        Me.lblUmsS.Size = New System.Drawing.Size(99, 20)
        Me.lblUmsS.TabIndex = 61
        Me.lblUmsS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTourS
        '
        Me.lblTourS.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTourS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTourS.ForeColor = System.Drawing.Color.White
        Me.lblTourS.Location = New System.Drawing.Point(458, 168)
        Me.lblTourS.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTourS.Name = "lblTourS"
        Me.lblTourS.Size = New System.Drawing.Size(99, 20)
        Me.lblTourS.TabIndex = 60
        Me.lblTourS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblKmBesS
        '
        Me.lblKmBesS.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmBesS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmBesS.ForeColor = System.Drawing.Color.White
        Me.lblKmBesS.Location = New System.Drawing.Point(353, 168)
        Me.lblKmBesS.Margin = New System.Windows.Forms.Padding(3)
        Me.lblKmBesS.Name = "lblKmBesS"
        Me.lblKmBesS.Size = New System.Drawing.Size(99, 20)
        Me.lblKmBesS.TabIndex = 59
        Me.lblKmBesS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblKmTotS
        '
        Me.lblKmTotS.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblKmTotS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmTotS.ForeColor = System.Drawing.Color.White
        Me.lblKmTotS.Location = New System.Drawing.Point(248, 168)
        Me.lblKmTotS.Margin = New System.Windows.Forms.Padding(3)
        Me.lblKmTotS.Name = "lblKmTotS"
        Me.lblKmTotS.Size = New System.Drawing.Size(99, 20)
        Me.lblKmTotS.TabIndex = 58
        Me.lblKmTotS.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTimUst1
        '
        Me.lblTimUst1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTimUst1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimUst1.ForeColor = System.Drawing.Color.White
        Me.lblTimUst1.Location = New System.Drawing.Point(131, 300)
        Me.lblTimUst1.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTimUst1.Name = "lblTimUst1"
        Me.lblTimUst1.Size = New System.Drawing.Size(99, 20)
        Me.lblTimUst1.TabIndex = 71
        Me.lblTimUst1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(21, 300)
        Me.Label6.Margin = New System.Windows.Forms.Padding(3)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(99, 20)
        Me.Label6.TabIndex = 70
        Me.Label6.Text = "TIM-Umsätze"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimUst6
        '
        Me.lblTimUst6.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTimUst6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimUst6.ForeColor = System.Drawing.Color.White
        Me.lblTimUst6.Location = New System.Drawing.Point(656, 300)
        Me.lblTimUst6.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTimUst6.Name = "lblTimUst6"
        Me.lblTimUst6.Size = New System.Drawing.Size(99, 20)
        Me.lblTimUst6.TabIndex = 69
        Me.lblTimUst6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTimUst6.Visible = False
        '
        'lblTimUst5
        '
        Me.lblTimUst5.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTimUst5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimUst5.ForeColor = System.Drawing.Color.White
        Me.lblTimUst5.Location = New System.Drawing.Point(551, 300)
        Me.lblTimUst5.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTimUst5.Name = "lblTimUst5"
        Me.lblTimUst5.Size = New System.Drawing.Size(99, 20)
        Me.lblTimUst5.TabIndex = 68
        Me.lblTimUst5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTimUst5.Visible = False
        '
        'lblTimUst3
        '
        Me.lblTimUst3.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTimUst3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimUst3.ForeColor = System.Drawing.Color.White
        Me.lblTimUst3.Location = New System.Drawing.Point(446, 300)
        Me.lblTimUst3.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTimUst3.Name = "lblTimUst3"
        Me.lblTimUst3.Size = New System.Drawing.Size(99, 20)
        Me.lblTimUst3.TabIndex = 67
        Me.lblTimUst3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.lblTimUst3.Visible = False
        '
        'lblTimUst4
        '
        Me.lblTimUst4.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTimUst4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimUst4.ForeColor = System.Drawing.Color.White
        Me.lblTimUst4.Location = New System.Drawing.Point(341, 300)
        Me.lblTimUst4.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTimUst4.Name = "lblTimUst4"
        Me.lblTimUst4.Size = New System.Drawing.Size(99, 20)
        Me.lblTimUst4.TabIndex = 66
        Me.lblTimUst4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTimUst2
        '
        Me.lblTimUst2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblTimUst2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimUst2.ForeColor = System.Drawing.Color.White
        Me.lblTimUst2.Location = New System.Drawing.Point(236, 300)
        Me.lblTimUst2.Margin = New System.Windows.Forms.Padding(3)
        Me.lblTimUst2.Name = "lblTimUst2"
        Me.lblTimUst2.Size = New System.Drawing.Size(99, 20)
        Me.lblTimUst2.TabIndex = 65
        Me.lblTimUst2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(564, 274)
        Me.Label15.Margin = New System.Windows.Forms.Padding(3)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(99, 20)
        Me.Label15.TabIndex = 76
        Me.Label15.Text = "Zuschläge"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label15.Visible = False
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(459, 274)
        Me.Label17.Margin = New System.Windows.Forms.Padding(3)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(99, 20)
        Me.Label17.TabIndex = 75
        Me.Label17.Text = "Umsatz"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Label17.Visible = False
        '
        'Label19
        '
        Me.Label19.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label19.Location = New System.Drawing.Point(341, 274)
        Me.Label19.Margin = New System.Windows.Forms.Padding(3)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(99, 20)
        Me.Label19.TabIndex = 74
        Me.Label19.Text = "ohne (0 %)"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(236, 274)
        Me.Label20.Margin = New System.Windows.Forms.Padding(3)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(99, 20)
        Me.Label20.TabIndex = 73
        Me.Label20.Text = "erm. (7 %)"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(131, 274)
        Me.Label21.Margin = New System.Windows.Forms.Padding(3)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(99, 20)
        Me.Label21.TabIndex = 72
        Me.Label21.Text = "norm. (19 %)"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tmxBtnZhl
        '
        Me.tmxBtnZhl.BackColor = System.Drawing.SystemColors.Control
        Me.tmxBtnZhl.FireEnterEvent = False
        Me.tmxBtnZhl.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tmxBtnZhl.Location = New System.Drawing.Point(331, 347)
        Me.tmxBtnZhl.MinimumSize = New System.Drawing.Size(24, 24)
        Me.tmxBtnZhl.Name = "tmxBtnZhl"
        Me.tmxBtnZhl.Size = New System.Drawing.Size(139, 47)
        Me.tmxBtnZhl.TabIndex = 77
        Me.tmxBtnZhl.Text = "Schließen"
        Me.tmxBtnZhl.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.tmxBtnZhl.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.[None]
        Me.tmxBtnZhl.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.StdButton
        Me.tmxBtnZhl.QuavitoDrawFocusRect = True
        Me.tmxBtnZhl.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Click
        Me.tmxBtnZhl.QuavitoIsMover = False
        Me.tmxBtnZhl.QuavitoWithShaddow = True
        '
        'lblUmsG
        '
        Me.lblUmsG.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblUmsG.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUmsG.ForeColor = System.Drawing.Color.White
        Me.lblUmsG.Location = New System.Drawing.Point(576, 194)
        Me.lblUmsG.Margin = New System.Windows.Forms.Padding(3)
        Me.lblUmsG.Name = "lblUmsG"
        Me.lblUmsG.Size = New System.Drawing.Size(99, 20)
        Me.lblUmsG.TabIndex = 78
        Me.lblUmsG.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmShtZhlr
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(801, 406)
        Me.Controls.Add(Me.lblUmsG)
        Me.Controls.Add(Me.tmxBtnZhl)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.Label21)
        Me.Controls.Add(Me.lblTimUst1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.lblTimUst6)
        Me.Controls.Add(Me.lblTimUst5)
        Me.Controls.Add(Me.lblTimUst3)
        Me.Controls.Add(Me.lblTimUst4)
        Me.Controls.Add(Me.lblTimUst2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.lblZschlS)
        Me.Controls.Add(Me.lblUmsS)
        Me.Controls.Add(Me.lblTourS)
        Me.Controls.Add(Me.lblKmBesS)
        Me.Controls.Add(Me.lblKmTotS)
        Me.Controls.Add(Me.lblEnde)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lblZschlE)
        Me.Controls.Add(Me.lblUmsE)
        Me.Controls.Add(Me.lblTourE)
        Me.Controls.Add(Me.lblKmBesE)
        Me.Controls.Add(Me.lblKmTotE)
        Me.Controls.Add(Me.lblStart)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblZschlB)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.lblUmsB)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.lblTourB)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.lblKmBesB)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.lblKmTotB)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.tmxLblTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.Name = "frmShtZhlr"
        Me.Text = "Taxameterzählerstände"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tmxLblTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents lblZschlB As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents lblUmsB As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblTourB As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblKmBesB As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblKmTotB As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblStart As System.Windows.Forms.Label
    Friend WithEvents lblEnde As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents lblZschlE As System.Windows.Forms.Label
    Friend WithEvents lblUmsE As System.Windows.Forms.Label
    Friend WithEvents lblTourE As System.Windows.Forms.Label
    Friend WithEvents lblKmBesE As System.Windows.Forms.Label
    Friend WithEvents lblKmTotE As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblZschlS As System.Windows.Forms.Label
    Friend WithEvents lblUmsS As System.Windows.Forms.Label
    Friend WithEvents lblTourS As System.Windows.Forms.Label
    Friend WithEvents lblKmBesS As System.Windows.Forms.Label
    Friend WithEvents lblKmTotS As System.Windows.Forms.Label
    Friend WithEvents lblTimUst1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblTimUst6 As System.Windows.Forms.Label
    Friend WithEvents lblTimUst5 As System.Windows.Forms.Label
    Friend WithEvents lblTimUst3 As System.Windows.Forms.Label
    Friend WithEvents lblTimUst4 As System.Windows.Forms.Label
    Friend WithEvents lblTimUst2 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents tmxBtnZhl As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents lblUmsG As System.Windows.Forms.Label
End Class
