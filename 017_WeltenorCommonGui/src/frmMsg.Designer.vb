<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMsg
    Inherits System.Windows.Forms.Form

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
        CcTitleLable1 = New ccTitleLable()
        UcQuavitoMsg1 = New ucQuavitoMsg()
        SuspendLayout()
        ' 
        ' CcTitleLable1
        ' 
        CcTitleLable1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        CcTitleLable1.BackColor = System.Drawing.Color.FromArgb(CByte(204), CByte(204), CByte(204))
        CcTitleLable1.Font = New System.Drawing.Font("Arial", 14F)
        CcTitleLable1.ForeColor = System.Drawing.Color.FromArgb(CByte(255), CByte(255), CByte(255))
        CcTitleLable1.Location = New System.Drawing.Point(2, 0)
        CcTitleLable1.Name = "CcTitleLable1"
        CcTitleLable1.Size = New System.Drawing.Size(664, 36)
        CcTitleLable1.TabIndex = 0
        CcTitleLable1.Text = "Systemmitteilung"
        ' 
        ' UcQuavitoMsg1
        ' 
        UcQuavitoMsg1.BackColor = System.Drawing.Color.FromArgb(CByte(204), CByte(204), CByte(204))
        UcQuavitoMsg1.Button1Text = "CcQuavitoButton1"
        UcQuavitoMsg1.Button1Type = QuavitoCciButtonTypes.Normal
        UcQuavitoMsg1.Button1visible = False
        UcQuavitoMsg1.Button2Text = "CcQuavitoButton2"
        UcQuavitoMsg1.Button2Type = QuavitoCciButtonTypes.Normal
        UcQuavitoMsg1.Button2visible = False
        UcQuavitoMsg1.Button3Text = "CcQuavitoButton3"
        UcQuavitoMsg1.Button3Type = QuavitoCciButtonTypes.Normal
        UcQuavitoMsg1.Button3visible = False
        UcQuavitoMsg1.DrawBorder = False
        UcQuavitoMsg1.Location = New System.Drawing.Point(10, 42)
        UcQuavitoMsg1.Name = "UcQuavitoMsg1"
        UcQuavitoMsg1.Size = New System.Drawing.Size(650, 418)
        UcQuavitoMsg1.TabIndex = 1
        UcQuavitoMsg1.Text = "UcQuavitoMsg1"
        UcQuavitoMsg1.QuavitoSymbol = Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.ARZgruen
        ' 
        ' frmMsg
        ' 
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        ClientSize = New System.Drawing.Size(668, 472)
        Controls.Add(UcQuavitoMsg1)
        Controls.Add(CcTitleLable1)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Name = "frmMsg"
        Text = "frmMsg"
        ResumeLayout(False)
    End Sub
    Friend WithEvents CcTitleLable1 As ccTitleLable
    Friend WithEvents UcQuavitoMsg1 As ucQuavitoMsg
End Class
