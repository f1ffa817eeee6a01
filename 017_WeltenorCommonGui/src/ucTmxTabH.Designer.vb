<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucTmxTabH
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
        Me.hdrTmx = New Weltenor.Common.Gui.ccQuavitoTabHeader
        Me.SuspendLayout()
        '
        'hdrTmx
        '
        Me.hdrTmx.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.hdrTmx.ColumnSpace = 15
        Me.hdrTmx.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.hdrTmx.LabelWidth = 120
        Me.hdrTmx.Location = New System.Drawing.Point(0, 0)
        Me.hdrTmx.Margin = New System.Windows.Forms.Padding(0)
        Me.hdrTmx.Name = "hdrTmx"
        Me.hdrTmx.Size = New System.Drawing.Size(496, 39)
        Me.hdrTmx.TabIndex = 0
        Me.hdrTmx.Text = "CcTmxTabHeader1"
        '
        'ucTmxTabH
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.hdrTmx)
        Me.Name = "ucTmxTabH"
        Me.Size = New System.Drawing.Size(496, 180)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents hdrTmx As Weltenor.Common.Gui.ccQuavitoTabHeader

End Class
