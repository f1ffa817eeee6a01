<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPFht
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
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.quavitoDel = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoChkArtS = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.quavitoChkArtK = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.quavitoChkArtP = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.quavitoCancel = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoOK = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.quavitoChkMwSt00 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.quavitoChkMwSt19 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.quavitoChkMwSt07 = New Weltenor.Common.Gui.ccQuavitoCheck()
        Me.txtTip = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtWarte = New Weltenor.Common.Gui.ccQuavitoTextBoxTime()
        Me.txtFG = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.cmbZhlg = New Weltenor.Common.Gui.ccQuavitoCombo()
        Me.txtPrice = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtBrf = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.txtKst = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.txtZiel = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.txtStart = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.txtBuch = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.quavitoTitle = New Weltenor.Common.Gui.ccTitleLable()
        Me.txtTourPrice = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(14, 320)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 16)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Zahlungsart"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(111, 260)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 16)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "Ges.-Betrag"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(14, 204)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(94, 16)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "BRF-Nummer"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(14, 176)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(94, 16)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Kostenträger"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(14, 148)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 16)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "nach"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(14, 120)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(94, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "von"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 23)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Buchungstext"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(8, 92)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 23)
        Me.Label8.TabIndex = 3
        Me.Label8.Text = "Fahrgast"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.Color.Black
        Me.Label9.Location = New System.Drawing.Point(14, 229)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(94, 23)
        Me.Label9.TabIndex = 13
        Me.Label9.Text = "Wartezeit"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Black
        Me.Label10.Location = New System.Drawing.Point(163, 230)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(94, 23)
        Me.Label10.TabIndex = 15
        Me.Label10.Text = "(Std:Min)"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(229, 260)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(77, 16)
        Me.Label11.TabIndex = 18
        Me.Label11.Text = "Trinkgeld"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'quavitoDel
        '
        Me.quavitoDel.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoDel.FireEnterEvent = False
        Me.quavitoDel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoDel.Location = New System.Drawing.Point(482, 399)
        Me.quavitoDel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoDel.Name = "quavitoDel"
        Me.quavitoDel.Size = New System.Drawing.Size(150, 39)
        Me.quavitoDel.TabIndex = 32
        Me.quavitoDel.Text = "Entfernen"
        Me.quavitoDel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoDel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Non
        Me.quavitoDel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Del
        Me.quavitoDel.QuavitoDrawFocusRect = True
        Me.quavitoDel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Non
        Me.quavitoDel.QuavitoIsMover = False
        Me.quavitoDel.QuavitoWithShaddow = True
        '
        'quavitoChkArtS
        '
        Me.quavitoChkArtS.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkArtS.Checked = False
        Me.quavitoChkArtS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkArtS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkArtS.Location = New System.Drawing.Point(425, 336)
        Me.quavitoChkArtS.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkArtS.Name = "quavitoChkArtS"
        Me.quavitoChkArtS.Size = New System.Drawing.Size(179, 16)
        Me.quavitoChkArtS.TabIndex = 29
        Me.quavitoChkArtS.Text = "Schülerfahrt"
        Me.quavitoChkArtS.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoChkArtK
        '
        Me.quavitoChkArtK.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkArtK.Checked = False
        Me.quavitoChkArtK.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkArtK.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkArtK.Location = New System.Drawing.Point(425, 314)
        Me.quavitoChkArtK.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkArtK.Name = "quavitoChkArtK"
        Me.quavitoChkArtK.Size = New System.Drawing.Size(179, 16)
        Me.quavitoChkArtK.TabIndex = 28
        Me.quavitoChkArtK.Text = "Krankenfahrt"
        Me.quavitoChkArtK.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoChkArtP
        '
        Me.quavitoChkArtP.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkArtP.Checked = False
        Me.quavitoChkArtP.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkArtP.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkArtP.Location = New System.Drawing.Point(425, 292)
        Me.quavitoChkArtP.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkArtP.Name = "quavitoChkArtP"
        Me.quavitoChkArtP.Size = New System.Drawing.Size(179, 16)
        Me.quavitoChkArtP.TabIndex = 27
        Me.quavitoChkArtP.Text = "Personenfahrt"
        Me.quavitoChkArtP.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoCancel
        '
        Me.quavitoCancel.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoCancel.FireEnterEvent = False
        Me.quavitoCancel.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoCancel.Location = New System.Drawing.Point(308, 399)
        Me.quavitoCancel.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoCancel.Name = "quavitoCancel"
        Me.quavitoCancel.Size = New System.Drawing.Size(150, 39)
        Me.quavitoCancel.TabIndex = 31
        Me.quavitoCancel.Text = "Abbrechen"
        Me.quavitoCancel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoCancel.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Non
        Me.quavitoCancel.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Cancel
        Me.quavitoCancel.QuavitoDrawFocusRect = True
        Me.quavitoCancel.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Non
        Me.quavitoCancel.QuavitoIsMover = False
        Me.quavitoCancel.QuavitoWithShaddow = True
        '
        'quavitoOK
        '
        Me.quavitoOK.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoOK.Enabled = False
        Me.quavitoOK.FireEnterEvent = False
        Me.quavitoOK.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.quavitoOK.Location = New System.Drawing.Point(133, 399)
        Me.quavitoOK.MinimumSize = New System.Drawing.Size(24, 24)
        Me.quavitoOK.Name = "quavitoOK"
        Me.quavitoOK.Size = New System.Drawing.Size(150, 39)
        Me.quavitoOK.TabIndex = 30
        Me.quavitoOK.Text = "Übernehmen"
        Me.quavitoOK.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.quavitoOK.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.Non
        Me.quavitoOK.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.Ok
        Me.quavitoOK.QuavitoDrawFocusRect = True
        Me.quavitoOK.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.Non
        Me.quavitoOK.QuavitoIsMover = False
        Me.quavitoOK.QuavitoWithShaddow = True
        '
        'quavitoChkMwSt00
        '
        Me.quavitoChkMwSt00.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkMwSt00.Checked = False
        Me.quavitoChkMwSt00.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkMwSt00.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkMwSt00.Location = New System.Drawing.Point(557, 262)
        Me.quavitoChkMwSt00.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkMwSt00.Name = "quavitoChkMwSt00"
        Me.quavitoChkMwSt00.Size = New System.Drawing.Size(60, 16)
        Me.quavitoChkMwSt00.TabIndex = 24
        Me.quavitoChkMwSt00.Text = "0 %"
        Me.quavitoChkMwSt00.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoChkMwSt19
        '
        Me.quavitoChkMwSt19.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkMwSt19.Checked = False
        Me.quavitoChkMwSt19.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkMwSt19.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkMwSt19.Location = New System.Drawing.Point(491, 262)
        Me.quavitoChkMwSt19.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkMwSt19.Name = "quavitoChkMwSt19"
        Me.quavitoChkMwSt19.Size = New System.Drawing.Size(60, 16)
        Me.quavitoChkMwSt19.TabIndex = 23
        Me.quavitoChkMwSt19.Text = "19 %"
        Me.quavitoChkMwSt19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'quavitoChkMwSt07
        '
        Me.quavitoChkMwSt07.BackColor = System.Drawing.SystemColors.Control
        Me.quavitoChkMwSt07.Checked = False
        Me.quavitoChkMwSt07.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.quavitoChkMwSt07.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.quavitoChkMwSt07.Location = New System.Drawing.Point(425, 262)
        Me.quavitoChkMwSt07.MinimumSize = New System.Drawing.Size(50, 16)
        Me.quavitoChkMwSt07.Name = "quavitoChkMwSt07"
        Me.quavitoChkMwSt07.Size = New System.Drawing.Size(60, 16)
        Me.quavitoChkMwSt07.TabIndex = 22
        Me.quavitoChkMwSt07.Text = "7 %"
        Me.quavitoChkMwSt07.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtTip
        '
        Me.txtTip.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTip.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTip.FireEnterEvent = False
        Me.txtTip.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTip.Format = "#,##0.00"
        Me.txtTip.HandleTabInternal = False
        Me.txtTip.IgnoreInpErrors = False
        Me.txtTip.Location = New System.Drawing.Point(220, 286)
        Me.txtTip.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTip.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTip.Name = "txtTip"
        Me.txtTip.ShowWarning = True
        Me.txtTip.Size = New System.Drawing.Size(86, 22)
        Me.txtTip.TabIndex = 19
        Me.txtTip.Text = "0,00"
        Me.txtTip.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTip.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtWarte
        '
        Me.txtWarte.AllowEmpty = True
        Me.txtWarte.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtWarte.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtWarte.EmptyIsNow = False
        Me.txtWarte.FireEnterEvent = False
        Me.txtWarte.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtWarte.HandleTabInternal = False
        Me.txtWarte.IgnoreInpErrors = False
        Me.txtWarte.IsEmpty = False
        Me.txtWarte.Location = New System.Drawing.Point(114, 230)
        Me.txtWarte.MaximumValue = System.TimeSpan.Parse("23:59:00")
        Me.txtWarte.Name = "txtWarte"
        Me.txtWarte.ShowWarning = True
        Me.txtWarte.Size = New System.Drawing.Size(43, 22)
        Me.txtWarte.TabIndex = 14
        Me.txtWarte.Value = System.TimeSpan.Parse("00:00:00")
        Me.txtWarte.WithSeconds = False
        '
        'txtFG
        '
        Me.txtFG.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtFG.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtFG.FireEnterEvent = False
        Me.txtFG.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFG.Location = New System.Drawing.Point(114, 90)
        Me.txtFG.Name = "txtFG"
        Me.txtFG.Size = New System.Drawing.Size(518, 22)
        Me.txtFG.TabIndex = 4
        '
        'cmbZhlg
        '
        Me.cmbZhlg.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.cmbZhlg.ColumnSpace = 5
        Me.cmbZhlg.DataFont = New System.Drawing.Font("Arial", 10.0!)
        Me.cmbZhlg.DontOpenOnEmpty = True
        Me.cmbZhlg.DroppedDown = False
        Me.cmbZhlg.ExpandOnFocus = True
        Me.cmbZhlg.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbZhlg.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.cmbZhlg.ItemHeight = 20
        Me.cmbZhlg.Location = New System.Drawing.Point(114, 314)
        Me.cmbZhlg.MinimumSize = New System.Drawing.Size(50, 10)
        Me.cmbZhlg.Name = "cmbZhlg"
        Me.cmbZhlg.SelectedIndex = -1
        Me.cmbZhlg.SelectedRow = Nothing
        Me.cmbZhlg.Size = New System.Drawing.Size(298, 22)
        Me.cmbZhlg.TabIndex = 26
        Me.cmbZhlg.Text = "CcQuavitoCombo1"
        Me.cmbZhlg.UseHeader = True
        '
        'txtPrice
        '
        Me.txtPrice.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtPrice.FireEnterEvent = False
        Me.txtPrice.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPrice.Format = "#,##0.00"
        Me.txtPrice.HandleTabInternal = False
        Me.txtPrice.IgnoreInpErrors = False
        Me.txtPrice.Location = New System.Drawing.Point(114, 286)
        Me.txtPrice.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtPrice.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtPrice.Name = "txtPrice"
        Me.txtPrice.ShowWarning = True
        Me.txtPrice.Size = New System.Drawing.Size(100, 22)
        Me.txtPrice.TabIndex = 17
        Me.txtPrice.Text = "0,00"
        Me.txtPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtPrice.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtBrf
        '
        Me.txtBrf.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBrf.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBrf.FireEnterEvent = False
        Me.txtBrf.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBrf.Location = New System.Drawing.Point(114, 202)
        Me.txtBrf.Name = "txtBrf"
        Me.txtBrf.Size = New System.Drawing.Size(518, 22)
        Me.txtBrf.TabIndex = 12
        '
        'txtKst
        '
        Me.txtKst.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKst.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKst.FireEnterEvent = False
        Me.txtKst.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKst.Location = New System.Drawing.Point(114, 174)
        Me.txtKst.Name = "txtKst"
        Me.txtKst.Size = New System.Drawing.Size(518, 22)
        Me.txtKst.TabIndex = 10
        '
        'txtZiel
        '
        Me.txtZiel.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZiel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZiel.FireEnterEvent = False
        Me.txtZiel.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZiel.Location = New System.Drawing.Point(114, 146)
        Me.txtZiel.Name = "txtZiel"
        Me.txtZiel.Size = New System.Drawing.Size(518, 22)
        Me.txtZiel.TabIndex = 8
        '
        'txtStart
        '
        Me.txtStart.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtStart.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtStart.FireEnterEvent = False
        Me.txtStart.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtStart.Location = New System.Drawing.Point(114, 118)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(518, 22)
        Me.txtStart.TabIndex = 6
        '
        'txtBuch
        '
        Me.txtBuch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtBuch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtBuch.FireEnterEvent = False
        Me.txtBuch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtBuch.Location = New System.Drawing.Point(114, 62)
        Me.txtBuch.Name = "txtBuch"
        Me.txtBuch.Size = New System.Drawing.Size(518, 22)
        Me.txtBuch.TabIndex = 2
        '
        'quavitoTitle
        '
        Me.quavitoTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.quavitoTitle.Font = New System.Drawing.Font("Arial", 14.0!)
        Me.quavitoTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.quavitoTitle.Location = New System.Drawing.Point(2, 0)
        Me.quavitoTitle.Name = "quavitoTitle"
        Me.quavitoTitle.Size = New System.Drawing.Size(666, 36)
        Me.quavitoTitle.TabIndex = 0
        Me.quavitoTitle.Text = "Personenfahrten buchen"
        '
        'txtTourPrice
        '
        Me.txtTourPrice.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTourPrice.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTourPrice.FireEnterEvent = False
        Me.txtTourPrice.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTourPrice.Format = "#,##0.00"
        Me.txtTourPrice.HandleTabInternal = False
        Me.txtTourPrice.IgnoreInpErrors = False
        Me.txtTourPrice.Location = New System.Drawing.Point(312, 286)
        Me.txtTourPrice.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTourPrice.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTourPrice.Name = "txtTourPrice"
        Me.txtTourPrice.ShowWarning = True
        Me.txtTourPrice.Size = New System.Drawing.Size(100, 22)
        Me.txtTourPrice.TabIndex = 21
        Me.txtTourPrice.Text = "0,00"
        Me.txtTourPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTourPrice.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(309, 260)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(94, 16)
        Me.Label12.TabIndex = 20
        Me.Label12.Text = "Fahrpreis"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'frmPFht
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(670, 449)
        Me.Controls.Add(Me.txtTourPrice)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.quavitoDel)
        Me.Controls.Add(Me.quavitoChkArtS)
        Me.Controls.Add(Me.quavitoChkArtK)
        Me.Controls.Add(Me.quavitoChkArtP)
        Me.Controls.Add(Me.quavitoCancel)
        Me.Controls.Add(Me.quavitoOK)
        Me.Controls.Add(Me.quavitoChkMwSt00)
        Me.Controls.Add(Me.quavitoChkMwSt19)
        Me.Controls.Add(Me.quavitoChkMwSt07)
        Me.Controls.Add(Me.txtTip)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txtWarte)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.txtFG)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cmbZhlg)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPrice)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtBrf)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtKst)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.txtZiel)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtStart)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.txtBuch)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.quavitoTitle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.KeyPreview = True
        Me.Name = "frmPFht"
        Me.ShowInTaskbar = False
        Me.Text = "frmPFht"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents cmbZhlg As Weltenor.Common.Gui.ccQuavitoCombo
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPrice As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtBrf As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtKst As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtZiel As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtStart As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtBuch As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents quavitoTitle As Weltenor.Common.Gui.ccTitleLable
    Friend WithEvents txtFG As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtWarte As Weltenor.Common.Gui.ccQuavitoTextBoxTime
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtTip As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents quavitoChkMwSt07 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoChkMwSt19 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoChkMwSt00 As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoCancel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoOK As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents quavitoChkArtP As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoChkArtK As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoChkArtS As Weltenor.Common.Gui.ccQuavitoCheck
    Friend WithEvents quavitoDel As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents txtTourPrice As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents Label12 As System.Windows.Forms.Label
End Class
