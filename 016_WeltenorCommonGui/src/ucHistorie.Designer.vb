<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucHistorie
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
        Me.lvwHist = New System.Windows.Forms.ListView()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.chkData = New ObleZa.Common.Controls.Lists.KsCheckedListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.chkCtrl = New ObleZa.Common.Controls.Lists.KsCheckedListBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lvwHist
        '
        Me.lvwHist.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwHist.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lvwHist.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwHist.FullRowSelect = True
        Me.lvwHist.GridLines = True
        Me.lvwHist.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvwHist.HideSelection = False
        Me.lvwHist.Location = New System.Drawing.Point(3, 50)
        Me.lvwHist.MultiSelect = False
        Me.lvwHist.Name = "lvwHist"
        Me.lvwHist.ShowItemToolTips = True
        Me.lvwHist.Size = New System.Drawing.Size(754, 624)
        Me.lvwHist.TabIndex = 0
        Me.lvwHist.UseCompatibleStateImageBehavior = False
        Me.lvwHist.View = System.Windows.Forms.View.Details
        '
        'lblInfo
        '
        Me.lblInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblInfo.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblInfo.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblInfo.Location = New System.Drawing.Point(3, 0)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(754, 40)
        Me.lblInfo.TabIndex = 1
        Me.lblInfo.Text = "Label1"
        Me.lblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(773, 50)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(110, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Sichtbare Datenfelder"
        '
        'chkData
        '
        Me.chkData.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkData.BackColor = System.Drawing.SystemColors.ControlDark
        Me.chkData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chkData.ControlID = ""
        Me.chkData.ControlTabState = ObleZa.Common.Controls.KsCtrlTabStates.MiddleElement
        Me.chkData.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkData.FormattingEnabled = True
        Me.chkData.Location = New System.Drawing.Point(763, 67)
        Me.chkData.Name = "chkData"
        Me.chkData.NextControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Right}
        Me.chkData.PrevControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Left}
        Me.chkData.Size = New System.Drawing.Size(230, 240)
        Me.chkData.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(773, 351)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(116, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Sichtbare Kontrollfelder"
        '
        'chkCtrl
        '
        Me.chkCtrl.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkCtrl.BackColor = System.Drawing.SystemColors.ControlDark
        Me.chkCtrl.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chkCtrl.ControlID = ""
        Me.chkCtrl.ControlTabState = ObleZa.Common.Controls.KsCtrlTabStates.MiddleElement
        Me.chkCtrl.Font = New System.Drawing.Font("Courier New", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.chkCtrl.FormattingEnabled = True
        Me.chkCtrl.Location = New System.Drawing.Point(763, 367)
        Me.chkCtrl.Name = "chkCtrl"
        Me.chkCtrl.NextControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Enter, System.Windows.Forms.Keys.Right}
        Me.chkCtrl.PrevControlKeys = New System.Windows.Forms.Keys() {System.Windows.Forms.Keys.Left}
        Me.chkCtrl.Size = New System.Drawing.Size(230, 223)
        Me.chkCtrl.TabIndex = 5
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.BackColor = System.Drawing.SystemColors.ControlDark
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Location = New System.Drawing.Point(763, 623)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(229, 51)
        Me.btnClose.TabIndex = 6
        Me.btnClose.Text = "Schließen"
        Me.btnClose.UseVisualStyleBackColor = False
        '
        'ucHistorie
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.chkCtrl)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkData)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.lvwHist)
        Me.Name = "ucHistorie"
        Me.Size = New System.Drawing.Size(996, 677)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwHist As System.Windows.Forms.ListView
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkData As ObleZa.Common.Controls.Lists.KsCheckedListBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkCtrl As ObleZa.Common.Controls.Lists.KsCheckedListBox
    Friend WithEvents btnClose As System.Windows.Forms.Button

End Class
