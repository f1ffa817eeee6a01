<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaStdChlBtxt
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucQuavariaStdChlBtxt))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.CheckedListBox1 = New System.Windows.Forms.CheckedListBox()
        Me.UcQuavitoButton1 = New Weltenor.Common.Gui.ucQuavitoButton()
        Me.UcQuavitoButton2 = New Weltenor.Common.Gui.ucQuavitoButton()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ListView1 = New System.Windows.Forms.ListView()
        Me.GrpNr = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GrpBex = DirectCast(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(195, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Buchungstextnummer"
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox1.Location = New System.Drawing.Point(217, 16)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 22)
        Me.TextBox1.TabIndex = 1
        '
        'TextBox2
        '
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox2.Location = New System.Drawing.Point(217, 44)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(716, 128)
        Me.TextBox2.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(195, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Buchungstextnummer"
        '
        'TextBox3
        '
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox3.Location = New System.Drawing.Point(217, 178)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(100, 22)
        Me.TextBox3.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 180)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(195, 20)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Buchungsbetrag"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Location = New System.Drawing.Point(323, 178)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(157, 20)
        Me.RadioButton1.TabIndex = 6
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Im Eingang buchen"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(499, 180)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(161, 20)
        Me.RadioButton2.TabIndex = 7
        Me.RadioButton2.TabStop = True
        Me.RadioButton2.Text = "Im Ausgang buchen"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(676, 180)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(55, 20)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "MwSt"
        '
        'ComboBox1
        '
        Me.ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(737, 178)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(196, 24)
        Me.ComboBox1.TabIndex = 9
        '
        'ComboBox2
        '
        Me.ComboBox2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(217, 206)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(716, 24)
        Me.ComboBox2.TabIndex = 11
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(16, 209)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(195, 20)
        Me.Label5.TabIndex = 10
        Me.Label5.Text = "Gegenkonto"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 240)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(195, 20)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Erlaubt in"
        '
        'CheckedListBox1
        '
        Me.CheckedListBox1.FormattingEnabled = True
        Me.CheckedListBox1.Items.AddRange(New Object() {"Ein Konto 1", "Ein Konto 2", "Ein Konto 3", "Ein Konto 4", "Ein Konto 5", "Ein Konto 6", "Ein Konto 7", "etc. pp."})
        Me.CheckedListBox1.Location = New System.Drawing.Point(221, 240)
        Me.CheckedListBox1.Name = "CheckedListBox1"
        Me.CheckedListBox1.Size = New System.Drawing.Size(712, 89)
        Me.CheckedListBox1.TabIndex = 13
        '
        'UcQuavitoButton1
        '
        Me.UcQuavitoButton1.BackgroundImage = CType(resources.GetObject("UcQuavitoButton1.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoButton1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoButton1.Location = New System.Drawing.Point(589, 352)
        Me.UcQuavitoButton1.Name = "UcQuavitoButton1"
        Me.UcQuavitoButton1.Size = New System.Drawing.Size(161, 61)
        Me.UcQuavitoButton1.TabIndex = 14
        Me.UcQuavitoButton1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoButton1.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.ButtonsForInitialAndActivity
        Me.UcQuavitoButton1.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.NoCheck
        Me.UcQuavitoButton1.QuavitoFunctionDescription = ""
        Me.UcQuavitoButton1.QuavitoFunctionID = -1
        Me.UcQuavitoButton1.QuavitoImageAction = CType(resources.GetObject("UcQuavitoButton1.QuavitoImageAction"), System.Drawing.Image)
        Me.UcQuavitoButton1.QuavitoImageHoover = CType(resources.GetObject("UcQuavitoButton1.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcQuavitoButton1.QuavitoImageNormal = CType(resources.GetObject("UcQuavitoButton1.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcQuavitoButton1.QuavitoIsDefault = False
        Me.UcQuavitoButton1.QuavitoText = "Speichern"
        '
        'UcQuavitoButton2
        '
        Me.UcQuavitoButton2.BackgroundImage = CType(resources.GetObject("UcQuavitoButton2.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoButton2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoButton2.Location = New System.Drawing.Point(772, 352)
        Me.UcQuavitoButton2.Name = "UcQuavitoButton2"
        Me.UcQuavitoButton2.Size = New System.Drawing.Size(161, 61)
        Me.UcQuavitoButton2.TabIndex = 15
        Me.UcQuavitoButton2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoButton2.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.ButtonsForInitialAndActivity
        Me.UcQuavitoButton2.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.NoCheck
        Me.UcQuavitoButton2.QuavitoFunctionDescription = ""
        Me.UcQuavitoButton2.QuavitoFunctionID = -1
        Me.UcQuavitoButton2.QuavitoImageAction = CType(resources.GetObject("UcQuavitoButton2.QuavitoImageAction"), System.Drawing.Image)
        Me.UcQuavitoButton2.QuavitoImageHoover = CType(resources.GetObject("UcQuavitoButton2.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcQuavitoButton2.QuavitoImageNormal = CType(resources.GetObject("UcQuavitoButton2.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcQuavitoButton2.QuavitoIsDefault = False
        Me.UcQuavitoButton2.QuavitoText = "Löschen"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(16, 393)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(195, 20)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "TextListe"
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.GrpNr, Me.GrpBex})
        Me.ListView1.GridLines = True
        Me.ListView1.Location = New System.Drawing.Point(19, 416)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(914, 230)
        Me.ListView1.TabIndex = 17
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'GrpNr
        '
        Me.GrpNr.Text = "Nummer"
        Me.GrpNr.Width = 100
        '
        'GrpBex
        '
        Me.GrpBex.Text = "Bezeichnung"
        Me.GrpBex.Width = 500
        '
        'ucQuavariaStdChlBtxt
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.UcQuavitoButton2)
        Me.Controls.Add(Me.UcQuavitoButton1)
        Me.Controls.Add(Me.CheckedListBox1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ComboBox2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.RadioButton2)
        Me.Controls.Add(Me.RadioButton1)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Silver
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "ucQuavariaStdChlBtxt"
        Me.Size = New System.Drawing.Size(980, 650)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents CheckedListBox1 As System.Windows.Forms.CheckedListBox
    Friend WithEvents UcQuavitoButton1 As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents UcQuavitoButton2 As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents GrpNr As System.Windows.Forms.ColumnHeader
    Friend WithEvents GrpBex As System.Windows.Forms.ColumnHeader

End Class
