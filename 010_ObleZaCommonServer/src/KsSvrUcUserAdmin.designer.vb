<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KsSvrUcUserAdmin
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtDataSource = New System.Windows.Forms.TextBox
        Me.btnSourceSearch = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtUserID = New System.Windows.Forms.TextBox
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkIsOp = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.lstAvailRights = New System.Windows.Forms.ListBox
        Me.btnAddRight = New System.Windows.Forms.Button
        Me.btnRemoveRight = New System.Windows.Forms.Button
        Me.btnAddAll = New System.Windows.Forms.Button
        Me.btnRemoveAll = New System.Windows.Forms.Button
        Me.lstGrantedRights = New System.Windows.Forms.ListBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.btnTake = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnSaveFile = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.lstUsers = New System.Windows.Forms.ListBox
        Me.btnLoadFile = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtPwd1 = New System.Windows.Forms.TextBox
        Me.txtPwd2 = New System.Windows.Forms.TextBox
        Me.ofdDataBase = New System.Windows.Forms.OpenFileDialog
        Me.chkLocked = New System.Windows.Forms.CheckBox
        Me.btnAddData = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Datenquelle"
        '
        'txtDataSource
        '
        Me.txtDataSource.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtDataSource.Location = New System.Drawing.Point(81, 3)
        Me.txtDataSource.Name = "txtDataSource"
        Me.txtDataSource.Size = New System.Drawing.Size(726, 24)
        Me.txtDataSource.TabIndex = 1
        '
        'btnSourceSearch
        '
        Me.btnSourceSearch.Location = New System.Drawing.Point(813, 3)
        Me.btnSourceSearch.Name = "btnSourceSearch"
        Me.btnSourceSearch.Size = New System.Drawing.Size(90, 24)
        Me.btnSourceSearch.TabIndex = 2
        Me.btnSourceSearch.Text = "suchen"
        Me.btnSourceSearch.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(259, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(40, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "UserID"
        '
        'txtUserID
        '
        Me.txtUserID.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserID.Location = New System.Drawing.Point(333, 35)
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.Size = New System.Drawing.Size(659, 24)
        Me.txtUserID.TabIndex = 4
        '
        'txtUserName
        '
        Me.txtUserName.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtUserName.Location = New System.Drawing.Point(333, 65)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(659, 24)
        Me.txtUserName.TabIndex = 6
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(259, 70)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Username"
        '
        'chkIsOp
        '
        Me.chkIsOp.AutoSize = True
        Me.chkIsOp.Location = New System.Drawing.Point(262, 99)
        Me.chkIsOp.Name = "chkIsOp"
        Me.chkIsOp.Size = New System.Drawing.Size(81, 17)
        Me.chkIsOp.TabIndex = 7
        Me.chkIsOp.Text = "Ist Operator"
        Me.chkIsOp.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(257, 146)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(97, 13)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "Verfügbare Rechte"
        '
        'lstAvailRights
        '
        Me.lstAvailRights.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstAvailRights.FormattingEnabled = True
        Me.lstAvailRights.ItemHeight = 17
        Me.lstAvailRights.Location = New System.Drawing.Point(259, 162)
        Me.lstAvailRights.Name = "lstAvailRights"
        Me.lstAvailRights.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstAvailRights.Size = New System.Drawing.Size(309, 208)
        Me.lstAvailRights.Sorted = True
        Me.lstAvailRights.TabIndex = 9
        '
        'btnAddRight
        '
        Me.btnAddRight.Enabled = False
        Me.btnAddRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddRight.Location = New System.Drawing.Point(586, 201)
        Me.btnAddRight.Name = "btnAddRight"
        Me.btnAddRight.Size = New System.Drawing.Size(81, 33)
        Me.btnAddRight.TabIndex = 14
        Me.btnAddRight.Text = ">"
        Me.btnAddRight.UseVisualStyleBackColor = True
        '
        'btnRemoveRight
        '
        Me.btnRemoveRight.Enabled = False
        Me.btnRemoveRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveRight.Location = New System.Drawing.Point(586, 240)
        Me.btnRemoveRight.Name = "btnRemoveRight"
        Me.btnRemoveRight.Size = New System.Drawing.Size(81, 33)
        Me.btnRemoveRight.TabIndex = 15
        Me.btnRemoveRight.Text = "<"
        Me.btnRemoveRight.UseVisualStyleBackColor = True
        '
        'btnAddAll
        '
        Me.btnAddAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnAddAll.Location = New System.Drawing.Point(586, 279)
        Me.btnAddAll.Name = "btnAddAll"
        Me.btnAddAll.Size = New System.Drawing.Size(81, 33)
        Me.btnAddAll.TabIndex = 16
        Me.btnAddAll.Text = ">>"
        Me.btnAddAll.UseVisualStyleBackColor = True
        '
        'btnRemoveAll
        '
        Me.btnRemoveAll.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnRemoveAll.Location = New System.Drawing.Point(586, 318)
        Me.btnRemoveAll.Name = "btnRemoveAll"
        Me.btnRemoveAll.Size = New System.Drawing.Size(81, 33)
        Me.btnRemoveAll.TabIndex = 17
        Me.btnRemoveAll.Text = "<<"
        Me.btnRemoveAll.UseVisualStyleBackColor = True
        '
        'lstGrantedRights
        '
        Me.lstGrantedRights.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstGrantedRights.FormattingEnabled = True
        Me.lstGrantedRights.ItemHeight = 17
        Me.lstGrantedRights.Location = New System.Drawing.Point(687, 162)
        Me.lstGrantedRights.Name = "lstGrantedRights"
        Me.lstGrantedRights.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstGrantedRights.Size = New System.Drawing.Size(305, 208)
        Me.lstGrantedRights.Sorted = True
        Me.lstGrantedRights.TabIndex = 15
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(684, 146)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 13)
        Me.Label5.TabIndex = 18
        Me.Label5.Text = "Verfügbare Rechte"
        '
        'btnTake
        '
        Me.btnTake.Location = New System.Drawing.Point(421, 375)
        Me.btnTake.Name = "btnTake"
        Me.btnTake.Size = New System.Drawing.Size(117, 30)
        Me.btnTake.TabIndex = 21
        Me.btnTake.Text = "Übernehmen"
        Me.btnTake.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Enabled = False
        Me.btnDelete.Location = New System.Drawing.Point(544, 375)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(114, 30)
        Me.btnDelete.TabIndex = 22
        Me.btnDelete.Text = "Entfernen"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnSaveFile
        '
        Me.btnSaveFile.Location = New System.Drawing.Point(872, 375)
        Me.btnSaveFile.Name = "btnSaveFile"
        Me.btnSaveFile.Size = New System.Drawing.Size(120, 31)
        Me.btnSaveFile.TabIndex = 23
        Me.btnSaveFile.Text = "Datei speichern"
        Me.btnSaveFile.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(110, 13)
        Me.Label6.TabIndex = 19
        Me.Label6.Text = "Vorhandene Benutzer"
        '
        'lstUsers
        '
        Me.lstUsers.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lstUsers.FormattingEnabled = True
        Me.lstUsers.ItemHeight = 17
        Me.lstUsers.Location = New System.Drawing.Point(6, 56)
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.Size = New System.Drawing.Size(240, 344)
        Me.lstUsers.TabIndex = 20
        '
        'btnLoadFile
        '
        Me.btnLoadFile.Location = New System.Drawing.Point(907, 3)
        Me.btnLoadFile.Name = "btnLoadFile"
        Me.btnLoadFile.Size = New System.Drawing.Size(90, 24)
        Me.btnLoadFile.TabIndex = 21
        Me.btnLoadFile.Text = "Laden"
        Me.btnLoadFile.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(388, 100)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(136, 13)
        Me.Label7.TabIndex = 9
        Me.Label7.Text = "Paßwort und -wiederholung"
        '
        'txtPwd1
        '
        Me.txtPwd1.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPwd1.Location = New System.Drawing.Point(530, 95)
        Me.txtPwd1.Name = "txtPwd1"
        Me.txtPwd1.Size = New System.Drawing.Size(224, 24)
        Me.txtPwd1.TabIndex = 10
        Me.txtPwd1.UseSystemPasswordChar = True
        '
        'txtPwd2
        '
        Me.txtPwd2.Font = New System.Drawing.Font("Courier New", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtPwd2.Location = New System.Drawing.Point(760, 95)
        Me.txtPwd2.Name = "txtPwd2"
        Me.txtPwd2.Size = New System.Drawing.Size(232, 24)
        Me.txtPwd2.TabIndex = 11
        Me.txtPwd2.UseSystemPasswordChar = True
        '
        'ofdDataBase
        '
        Me.ofdDataBase.CheckFileExists = False
        Me.ofdDataBase.FileName = "OpenFileDialog1"
        '
        'chkLocked
        '
        Me.chkLocked.AutoSize = True
        Me.chkLocked.Location = New System.Drawing.Point(262, 122)
        Me.chkLocked.Name = "chkLocked"
        Me.chkLocked.Size = New System.Drawing.Size(80, 17)
        Me.chkLocked.TabIndex = 8
        Me.chkLocked.Text = "Ist Gesperrt"
        Me.chkLocked.UseVisualStyleBackColor = True
        '
        'btnAddData
        '
        Me.btnAddData.Location = New System.Drawing.Point(259, 375)
        Me.btnAddData.Name = "btnAddData"
        Me.btnAddData.Size = New System.Drawing.Size(156, 30)
        Me.btnAddData.TabIndex = 20
        Me.btnAddData.Text = "Zusätzliche Daten bearbeiten"
        Me.btnAddData.UseVisualStyleBackColor = True
        '
        'KsSvrUcUserAdmin
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnAddData)
        Me.Controls.Add(Me.chkLocked)
        Me.Controls.Add(Me.txtPwd2)
        Me.Controls.Add(Me.txtPwd1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.btnLoadFile)
        Me.Controls.Add(Me.lstUsers)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.btnSaveFile)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnTake)
        Me.Controls.Add(Me.lstGrantedRights)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.btnRemoveAll)
        Me.Controls.Add(Me.btnAddAll)
        Me.Controls.Add(Me.btnRemoveRight)
        Me.Controls.Add(Me.btnAddRight)
        Me.Controls.Add(Me.lstAvailRights)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkIsOp)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnSourceSearch)
        Me.Controls.Add(Me.txtDataSource)
        Me.Controls.Add(Me.Label1)
        Me.MaximumSize = New System.Drawing.Size(1000, 420)
        Me.MinimumSize = New System.Drawing.Size(1000, 420)
        Me.Name = "ucUserAdmin"
        Me.Size = New System.Drawing.Size(1000, 420)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtDataSource As System.Windows.Forms.TextBox
    Private WithEvents btnSourceSearch As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtUserID As System.Windows.Forms.TextBox
    Friend WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents chkIsOp As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lstAvailRights As System.Windows.Forms.ListBox
    Friend WithEvents btnAddRight As System.Windows.Forms.Button
    Friend WithEvents btnRemoveRight As System.Windows.Forms.Button
    Friend WithEvents btnAddAll As System.Windows.Forms.Button
    Friend WithEvents btnRemoveAll As System.Windows.Forms.Button
    Friend WithEvents lstGrantedRights As System.Windows.Forms.ListBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnTake As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnSaveFile As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents lstUsers As System.Windows.Forms.ListBox
    Private WithEvents btnLoadFile As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtPwd1 As System.Windows.Forms.TextBox
    Friend WithEvents txtPwd2 As System.Windows.Forms.TextBox
    Friend WithEvents ofdDataBase As System.Windows.Forms.OpenFileDialog
    Friend WithEvents chkLocked As System.Windows.Forms.CheckBox
    Friend WithEvents btnAddData As System.Windows.Forms.Button

End Class
