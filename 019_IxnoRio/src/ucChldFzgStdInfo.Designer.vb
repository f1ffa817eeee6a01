<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldFzgStdInfo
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
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblFzgBis = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.lblFzgVon = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.lblFzgHerst = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.lblFzgKennz = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.lblKnzTGeb = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.lblKnzBis = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.lblKnzVon = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblKnzBeh = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.lblKnzNr = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.lblTimZertBis = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.lblTimBis = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.lblTimVon = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.lblTimNr = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.lblTimID = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.lblTimSnr = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(15, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Fahrzeug"
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.lblFzgBis)
        Me.Panel1.Controls.Add(Me.Label9)
        Me.Panel1.Controls.Add(Me.lblFzgVon)
        Me.Panel1.Controls.Add(Me.Label7)
        Me.Panel1.Controls.Add(Me.lblFzgHerst)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.lblFzgKennz)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Location = New System.Drawing.Point(18, 41)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(444, 158)
        Me.Panel1.TabIndex = 1
        '
        'lblFzgBis
        '
        Me.lblFzgBis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFzgBis.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFzgBis.ForeColor = System.Drawing.Color.DarkGray
        Me.lblFzgBis.Location = New System.Drawing.Point(145, 118)
        Me.lblFzgBis.Name = "lblFzgBis"
        Me.lblFzgBis.Size = New System.Drawing.Size(278, 25)
        Me.lblFzgBis.TabIndex = 8
        Me.lblFzgBis.Text = "Label8"
        Me.lblFzgBis.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label9
        '
        Me.Label9.BackColor = System.Drawing.Color.Gray
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.White
        Me.Label9.Location = New System.Drawing.Point(12, 118)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(127, 25)
        Me.Label9.TabIndex = 7
        Me.Label9.Text = " bis"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFzgVon
        '
        Me.lblFzgVon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFzgVon.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFzgVon.ForeColor = System.Drawing.Color.DarkGray
        Me.lblFzgVon.Location = New System.Drawing.Point(145, 82)
        Me.lblFzgVon.Name = "lblFzgVon"
        Me.lblFzgVon.Size = New System.Drawing.Size(278, 25)
        Me.lblFzgVon.TabIndex = 6
        Me.lblFzgVon.Text = "Label6"
        Me.lblFzgVon.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.Color.Gray
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.White
        Me.Label7.Location = New System.Drawing.Point(12, 82)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(127, 25)
        Me.Label7.TabIndex = 5
        Me.Label7.Text = " von"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFzgHerst
        '
        Me.lblFzgHerst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFzgHerst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFzgHerst.ForeColor = System.Drawing.Color.DarkGray
        Me.lblFzgHerst.Location = New System.Drawing.Point(145, 48)
        Me.lblFzgHerst.Name = "lblFzgHerst"
        Me.lblFzgHerst.Size = New System.Drawing.Size(278, 25)
        Me.lblFzgHerst.TabIndex = 4
        Me.lblFzgHerst.Text = "Label4"
        Me.lblFzgHerst.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.Gray
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.White
        Me.Label5.Location = New System.Drawing.Point(12, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(127, 25)
        Me.Label5.TabIndex = 3
        Me.Label5.Text = " Hersteller / Typ"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFzgKennz
        '
        Me.lblFzgKennz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblFzgKennz.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFzgKennz.ForeColor = System.Drawing.Color.DarkGray
        Me.lblFzgKennz.Location = New System.Drawing.Point(145, 14)
        Me.lblFzgKennz.Name = "lblFzgKennz"
        Me.lblFzgKennz.Size = New System.Drawing.Size(278, 25)
        Me.lblFzgKennz.TabIndex = 2
        Me.lblFzgKennz.Text = "Label3"
        Me.lblFzgKennz.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Gray
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.Color.White
        Me.Label2.Location = New System.Drawing.Point(12, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(127, 25)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = " Kennzeichen"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(489, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Konzession"
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.White
        Me.Panel2.Controls.Add(Me.lblKnzTGeb)
        Me.Panel2.Controls.Add(Me.Label16)
        Me.Panel2.Controls.Add(Me.lblKnzBis)
        Me.Panel2.Controls.Add(Me.Label6)
        Me.Panel2.Controls.Add(Me.lblKnzVon)
        Me.Panel2.Controls.Add(Me.Label10)
        Me.Panel2.Controls.Add(Me.lblKnzBeh)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.lblKnzNr)
        Me.Panel2.Controls.Add(Me.Label14)
        Me.Panel2.Location = New System.Drawing.Point(492, 41)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(443, 184)
        Me.Panel2.TabIndex = 3
        '
        'lblKnzTGeb
        '
        Me.lblKnzTGeb.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKnzTGeb.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKnzTGeb.ForeColor = System.Drawing.Color.DarkGray
        Me.lblKnzTGeb.Location = New System.Drawing.Point(146, 149)
        Me.lblKnzTGeb.Name = "lblKnzTGeb"
        Me.lblKnzTGeb.Size = New System.Drawing.Size(278, 25)
        Me.lblKnzTGeb.TabIndex = 18
        Me.lblKnzTGeb.Text = "Label8"
        Me.lblKnzTGeb.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label16
        '
        Me.Label16.BackColor = System.Drawing.Color.Gray
        Me.Label16.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.White
        Me.Label16.Location = New System.Drawing.Point(13, 149)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(127, 25)
        Me.Label16.TabIndex = 17
        Me.Label16.Text = " Tarifgebiet"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKnzBis
        '
        Me.lblKnzBis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKnzBis.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKnzBis.ForeColor = System.Drawing.Color.DarkGray
        Me.lblKnzBis.Location = New System.Drawing.Point(146, 115)
        Me.lblKnzBis.Name = "lblKnzBis"
        Me.lblKnzBis.Size = New System.Drawing.Size(278, 25)
        Me.lblKnzBis.TabIndex = 16
        Me.lblKnzBis.Text = "Label8"
        Me.lblKnzBis.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label6
        '
        Me.Label6.BackColor = System.Drawing.Color.Gray
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.White
        Me.Label6.Location = New System.Drawing.Point(13, 115)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(127, 25)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = " bis"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKnzVon
        '
        Me.lblKnzVon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKnzVon.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKnzVon.ForeColor = System.Drawing.Color.DarkGray
        Me.lblKnzVon.Location = New System.Drawing.Point(146, 79)
        Me.lblKnzVon.Name = "lblKnzVon"
        Me.lblKnzVon.Size = New System.Drawing.Size(278, 25)
        Me.lblKnzVon.TabIndex = 14
        Me.lblKnzVon.Text = "Label6"
        Me.lblKnzVon.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label10
        '
        Me.Label10.BackColor = System.Drawing.Color.Gray
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.White
        Me.Label10.Location = New System.Drawing.Point(13, 79)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(127, 25)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = " von"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKnzBeh
        '
        Me.lblKnzBeh.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKnzBeh.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKnzBeh.ForeColor = System.Drawing.Color.DarkGray
        Me.lblKnzBeh.Location = New System.Drawing.Point(146, 45)
        Me.lblKnzBeh.Name = "lblKnzBeh"
        Me.lblKnzBeh.Size = New System.Drawing.Size(278, 25)
        Me.lblKnzBeh.TabIndex = 12
        Me.lblKnzBeh.Text = "Label4"
        Me.lblKnzBeh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label12
        '
        Me.Label12.BackColor = System.Drawing.Color.Gray
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.ForeColor = System.Drawing.Color.White
        Me.Label12.Location = New System.Drawing.Point(13, 45)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(127, 25)
        Me.Label12.TabIndex = 11
        Me.Label12.Text = "Behörde"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKnzNr
        '
        Me.lblKnzNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblKnzNr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKnzNr.ForeColor = System.Drawing.Color.DarkGray
        Me.lblKnzNr.Location = New System.Drawing.Point(146, 11)
        Me.lblKnzNr.Name = "lblKnzNr"
        Me.lblKnzNr.Size = New System.Drawing.Size(278, 25)
        Me.lblKnzNr.TabIndex = 10
        Me.lblKnzNr.Text = "Label3"
        Me.lblKnzNr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label14
        '
        Me.Label14.BackColor = System.Drawing.Color.Gray
        Me.Label14.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.ForeColor = System.Drawing.Color.White
        Me.Label14.Location = New System.Drawing.Point(13, 11)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(127, 25)
        Me.Label14.TabIndex = 9
        Me.Label14.Text = " Nummer / ID"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(15, 261)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 16)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "TIM-Karte"
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.White
        Me.Panel3.Controls.Add(Me.lblTimZertBis)
        Me.Panel3.Controls.Add(Me.Label24)
        Me.Panel3.Controls.Add(Me.lblTimBis)
        Me.Panel3.Controls.Add(Me.Label22)
        Me.Panel3.Controls.Add(Me.lblTimVon)
        Me.Panel3.Controls.Add(Me.Label20)
        Me.Panel3.Controls.Add(Me.lblTimNr)
        Me.Panel3.Controls.Add(Me.Label18)
        Me.Panel3.Controls.Add(Me.lblTimID)
        Me.Panel3.Controls.Add(Me.Label15)
        Me.Panel3.Controls.Add(Me.lblTimSnr)
        Me.Panel3.Controls.Add(Me.Label11)
        Me.Panel3.Location = New System.Drawing.Point(19, 280)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(443, 232)
        Me.Panel3.TabIndex = 5
        '
        'lblTimZertBis
        '
        Me.lblTimZertBis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTimZertBis.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimZertBis.ForeColor = System.Drawing.Color.DarkGray
        Me.lblTimZertBis.Location = New System.Drawing.Point(144, 190)
        Me.lblTimZertBis.Name = "lblTimZertBis"
        Me.lblTimZertBis.Size = New System.Drawing.Size(278, 25)
        Me.lblTimZertBis.TabIndex = 22
        Me.lblTimZertBis.Text = "Label3"
        Me.lblTimZertBis.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label24
        '
        Me.Label24.BackColor = System.Drawing.Color.Gray
        Me.Label24.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label24.ForeColor = System.Drawing.Color.White
        Me.Label24.Location = New System.Drawing.Point(11, 190)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(127, 25)
        Me.Label24.TabIndex = 21
        Me.Label24.Text = " Zertifikatsende"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimBis
        '
        Me.lblTimBis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTimBis.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimBis.ForeColor = System.Drawing.Color.DarkGray
        Me.lblTimBis.Location = New System.Drawing.Point(144, 154)
        Me.lblTimBis.Name = "lblTimBis"
        Me.lblTimBis.Size = New System.Drawing.Size(278, 25)
        Me.lblTimBis.TabIndex = 20
        Me.lblTimBis.Text = "Label3"
        Me.lblTimBis.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label22
        '
        Me.Label22.BackColor = System.Drawing.Color.Gray
        Me.Label22.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.ForeColor = System.Drawing.Color.White
        Me.Label22.Location = New System.Drawing.Point(11, 154)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(127, 25)
        Me.Label22.TabIndex = 19
        Me.Label22.Text = " bis"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimVon
        '
        Me.lblTimVon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTimVon.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimVon.ForeColor = System.Drawing.Color.DarkGray
        Me.lblTimVon.Location = New System.Drawing.Point(144, 119)
        Me.lblTimVon.Name = "lblTimVon"
        Me.lblTimVon.Size = New System.Drawing.Size(278, 25)
        Me.lblTimVon.TabIndex = 18
        Me.lblTimVon.Text = "Label3"
        Me.lblTimVon.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label20
        '
        Me.Label20.BackColor = System.Drawing.Color.Gray
        Me.Label20.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.ForeColor = System.Drawing.Color.White
        Me.Label20.Location = New System.Drawing.Point(11, 119)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(127, 25)
        Me.Label20.TabIndex = 17
        Me.Label20.Text = " von"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimNr
        '
        Me.lblTimNr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTimNr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimNr.ForeColor = System.Drawing.Color.DarkGray
        Me.lblTimNr.Location = New System.Drawing.Point(144, 84)
        Me.lblTimNr.Name = "lblTimNr"
        Me.lblTimNr.Size = New System.Drawing.Size(278, 25)
        Me.lblTimNr.TabIndex = 16
        Me.lblTimNr.Text = "Label3"
        Me.lblTimNr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.Color.Gray
        Me.Label18.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.ForeColor = System.Drawing.Color.White
        Me.Label18.Location = New System.Drawing.Point(11, 84)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(127, 25)
        Me.Label18.TabIndex = 15
        Me.Label18.Text = " laufende Nr."
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimID
        '
        Me.lblTimID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTimID.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimID.ForeColor = System.Drawing.Color.DarkGray
        Me.lblTimID.Location = New System.Drawing.Point(144, 49)
        Me.lblTimID.Name = "lblTimID"
        Me.lblTimID.Size = New System.Drawing.Size(278, 25)
        Me.lblTimID.TabIndex = 14
        Me.lblTimID.Text = "Label3"
        Me.lblTimID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.Gray
        Me.Label15.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.ForeColor = System.Drawing.Color.White
        Me.Label15.Location = New System.Drawing.Point(11, 49)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(127, 25)
        Me.Label15.TabIndex = 13
        Me.Label15.Text = " ID"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimSnr
        '
        Me.lblTimSnr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblTimSnr.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTimSnr.ForeColor = System.Drawing.Color.DarkGray
        Me.lblTimSnr.Location = New System.Drawing.Point(144, 14)
        Me.lblTimSnr.Name = "lblTimSnr"
        Me.lblTimSnr.Size = New System.Drawing.Size(278, 25)
        Me.lblTimSnr.TabIndex = 12
        Me.lblTimSnr.Text = "Label3"
        Me.lblTimSnr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.BackColor = System.Drawing.Color.Gray
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.ForeColor = System.Drawing.Color.White
        Me.Label11.Location = New System.Drawing.Point(11, 14)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(127, 25)
        Me.Label11.TabIndex = 11
        Me.Label11.Text = " Seriennummer"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ucChldFzgStdInfo
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucChldFzgStdInfo"
        Me.Size = New System.Drawing.Size(960, 535)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblFzgKennz As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblFzgHerst As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblFzgBis As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblFzgVon As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lblKnzTGeb As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents lblKnzBis As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lblKnzVon As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblKnzBeh As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblKnzNr As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents lblTimID As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lblTimSnr As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents lblTimZertBis As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents lblTimBis As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents lblTimVon As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lblTimNr As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
End Class
