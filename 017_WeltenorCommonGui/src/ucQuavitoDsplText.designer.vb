<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavitoDsplText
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
        Me.PicTxt = New System.Windows.Forms.PictureBox
        CType(Me.PicTxt, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PicTxt
        '
        Me.PicTxt.BackColor = System.Drawing.Color.White
        Me.PicTxt.Location = New System.Drawing.Point(3, 3)
        Me.PicTxt.Name = "PicTxt"
        Me.PicTxt.Size = New System.Drawing.Size(576, 167)
        Me.PicTxt.TabIndex = 0
        Me.PicTxt.TabStop = False
        '
        'ucQuavitoDsplText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.PicTxt)
        Me.MinimumSize = New System.Drawing.Size(100, 100)
        Me.Name = "ucQuavitoDsplText"
        Me.Size = New System.Drawing.Size(582, 173)
        CType(Me.PicTxt, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PicTxt As System.Windows.Forms.PictureBox

End Class
