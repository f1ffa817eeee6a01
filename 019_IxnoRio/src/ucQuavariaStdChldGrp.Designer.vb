<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucQuavariaStdChldGrp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucQuavariaStdChldGrp))
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.GrpNr = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.GrpBex = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.UcTmxButton2 = New Weltenor.Common.Gui.ucQuavitoButton
        Me.UcTmxButton1 = New Weltenor.Common.Gui.ucQuavitoButton
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Silver
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Label1.Location = New System.Drawing.Point(5, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(974, 30)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Kontogruppen anlegen"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(7, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(971, 55)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Hinweis: Diese Gruppen haben nur eine Ordnungs-, jedoch keine buchhalterische Fun" & _
            "ktion. Sie können daher beliebig angelegt und gelöscht werden."
        '
        'ListView1
        '
        Me.ListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListView1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.GrpNr, Me.GrpBex})
        Me.ListView1.GridLines = True
        Me.ListView1.Location = New System.Drawing.Point(12, 110)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.Size = New System.Drawing.Size(965, 415)
        Me.ListView1.TabIndex = 2
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'GrpNr
        '
        Me.GrpNr.Text = "Nummer"
        Me.GrpNr.Width = 100
        '
        'GrpBex
        '
        Me.GrpBex.Text = "Bezeichnung"
        Me.GrpBex.Width = 500
        '
        'UcTmxButton2
        '
        Me.UcTmxButton2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcTmxButton2.BackgroundImage = CType(resources.GetObject("UcTmxButton2.BackgroundImage"), System.Drawing.Image)
        Me.UcTmxButton2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcTmxButton2.Location = New System.Drawing.Point(791, 543)
        Me.UcTmxButton2.Name = "UcTmxButton2"
        Me.UcTmxButton2.Size = New System.Drawing.Size(161, 54)
        Me.UcTmxButton2.TabIndex = 4
        Me.UcTmxButton2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcTmxButton2.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.Menu
        Me.UcTmxButton2.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.Text
        Me.UcTmxButton2.QuavitoFunctionDescription = ""
        Me.UcTmxButton2.QuavitoFunctionID = -1
        Me.UcTmxButton2.QuavitoImageAction = CType(resources.GetObject("UcTmxButton2.QuavitoImageAction"), System.Drawing.Image)
        Me.UcTmxButton2.QuavitoImageHoover = CType(resources.GetObject("UcTmxButton2.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcTmxButton2.QuavitoImageNormal = CType(resources.GetObject("UcTmxButton2.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcTmxButton2.QuavitoIsDefault = False
        Me.UcTmxButton2.QuavitoText = "Löschen"
        '
        'UcTmxButton1
        '
        Me.UcTmxButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UcTmxButton1.BackgroundImage = CType(resources.GetObject("UcTmxButton1.BackgroundImage"), System.Drawing.Image)
        Me.UcTmxButton1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcTmxButton1.Location = New System.Drawing.Point(614, 543)
        Me.UcTmxButton1.Name = "UcTmxButton1"
        Me.UcTmxButton1.Size = New System.Drawing.Size(161, 54)
        Me.UcTmxButton1.TabIndex = 3
        Me.UcTmxButton1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcTmxButton1.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.Menu
        Me.UcTmxButton1.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.Text
        Me.UcTmxButton1.QuavitoFunctionDescription = ""
        Me.UcTmxButton1.QuavitoFunctionID = -1
        Me.UcTmxButton1.QuavitoImageAction = CType(resources.GetObject("UcTmxButton1.QuavitoImageAction"), System.Drawing.Image)
        Me.UcTmxButton1.QuavitoImageHoover = CType(resources.GetObject("UcTmxButton1.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcTmxButton1.QuavitoImageNormal = CType(resources.GetObject("UcTmxButton1.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcTmxButton1.QuavitoIsDefault = False
        Me.UcTmxButton1.QuavitoText = "Speichern"
        '
        'ucQuavariaStdChldGrp
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.UcTmxButton2)
        Me.Controls.Add(Me.UcTmxButton1)
        Me.Controls.Add(Me.ListView1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Silver
        Me.Name = "ucQuavariaStdChldGrp"
        Me.Size = New System.Drawing.Size(990, 600)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents GrpNr As System.Windows.Forms.ColumnHeader
    Friend WithEvents GrpBex As System.Windows.Forms.ColumnHeader
    Friend WithEvents UcTmxButton1 As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents UcTmxButton2 As Weltenor.Common.Gui.ucQuavitoButton

End Class
