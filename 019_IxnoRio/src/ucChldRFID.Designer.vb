Imports Weltenor.Common
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucChldRFID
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
        Me.lvwSel = New Weltenor.Common.Gui.ccQuavitoList()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnSave = New Weltenor.Common.Gui.ccQuavitoButton()
        Me.txtTmeE = New Weltenor.Common.Gui.ccQuavitoTextBoxTime()
        Me.txtDteE = New Weltenor.Common.Gui.ccQuavitoTextBoxDate()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTmeS = New Weltenor.Common.Gui.ccQuavitoTextBoxTime()
        Me.txtDteS = New Weltenor.Common.Gui.ccQuavitoTextBoxDate()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtRfID = New Weltenor.Common.Gui.ccQuavitoTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwSel
        '
        Me.lvwSel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvwSel.ColumnSpace = 8
        Me.lvwSel.DataFont = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwSel.DisplayFromIndex = -1
        Me.lvwSel.EnterIsDblClick = True
        Me.lvwSel.Font = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.FooterFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.HeaderFont = New System.Drawing.Font("Arial", 10.0!, System.Drawing.FontStyle.Bold)
        Me.lvwSel.ImageList = Nothing
        Me.lvwSel.ItemHeight = 20
        Me.lvwSel.Location = New System.Drawing.Point(3, 3)
        Me.lvwSel.MinimumSize = New System.Drawing.Size(150, 120)
        Me.lvwSel.Name = "lvwSel"
        Me.lvwSel.SearchCaseSensitive = False
        Me.lvwSel.SearchHeader = Nothing
        Me.lvwSel.SearchWrap = True
        Me.lvwSel.SelectedIndex = -1
        Me.lvwSel.SelectedRow = Nothing
        Me.lvwSel.Size = New System.Drawing.Size(603, 524)
        Me.lvwSel.TabIndex = 0
        Me.lvwSel.Text = "Liste der RFID-Zuordnungen"
        Me.lvwSel.UseFooter = True
        Me.lvwSel.UseHeader = True
        Me.lvwSel.UseTitle = True
        Me.lvwSel.WithMouseHover = False
        '
        'Panel1
        '
        Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel1.Controls.Add(Me.btnSave)
        Me.Panel1.Controls.Add(Me.txtTmeE)
        Me.Panel1.Controls.Add(Me.txtDteE)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.txtTmeS)
        Me.Panel1.Controls.Add(Me.txtDteS)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.txtRfID)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Location = New System.Drawing.Point(615, 10)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(342, 517)
        Me.Panel1.TabIndex = 1
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.SystemColors.Control
        Me.btnSave.FireEnterEvent = False
        Me.btnSave.Font = New System.Drawing.Font("Arial", 12.0!)
        Me.btnSave.Location = New System.Drawing.Point(92, 166)
        Me.btnSave.MinimumSize = New System.Drawing.Size(24, 24)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(169, 39)
        Me.btnSave.TabIndex = 11
        Me.btnSave.Text = "Speichern"
        Me.btnSave.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnSave.QuavitoArrowMode = Weltenor.Common.Gui.ccQuavitoButton.QuavitoCciMoveArrow.None_
        Me.btnSave.QuavitoButtonType = Weltenor.Common.Gui.QuavitoCciButtonTypes.OwnerDraw
        Me.btnSave.QuavitoDrawFocusRect = True
        Me.btnSave.QuavitoEventOnClick = Weltenor.Common.Gui.QuavitoGuiCommonEventTypes.BeginAsync
        Me.btnSave.QuavitoIsMover = False
        Me.btnSave.QuavitoWithShaddow = True
        '
        'txtTmeE
        '
        Me.txtTmeE.AllowEmpty = True
        Me.txtTmeE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTmeE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTmeE.EmptyIsNow = False
        Me.txtTmeE.FireEnterEvent = False
        Me.txtTmeE.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTmeE.HandleTabInternal = False
        Me.txtTmeE.IgnoreInpErrors = False
        Me.txtTmeE.IsEmpty = False
        Me.txtTmeE.Location = New System.Drawing.Point(216, 99)
        Me.txtTmeE.MaximumValue = System.TimeSpan.Parse("23:59:59")
        Me.txtTmeE.Name = "txtTmeE"
        Me.txtTmeE.ShowWarning = True
        Me.txtTmeE.Size = New System.Drawing.Size(58, 22)
        Me.txtTmeE.TabIndex = 10
        Me.txtTmeE.Value = System.TimeSpan.Parse("00:00:00")
        Me.txtTmeE.WithSeconds = False
        '
        'txtDteE
        '
        Me.txtDteE.AllowEmpty = True
        Me.txtDteE.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDteE.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDteE.EmptyDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteE.EmptyIsNow = False
        Me.txtDteE.FireEnterEvent = False
        Me.txtDteE.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDteE.Format = "dd/MM/yyyy"
        Me.txtDteE.HandleTabInternal = False
        Me.txtDteE.IgnoreInpErrors = False
        Me.txtDteE.Location = New System.Drawing.Point(126, 99)
        Me.txtDteE.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteE.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtDteE.Name = "txtDteE"
        Me.txtDteE.ShowWarning = True
        Me.txtDteE.Size = New System.Drawing.Size(79, 22)
        Me.txtDteE.TabIndex = 9
        Me.txtDteE.Value = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteE.WorkYear = 2014
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 101)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(44, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Ende:"
        '
        'txtTmeS
        '
        Me.txtTmeS.AllowEmpty = True
        Me.txtTmeS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtTmeS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtTmeS.EmptyIsNow = True
        Me.txtTmeS.FireEnterEvent = False
        Me.txtTmeS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtTmeS.HandleTabInternal = False
        Me.txtTmeS.IgnoreInpErrors = False
        Me.txtTmeS.IsEmpty = False
        Me.txtTmeS.Location = New System.Drawing.Point(216, 71)
        Me.txtTmeS.MaximumValue = System.TimeSpan.Parse("23:59:59")
        Me.txtTmeS.Name = "txtTmeS"
        Me.txtTmeS.ShowWarning = True
        Me.txtTmeS.Size = New System.Drawing.Size(58, 22)
        Me.txtTmeS.TabIndex = 7
        Me.txtTmeS.Value = System.TimeSpan.Parse("00:00:00")
        Me.txtTmeS.WithSeconds = False
        '
        'txtDteS
        '
        Me.txtDteS.AllowEmpty = True
        Me.txtDteS.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtDteS.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtDteS.EmptyDate = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtDteS.EmptyIsNow = True
        Me.txtDteS.FireEnterEvent = False
        Me.txtDteS.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDteS.Format = "dd/MM/yyyy"
        Me.txtDteS.HandleTabInternal = False
        Me.txtDteS.IgnoreInpErrors = False
        Me.txtDteS.Location = New System.Drawing.Point(126, 71)
        Me.txtDteS.MaximumDate = New Date(2100, 1, 1, 0, 0, 0, 0)
        Me.txtDteS.MinimumDate = New Date(2000, 1, 1, 0, 0, 0, 0)
        Me.txtDteS.Name = "txtDteS"
        Me.txtDteS.ShowWarning = True
        Me.txtDteS.Size = New System.Drawing.Size(79, 22)
        Me.txtDteS.TabIndex = 6
        Me.txtDteS.Value = New Date(1900, 1, 1, 0, 0, 0, 0)
        Me.txtDteS.WorkYear = 2014
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(6, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Beginn:"
        '
        'txtRfID
        '
        Me.txtRfID.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtRfID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtRfID.FireEnterEvent = False
        Me.txtRfID.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRfID.Location = New System.Drawing.Point(126, 17)
        Me.txtRfID.Name = "txtRfID"
        Me.txtRfID.Size = New System.Drawing.Size(100, 22)
        Me.txtRfID.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(103, 16)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Chip-Nummer.:"
        '
        'ucChldRFID
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lvwSel)
        Me.Name = "ucChldRFID"
        Me.Size = New System.Drawing.Size(960, 535)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwSel As Weltenor.Common.Gui.ccQuavitoList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents txtRfID As Weltenor.Common.Gui.ccQuavitoTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnSave As Weltenor.Common.Gui.ccQuavitoButton
    Friend WithEvents txtTmeE As Weltenor.Common.Gui.ccQuavitoTextBoxTime
    Friend WithEvents txtDteE As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTmeS As Weltenor.Common.Gui.ccQuavitoTextBoxTime
    Friend WithEvents txtDteS As Weltenor.Common.Gui.ccQuavitoTextBoxDate
    Friend WithEvents Label2 As System.Windows.Forms.Label

End Class
