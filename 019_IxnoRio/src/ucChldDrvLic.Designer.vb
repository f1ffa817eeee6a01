<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldDrvLic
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
        Me.txtFsNr = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.txtFsAusst = New Weltenor.Common.Gui.ccQuavitoTextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkKl_B = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_BE = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_S = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_M = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_A1 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_A = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label4 = New System.Windows.Forms.Label
        Me.chkKl_C1 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_CE = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_C = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label5 = New System.Windows.Forms.Label
        Me.chkKl_D1 = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_DE = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_D = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label6 = New System.Windows.Forms.Label
        Me.chkKl_L = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_T = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.Label7 = New System.Windows.Forms.Label
        Me.chkKl_C1E = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.chkKl_D1E = New Weltenor.Common.Gui.ccQuavitoCheck
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Gray
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.White
        Me.Label1.Location = New System.Drawing.Point(13, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(127, 25)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = " Nummer"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFsNr
        '
        Me.txtFsNr.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtFsNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFsNr.FireEnterEvent = False
        Me.txtFsNr.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFsNr.Location = New System.Drawing.Point(161, 17)
        Me.txtFsNr.Name = "txtFsNr"
        Me.txtFsNr.Size = New System.Drawing.Size(382, 22)
        Me.txtFsNr.TabIndex = 1
        '
        'txtFsAusst
        '
        Me.txtFsAusst.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtFsAusst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFsAusst.FireEnterEvent = False
        Me.txtFsAusst.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFsAusst.Location = New System.Drawing.Point(161, 55)
        Me.txtFsAusst.Name = "txtFsAusst"
        Me.txtFsAusst.Size = New System.Drawing.Size(382, 22)
        Me.txtFsAusst.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Gray
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(13, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(127, 25)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = " Aussteller"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Gray
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.Color.White
        Me.Label3.Location = New System.Drawing.Point(13, 102)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(127, 25)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = " PKW-Klassen"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_B
        '
        Me.chkKl_B.BackColor = System.Drawing.Color.White
        Me.chkKl_B.Checked = False
        Me.chkKl_B.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_B.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_B.Location = New System.Drawing.Point(161, 106)
        Me.chkKl_B.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_B.Name = "chkKl_B"
        Me.chkKl_B.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_B.TabIndex = 5
        Me.chkKl_B.Text = "Klasse B"
        Me.chkKl_B.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_BE
        '
        Me.chkKl_BE.BackColor = System.Drawing.Color.White
        Me.chkKl_BE.Checked = False
        Me.chkKl_BE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_BE.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_BE.Location = New System.Drawing.Point(267, 106)
        Me.chkKl_BE.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_BE.Name = "chkKl_BE"
        Me.chkKl_BE.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_BE.TabIndex = 6
        Me.chkKl_BE.Text = "Klasse BE"
        Me.chkKl_BE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_S
        '
        Me.chkKl_S.BackColor = System.Drawing.Color.White
        Me.chkKl_S.Checked = False
        Me.chkKl_S.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_S.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_S.Location = New System.Drawing.Point(373, 106)
        Me.chkKl_S.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_S.Name = "chkKl_S"
        Me.chkKl_S.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_S.TabIndex = 7
        Me.chkKl_S.Text = "Klasse S"
        Me.chkKl_S.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_M
        '
        Me.chkKl_M.BackColor = System.Drawing.Color.White
        Me.chkKl_M.Checked = False
        Me.chkKl_M.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_M.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_M.Location = New System.Drawing.Point(373, 142)
        Me.chkKl_M.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_M.Name = "chkKl_M"
        Me.chkKl_M.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_M.TabIndex = 11
        Me.chkKl_M.Text = "Klasse M"
        Me.chkKl_M.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_A1
        '
        Me.chkKl_A1.BackColor = System.Drawing.Color.White
        Me.chkKl_A1.Checked = False
        Me.chkKl_A1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_A1.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_A1.Location = New System.Drawing.Point(267, 142)
        Me.chkKl_A1.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_A1.Name = "chkKl_A1"
        Me.chkKl_A1.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_A1.TabIndex = 10
        Me.chkKl_A1.Text = "Klasse A1"
        Me.chkKl_A1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_A
        '
        Me.chkKl_A.BackColor = System.Drawing.Color.White
        Me.chkKl_A.Checked = False
        Me.chkKl_A.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_A.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_A.Location = New System.Drawing.Point(161, 142)
        Me.chkKl_A.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_A.Name = "chkKl_A"
        Me.chkKl_A.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_A.TabIndex = 9
        Me.chkKl_A.Text = "Klasse A"
        Me.chkKl_A.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Gray
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.White
        Me.Label4.Location = New System.Drawing.Point(13, 138)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(127, 25)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = " KRad-Klassen"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_C1
        '
        Me.chkKl_C1.BackColor = System.Drawing.Color.White
        Me.chkKl_C1.Checked = False
        Me.chkKl_C1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_C1.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_C1.Location = New System.Drawing.Point(373, 179)
        Me.chkKl_C1.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_C1.Name = "chkKl_C1"
        Me.chkKl_C1.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_C1.TabIndex = 15
        Me.chkKl_C1.Text = "Klasse C1"
        Me.chkKl_C1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_CE
        '
        Me.chkKl_CE.BackColor = System.Drawing.Color.White
        Me.chkKl_CE.Checked = False
        Me.chkKl_CE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_CE.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_CE.Location = New System.Drawing.Point(267, 179)
        Me.chkKl_CE.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_CE.Name = "chkKl_CE"
        Me.chkKl_CE.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_CE.TabIndex = 14
        Me.chkKl_CE.Text = "Klasse CE"
        Me.chkKl_CE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_C
        '
        Me.chkKl_C.BackColor = System.Drawing.Color.White
        Me.chkKl_C.Checked = False
        Me.chkKl_C.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_C.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_C.Location = New System.Drawing.Point(161, 179)
        Me.chkKl_C.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_C.Name = "chkKl_C"
        Me.chkKl_C.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_C.TabIndex = 13
        Me.chkKl_C.Text = "Klasse C"
        Me.chkKl_C.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Gray
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(13, 175)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(127, 25)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = " LKW-Klassen"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_D1
        '
        Me.chkKl_D1.BackColor = System.Drawing.Color.White
        Me.chkKl_D1.Checked = False
        Me.chkKl_D1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_D1.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_D1.Location = New System.Drawing.Point(373, 216)
        Me.chkKl_D1.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_D1.Name = "chkKl_D1"
        Me.chkKl_D1.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_D1.TabIndex = 20
        Me.chkKl_D1.Text = "Klasse D1"
        Me.chkKl_D1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_DE
        '
        Me.chkKl_DE.BackColor = System.Drawing.Color.White
        Me.chkKl_DE.Checked = False
        Me.chkKl_DE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_DE.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_DE.Location = New System.Drawing.Point(267, 216)
        Me.chkKl_DE.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_DE.Name = "chkKl_DE"
        Me.chkKl_DE.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_DE.TabIndex = 19
        Me.chkKl_DE.Text = "Klasse DE"
        Me.chkKl_DE.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_D
        '
        Me.chkKl_D.BackColor = System.Drawing.Color.White
        Me.chkKl_D.Checked = False
        Me.chkKl_D.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_D.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_D.Location = New System.Drawing.Point(161, 216)
        Me.chkKl_D.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_D.Name = "chkKl_D"
        Me.chkKl_D.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_D.TabIndex = 18
        Me.chkKl_D.Text = "Klasse D"
        Me.chkKl_D.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Gray
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(13, 212)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(127, 25)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = " Bus-Klassen"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_L
        '
        Me.chkKl_L.BackColor = System.Drawing.Color.White
        Me.chkKl_L.Checked = False
        Me.chkKl_L.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_L.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_L.Location = New System.Drawing.Point(267, 252)
        Me.chkKl_L.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_L.Name = "chkKl_L"
        Me.chkKl_L.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_L.TabIndex = 24
        Me.chkKl_L.Text = "Klasse L"
        Me.chkKl_L.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_T
        '
        Me.chkKl_T.BackColor = System.Drawing.Color.White
        Me.chkKl_T.Checked = False
        Me.chkKl_T.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_T.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_T.Location = New System.Drawing.Point(161, 252)
        Me.chkKl_T.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_T.Name = "chkKl_T"
        Me.chkKl_T.Size = New System.Drawing.Size(100, 19)
        Me.chkKl_T.TabIndex = 23
        Me.chkKl_T.Text = "Klasse T"
        Me.chkKl_T.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Gray
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(13, 248)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(127, 25)
        Me.Label7.TabIndex = 22
        Me.Label7.Text = " Sonder-Klassen"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_C1E
        '
        Me.chkKl_C1E.BackColor = System.Drawing.Color.White
        Me.chkKl_C1E.Checked = False
        Me.chkKl_C1E.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_C1E.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_C1E.Location = New System.Drawing.Point(479, 179)
        Me.chkKl_C1E.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_C1E.Name = "chkKl_C1E"
        Me.chkKl_C1E.Size = New System.Drawing.Size(112, 19)
        Me.chkKl_C1E.TabIndex = 16
        Me.chkKl_C1E.Text = "Klasse C1E"
        Me.chkKl_C1E.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'chkKl_D1E
        '
        Me.chkKl_D1E.BackColor = System.Drawing.Color.White
        Me.chkKl_D1E.Checked = False
        Me.chkKl_D1E.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkKl_D1E.ForeColor = System.Drawing.Color.Silver
        Me.chkKl_D1E.Location = New System.Drawing.Point(479, 216)
        Me.chkKl_D1E.MinimumSize = New System.Drawing.Size(50, 16)
        Me.chkKl_D1E.Name = "chkKl_D1E"
        Me.chkKl_D1E.Size = New System.Drawing.Size(112, 19)
        Me.chkKl_D1E.TabIndex = 21
        Me.chkKl_D1E.Text = "Klasse D1E"
        Me.chkKl_D1E.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucChldDrvLic
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.chkKl_D1E)
        Me.Controls.Add(Me.chkKl_C1E)
        Me.Controls.Add(Me.chkKl_L)
        Me.Controls.Add(Me.chkKl_T)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.chkKl_D1)
        Me.Controls.Add(Me.chkKl_DE)
        Me.Controls.Add(Me.chkKl_D)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.chkKl_C1)
        Me.Controls.Add(Me.chkKl_CE)
        Me.Controls.Add(Me.chkKl_C)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.chkKl_M)
        Me.Controls.Add(Me.chkKl_A1)
        Me.Controls.Add(Me.chkKl_A)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkKl_S)
        Me.Controls.Add(Me.chkKl_BE)
        Me.Controls.Add(Me.chkKl_B)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtFsAusst)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtFsNr)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChldDrvLic"
        Me.Size = New System.Drawing.Size(594, 292)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFsNr As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtFsAusst As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkKl_B As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_BE As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_S As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_M As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_A1 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_A As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents chkKl_C1 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_CE As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_C As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents chkKl_D1 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_DE As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_D As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkKl_L As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_T As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents chkKl_C1E As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents chkKl_D1E As Weltenor.Common.Gui.ccQuavitoCheck

End Class
