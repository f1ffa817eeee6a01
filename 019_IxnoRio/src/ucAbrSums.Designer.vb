<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAbrSums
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblCap1 = New System.Windows.Forms.Label()
        Me.lblUms = New System.Windows.Forms.Label()
        Me.lblCap2 = New System.Windows.Forms.Label()
        Me.lblKosten = New System.Windows.Forms.Label()
        Me.lblCap3 = New System.Windows.Forms.Label()
        Me.lblZahlg = New System.Windows.Forms.Label()
        Me.lblCap4 = New System.Windows.Forms.Label()
        Me.lblProv = New System.Windows.Forms.Label()
        Me.lblCap5 = New System.Windows.Forms.Label()
        Me.lblSumme = New System.Windows.Forms.Label()
        Me.lblCap6 = New System.Windows.Forms.Label()
        Me.lblOpenOld = New System.Windows.Forms.Label()
        Me.lblCap7 = New System.Windows.Forms.Label()
        Me.lblTotal = New System.Windows.Forms.Label()
        Me.lblCap8 = New System.Windows.Forms.Label()
        Me.txtGiven = New System.Windows.Forms.TextBox()
        Me.lblCap9 = New System.Windows.Forms.Label()
        Me.lblRest = New System.Windows.Forms.Label()
        Me.lblCap10 = New System.Windows.Forms.Label()
        Me.txtBem = New System.Windows.Forms.TextBox()
        Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.SuspendLayout()
        '
        'lblCap1
        '
        Me.lblCap1.Location = New System.Drawing.Point(20, 20)
        Me.lblCap1.Name = "lblCap1"
        Me.lblCap1.Size = New System.Drawing.Size(220, 24)
        Me.lblCap1.Text = "Umsatz"
        Me.lblCap1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblUms
        '
        Me.lblUms.Location = New System.Drawing.Point(250, 20)
        Me.lblUms.Name = "lblUms"
        Me.lblUms.Size = New System.Drawing.Size(150, 24)
        Me.lblUms.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCap2
        '
        Me.lblCap2.Location = New System.Drawing.Point(20, 54)
        Me.lblCap2.Name = "lblCap2"
        Me.lblCap2.Size = New System.Drawing.Size(220, 24)
        Me.lblCap2.Text = "Kosten"
        Me.lblCap2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKosten
        '
        Me.lblKosten.Location = New System.Drawing.Point(250, 54)
        Me.lblKosten.Name = "lblKosten"
        Me.lblKosten.Size = New System.Drawing.Size(150, 24)
        Me.lblKosten.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCap3
        '
        Me.lblCap3.Location = New System.Drawing.Point(20, 88)
        Me.lblCap3.Name = "lblCap3"
        Me.lblCap3.Size = New System.Drawing.Size(220, 24)
        Me.lblCap3.Text = "Zahlungen"
        Me.lblCap3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblZahlg
        '
        Me.lblZahlg.Location = New System.Drawing.Point(250, 88)
        Me.lblZahlg.Name = "lblZahlg"
        Me.lblZahlg.Size = New System.Drawing.Size(150, 24)
        Me.lblZahlg.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCap4
        '
        Me.lblCap4.Location = New System.Drawing.Point(20, 122)
        Me.lblCap4.Name = "lblCap4"
        Me.lblCap4.Size = New System.Drawing.Size(220, 24)
        Me.lblCap4.Text = "Provision"
        Me.lblCap4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblProv
        '
        Me.lblProv.Location = New System.Drawing.Point(250, 122)
        Me.lblProv.Name = "lblProv"
        Me.lblProv.Size = New System.Drawing.Size(150, 24)
        Me.lblProv.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCap5
        '
        Me.lblCap5.Location = New System.Drawing.Point(20, 156)
        Me.lblCap5.Name = "lblCap5"
        Me.lblCap5.Size = New System.Drawing.Size(220, 24)
        Me.lblCap5.Text = "Summe Schichten"
        Me.lblCap5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSumme
        '
        Me.lblSumme.Location = New System.Drawing.Point(250, 156)
        Me.lblSumme.Name = "lblSumme"
        Me.lblSumme.Size = New System.Drawing.Size(150, 24)
        Me.lblSumme.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCap6
        '
        Me.lblCap6.Location = New System.Drawing.Point(20, 190)
        Me.lblCap6.Name = "lblCap6"
        Me.lblCap6.Size = New System.Drawing.Size(220, 24)
        Me.lblCap6.Text = "Offen aus Vorabrechnung"
        Me.lblCap6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOpenOld
        '
        Me.lblOpenOld.Location = New System.Drawing.Point(250, 190)
        Me.lblOpenOld.Name = "lblOpenOld"
        Me.lblOpenOld.Size = New System.Drawing.Size(150, 24)
        Me.lblOpenOld.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCap7
        '
        Me.lblCap7.Location = New System.Drawing.Point(20, 224)
        Me.lblCap7.Name = "lblCap7"
        Me.lblCap7.Size = New System.Drawing.Size(220, 24)
        Me.lblCap7.Text = "Zu zahlen"
        Me.lblCap7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTotal
        '
        Me.lblTotal.Location = New System.Drawing.Point(250, 224)
        Me.lblTotal.Name = "lblTotal"
        Me.lblTotal.Size = New System.Drawing.Size(150, 24)
        Me.lblTotal.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCap8
        '
        Me.lblCap8.Location = New System.Drawing.Point(20, 258)
        Me.lblCap8.Name = "lblCap8"
        Me.lblCap8.Size = New System.Drawing.Size(220, 24)
        Me.lblCap8.Text = "Gegeben"
        Me.lblCap8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtGiven
        '
        Me.txtGiven.Location = New System.Drawing.Point(250, 258)
        Me.txtGiven.Name = "txtGiven"
        Me.txtGiven.Size = New System.Drawing.Size(150, 24)
        Me.txtGiven.TabIndex = 7
        Me.txtGiven.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblCap9
        '
        Me.lblCap9.Location = New System.Drawing.Point(20, 292)
        Me.lblCap9.Name = "lblCap9"
        Me.lblCap9.Size = New System.Drawing.Size(220, 24)
        Me.lblCap9.Text = "Rest"
        Me.lblCap9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRest
        '
        Me.lblRest.Location = New System.Drawing.Point(250, 292)
        Me.lblRest.Name = "lblRest"
        Me.lblRest.Size = New System.Drawing.Size(150, 24)
        Me.lblRest.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblCap10
        '
        Me.lblCap10.Location = New System.Drawing.Point(20, 326)
        Me.lblCap10.Name = "lblCap10"
        Me.lblCap10.Size = New System.Drawing.Size(220, 24)
        Me.lblCap10.Text = "Bemerkung"
        Me.lblCap10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtBem
        '
        Me.txtBem.Location = New System.Drawing.Point(250, 326)
        Me.txtBem.Name = "txtBem"
        Me.txtBem.Size = New System.Drawing.Size(400, 24)
        Me.txtBem.TabIndex = 9
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(250, 370)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(200, 32)
        Me.btnSave.TabIndex = 20
        Me.btnSave.Text = "Abrechnung speichern"
        '
        'ucAbrSums
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lblCap1)
        Me.Controls.Add(Me.lblUms)
        Me.Controls.Add(Me.lblCap2)
        Me.Controls.Add(Me.lblKosten)
        Me.Controls.Add(Me.lblCap3)
        Me.Controls.Add(Me.lblZahlg)
        Me.Controls.Add(Me.lblCap4)
        Me.Controls.Add(Me.lblProv)
        Me.Controls.Add(Me.lblCap5)
        Me.Controls.Add(Me.lblSumme)
        Me.Controls.Add(Me.lblCap6)
        Me.Controls.Add(Me.lblOpenOld)
        Me.Controls.Add(Me.lblCap7)
        Me.Controls.Add(Me.lblTotal)
        Me.Controls.Add(Me.lblCap8)
        Me.Controls.Add(Me.txtGiven)
        Me.Controls.Add(Me.lblCap9)
        Me.Controls.Add(Me.lblRest)
        Me.Controls.Add(Me.lblCap10)
        Me.Controls.Add(Me.txtBem)
        Me.Controls.Add(Me.btnSave)
        Me.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold)
        Me.Name = "ucAbrSums"
        Me.Size = New System.Drawing.Size(700, 420)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCap1 As System.Windows.Forms.Label
    Friend WithEvents lblUms As System.Windows.Forms.Label
    Friend WithEvents lblCap2 As System.Windows.Forms.Label
    Friend WithEvents lblKosten As System.Windows.Forms.Label
    Friend WithEvents lblCap3 As System.Windows.Forms.Label
    Friend WithEvents lblZahlg As System.Windows.Forms.Label
    Friend WithEvents lblCap4 As System.Windows.Forms.Label
    Friend WithEvents lblProv As System.Windows.Forms.Label
    Friend WithEvents lblCap5 As System.Windows.Forms.Label
    Friend WithEvents lblSumme As System.Windows.Forms.Label
    Friend WithEvents lblCap6 As System.Windows.Forms.Label
    Friend WithEvents lblOpenOld As System.Windows.Forms.Label
    Friend WithEvents lblCap7 As System.Windows.Forms.Label
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents lblCap8 As System.Windows.Forms.Label
    Friend WithEvents txtGiven As System.Windows.Forms.TextBox
    Friend WithEvents lblCap9 As System.Windows.Forms.Label
    Friend WithEvents lblRest As System.Windows.Forms.Label
    Friend WithEvents lblCap10 As System.Windows.Forms.Label
    Friend WithEvents txtBem As System.Windows.Forms.TextBox
    Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton

End Class
