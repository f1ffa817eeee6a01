<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavitoTxtDispl
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.PnlPic = New System.Windows.Forms.Panel
        Me.scrlBarH = New Weltenor.Common.Gui.ccQuavitoScrollbarH
        Me.scrlBarV = New Weltenor.Common.Gui.ccQuavitoScrollbarV
        Me.SuspendLayout()
        '
        'PnlPic
        '
        Me.PnlPic.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PnlPic.Location = New System.Drawing.Point(0, 0)
        Me.PnlPic.Name = "PnlPic"
        Me.PnlPic.Size = New System.Drawing.Size(578, 261)
        Me.PnlPic.TabIndex = 2
        '
        'scrlBarH
        '
        Me.scrlBarH.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scrlBarH.Location = New System.Drawing.Point(0, 267)
        Me.scrlBarH.Max = 100
        Me.scrlBarH.Min = 0
        Me.scrlBarH.MinimumSize = New System.Drawing.Size(100, 25)
        Me.scrlBarH.Name = "scrlBarH"
        Me.scrlBarH.ShownItems = 33
        Me.scrlBarH.Size = New System.Drawing.Size(578, 25)
        Me.scrlBarH.StepWidth = 1
        Me.scrlBarH.TabIndex = 1
        Me.scrlBarH.Text = "CcQuavitoScrollbarH1"
        Me.scrlBarH.Value = 3
        Me.scrlBarH.WheelWidth = 3
        '
        'scrlBarV
        '
        Me.scrlBarV.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.scrlBarV.Location = New System.Drawing.Point(580, 0)
        Me.scrlBarV.Max = 100
        Me.scrlBarV.Min = 0
        Me.scrlBarV.MinimumSize = New System.Drawing.Size(17, 50)
        Me.scrlBarV.Name = "scrlBarV"
        Me.scrlBarV.ShownItems = 33
        Me.scrlBarV.Size = New System.Drawing.Size(22, 261)
        Me.scrlBarV.StepWidth = 1
        Me.scrlBarV.TabIndex = 0
        Me.scrlBarV.Text = "CcQuavitoScrollbarV1"
        Me.scrlBarV.Value = 3
        Me.scrlBarV.WheelWidth = 3
        '
        'ucQuavitoTxtDispl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PnlPic)
        Me.Controls.Add(Me.scrlBarH)
        Me.Controls.Add(Me.scrlBarV)
        Me.MinimumSize = New System.Drawing.Size(150, 150)
        Me.Name = "ucQuavitoTxtDispl"
        Me.Size = New System.Drawing.Size(602, 292)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents scrlBarV As Weltenor.Common.Gui.ccQuavitoScrollbarV
    Friend WithEvents scrlBarH As Weltenor.Common.Gui.ccQuavitoScrollbarH
    Friend WithEvents PnlPic As System.Windows.Forms.Panel

End Class
