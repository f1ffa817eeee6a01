<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucStdPers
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucStdPers))
        Me.QuavitoStep = New Weltenor.Common.Gui.ucTmxStepper()
        Me.UcQuavitoCheck7 = New Weltenor.Common.Gui.ucTmxCheck()
        Me.UcQuavitoCheck6 = New Weltenor.Common.Gui.ucTmxCheck()
        Me.UcQuavitoCheck5 = New Weltenor.Common.Gui.ucTmxCheck()
        Me.UcQuavitoCheck4 = New Weltenor.Common.Gui.ucTmxCheck()
        Me.UcQuavitoCheck3 = New Weltenor.Common.Gui.ucTmxCheck()
        Me.UcQuavitoCheck2 = New Weltenor.Common.Gui.ucTmxCheck()
        Me.UcQuavitoCheck1 = New Weltenor.Common.Gui.ucTmxCheck()
        Me.QuavitoMove = New Weltenor.Common.Gui.ucTmxMover()
        Me.quavitoPNew = New Weltenor.Common.Gui.ucQuavitoButton()
        Me.QuavitoPSave = New Weltenor.Common.Gui.ucQuavitoButton()
        Me.UcQuavitoButton3 = New Weltenor.Common.Gui.ucQuavitoButton()
        Me.lblFhr = New System.Windows.Forms.Label()
        Me.QuavitoStep.SuspendLayout()
        Me.QuavitoMove.SuspendLayout()
        Me.SuspendLayout()
        '
        'QuavitoStep
        '
        Me.QuavitoStep.Controls.Add(Me.UcQuavitoCheck7)
        Me.QuavitoStep.Controls.Add(Me.UcQuavitoCheck6)
        Me.QuavitoStep.Controls.Add(Me.UcQuavitoCheck5)
        Me.QuavitoStep.Controls.Add(Me.UcQuavitoCheck4)
        Me.QuavitoStep.Controls.Add(Me.UcQuavitoCheck3)
        Me.QuavitoStep.Controls.Add(Me.UcQuavitoCheck2)
        Me.QuavitoStep.Controls.Add(Me.UcQuavitoCheck1)
        Me.QuavitoStep.Location = New System.Drawing.Point(3, 3)
        Me.QuavitoStep.Name = "QuavitoStep"
        Me.QuavitoStep.Size = New System.Drawing.Size(994, 60)
        Me.QuavitoStep.TabIndex = 0
        '
        'UcQuavitoCheck7
        '
        Me.UcQuavitoCheck7.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck7.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck7.Checked = False
        Me.UcQuavitoCheck7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcQuavitoCheck7.Location = New System.Drawing.Point(843, 3)
        Me.UcQuavitoCheck7.Name = "UcQuavitoCheck7"
        Me.UcQuavitoCheck7.Size = New System.Drawing.Size(134, 57)
        Me.UcQuavitoCheck7.TabIndex = 6
        Me.UcQuavitoCheck7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck7.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck7.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck7.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck7.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck7.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck7.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck7.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck7.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextOnly
        Me.UcQuavitoCheck7.TmxFunctionDescription = ""
        Me.UcQuavitoCheck7.TmxFunctionID = 7
        Me.UcQuavitoCheck7.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck7.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck7.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck7.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck7.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck7.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck7.TmxIsOptionBox = True
        Me.UcQuavitoCheck7.TmxText = "Noch nicht verw."
        '
        'UcQuavitoCheck6
        '
        Me.UcQuavitoCheck6.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck6.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck6.Checked = False
        Me.UcQuavitoCheck6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcQuavitoCheck6.Location = New System.Drawing.Point(703, 3)
        Me.UcQuavitoCheck6.Name = "UcQuavitoCheck6"
        Me.UcQuavitoCheck6.Size = New System.Drawing.Size(134, 57)
        Me.UcQuavitoCheck6.TabIndex = 5
        Me.UcQuavitoCheck6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck6.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck6.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck6.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck6.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck6.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck6.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck6.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck6.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextOnly
        Me.UcQuavitoCheck6.TmxFunctionDescription = ""
        Me.UcQuavitoCheck6.TmxFunctionID = 6
        Me.UcQuavitoCheck6.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck6.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck6.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck6.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck6.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck6.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck6.TmxIsOptionBox = True
        Me.UcQuavitoCheck6.TmxText = "Noch nicht verw."
        '
        'UcQuavitoCheck5
        '
        Me.UcQuavitoCheck5.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck5.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck5.Checked = False
        Me.UcQuavitoCheck5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcQuavitoCheck5.Location = New System.Drawing.Point(563, 3)
        Me.UcQuavitoCheck5.Name = "UcQuavitoCheck5"
        Me.UcQuavitoCheck5.Size = New System.Drawing.Size(134, 57)
        Me.UcQuavitoCheck5.TabIndex = 4
        Me.UcQuavitoCheck5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck5.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck5.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck5.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck5.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck5.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck5.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck5.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck5.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextOnly
        Me.UcQuavitoCheck5.TmxFunctionDescription = ""
        Me.UcQuavitoCheck5.TmxFunctionID = 5
        Me.UcQuavitoCheck5.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck5.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck5.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck5.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck5.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck5.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck5.TmxIsOptionBox = True
        Me.UcQuavitoCheck5.TmxText = "Lohndaten"
        '
        'UcQuavitoCheck4
        '
        Me.UcQuavitoCheck4.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck4.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck4.Checked = False
        Me.UcQuavitoCheck4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcQuavitoCheck4.Location = New System.Drawing.Point(423, 3)
        Me.UcQuavitoCheck4.Name = "UcQuavitoCheck4"
        Me.UcQuavitoCheck4.Size = New System.Drawing.Size(134, 57)
        Me.UcQuavitoCheck4.TabIndex = 3
        Me.UcQuavitoCheck4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck4.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck4.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck4.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck4.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck4.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck4.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck4.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck4.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextOnly
        Me.UcQuavitoCheck4.TmxFunctionDescription = ""
        Me.UcQuavitoCheck4.TmxFunctionID = 4
        Me.UcQuavitoCheck4.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck4.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck4.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck4.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck4.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck4.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck4.TmxIsOptionBox = True
        Me.UcQuavitoCheck4.TmxText = "Betriebsdaten"
        '
        'UcQuavitoCheck3
        '
        Me.UcQuavitoCheck3.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck3.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck3.Checked = False
        Me.UcQuavitoCheck3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcQuavitoCheck3.Location = New System.Drawing.Point(283, 3)
        Me.UcQuavitoCheck3.Name = "UcQuavitoCheck3"
        Me.UcQuavitoCheck3.Size = New System.Drawing.Size(134, 57)
        Me.UcQuavitoCheck3.TabIndex = 2
        Me.UcQuavitoCheck3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck3.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck3.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck3.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck3.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck3.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck3.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck3.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck3.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextOnly
        Me.UcQuavitoCheck3.TmxFunctionDescription = ""
        Me.UcQuavitoCheck3.TmxFunctionID = 3
        Me.UcQuavitoCheck3.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck3.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck3.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck3.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck3.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck3.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck3.TmxIsOptionBox = True
        Me.UcQuavitoCheck3.TmxText = "Kontaktdaten"
        '
        'UcQuavitoCheck2
        '
        Me.UcQuavitoCheck2.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck2.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck2.Checked = False
        Me.UcQuavitoCheck2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcQuavitoCheck2.Location = New System.Drawing.Point(143, 3)
        Me.UcQuavitoCheck2.Name = "UcQuavitoCheck2"
        Me.UcQuavitoCheck2.Size = New System.Drawing.Size(134, 57)
        Me.UcQuavitoCheck2.TabIndex = 1
        Me.UcQuavitoCheck2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck2.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck2.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck2.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck2.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck2.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextOnly
        Me.UcQuavitoCheck2.TmxFunctionDescription = ""
        Me.UcQuavitoCheck2.TmxFunctionID = 2
        Me.UcQuavitoCheck2.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck2.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck2.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck2.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck2.TmxIsOptionBox = True
        Me.UcQuavitoCheck2.TmxText = "Personendaten"
        '
        'UcQuavitoCheck1
        '
        Me.UcQuavitoCheck1.BackgroundImage = CType(resources.GetObject("UcQuavitoCheck1.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoCheck1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoCheck1.Checked = False
        Me.UcQuavitoCheck1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcQuavitoCheck1.Location = New System.Drawing.Point(3, 3)
        Me.UcQuavitoCheck1.Name = "UcQuavitoCheck1"
        Me.UcQuavitoCheck1.Size = New System.Drawing.Size(134, 60)
        Me.UcQuavitoCheck1.TabIndex = 0
        Me.UcQuavitoCheck1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoCheck1.TextColor = System.Drawing.Color.Silver
        Me.UcQuavitoCheck1.TmxCheckedImageAction = CType(resources.GetObject("UcQuavitoCheck1.TmxCheckedImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxCheckedImageHoover = CType(resources.GetObject("UcQuavitoCheck1.TmxCheckedImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxCheckedImageNormal = CType(resources.GetObject("UcQuavitoCheck1.TmxCheckedImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.TextOnly
        Me.UcQuavitoCheck1.TmxFunctionDescription = ""
        Me.UcQuavitoCheck1.TmxFunctionID = 1
        Me.UcQuavitoCheck1.TmxImageAction = CType(resources.GetObject("UcQuavitoCheck1.TmxImageAction"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxImageHoover = CType(resources.GetObject("UcQuavitoCheck1.TmxImageHoover"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxImageNormal = CType(resources.GetObject("UcQuavitoCheck1.TmxImageNormal"), System.Drawing.Image)
        Me.UcQuavitoCheck1.TmxIsOptionBox = True
        Me.UcQuavitoCheck1.TmxText = "Personal wählen"
        '
        'QuavitoMove
        '
        Me.QuavitoMove.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.QuavitoMove.Controls.Add(Me.quavitoPNew)
        Me.QuavitoMove.Controls.Add(Me.QuavitoPSave)
        Me.QuavitoMove.Controls.Add(Me.UcQuavitoButton3)
        Me.QuavitoMove.Location = New System.Drawing.Point(3, 733)
        Me.QuavitoMove.Name = "QuavitoMove"
        Me.QuavitoMove.TmxNextVisible = True
        Me.QuavitoMove.TmxPrevVisible = True
        Me.QuavitoMove.Size = New System.Drawing.Size(997, 64)
        Me.QuavitoMove.TabIndex = 1
        '
        'quavitoPNew
        '
        Me.quavitoPNew.BackgroundImage = CType(resources.GetObject("quavitoPNew.BackgroundImage"), System.Drawing.Image)
        Me.quavitoPNew.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.quavitoPNew.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoPNew.ForeColor = System.Drawing.Color.Silver
        Me.quavitoPNew.Location = New System.Drawing.Point(143, 12)
        Me.quavitoPNew.Name = "quavitoPNew"
        Me.quavitoPNew.Size = New System.Drawing.Size(161, 40)
        Me.quavitoPNew.TabIndex = 3
        Me.quavitoPNew.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoPNew.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.Set2Default
        Me.quavitoPNew.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.ImageAndText
        Me.quavitoPNew.QuavitoFunctionDescription = ""
        Me.quavitoPNew.QuavitoFunctionID = 1
        Me.quavitoPNew.QuavitoImageAction = CType(resources.GetObject("quavitoPNew.QuavitoImageAction"), System.Drawing.Image)
        Me.quavitoPNew.QuavitoImageHoover = CType(resources.GetObject("quavitoPNew.QuavitoImageHoover"), System.Drawing.Image)
        Me.quavitoPNew.QuavitoImageNormal = CType(resources.GetObject("quavitoPNew.QuavitoImageNormal"), System.Drawing.Image)
        Me.quavitoPNew.QuavitoIsDefault = False
        Me.quavitoPNew.QuavitoText = "Personal neu anlegen"
        '
        'QuavitoPSave
        '
        Me.QuavitoPSave.BackgroundImage = CType(resources.GetObject("QuavitoPSave.BackgroundImage"), System.Drawing.Image)
        Me.QuavitoPSave.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.QuavitoPSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuavitoPSave.ForeColor = System.Drawing.Color.Silver
        Me.QuavitoPSave.Location = New System.Drawing.Point(418, 12)
        Me.QuavitoPSave.Name = "QuavitoPSave"
        Me.QuavitoPSave.Size = New System.Drawing.Size(161, 40)
        Me.QuavitoPSave.TabIndex = 2
        Me.QuavitoPSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.QuavitoPSave.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.IsSaver
        Me.QuavitoPSave.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.ImageAndText
        Me.QuavitoPSave.QuavitoFunctionDescription = ""
        Me.QuavitoPSave.QuavitoFunctionID = -1
        Me.QuavitoPSave.QuavitoImageAction = CType(resources.GetObject("QuavitoPSave.QuavitoImageAction"), System.Drawing.Image)
        Me.QuavitoPSave.QuavitoImageHoover = CType(resources.GetObject("QuavitoPSave.QuavitoImageHoover"), System.Drawing.Image)
        Me.QuavitoPSave.QuavitoImageNormal = CType(resources.GetObject("QuavitoPSave.QuavitoImageNormal"), System.Drawing.Image)
        Me.QuavitoPSave.QuavitoIsDefault = False
        Me.QuavitoPSave.QuavitoText = "Daten speichern"
        '
        'UcQuavitoButton3
        '
        Me.UcQuavitoButton3.BackgroundImage = CType(resources.GetObject("UcQuavitoButton3.BackgroundImage"), System.Drawing.Image)
        Me.UcQuavitoButton3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.UcQuavitoButton3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UcQuavitoButton3.ForeColor = System.Drawing.Color.Silver
        Me.UcQuavitoButton3.Location = New System.Drawing.Point(585, 12)
        Me.UcQuavitoButton3.Name = "UcQuavitoButton3"
        Me.UcQuavitoButton3.Size = New System.Drawing.Size(161, 40)
        Me.UcQuavitoButton3.TabIndex = 4
        Me.UcQuavitoButton3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.UcQuavitoButton3.QuavitoButtonTypeMode = Weltenor.Common.Gui.TmxBtnTypeModes.IsCancel
        Me.UcQuavitoButton3.QuavitoDisplayMode = Weltenor.Common.Gui.TmxBtnChkDisplayModes.ImageAndText
        Me.UcQuavitoButton3.QuavitoFunctionDescription = ""
        Me.UcQuavitoButton3.QuavitoFunctionID = -1
        Me.UcQuavitoButton3.QuavitoImageAction = CType(resources.GetObject("UcQuavitoButton3.QuavitoImageAction"), System.Drawing.Image)
        Me.UcQuavitoButton3.QuavitoImageHoover = CType(resources.GetObject("UcQuavitoButton3.QuavitoImageHoover"), System.Drawing.Image)
        Me.UcQuavitoButton3.QuavitoImageNormal = CType(resources.GetObject("UcQuavitoButton3.QuavitoImageNormal"), System.Drawing.Image)
        Me.UcQuavitoButton3.QuavitoIsDefault = False
        Me.UcQuavitoButton3.QuavitoText = "Beenden"
        '
        'lblFhr
        '
        Me.lblFhr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblFhr.BackColor = System.Drawing.Color.Silver
        Me.lblFhr.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFhr.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFhr.Location = New System.Drawing.Point(14, 69)
        Me.lblFhr.Name = "lblFhr"
        Me.lblFhr.Size = New System.Drawing.Size(973, 23)
        Me.lblFhr.TabIndex = 5
        Me.lblFhr.Text = "derzeit kein Personal gewählt"
        Me.lblFhr.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'ucStdPers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Controls.Add(Me.lblFhr)
        Me.Controls.Add(Me.QuavitoMove)
        Me.Controls.Add(Me.QuavitoStep)
        Me.Name = "ucStdPers"
        Me.Size = New System.Drawing.Size(1000, 800)
        Me.QuavitoStep.ResumeLayout(False)
        Me.QuavitoMove.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents QuavitoStep As Weltenor.Common.Gui.ucTmxStepper
    Friend WithEvents UcQuavitoCheck1 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents UcQuavitoCheck7 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents UcQuavitoCheck6 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents UcQuavitoCheck5 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents UcQuavitoCheck4 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents UcQuavitoCheck3 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents UcQuavitoCheck2 As Weltenor.Common.Gui.ucTmxCheck
    Friend WithEvents QuavitoMove As Weltenor.Common.Gui.ucTmxMover
    Friend WithEvents QuavitoPSave As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents lblFhr As System.Windows.Forms.Label
    Friend WithEvents quavitoPNew As Weltenor.Common.Gui.ucQuavitoButton
    Friend WithEvents UcQuavitoButton3 As Weltenor.Common.Gui.ucQuavitoButton

End Class
