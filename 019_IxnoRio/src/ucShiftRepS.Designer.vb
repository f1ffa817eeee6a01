<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucShiftRepS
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtDatS = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.txtKmTs = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtKmBs = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTourS = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32()
        Me.TxtZuS = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.TxtUmsS = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTim1s = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTim2s = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTim3s = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTim4s = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.lblTim4 = New System.Windows.Forms.Label()
        Me.lblTim3 = New System.Windows.Forms.Label()
        Me.lblTim2 = New System.Windows.Forms.Label()
        Me.lblTim1 = New System.Windows.Forms.Label()
        Me.lblUms = New System.Windows.Forms.Label()
        Me.lblZu = New System.Windows.Forms.Label()
        Me.lblTour = New System.Windows.Forms.Label()
        Me.lblKmB = New System.Windows.Forms.Label()
        Me.lblDat = New System.Windows.Forms.Label()
        Me.lblKmT = New System.Windows.Forms.Label()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.txtTim4e = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTim3e = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTim2e = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTim1e = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtUmsE = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtZuE = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtTourE = New Weltenor.Common.Gui.ccQuavitoTextBoxInt32()
        Me.txtKmBe = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtKmTe = New Weltenor.Common.Gui.ccQuavitoTextBoxDec()
        Me.txtDatE = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(28, 38)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Abfahrt:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(231, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(63, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "km Total"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(321, 10)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 16)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "km Bes."
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(411, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(53, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Touren"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(477, 10)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(72, 16)
        Me.Label5.TabIndex = 4
        Me.Label5.Text = "Zuschläge"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(580, 10)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(54, 16)
        Me.Label6.TabIndex = 5
        Me.Label6.Text = "Umsatz"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(658, 10)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(60, 16)
        Me.Label7.TabIndex = 6
        Me.Label7.Text = "Tim 19%"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(750, 10)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 16)
        Me.Label8.TabIndex = 7
        Me.Label8.Text = "Tim 7%"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(838, 10)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(50, 16)
        Me.Label9.TabIndex = 8
        Me.Label9.Text = "Tim #3"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.Location = New System.Drawing.Point(920, 10)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(53, 16)
        Me.Label10.TabIndex = 9
        Me.Label10.Text = "Tim 0%"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(26, 71)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(60, 16)
        Me.Label11.TabIndex = 12
        Me.Label11.Text = "Ankunft:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtDatS
        '
        Me.txtDatS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDatS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDatS.FireEnterEvent = False
        Me.txtDatS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatS.Location = New System.Drawing.Point(92, 36)
        Me.txtDatS.Name = "txtDatS"
        Me.txtDatS.Size = New System.Drawing.Size(117, 22)
        Me.txtDatS.TabIndex = 21
        '
        'txtKmTs
        '
        Me.txtKmTs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKmTs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKmTs.FireEnterEvent = False
        Me.txtKmTs.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKmTs.Format = "#,##0.000"
        Me.txtKmTs.HandleTabInternal = False
        Me.txtKmTs.IgnoreInpErrors = False
        Me.txtKmTs.Location = New System.Drawing.Point(215, 36)
        Me.txtKmTs.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtKmTs.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtKmTs.Name = "txtKmTs"
        Me.txtKmTs.ShowWarning = True
        Me.txtKmTs.Size = New System.Drawing.Size(79, 22)
        Me.txtKmTs.TabIndex = 22
        Me.txtKmTs.Text = "0,000"
        Me.txtKmTs.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKmTs.Value = New Decimal(New Integer() {0, 0, 0, 196608})
        '
        'txtKmBs
        '
        Me.txtKmBs.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKmBs.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKmBs.FireEnterEvent = False
        Me.txtKmBs.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKmBs.Format = "#,##0.000"
        Me.txtKmBs.HandleTabInternal = False
        Me.txtKmBs.IgnoreInpErrors = False
        Me.txtKmBs.Location = New System.Drawing.Point(300, 36)
        Me.txtKmBs.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtKmBs.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtKmBs.Name = "txtKmBs"
        Me.txtKmBs.ShowWarning = True
        Me.txtKmBs.Size = New System.Drawing.Size(79, 22)
        Me.txtKmBs.TabIndex = 23
        Me.txtKmBs.Text = "0,000"
        Me.txtKmBs.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKmBs.Value = New Decimal(New Integer() {0, 0, 0, 196608})
        '
        'txtTourS
        '
        Me.txtTourS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTourS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTourS.FireEnterEvent = False
        Me.txtTourS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTourS.Format = "#0"
        Me.txtTourS.HandleTabInternal = False
        Me.txtTourS.IgnoreInpErrors = False
        Me.txtTourS.Location = New System.Drawing.Point(385, 36)
        Me.txtTourS.MaximumValue = 2147483647
        Me.txtTourS.MinimumValue = -2147483648
        Me.txtTourS.Name = "txtTourS"
        Me.txtTourS.ShowWarning = True
        Me.txtTourS.Size = New System.Drawing.Size(79, 22)
        Me.txtTourS.TabIndex = 24
        Me.txtTourS.Text = "0"
        Me.txtTourS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTourS.Value = 0
        '
        'TxtZuS
        '
        Me.TxtZuS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TxtZuS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtZuS.FireEnterEvent = False
        Me.TxtZuS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtZuS.Format = "#,##0.00"
        Me.TxtZuS.HandleTabInternal = False
        Me.TxtZuS.IgnoreInpErrors = False
        Me.TxtZuS.Location = New System.Drawing.Point(470, 36)
        Me.TxtZuS.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.TxtZuS.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.TxtZuS.Name = "TxtZuS"
        Me.TxtZuS.ShowWarning = True
        Me.TxtZuS.Size = New System.Drawing.Size(79, 22)
        Me.TxtZuS.TabIndex = 25
        Me.TxtZuS.Text = "0,00"
        Me.TxtZuS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtZuS.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'TxtUmsS
        '
        Me.TxtUmsS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.TxtUmsS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtUmsS.FireEnterEvent = False
        Me.TxtUmsS.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtUmsS.Format = "#,##0.00"
        Me.TxtUmsS.HandleTabInternal = False
        Me.TxtUmsS.IgnoreInpErrors = False
        Me.TxtUmsS.Location = New System.Drawing.Point(555, 36)
        Me.TxtUmsS.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.TxtUmsS.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.TxtUmsS.Name = "TxtUmsS"
        Me.TxtUmsS.ShowWarning = True
        Me.TxtUmsS.Size = New System.Drawing.Size(79, 22)
        Me.TxtUmsS.TabIndex = 26
        Me.TxtUmsS.Text = "0,00"
        Me.TxtUmsS.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.TxtUmsS.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtTim1s
        '
        Me.txtTim1s.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTim1s.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTim1s.FireEnterEvent = False
        Me.txtTim1s.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTim1s.Format = "#,##0.00"
        Me.txtTim1s.HandleTabInternal = False
        Me.txtTim1s.IgnoreInpErrors = False
        Me.txtTim1s.Location = New System.Drawing.Point(639, 36)
        Me.txtTim1s.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTim1s.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTim1s.Name = "txtTim1s"
        Me.txtTim1s.ShowWarning = True
        Me.txtTim1s.Size = New System.Drawing.Size(79, 22)
        Me.txtTim1s.TabIndex = 27
        Me.txtTim1s.Text = "0,00"
        Me.txtTim1s.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTim1s.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtTim2s
        '
        Me.txtTim2s.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTim2s.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTim2s.FireEnterEvent = False
        Me.txtTim2s.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTim2s.Format = "#,##0.00"
        Me.txtTim2s.HandleTabInternal = False
        Me.txtTim2s.IgnoreInpErrors = False
        Me.txtTim2s.Location = New System.Drawing.Point(724, 36)
        Me.txtTim2s.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTim2s.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTim2s.Name = "txtTim2s"
        Me.txtTim2s.ShowWarning = True
        Me.txtTim2s.Size = New System.Drawing.Size(79, 22)
        Me.txtTim2s.TabIndex = 28
        Me.txtTim2s.Text = "0,00"
        Me.txtTim2s.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTim2s.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtTim3s
        '
        Me.txtTim3s.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTim3s.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTim3s.FireEnterEvent = False
        Me.txtTim3s.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTim3s.Format = "#,##0.00"
        Me.txtTim3s.HandleTabInternal = False
        Me.txtTim3s.IgnoreInpErrors = False
        Me.txtTim3s.Location = New System.Drawing.Point(809, 36)
        Me.txtTim3s.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTim3s.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTim3s.Name = "txtTim3s"
        Me.txtTim3s.ShowWarning = True
        Me.txtTim3s.Size = New System.Drawing.Size(79, 22)
        Me.txtTim3s.TabIndex = 29
        Me.txtTim3s.Text = "0,00"
        Me.txtTim3s.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTim3s.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtTim4s
        '
        Me.txtTim4s.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTim4s.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTim4s.FireEnterEvent = False
        Me.txtTim4s.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTim4s.Format = "#,##0.00"
        Me.txtTim4s.HandleTabInternal = False
        Me.txtTim4s.IgnoreInpErrors = False
        Me.txtTim4s.Location = New System.Drawing.Point(894, 36)
        Me.txtTim4s.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTim4s.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTim4s.Name = "txtTim4s"
        Me.txtTim4s.ShowWarning = True
        Me.txtTim4s.Size = New System.Drawing.Size(79, 22)
        Me.txtTim4s.TabIndex = 30
        Me.txtTim4s.Text = "0,00"
        Me.txtTim4s.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTim4s.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'lblTim4
        '
        Me.lblTim4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTim4.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTim4.Location = New System.Drawing.Point(894, 109)
        Me.lblTim4.Name = "lblTim4"
        Me.lblTim4.Size = New System.Drawing.Size(79, 23)
        Me.lblTim4.TabIndex = 41
        Me.lblTim4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTim3
        '
        Me.lblTim3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTim3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTim3.Location = New System.Drawing.Point(809, 109)
        Me.lblTim3.Name = "lblTim3"
        Me.lblTim3.Size = New System.Drawing.Size(79, 23)
        Me.lblTim3.TabIndex = 40
        Me.lblTim3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTim2
        '
        Me.lblTim2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTim2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTim2.Location = New System.Drawing.Point(724, 109)
        Me.lblTim2.Name = "lblTim2"
        Me.lblTim2.Size = New System.Drawing.Size(79, 23)
        Me.lblTim2.TabIndex = 39
        Me.lblTim2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTim1
        '
        Me.lblTim1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTim1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTim1.Location = New System.Drawing.Point(639, 109)
        Me.lblTim1.Name = "lblTim1"
        Me.lblTim1.Size = New System.Drawing.Size(79, 23)
        Me.lblTim1.TabIndex = 38
        Me.lblTim1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblUms
        '
        Me.lblUms.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblUms.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUms.Location = New System.Drawing.Point(555, 109)
        Me.lblUms.Name = "lblUms"
        Me.lblUms.Size = New System.Drawing.Size(79, 23)
        Me.lblUms.TabIndex = 37
        Me.lblUms.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblZu
        '
        Me.lblZu.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblZu.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZu.Location = New System.Drawing.Point(470, 109)
        Me.lblZu.Name = "lblZu"
        Me.lblZu.Size = New System.Drawing.Size(79, 23)
        Me.lblZu.TabIndex = 36
        Me.lblZu.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblTour
        '
        Me.lblTour.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTour.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTour.Location = New System.Drawing.Point(385, 109)
        Me.lblTour.Name = "lblTour"
        Me.lblTour.Size = New System.Drawing.Size(79, 23)
        Me.lblTour.TabIndex = 35
        Me.lblTour.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblKmB
        '
        Me.lblKmB.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblKmB.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmB.Location = New System.Drawing.Point(300, 109)
        Me.lblKmB.Name = "lblKmB"
        Me.lblKmB.Size = New System.Drawing.Size(79, 23)
        Me.lblKmB.TabIndex = 34
        Me.lblKmB.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDat
        '
        Me.lblDat.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDat.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblDat.Location = New System.Drawing.Point(92, 109)
        Me.lblDat.Name = "lblDat"
        Me.lblDat.Size = New System.Drawing.Size(117, 23)
        Me.lblDat.TabIndex = 33
        Me.lblDat.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblKmT
        '
        Me.lblKmT.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblKmT.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKmT.Location = New System.Drawing.Point(215, 109)
        Me.lblKmT.Name = "lblKmT"
        Me.lblKmT.Size = New System.Drawing.Size(79, 23)
        Me.lblKmT.TabIndex = 32
        Me.lblKmT.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label30.Location = New System.Drawing.Point(17, 112)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(69, 16)
        Me.Label30.TabIndex = 31
        Me.Label30.Text = "Summen:"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtTim4e
        '
        Me.txtTim4e.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTim4e.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTim4e.FireEnterEvent = False
        Me.txtTim4e.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTim4e.Format = "#,##0.00"
        Me.txtTim4e.HandleTabInternal = False
        Me.txtTim4e.IgnoreInpErrors = False
        Me.txtTim4e.Location = New System.Drawing.Point(894, 69)
        Me.txtTim4e.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTim4e.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTim4e.Name = "txtTim4e"
        Me.txtTim4e.ShowWarning = True
        Me.txtTim4e.Size = New System.Drawing.Size(79, 22)
        Me.txtTim4e.TabIndex = 51
        Me.txtTim4e.Text = "0,00"
        Me.txtTim4e.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTim4e.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtTim3e
        '
        Me.txtTim3e.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTim3e.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTim3e.FireEnterEvent = False
        Me.txtTim3e.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTim3e.Format = "#,##0.00"
        Me.txtTim3e.HandleTabInternal = False
        Me.txtTim3e.IgnoreInpErrors = False
        Me.txtTim3e.Location = New System.Drawing.Point(809, 69)
        Me.txtTim3e.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTim3e.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTim3e.Name = "txtTim3e"
        Me.txtTim3e.ShowWarning = True
        Me.txtTim3e.Size = New System.Drawing.Size(79, 22)
        Me.txtTim3e.TabIndex = 50
        Me.txtTim3e.Text = "0,00"
        Me.txtTim3e.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTim3e.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtTim2e
        '
        Me.txtTim2e.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTim2e.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTim2e.FireEnterEvent = False
        Me.txtTim2e.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTim2e.Format = "#,##0.00"
        Me.txtTim2e.HandleTabInternal = False
        Me.txtTim2e.IgnoreInpErrors = False
        Me.txtTim2e.Location = New System.Drawing.Point(724, 69)
        Me.txtTim2e.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTim2e.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTim2e.Name = "txtTim2e"
        Me.txtTim2e.ShowWarning = True
        Me.txtTim2e.Size = New System.Drawing.Size(79, 22)
        Me.txtTim2e.TabIndex = 49
        Me.txtTim2e.Text = "0,00"
        Me.txtTim2e.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTim2e.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtTim1e
        '
        Me.txtTim1e.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTim1e.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTim1e.FireEnterEvent = False
        Me.txtTim1e.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTim1e.Format = "#,##0.00"
        Me.txtTim1e.HandleTabInternal = False
        Me.txtTim1e.IgnoreInpErrors = False
        Me.txtTim1e.Location = New System.Drawing.Point(639, 69)
        Me.txtTim1e.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtTim1e.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtTim1e.Name = "txtTim1e"
        Me.txtTim1e.ShowWarning = True
        Me.txtTim1e.Size = New System.Drawing.Size(79, 22)
        Me.txtTim1e.TabIndex = 48
        Me.txtTim1e.Text = "0,00"
        Me.txtTim1e.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTim1e.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtUmsE
        '
        Me.txtUmsE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtUmsE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtUmsE.FireEnterEvent = False
        Me.txtUmsE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUmsE.Format = "#,##0.00"
        Me.txtUmsE.HandleTabInternal = False
        Me.txtUmsE.IgnoreInpErrors = False
        Me.txtUmsE.Location = New System.Drawing.Point(555, 69)
        Me.txtUmsE.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtUmsE.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtUmsE.Name = "txtUmsE"
        Me.txtUmsE.ShowWarning = True
        Me.txtUmsE.Size = New System.Drawing.Size(79, 22)
        Me.txtUmsE.TabIndex = 47
        Me.txtUmsE.Text = "0,00"
        Me.txtUmsE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtUmsE.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtZuE
        '
        Me.txtZuE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtZuE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtZuE.FireEnterEvent = False
        Me.txtZuE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtZuE.Format = "#,##0.00"
        Me.txtZuE.HandleTabInternal = False
        Me.txtZuE.IgnoreInpErrors = False
        Me.txtZuE.Location = New System.Drawing.Point(470, 69)
        Me.txtZuE.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtZuE.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtZuE.Name = "txtZuE"
        Me.txtZuE.ShowWarning = True
        Me.txtZuE.Size = New System.Drawing.Size(79, 22)
        Me.txtZuE.TabIndex = 46
        Me.txtZuE.Text = "0,00"
        Me.txtZuE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtZuE.Value = New Decimal(New Integer() {0, 0, 0, 131072})
        '
        'txtTourE
        '
        Me.txtTourE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTourE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTourE.FireEnterEvent = False
        Me.txtTourE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTourE.Format = "#0"
        Me.txtTourE.HandleTabInternal = False
        Me.txtTourE.IgnoreInpErrors = False
        Me.txtTourE.Location = New System.Drawing.Point(385, 69)
        Me.txtTourE.MaximumValue = 2147483647
        Me.txtTourE.MinimumValue = -2147483648
        Me.txtTourE.Name = "txtTourE"
        Me.txtTourE.ShowWarning = True
        Me.txtTourE.Size = New System.Drawing.Size(79, 22)
        Me.txtTourE.TabIndex = 45
        Me.txtTourE.Text = "0"
        Me.txtTourE.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtTourE.Value = 0
        '
        'txtKmBe
        '
        Me.txtKmBe.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKmBe.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKmBe.FireEnterEvent = False
        Me.txtKmBe.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKmBe.Format = "#,##0.000"
        Me.txtKmBe.HandleTabInternal = False
        Me.txtKmBe.IgnoreInpErrors = False
        Me.txtKmBe.Location = New System.Drawing.Point(300, 69)
        Me.txtKmBe.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtKmBe.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtKmBe.Name = "txtKmBe"
        Me.txtKmBe.ShowWarning = True
        Me.txtKmBe.Size = New System.Drawing.Size(79, 22)
        Me.txtKmBe.TabIndex = 44
        Me.txtKmBe.Text = "0,000"
        Me.txtKmBe.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKmBe.Value = New Decimal(New Integer() {0, 0, 0, 196608})
        '
        'txtKmTe
        '
        Me.txtKmTe.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtKmTe.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtKmTe.FireEnterEvent = False
        Me.txtKmTe.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKmTe.Format = "#,##0.000"
        Me.txtKmTe.HandleTabInternal = False
        Me.txtKmTe.IgnoreInpErrors = False
        Me.txtKmTe.Location = New System.Drawing.Point(215, 69)
        Me.txtKmTe.MaximumValue = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.txtKmTe.MinimumValue = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.txtKmTe.Name = "txtKmTe"
        Me.txtKmTe.ShowWarning = True
        Me.txtKmTe.Size = New System.Drawing.Size(79, 22)
        Me.txtKmTe.TabIndex = 43
        Me.txtKmTe.Text = "0,000"
        Me.txtKmTe.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.txtKmTe.Value = New Decimal(New Integer() {0, 0, 0, 196608})
        '
        'txtDatE
        '
        Me.txtDatE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDatE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDatE.FireEnterEvent = False
        Me.txtDatE.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDatE.Location = New System.Drawing.Point(92, 69)
        Me.txtDatE.Name = "txtDatE"
        Me.txtDatE.Size = New System.Drawing.Size(117, 22)
        Me.txtDatE.TabIndex = 42
        '
        'ucShiftRepS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtTim4e)
        Me.Controls.Add(Me.txtTim3e)
        Me.Controls.Add(Me.txtTim2e)
        Me.Controls.Add(Me.txtTim1e)
        Me.Controls.Add(Me.txtUmsE)
        Me.Controls.Add(Me.txtZuE)
        Me.Controls.Add(Me.txtTourE)
        Me.Controls.Add(Me.txtKmBe)
        Me.Controls.Add(Me.txtKmTe)
        Me.Controls.Add(Me.txtDatE)
        Me.Controls.Add(Me.lblTim4)
        Me.Controls.Add(Me.lblTim3)
        Me.Controls.Add(Me.lblTim2)
        Me.Controls.Add(Me.lblTim1)
        Me.Controls.Add(Me.lblUms)
        Me.Controls.Add(Me.lblZu)
        Me.Controls.Add(Me.lblTour)
        Me.Controls.Add(Me.lblKmB)
        Me.Controls.Add(Me.lblDat)
        Me.Controls.Add(Me.lblKmT)
        Me.Controls.Add(Me.Label30)
        Me.Controls.Add(Me.txtTim4s)
        Me.Controls.Add(Me.txtTim3s)
        Me.Controls.Add(Me.txtTim2s)
        Me.Controls.Add(Me.txtTim1s)
        Me.Controls.Add(Me.TxtUmsS)
        Me.Controls.Add(Me.TxtZuS)
        Me.Controls.Add(Me.txtTourS)
        Me.Controls.Add(Me.txtKmBs)
        Me.Controls.Add(Me.txtKmTs)
        Me.Controls.Add(Me.txtDatS)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucShiftRepS"
        Me.Size = New System.Drawing.Size(981, 154)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtDatS As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents txtKmTs As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtKmBs As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTourS As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents TxtZuS As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents TxtUmsS As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTim1s As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTim2s As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTim3s As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTim4s As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents lblTim4 As System.Windows.Forms.Label
    Friend WithEvents lblTim3 As System.Windows.Forms.Label
    Friend WithEvents lblTim2 As System.Windows.Forms.Label
    Friend WithEvents lblTim1 As System.Windows.Forms.Label
    Friend WithEvents lblUms As System.Windows.Forms.Label
    Friend WithEvents lblZu As System.Windows.Forms.Label
    Friend WithEvents lblTour As System.Windows.Forms.Label
    Friend WithEvents lblKmB As System.Windows.Forms.Label
    Friend WithEvents lblDat As System.Windows.Forms.Label
    Friend WithEvents lblKmT As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents txtTim4e As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTim3e As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTim2e As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTim1e As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtUmsE As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtZuE As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtTourE As Weltenor.Common.Gui.ccQuavitoTextBoxInt32
    Friend WithEvents txtKmBe As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtKmTe As Weltenor.Common.Gui.ccQuavitoTextBoxDec
    Friend WithEvents txtDatE As Weltenor.Common.Gui.ccQuavitoTextBox

End Class
