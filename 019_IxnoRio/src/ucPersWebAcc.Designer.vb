<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPersWebAcc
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
        Me.ccTitle = New Weltenor.Common.Gui.ccTitleLable
        Me.persSel = New IxnoRio.ucPSel2a
        Me.chldWebAcc = New IxnoRio.ucChldWebAcc01
        Me.SuspendLayout()
        '
        'ccTitle
        '
        Me.ccTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ccTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ccTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.ccTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.ccTitle.Location = New System.Drawing.Point(3, 3)
        Me.ccTitle.Name = "ccTitle"
        Me.ccTitle.Size = New System.Drawing.Size(994, 36)
        Me.ccTitle.TabIndex = 0
        Me.ccTitle.Text = "Verwaltung Fahrer-Web-Zugänge"
        '
        'persSel
        '
        Me.persSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.persSel.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.persSel.Location = New System.Drawing.Point(12, 45)
        Me.persSel.Name = "persSel"
        Me.persSel.Size = New System.Drawing.Size(346, 606)
        Me.persSel.TabIndex = 1
        '
        'chldWebAcc
        '
        Me.chldWebAcc.Location = New System.Drawing.Point(364, 45)
        Me.chldWebAcc.Name = "chldWebAcc"
        Me.chldWebAcc.Size = New System.Drawing.Size(630, 535)
        Me.chldWebAcc.TabIndex = 2
        '
        'ucPersWebAcc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chldWebAcc)
        Me.Controls.Add(Me.persSel)
        Me.Controls.Add(Me.ccTitle)
        Me.Name = "ucPersWebAcc"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ccTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents persSel As IxnoRio.ucPSel2a
    Friend WithEvents chldWebAcc As IxnoRio.ucChldWebAcc01
End Class
