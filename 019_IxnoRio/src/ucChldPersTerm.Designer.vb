<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldPersTerm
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
        Me.chldFS = New IxnoRio.ucChildTermin
        Me.chldPSchein = New IxnoRio.ucChildTermin
        Me.chldFunk = New IxnoRio.ucChildTermin
        Me.chldFrei1 = New IxnoRio.ucChildTermin
        Me.chldFrei2 = New IxnoRio.ucChildTermin
        Me.chldFrei3 = New IxnoRio.ucChildTermin
        Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'chldFS
        '
        Me.chldFS.Location = New System.Drawing.Point(59, 61)
        Me.chldFS.Name = "chldFS"
        Me.chldFS.Size = New System.Drawing.Size(544, 29)
        Me.chldFS.TabIndex = 0
        '
        'chldPSchein
        '
        Me.chldPSchein.Location = New System.Drawing.Point(59, 96)
        Me.chldPSchein.Name = "chldPSchein"
        Me.chldPSchein.Size = New System.Drawing.Size(544, 29)
        Me.chldPSchein.TabIndex = 1
        '
        'chldFunk
        '
        Me.chldFunk.Location = New System.Drawing.Point(59, 131)
        Me.chldFunk.Name = "chldFunk"
        Me.chldFunk.Size = New System.Drawing.Size(544, 29)
        Me.chldFunk.TabIndex = 2
        '
        'chldFrei1
        '
        Me.chldFrei1.Location = New System.Drawing.Point(59, 166)
        Me.chldFrei1.Name = "chldFrei1"
        Me.chldFrei1.Size = New System.Drawing.Size(544, 29)
        Me.chldFrei1.TabIndex = 3
        '
        'chldFrei2
        '
        Me.chldFrei2.Location = New System.Drawing.Point(59, 201)
        Me.chldFrei2.Name = "chldFrei2"
        Me.chldFrei2.Size = New System.Drawing.Size(544, 29)
        Me.chldFrei2.TabIndex = 4
        '
        'chldFrei3
        '
        Me.chldFrei3.Location = New System.Drawing.Point(59, 236)
        Me.chldFrei3.Name = "chldFrei3"
        Me.chldFrei3.Size = New System.Drawing.Size(544, 29)
        Me.chldFrei3.TabIndex = 5
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.FireEnterEvent = False
        Me.btnSave.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnSave.Location = New System.Drawing.Point(358, 480)
        Me.btnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(245, 43)
        Me.btnSave.TabIndex = 6
        Me.btnSave.Text = "Termine speichern"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.QuavitoCciNONE
        Me.btnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.QuavitoBtnType01
        Me.btnSave.QuavitoDrawFocusRect = True
        Me.btnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.QuavitoCciOnClick
        Me.btnSave.QuavitoIsMover = False
        Me.btnSave.QuavitoWithShaddow = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(63, 21)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(135, 16)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Terminbezeichnung"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(355, 21)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Ablauf / "
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(459, 21)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(114, 16)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "Vorlauf in Tagen"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(460, 42)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(52, 16)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Stufe 1"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(538, 42)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(52, 16)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Stufe 2"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(355, 42)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 16)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Termin"
        '
        'ucChldPersTerm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.chldFrei3)
        Me.Controls.Add(Me.chldFrei2)
        Me.Controls.Add(Me.chldFrei1)
        Me.Controls.Add(Me.chldFunk)
        Me.Controls.Add(Me.chldPSchein)
        Me.Controls.Add(Me.chldFS)
        Me.Name = "ucChldPersTerm"
        Me.Size = New System.Drawing.Size(960, 535)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chldFS As IxnoRio.ucChildTermin
    Friend WithEvents chldPSchein As IxnoRio.ucChildTermin
    Friend WithEvents chldFunk As IxnoRio.ucChildTermin
    Friend WithEvents chldFrei1 As IxnoRio.ucChildTermin
    Friend WithEvents chldFrei2 As IxnoRio.ucChildTermin
    Friend WithEvents chldFrei3 As IxnoRio.ucChildTermin
    Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
