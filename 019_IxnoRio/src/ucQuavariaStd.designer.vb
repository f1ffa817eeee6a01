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
        Me.quavitoStpp = New Weltenor.Common.Gui.ucTmxStepper
        Me.UcQuavitoCheck2 = New Weltenor.Common.Gui.ucTmxCheck
        Me.UcQuavitoCheck1 = New Weltenor.Common.Gui.ucTmxCheck
        Me.uxQuavitoChkGrp = New Weltenor.Common.Gui.ucTmxCheck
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
        Me.UcQuavitoCheck2.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck2.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck2.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck2.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextLeftOfImage
        Me.UcQuavitoCheck2.TmxFunctionDescription = ""
        Me.UcQuavitoCheck2.TmxFunctionID = 3
        Me.UcQuavitoCheck2.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck2.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck2.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck2.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxIsOptionBox = True
        Me.UcQuavitoCheck2.TmxText = "Buchungstexte"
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
        Me.UcQuavitoCheck1.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck1.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck1.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck1.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextLeftOfImage
        Me.UcQuavitoCheck1.TmxFunctionDescription = ""
        Me.UcQuavitoCheck1.TmxFunctionID = 2
        Me.UcQuavitoCheck1.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck1.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck1.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck1.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxIsOptionBox = True
        Me.UcQuavitoCheck1.TmxText = "Konten"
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
        Me.uxQuavitoChkGrp.TmxCheckedImageAction = CType(resources.GetObject("uxQuavitoChkGrp.TmxCheckedImageAction"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.TmxCheckedImageHoover = CType(resources.GetObject("uxQuavitoChkGrp.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.TmxCheckedImageNormal = CType(resources.GetObject("uxQuavitoChkGrp.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextLeftOfImage
        Me.uxQuavitoChkGrp.TmxFunctionDescription = ""
        Me.uxQuavitoChkGrp.TmxFunctionID = 1
        Me.uxQuavitoChkGrp.TmxImageAction = CType(resources.GetObject("uxQuavitoChkGrp.TmxImageAction"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.TmxImageHoover = CType(resources.GetObject("uxQuavitoChkGrp.TmxImageHoover"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.TmxImageNormal = CType(resources.GetObject("uxQuavitoChkGrp.TmxImageNormal"), System.Drawing.Image)
        Me.uxQuavitoChkGrp.TmxIsOptionBox = True
        Me.uxQuavitoChkGrp.TmxText = "Kontogruppen"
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
    Friend WithEvents quavitoStpp As Weltenor.Common.Gui.ucTmxStepper
    Friend WithEvents UcQuavitoCheck2 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents UcQuavitoCheck1 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents uxQuavitoChkGrp As Weltenor.Common.Gui.ucTmxCheck
End Class
