<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucRghtMgmt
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
        components = New System.ComponentModel.Container()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.KsCheckedListBox1 = New ObleZa.Common.Controls.Lists.KsCheckedListBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.KsDateTextBox1 = New ObleZa.Common.Controls.DateAndTime.KsDateTextBox(Me.components)
        Me.Label4 = New System.Windows.Forms.Label()
        Me.KsDateTextBox2 = New ObleZa.Common.Controls.DateAndTime.KsDateTextBox(Me.components)
        Me.Label5 = New System.Windows.Forms.Label()
        Me.KsCheckedListBox2 = New ObleZa.Common.Controls.Lists.KsCheckedListBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.KsListBox1 = New ObleZa.Common.Controls.Lists.KsListBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnDel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label1.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(889, 31)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label1"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.Window
        Me.Label2.Location = New System.Drawing.Point(0, 79)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(145, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Gruppenzugehörigkeiten"
        '
        'KsCheckedListBox1
        '
        Me.KsCheckedListBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.KsCheckedListBox1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.KsCheckedListBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KsCheckedListBox1.ControlID = ""
        Me.KsCheckedListBox1.ControlTabState = ObleZa.Common.Controls.KsCtrlTabStates.MiddleElement
        Me.KsCheckedListBox1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KsCheckedListBox1.FormattingEnabled = True
        Me.KsCheckedListBox1.Location = New System.Drawing.Point(3, 95)
        Me.KsCheckedListBox1.Name = "KsCheckedListBox1"
        Me.KsCheckedListBox1.NextControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Right}
        Me.KsCheckedListBox1.PrevControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Left}
        Me.KsCheckedListBox1.Size = New System.Drawing.Size(276, 478)
        Me.KsCheckedListBox1.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.Window
        Me.Label3.Location = New System.Drawing.Point(3, 46)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Zeitraum von:"
        '
        'KsDateTextBox1
        '
        Me.KsDateTextBox1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.KsDateTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KsDateTextBox1.ControlID = ""
        Me.KsDateTextBox1.ControlTabState = ObleZa.Common.Controls.KsCtrlTabStates.MiddleElement
        Me.KsDateTextBox1.EmptyIsMaxVal = False
        Me.KsDateTextBox1.EmptyIsToday = True
        Me.KsDateTextBox1.EmptyValue = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.KsDateTextBox1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KsDateTextBox1.FormatString = "dd/MM/yyyy"
        Me.KsDateTextBox1.Location = New System.Drawing.Point(92, 42)
        Me.KsDateTextBox1.MaxValue = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.KsDateTextBox1.MinValue = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.KsDateTextBox1.Name = "KsDateTextBox1"
        Me.KsDateTextBox1.NextControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Down}
        Me.KsDateTextBox1.PrevControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Up}
        Me.KsDateTextBox1.Size = New System.Drawing.Size(90, 22)
        Me.KsDateTextBox1.TabIndex = 2
        Me.KsDateTextBox1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.KsDateTextBox1.UseEmptyValue = True
        Me.KsDateTextBox1.Value = New Date(2010, 2, 15, 0, 0, 0, 0)
        Me.KsDateTextBox1.ValueIsEmpty = False
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.Window
        Me.Label4.Location = New System.Drawing.Point(194, 45)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(23, 13)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "bis"
        '
        'KsDateTextBox2
        '
        Me.KsDateTextBox2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.KsDateTextBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KsDateTextBox2.ControlID = ""
        Me.KsDateTextBox2.ControlTabState = ObleZa.Common.Controls.KsCtrlTabStates.MiddleElement
        Me.KsDateTextBox2.EmptyIsMaxVal = False
        Me.KsDateTextBox2.EmptyIsToday = True
        Me.KsDateTextBox2.EmptyValue = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.KsDateTextBox2.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KsDateTextBox2.FormatString = "dd/MM/yyyy"
        Me.KsDateTextBox2.Location = New System.Drawing.Point(231, 42)
        Me.KsDateTextBox2.MaxValue = New Date(2099, 12, 31, 0, 0, 0, 0)
        Me.KsDateTextBox2.MinValue = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.KsDateTextBox2.Name = "KsDateTextBox2"
        Me.KsDateTextBox2.NextControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Down}
        Me.KsDateTextBox2.PrevControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Up}
        Me.KsDateTextBox2.Size = New System.Drawing.Size(90, 22)
        Me.KsDateTextBox2.TabIndex = 4
        Me.KsDateTextBox2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.KsDateTextBox2.UseEmptyValue = True
        Me.KsDateTextBox2.Value = New Date(2010, 2, 15, 0, 0, 0, 0)
        Me.KsDateTextBox2.ValueIsEmpty = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.Window
        Me.Label5.Location = New System.Drawing.Point(288, 80)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(117, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Individuelle Rechte"
        '
        'KsCheckedListBox2
        '
        Me.KsCheckedListBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.KsCheckedListBox2.BackColor = System.Drawing.SystemColors.ControlDark
        Me.KsCheckedListBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KsCheckedListBox2.ControlID = ""
        Me.KsCheckedListBox2.ControlTabState = ObleZa.Common.Controls.KsCtrlTabStates.MiddleElement
        Me.KsCheckedListBox2.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KsCheckedListBox2.FormattingEnabled = True
        Me.KsCheckedListBox2.Location = New System.Drawing.Point(291, 96)
        Me.KsCheckedListBox2.Name = "KsCheckedListBox2"
        Me.KsCheckedListBox2.NextControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Right}
        Me.KsCheckedListBox2.PrevControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Left}
        Me.KsCheckedListBox2.Size = New System.Drawing.Size(289, 478)
        Me.KsCheckedListBox2.TabIndex = 8
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.Window
        Me.Label6.Location = New System.Drawing.Point(592, 79)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(111, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Zusammenfassung"
        '
        'KsListBox1
        '
        Me.KsListBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.KsListBox1.BackColor = System.Drawing.SystemColors.ControlDark
        Me.KsListBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.KsListBox1.ControlID = ""
        Me.KsListBox1.ControlTabState = ObleZa.Common.Controls.KsCtrlTabStates.MiddleElement
        Me.KsListBox1.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KsListBox1.FormattingEnabled = True
        Me.KsListBox1.ItemHeight = 16
        Me.KsListBox1.Location = New System.Drawing.Point(595, 96)
        Me.KsListBox1.Name = "KsListBox1"
        Me.KsListBox1.NextControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Right}
        Me.KsListBox1.PrevControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Left}
        Me.KsListBox1.Size = New System.Drawing.Size(293, 466)
        Me.KsListBox1.TabIndex = 10
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.BackColor = System.Drawing.SystemColors.ControlDark
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.SystemColors.Window
        Me.btnOK.Location = New System.Drawing.Point(557, 583)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(141, 29)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "Übernehmen"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnDel
        '
        Me.btnDel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDel.BackColor = System.Drawing.SystemColors.ControlDark
        Me.btnDel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnDel.ForeColor = System.Drawing.SystemColors.Window
        Me.btnDel.Location = New System.Drawing.Point(712, 583)
        Me.btnDel.Name = "btnDel"
        Me.btnDel.Size = New System.Drawing.Size(130, 28)
        Me.btnDel.TabIndex = 12
        Me.btnDel.Text = "Entfernen"
        Me.btnDel.UseVisualStyleBackColor = False
        '
        'ucRghtMgmt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.btnDel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.KsListBox1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.KsCheckedListBox2)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.KsDateTextBox2)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.KsDateTextBox1)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.KsCheckedListBox1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucRghtMgmt"
        Me.Size = New System.Drawing.Size(895, 623)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents KsCheckedListBox1 As ObleZa.Common.Controls.Lists.KsCheckedListBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents KsDateTextBox1 As ObleZa.Common.Controls.DateAndTime.KsDateTextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents KsDateTextBox2 As ObleZa.Common.Controls.DateAndTime.KsDateTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents KsCheckedListBox2 As ObleZa.Common.Controls.Lists.KsCheckedListBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents KsListBox1 As ObleZa.Common.Controls.Lists.KsListBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnDel As System.Windows.Forms.Button

End Class
