<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaStd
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucQuavariaStd))
        Me.quavitoStpp = New Weltenor.Common.Gui.ucQuavitoStepper
        Me.UcQuavitoCheck2 = New Weltenor.Common.Gui.ucQuavitoCheck
        Me.UcQuavitoCheck1 = New Weltenor.Common.Gui.ucQuavitoCheck
        Me.uxQuavitoChkGrp = New Weltenor.Common.Gui.ucQuavitoCheck
        Me.quavitoStpp.SuspendLayout()
        Me.SuspendLayout()
        '
        'quavitoStpp
        '
        Me.quavitoStpp.Controls.Add(Me.UcQuavitoCheck2)
        Me.quavitoStpp.Controls.Add(Me.UcQuavitoCheck1)
        Me.quavitoStpp.Controls.Add(Me.uxQuavitoChkGrp)
        Me.quavitoStpp.Location = New System.Drawing.Point(9, 6)
        Me.quavitoStpp.Margin = New System.Windows.Forms.Padding(9, 6, 9, 6)
        Me.quavitoStpp.Name = "quavitoStpp"
        Me.quavitoStpp.Size = New System.Drawing.Size(980, 105)
        Me.quavitoStpp.TabIndex = 0
        '
        'UcQuavitoCheck2
        '
        Me.UcQuavitoCheck2.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck2.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck2.Checked = False
        Me.UcQuavitoCheck2.Location = New System.Drawing.Point(420, 22)
        Me.UcQuavitoCheck2.Margin = New System.Windows.Forms.Padding(14, 7, 14, 7)
        Me.UcQuavitoCheck2.Name = "UcQuavitoCheck2"
        Me.UcQuavitoCheck2.Size = New System.Drawing.Size(133, 76)
        Me.UcQuavitoCheck2.TabIndex = 2
        Me.UcQuavitoCheck2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck2.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck2.QuavitoCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck2.QuavitoCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck2.QuavitoCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck2.QuavitoCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck2.QuavitoCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck2.QuavitoCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck2.QuavitoDisplayMode = Weltenor.Common.Gui.QuavitoBtnChkDisplayModes.TextLeftOfImage
        Me.UcQuavitoCheck2.QuavitoFunctionDescription = ""
        Me.UcQuavitoCheck2.QuavitoFunctionID = 3
        Me.UcQuavitoCheck2.QuavitoImageAction = CType(resources.GetObject("UcQuavitoCheck2.QuavitoImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck2.QuavitoImageHoover = CType(resources.GetObject("UcQuavitoCheck2.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck2.QuavitoImageNormal = CType(resources.GetObject("UcQuavitoCheck2.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck2.QuavitoIsOptionBox = True
        Me.UcQuavitoCheck2.QuavitoText = "Buchungstexte"
        '
        'UcQuavitoCheck1
        '
        Me.UcQuavitoCheck1.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck1.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck1.Checked = False
        Me.UcQuavitoCheck1.Location = New System.Drawing.Point(227, 22)
        Me.UcQuavitoCheck1.Margin = New System.Windows.Forms.Padding(14, 7, 14, 7)
        Me.UcQuavitoCheck1.Name = "UcQuavitoCheck1"
        Me.UcQuavitoCheck1.Size = New System.Drawing.Size(165, 76)
        Me.UcQuavitoCheck1.TabIndex = 1
        Me.UcQuavitoCheck1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck1.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck1.QuavitoCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck1.QuavitoCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck1.QuavitoCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck1.QuavitoCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck1.QuavitoCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck1.QuavitoCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck1.QuavitoDisplayMode = Weltenor.Common.Gui.QuavitoBtnChkDisplayModes.TextLeftOfImage
        Me.UcQuavitoCheck1.QuavitoFunctionDescription = ""
        Me.UcQuavitoCheck1.QuavitoFunctionID = 2
        Me.UcQuavitoCheck1.QuavitoImageAction = CType(resources.GetObject("UcQuavitoCheck1.QuavitoImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck1.QuavitoImageHoover = CType(resources.GetObject("UcQuavitoCheck1.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck1.QuavitoImageNormal = CType(resources.GetObject("UcQuavitoCheck1.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck1.QuavitoIsOptionBox = True
        Me.UcQuavitoCheck1.QuavitoText = "Konten"
        '
        'uxQuavitoChkGrp
        '
        Me.uxQuavitoChkGrp.BackgroundImage = CType(resources.GetObject("uxQuavitoChkGrp.BackgroundImage"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.uxQuavitoChkGrp.Checked = False
        Me.uxQuavitoChkGrp.Location = New System.Drawing.Point(76, 22)
        Me.uxQuavitoChkGrp.Margin = New System.Windows.Forms.Padding(14, 7, 14, 7)
        Me.uxQuavitoChkGrp.Name = "uxQuavitoChkGrp"
        Me.uxQuavitoChkGrp.Size = New System.Drawing.Size(123, 76)
        Me.uxQuavitoChkGrp.TabIndex = 0
        Me.uxQuavitoChkGrp.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.uxQuavitoChkGrp.TextColor = System.Drawing.Color.Silver
        Me.uxQuavitoChkGrp.QuavitoCheckedImageAction = CType(resources.GetObject("uxQuavitoChkGrp.QuavitoCheckedImageAction"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.QuavitoCheckedImageHoover = CType(resources.GetObject("uxQuavitoChkGrp.QuavitoCheckedImageHoover"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.QuavitoCheckedImageNormal = CType(resources.GetObject("uxQuavitoChkGrp.QuavitoCheckedImageNormal"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.QuavitoDisplayMode = Weltenor.Common.Gui.QuavitoBtnChkDisplayModes.TextLeftOfImage
        Me.uxQuavitoChkGrp.QuavitoFunctionDescription = ""
        Me.uxQuavitoChkGrp.QuavitoFunctionID = 1
        Me.uxQuavitoChkGrp.QuavitoImageAction = CType(resources.GetObject("uxQuavitoChkGrp.QuavitoImageAction"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.QuavitoImageHoover = CType(resources.GetObject("uxQuavitoChkGrp.QuavitoImageHoover"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.QuavitoImageNormal = CType(resources.GetObject("uxQuavitoChkGrp.QuavitoImageNormal"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.QuavitoIsOptionBox = True
        Me.uxQuavitoChkGrp.QuavitoText = "Kontogruppen"
        '
        'ucQuavariaStd
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Controls.Add(Me.quavitoStpp)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ucQuavariaStd"
        Me.Size = New System.Drawing.Size(1000, 690)
        Me.quavitoStpp.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents quavitoStpp As Weltenor.Common.Gui.ucQuavitoStepper
    Friend WithEvents UcQuavitoCheck2 As Weltenor.Common.Gui.ucQuavitoCheck
    Friend WithEvents UcQuavitoCheck1 As Weltenor.Common.Gui.ucQuavitoCheck
    Friend WithEvents uxQuavitoChkGrp As Weltenor.Common.Gui.ucQuavitoCheck
End Class
