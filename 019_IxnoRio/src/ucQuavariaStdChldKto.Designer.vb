<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaStdChldKto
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucQuavariaStdChldKto))
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TextBox3 = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.optBArt2 = New System.Windows.Forms.RadioButton
        Me.optBArt1 = New System.Windows.Forms.RadioButton
        Me.chkBArt = New System.Windows.Forms.CheckBox
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.chkMwst10 = New System.Windows.Forms.CheckBox
        Me.chkMwst9 = New System.Windows.Forms.CheckBox
        Me.chkMwst8 = New System.Windows.Forms.CheckBox
        Me.chkMwst7 = New System.Windows.Forms.CheckBox
        Me.chkMwst6 = New System.Windows.Forms.CheckBox
        Me.chkMwst5 = New System.Windows.Forms.CheckBox
        Me.chkMwst4 = New System.Windows.Forms.CheckBox
        Me.chkMwst3 = New System.Windows.Forms.CheckBox
        Me.chkMwst2 = New System.Windows.Forms.CheckBox
        Me.chkMwst1 = New System.Windows.Forms.CheckBox
        Me.chkGrpMwst = New System.Windows.Forms.CheckBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.ComboBox2 = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.UcQuavitoButton2 = New Weltenor.Common.Gui.ucQuavitoButton
        Me.UcQuavitoButton1 = New Weltenor.Common.Gui.ucQuavitoButton
        Me.Label7 = New System.Windows.Forms.Label
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.clmKtoNr = New System.Windows.Forms.ColumnHeader
        Me.clmKtoBez = New System.Windows.Forms.ColumnHeader
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(101, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Kontonummer"
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox1.Location = New System.Drawing.Point(117, 20)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(126, 22)
        Me.TextBox1.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(10, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 16)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Kontogruppe"
        '
        'ComboBox1
        '
        Me.ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(117, 48)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(306, 24)
        Me.ComboBox1.TabIndex = 3
        '
        'TextBox2
        '
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Location = New System.Drawing.Point(117, 78)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(306, 22)
        Me.TextBox2.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(76, 16)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Kontobez."
        '
        'TextBox3
        '
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox3.Location = New System.Drawing.Point(117, 164)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(306, 133)
        Me.TextBox3.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(10, 166)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Beschreibung"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.optBArt2)
        Me.GroupBox1.Controls.Add(Me.optBArt1)
        Me.GroupBox1.Controls.Add(Me.chkBArt)
        Me.GroupBox1.Location = New System.Drawing.Point(439, 24)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(387, 76)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Buchungsart"
        '
        'optBArt2
        '
        Me.optBArt2.AutoSize = True
        Me.optBArt2.Location = New System.Drawing.Point(165, 39)
        Me.optBArt2.Name = "optBArt2"
        Me.optBArt2.Size = New System.Drawing.Size(166, 20)
        Me.optBArt2.TabIndex = 2
        Me.optBArt2.Text = "Eingänge ins Haben"
        Me.optBArt2.UseVisualStyleBackColor = True
        '
        'optBArt1
        '
        Me.optBArt1.AutoSize = True
        Me.optBArt1.Checked = True
        Me.optBArt1.Location = New System.Drawing.Point(12, 39)
        Me.optBArt1.Name = "optBArt1"
        Me.optBArt1.Size = New System.Drawing.Size(147, 20)
        Me.optBArt1.TabIndex = 1
        Me.optBArt1.TabStop = True
        Me.optBArt1.Text = "Eingänge ins Soll"
        Me.optBArt1.UseVisualStyleBackColor = True
        '
        'chkBArt
        '
        Me.chkBArt.AutoSize = True
        Me.chkBArt.Checked = True
        Me.chkBArt.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBArt.Location = New System.Drawing.Point(6, 0)
        Me.chkBArt.Name = "chkBArt"
        Me.chkBArt.Size = New System.Drawing.Size(112, 20)
        Me.chkBArt.TabIndex = 0
        Me.chkBArt.Text = "Buchungsart"
        Me.chkBArt.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.chkMwst10)
        Me.GroupBox2.Controls.Add(Me.chkMwst9)
        Me.GroupBox2.Controls.Add(Me.chkMwst8)
        Me.GroupBox2.Controls.Add(Me.chkMwst7)
        Me.GroupBox2.Controls.Add(Me.chkMwst6)
        Me.GroupBox2.Controls.Add(Me.chkMwst5)
        Me.GroupBox2.Controls.Add(Me.chkMwst4)
        Me.GroupBox2.Controls.Add(Me.chkMwst3)
        Me.GroupBox2.Controls.Add(Me.chkMwst2)
        Me.GroupBox2.Controls.Add(Me.chkMwst1)
        Me.GroupBox2.Controls.Add(Me.chkGrpMwst)
        Me.GroupBox2.Location = New System.Drawing.Point(439, 117)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(386, 169)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "GroupBox2"
        '
        'chkMwst10
        '
        Me.chkMwst10.AutoSize = True
        Me.chkMwst10.Location = New System.Drawing.Point(210, 140)
        Me.chkMwst10.Name = "chkMwst10"
        Me.chkMwst10.Size = New System.Drawing.Size(78, 20)
        Me.chkMwst10.TabIndex = 10
        Me.chkMwst10.Text = "UST ??"
        Me.chkMwst10.UseVisualStyleBackColor = True
        '
        'chkMwst9
        '
        Me.chkMwst9.AutoSize = True
        Me.chkMwst9.Location = New System.Drawing.Point(210, 114)
        Me.chkMwst9.Name = "chkMwst9"
        Me.chkMwst9.Size = New System.Drawing.Size(78, 20)
        Me.chkMwst9.TabIndex = 9
        Me.chkMwst9.Text = "UST ??"
        Me.chkMwst9.UseVisualStyleBackColor = True
        '
        'chkMwst8
        '
        Me.chkMwst8.AutoSize = True
        Me.chkMwst8.Location = New System.Drawing.Point(209, 88)
        Me.chkMwst8.Name = "chkMwst8"
        Me.chkMwst8.Size = New System.Drawing.Size(85, 20)
        Me.chkMwst8.TabIndex = 8
        Me.chkMwst8.Text = "UST mix"
        Me.chkMwst8.UseVisualStyleBackColor = True
        '
        'chkMwst7
        '
        Me.chkMwst7.AutoSize = True
        Me.chkMwst7.Location = New System.Drawing.Point(209, 62)
        Me.chkMwst7.Name = "chkMwst7"
        Me.chkMwst7.Size = New System.Drawing.Size(83, 20)
        Me.chkMwst7.TabIndex = 7
        Me.chkMwst7.Text = "UST 7%"
        Me.chkMwst7.UseVisualStyleBackColor = True
        '
        'chkMwst6
        '
        Me.chkMwst6.AutoSize = True
        Me.chkMwst6.Location = New System.Drawing.Point(210, 36)
        Me.chkMwst6.Name = "chkMwst6"
        Me.chkMwst6.Size = New System.Drawing.Size(91, 20)
        Me.chkMwst6.TabIndex = 6
        Me.chkMwst6.Text = "UST 19%"
        Me.chkMwst6.UseVisualStyleBackColor = True
        '
        'chkMwst5
        '
        Me.chkMwst5.AutoSize = True
        Me.chkMwst5.Location = New System.Drawing.Point(13, 140)
        Me.chkMwst5.Name = "chkMwst5"
        Me.chkMwst5.Size = New System.Drawing.Size(78, 20)
        Me.chkMwst5.TabIndex = 5
        Me.chkMwst5.Text = "UST ??"
        Me.chkMwst5.UseVisualStyleBackColor = True
        '
        'chkMwst4
        '
        Me.chkMwst4.AutoSize = True
        Me.chkMwst4.Location = New System.Drawing.Point(13, 114)
        Me.chkMwst4.Name = "chkMwst4"
        Me.chkMwst4.Size = New System.Drawing.Size(78, 20)
        Me.chkMwst4.TabIndex = 4
        Me.chkMwst4.Text = "UST ??"
        Me.chkMwst4.UseVisualStyleBackColor = True
        '
        'chkMwst3
        '
        Me.chkMwst3.AutoSize = True
        Me.chkMwst3.Location = New System.Drawing.Point(12, 88)
        Me.chkMwst3.Name = "chkMwst3"
        Me.chkMwst3.Size = New System.Drawing.Size(85, 20)
        Me.chkMwst3.TabIndex = 3
        Me.chkMwst3.Text = "UST mix"
        Me.chkMwst3.UseVisualStyleBackColor = True
        '
        'chkMwst2
        '
        Me.chkMwst2.AutoSize = True
        Me.chkMwst2.Location = New System.Drawing.Point(12, 62)
        Me.chkMwst2.Name = "chkMwst2"
        Me.chkMwst2.Size = New System.Drawing.Size(83, 20)
        Me.chkMwst2.TabIndex = 2
        Me.chkMwst2.Text = "UST 7%"
        Me.chkMwst2.UseVisualStyleBackColor = True
        '
        'chkMwst1
        '
        Me.chkMwst1.AutoSize = True
        Me.chkMwst1.Location = New System.Drawing.Point(13, 36)
        Me.chkMwst1.Name = "chkMwst1"
        Me.chkMwst1.Size = New System.Drawing.Size(91, 20)
        Me.chkMwst1.TabIndex = 1
        Me.chkMwst1.Text = "UST 19%"
        Me.chkMwst1.UseVisualStyleBackColor = True
        '
        'chkGrpMwst
        '
        Me.chkGrpMwst.AutoSize = True
        Me.chkGrpMwst.Checked = True
        Me.chkGrpMwst.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkGrpMwst.Location = New System.Drawing.Point(6, 0)
        Me.chkGrpMwst.Name = "chkGrpMwst"
        Me.chkGrpMwst.Size = New System.Drawing.Size(131, 20)
        Me.chkGrpMwst.TabIndex = 0
        Me.chkGrpMwst.Text = "UST/VSt-Konto"
        Me.chkGrpMwst.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(451, 292)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(207, 20)
        Me.CheckBox1.TabIndex = 10
        Me.CheckBox1.Text = "Konto hat Personenkonten"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'ComboBox2
        '
        Me.ComboBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(117, 106)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(306, 24)
        Me.ComboBox2.TabIndex = 12
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 109)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(107, 16)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Abschluß über"
        '
        'TextBox4
        '
        Me.TextBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox4.Location = New System.Drawing.Point(117, 136)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(126, 22)
        Me.TextBox4.TabIndex = 14
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 138)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(109, 16)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Abschl.-Ebene"
        '
        'UcQuavitoButton2
        '
        Me.UcQuavitoButton2.BackgroundImage = CType(resources.GetObject("UcQuavitoButton2.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoButton2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoButton2.Location = New System.Drawing.Point(617, 318)
        Me.UcQuavitoButton2.Name = "UcQuavitoButton2"
        Me.UcQuavitoButton2.Size = New System.Drawing.Size(161, 61)
        Me.UcQuavitoButton2.TabIndex = 16
        Me.UcQuavitoButton2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoButton2.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.CheckBox
        Me.UcQuavitoButton2.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.Standard
        Me.UcQuavitoButton2.QuavitoFunctionDescription = ""
        Me.UcQuavitoButton2.QuavitoFunctionID = -1
        Me.UcQuavitoButton2.QuavitoImageAction = CType(resources.GetObject("UcQuavitoButton2.QuavitoImageAction"), System.Drawing.Image)
        Me.UcQuavitoButton2.QuavitoImageHoover = CType(resources.GetObject("UcQuavitoButton2.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcQuavitoButton2.QuavitoImageNormal = CType(resources.GetObject("UcQuavitoButton2.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcQuavitoButton2.QuavitoIsDefault = False
        Me.UcQuavitoButton2.QuavitoText = "Deaktivieren"
        '
        'UcQuavitoButton1
        '
        Me.UcQuavitoButton1.BackgroundImage = CType(resources.GetObject("UcQuavitoButton1.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoButton1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoButton1.Location = New System.Drawing.Point(432, 318)
        Me.UcQuavitoButton1.Name = "UcQuavitoButton1"
        Me.UcQuavitoButton1.Size = New System.Drawing.Size(161, 61)
        Me.UcQuavitoButton1.TabIndex = 15
        Me.UcQuavitoButton1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoButton1.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.CheckBox
        Me.UcQuavitoButton1.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.Standard
        Me.UcQuavitoButton1.QuavitoFunctionDescription = ""
        Me.UcQuavitoButton1.QuavitoFunctionID = -1
        Me.UcQuavitoButton1.QuavitoImageAction = CType(resources.GetObject("UcQuavitoButton1.QuavitoImageAction"), System.Drawing.Image)
        Me.UcQuavitoButton1.QuavitoImageHoover = CType(resources.GetObject("UcQuavitoButton1.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcQuavitoButton1.QuavitoImageNormal = CType(resources.GetObject("UcQuavitoButton1.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcQuavitoButton1.QuavitoIsDefault = False
        Me.UcQuavitoButton1.QuavitoText = "Speichern"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(21, 448)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(132, 16)
        Me.Label7.TabIndex = 17
        Me.Label7.Text = "Kontoauswahlliste"
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.clmKtoNr, Me.clmKtoBez})
        Me.ListView1.Location = New System.Drawing.Point(13, 393)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(859, 180)
        Me.ListView1.TabIndex = 18
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'clmKtoNr
        '
        Me.clmKtoNr.Text = "Kontonummer"
        Me.clmKtoNr.Width = 150
        '
        'clmKtoBez
        '
        Me.clmKtoBez.Text = "Kontobezeichnung"
        Me.clmKtoBez.Width = 300
        '
        'ucQuavariaStdChldKto
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.UcQuavitoButton2)
        Me.Controls.Add(Me.UcQuavitoButton1)
        Me.Controls.Add(Me.TextBox4)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ComboBox2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Silver
        Me.Name = "ucQuavariaStdChldKto"
        Me.Size = New System.Drawing.Size(888, 579)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents optBArt2 As System.Windows.Forms.RadioButton
    Friend WithEvents optBArt1 As System.Windows.Forms.RadioButton
    Friend WithEvents chkBArt As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents chkMwst3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst1 As System.Windows.Forms.CheckBox
    Friend WithEvents chkGrpMwst As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst10 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst9 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst8 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst7 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst6 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkMwst4 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents UcQuavitoButton1 As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents UcQuavitoButton2 As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents clmKtoNr As System.Windows.Forms.ColumnHeader
    Friend WithEvents clmKtoBez As System.Windows.Forms.ColumnHeader

End Class
