<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UcAllTasks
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
        Me.components = New System.ComponentModel.Container
        Dim lvwGroup1 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Allgemein", System.Windows.Forms.HorizontalAlignment.Left)
        Dim lvwGroup2 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Fahrer", System.Windows.Forms.HorizontalAlignment.Left)
        Dim lvwGroup3 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Fahrzeuge", System.Windows.Forms.HorizontalAlignment.Left)
        Dim lvwGroup4 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Kasse", System.Windows.Forms.HorizontalAlignment.Left)
        Dim lvwGroup5 As System.Windows.Forms.ListViewGroup = New System.Windows.Forms.ListViewGroup("Einstellungen", System.Windows.Forms.HorizontalAlignment.Left)
        Dim LvwItem8 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Stammdaten", "FhrStd")
        Dim LvwItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Stammdaten", "FzgStd")
        Dim LvwItem9 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Stammdaten", "QuavariaStd")
        Dim LvwItem3 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Schichtzettel", "SchichtZ")
        Dim LvwItem7 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Programm-Update", "PrgUpd")
        Dim LvwItem5 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Programm", "PrgEinst")
        Dim LvwItem4 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Online-Hilfe", "HlpOnl")
        Dim LvwItem10 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Kassenbuch", "KassenB")
        Dim LvwItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Jahr", "BearbJahr")
        Dim LvwItem15 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Datenexport")
        Dim LvwItem14 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Benutzerverwaltung", "BenVerw")
        Dim LvwItem13 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"Benutzeranmeldung", "test Eins", "Test 2"}, "LogIn")
        Dim LvwItem6 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Auswertung", "FhrAusw")
        Dim LvwItem11 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Auswertung", "FzgAusw")
        Dim LvwItem17 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Allgemein", "PrgEinst")
        Dim LvwItem12 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Aktivität", "FzgAkt")
        Dim LvwItem16 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem("Abrechnung", "FhrAbr")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UcAllTasks))
        Me.lvwSel = New System.Windows.Forms.ListView
        Me.imgLstLage2 = New System.Windows.Forms.ImageList(Me.components)
        Me.imgLstLarge = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstSmall = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgLstSmall2 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = ((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right))
        Me.lvwSel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        lvwGroup1.Header = "Allgemein"
        lvwGroup1.Name = "LvwGrpAllg"
        lvwGroup2.Header = "Fahrer"
        lvwGroup2.Name = "lvwGrpFhr"
        lvwGroup3.Header = "Fahrzeuge"
        lvwGroup3.Name = "lvwGrpFzg"
        lvwGroup4.Header = "Kasse"
        lvwGroup4.Name = "lvwGrpQuavaria"
        lvwGroup5.Header = "Einstellungen"
        lvwGroup5.Name = "lvwGrpSet"
        Me.lvwSel.Groups.AddRange(New System.Windows.Forms.ListViewGroup() {lvwGroup1, lvwGroup2, lvwGroup3, lvwGroup4, lvwGroup5})
        Me.lvwSel.HideSelection = False
        LvwItem8.Group = lvwGroup2
        LvwItem8.Tag = "104;Personalstammdaten"
        LvwItem1.Group = lvwGroup3
        LvwItem1.Tag = "102;Fahrzeugstammdaten"
        LvwItem9.Group = lvwGroup4
        LvwItem9.Tag = "103;Stammdaten Kassenbuch"
        LvwItem3.Group = lvwGroup1
        LvwItem3.Tag = "108;Schichtzettel"
        LvwItem7.Group = lvwGroup5
        LvwItem7.Tag = "106;Programmupdates"
        LvwItem5.Group = lvwGroup5
        LvwItem5.Tag = "105;Programmeinstellungen"
        LvwItem4.Group = lvwGroup5
        LvwItem4.Tag = "107;Onlinehilfe"
        LvwItem10.Group = lvwGroup4
        LvwItem10.Tag = "3;Kassenbuch"
        LvwItem2.Group = lvwGroup1
        LvwItem2.Tag = "109;Bearbeitungsjahr wechseln"
        LvwItem15.Group = lvwGroup1
        LvwItem15.Tag = "110; Datenexport "
        LvwItem14.Group = lvwGroup1
        LvwItem14.Tag = "101;Benutzerverwaltung"
        LvwItem13.Group = lvwGroup1
        LvwItem13.Tag = "100;Benutzeranmeldung"
        LvwItem13.ToolTipText = "Meldet einen Benutzer an und ab bzw. um."
        LvwItem6.Group = lvwGroup2
        LvwItem6.Tag = "4;Fahrerauswertungen"
        LvwItem11.Group = lvwGroup3
        LvwItem11.Tag = "5;Fahrzeugauswertungen"
        LvwItem17.Group = lvwGroup5
        LvwItem12.Group = lvwGroup3
        LvwItem12.Tag = "2;Fahrzeugaktivitäten"
        LvwItem16.Group = lvwGroup2
        LvwItem16.Tag = "1;Fahrerabrechnung"
        Me.lvwSel.Items.AddRange(New System.Windows.Forms.ListViewItem() {LvwItem8, LvwItem1, LvwItem9, LvwItem3, LvwItem7, LvwItem5, LvwItem4, LvwItem10, LvwItem2, LvwItem15, LvwItem14, LvwItem13, LvwItem6, LvwItem11, LvwItem17, LvwItem12, LvwItem16})
        Me.lvwSel.LargeImageList = Me.imgLstLage2
        Me.lvwSel.Location = New System.Drawing.Point(24, 24)
        Me.lvwSel.MultiSelect = False
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.Size = New System.Drawing.Size(900, 719)
        Me.lvwSel.TabIndex = 0
        Me.lvwSel.UseCompatibleStateImageBehavior = False
        '
        'imgLstLage2
        '
        Me.imgLstLage2.ImageStream = CType(resources.GetObject("imgLstLage2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgLstLage2.TransparentColor = System.Drawing.Color.Transparent
        Me.imgLstLage2.Images.SetKeyName(0, "SchichtZ")
        Me.imgLstLage2.Images.SetKeyName(1, "BearbJahr")
        Me.imgLstLage2.Images.SetKeyName(2, "DataExp")
        Me.imgLstLage2.Images.SetKeyName(3, "BenVerw")
        Me.imgLstLage2.Images.SetKeyName(4, "Einst")
        Me.imgLstLage2.Images.SetKeyName(5, "FhrAbr")
        Me.imgLstLage2.Images.SetKeyName(6, "FhrAusw")
        Me.imgLstLage2.Images.SetKeyName(7, "FhrStd")
        Me.imgLstLage2.Images.SetKeyName(8, "FzgAkt")
        Me.imgLstLage2.Images.SetKeyName(9, "FzgAusw")
        Me.imgLstLage2.Images.SetKeyName(10, "FzgStd")
        Me.imgLstLage2.Images.SetKeyName(11, "HlpOnl")
        Me.imgLstLage2.Images.SetKeyName(12, "KassenB")
        Me.imgLstLage2.Images.SetKeyName(13, "QuavariaStd")
        Me.imgLstLage2.Images.SetKeyName(14, "LogIn")
        Me.imgLstLage2.Images.SetKeyName(15, "PrgEinst")
        Me.imgLstLage2.Images.SetKeyName(16, "PrgUpd")
        Me.imgLstLage2.Images.SetKeyName(17, "PrgUpd2")
        Me.imgLstLage2.Images.SetKeyName(18, "SchichtZ_A")
        Me.imgLstLage2.Images.SetKeyName(19, "BearbJahr_A")
        Me.imgLstLage2.Images.SetKeyName(20, "DataExp_A")
        Me.imgLstLage2.Images.SetKeyName(21, "BenVerw_A")
        Me.imgLstLage2.Images.SetKeyName(22, "Einst_A")
        Me.imgLstLage2.Images.SetKeyName(23, "FhrAbr_A")
        Me.imgLstLage2.Images.SetKeyName(24, "FhrAusw_A")
        Me.imgLstLage2.Images.SetKeyName(25, "FhrStd_A")
        Me.imgLstLage2.Images.SetKeyName(26, "FzgAkt_A")
        Me.imgLstLage2.Images.SetKeyName(27, "FzgAusw_A")
        Me.imgLstLage2.Images.SetKeyName(28, "FzgStd_A")
        Me.imgLstLage2.Images.SetKeyName(29, "HlpOnl_A")
        Me.imgLstLage2.Images.SetKeyName(30, "KassenB_A")
        Me.imgLstLage2.Images.SetKeyName(31, "QuavariaStd_A")
        Me.imgLstLage2.Images.SetKeyName(32, "LogIn_A")
        Me.imgLstLage2.Images.SetKeyName(33, "PrgEinst_A")
        Me.imgLstLage2.Images.SetKeyName(34, "PrgUpd_A")
        Me.imgLstLage2.Images.SetKeyName(35, "PrgUpd2_A")
        '
        'imgLstLarge
        '
        Me.imgLstLarge.ImageStream = CType(resources.GetObject("imgLstLarge.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgLstLarge.TransparentColor = System.Drawing.Color.Transparent
        Me.imgLstLarge.Images.SetKeyName(0, "calculator.ico")
        Me.imgLstLarge.Images.SetKeyName(1, "Favorites.ico")
        Me.imgLstLarge.Images.SetKeyName(2, "Folder_stuffed.ico")
        Me.imgLstLarge.Images.SetKeyName(3, "Globe.ico")
        Me.imgLstLarge.Images.SetKeyName(4, "help.ico")
        Me.imgLstLarge.Images.SetKeyName(5, "Journal.ico")
        Me.imgLstLarge.Images.SetKeyName(6, "Network_Internet.ico")
        Me.imgLstLarge.Images.SetKeyName(7, "Settings.ico")
        Me.imgLstLarge.Images.SetKeyName(8, "Users.ico")
        Me.imgLstLarge.Images.SetKeyName(9, "document.ico")
        Me.imgLstLarge.Images.SetKeyName(10, "group.ico")
        Me.imgLstLarge.Images.SetKeyName(11, "homenet.ico")
        Me.imgLstLarge.Images.SetKeyName(12, "IPML.ICO")
        Me.imgLstLarge.Images.SetKeyName(13, "mail.ico")
        Me.imgLstLarge.Images.SetKeyName(14, "pda.ico")
        Me.imgLstLarge.Images.SetKeyName(15, "textdoc.ico")
        Me.imgLstLarge.Images.SetKeyName(16, "eventlogSuccessAudit.ico")
        Me.imgLstLarge.Images.SetKeyName(17, "TAXIS.ICO")
        Me.imgLstLarge.Images.SetKeyName(18, "Taxi01.ico")
        Me.imgLstLarge.Images.SetKeyName(19, "repair.ico")
        Me.imgLstLarge.Images.SetKeyName(20, "MessageQueuing.ico")
        Me.imgLstLarge.Images.SetKeyName(21, "Expand_large.ico")
        Me.imgLstLarge.Images.SetKeyName(22, "Help.ico")
        Me.imgLstLarge.Images.SetKeyName(23, "Webcontrol_Login.ico")
        Me.imgLstLarge.Images.SetKeyName(24, "MonthlyView.ico")
        Me.imgLstLarge.Images.SetKeyName(25, "hoovertest")
        '
        'ImgLstSmall
        '
        Me.ImgLstSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImgLstSmall.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgLstSmall.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImgLstSmall2
        '
        Me.ImgLstSmall2.ColorDepth = System.Windows.Forms.ColorDepth.Depth24Bit
        Me.ImgLstSmall2.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImgLstSmall2.TransparentColor = System.Drawing.Color.Transparent
        '
        'UcAllTasks
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Controls.Add(Me.lvwSel)
        Me.Name = "UcAllTasks"
        Me.Size = New System.Drawing.Size(955, 770)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwSel As System.Windows.Forms.ListView
    Friend WithEvents ImgLstSmall As System.Windows.Forms.ImageList
    Friend WithEvents imgLstLarge As System.Windows.Forms.ImageList
    Friend WithEvents ImgLstSmall2 As System.Windows.Forms.ImageList
    Friend WithEvents imgLstLage2 As System.Windows.Forms.ImageList

End Class
