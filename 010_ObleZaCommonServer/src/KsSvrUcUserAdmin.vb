' A Windows Forms control for editing user records (ID, name, operator flag, lock flag, password,
' extra data and a semicolon-separated rights list). The records are kept in a dictionary keyed by
' user ID and are read from or written to a data source through the object assigned to
' KsDataMachine. Before Init is called, KsDataMachine, OperatorRights and UserRights must be set;
' Init then creates a blank record and fills the available-rights list. Double-clicking a user
' loads that record into the fields, Take writes the fields back into the dictionary, and Delete
' removes the record; each of these ends by showing a record.
Imports ObleZa.Common.Server.Security
Imports System.ComponentModel

Public Class KsSvrUcUserAdmin
    ''' <summary>
    ''' Start folder for the file dialog; after each confirmed choice it is replaced by the chosen
    ''' file's folder, if that folder exists.
    ''' </summary>
    Private _LastDir As String = "C:\"
    Private _FileNamePath As String = String.Empty
    ''' <summary>
    ''' Replaced as a whole when a file is loaded and written as a whole on save. Its values are the
    ''' same objects that are edited, so changes to _User also change the stored entry.
    ''' </summary>
    Private _AllUsers As New Generic.Dictionary(Of String, IKsDexUserAdmin)
    ''' <summary>
    ''' Extra-data text for the record being edited. SetItems copies it from the record, the event
    ''' handler may replace it, and GetItems writes it back only when Take is pressed.
    ''' </summary>
    Private _AddDataString As String = String.Empty
    ''' <summary>
    ''' Either a fresh object from CreateNewUserAdmin or the object stored in _AllUsers under the
    ''' double-clicked ID.
    ''' </summary>
    Private _User As IKsDexUserAdmin
    ''' <summary>
    ''' Semicolon-separated right names; operators are offered these in addition to UserRights.
    ''' </summary>
    Private _RightsAvailOp As String = String.Empty
    Private _RightsAvailUsr As String = String.Empty
    Private _DataMachine As IKsDexUserAdminObject
    '
    Public Event KsHandleAdditionalUserData As KsSvrHandleAddUserDataHandler
    Public WriteOnly Property KsDataMachine() As IKsDexUserAdminObject
        Set(ByVal value As IKsDexUserAdminObject)
            _DataMachine = value
        End Set
    End Property
    Public Property OperatorRights() As String
        Get
            Return _RightsAvailOp
        End Get
        Set(ByVal value As String)
            ' Prefixing String.Empty turns Nothing into an empty string before Trim, so the getter
            ' never returns Nothing.
            _RightsAvailOp = (String.Empty + value).Trim
        End Set
    End Property
    Public Property UserRights() As String
        Get
            Return _RightsAvailUsr
        End Get
        Set(ByVal value As String)
            _RightsAvailUsr = (String.Empty + value).Trim
        End Set
    End Property
    '    
    Public Function Init() As Boolean
        ' Returns False if there is no data machine, if it gives no record, or if both rights
        ' strings are blank. Otherwise the available list is filled with user rights only.
        Dim Ret As Boolean = True
        If _DataMachine Is Nothing Then
            Ret = False
        Else
            _User = _DataMachine.CreateNewUserAdmin
            If _User Is Nothing Then
                Ret = False
            Else
                If _RightsAvailOp.Trim.Length = 0 And _RightsAvailUsr.Trim.Length = 0 Then
                    Ret = False
                Else
                    ResetRightsAV(False)
                End If
            End If
        End If

        Return Ret
    End Function
    '
    <Category("OBLEZA")> _
    <Description("Legt fest, ob die Schaltfläche zur Bearbeitung zusätzlicher Daten sichtbar ist")> _
    Public Property ShowAddDataButton() As Boolean
        Get
            Return btnAddData.Visible
        End Get
        Set(ByVal value As Boolean)
            btnAddData.Visible = value
        End Set
    End Property
    '
#Region "Private Members"

    Private Sub btnAddData_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddData.Click
        If Not _User Is Nothing Then
            ' The current extra-data text goes in. The result is kept only when the handler sets
            ' Result to OK and ReturnCode to 1; any other combination leaves _AddDataString
            ' unchanged.
            Dim EventArgs As New KsSvrHandleAddUserDataEventArgs(_AddDataString)
            RaiseEvent KsHandleAdditionalUserData(Me, EventArgs)
            If EventArgs.Result = DialogResult.OK Then
                If EventArgs.ReturnCode = 1 Then
                    _AddDataString = EventArgs.AddUserData
                End If
            End If
        End If
    End Sub
    Private Sub btnSourceSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSourceSearch.Click
        txtDataSource.Text = GetFileNameOfDialog()
    End Sub
    Private Sub btnLoadFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadFile.Click
        With _DataMachine
            .UserDataSource = txtDataSource.Text
            If .ReadUserData Then
                ' The loaded dictionary replaces the old one. _User and the edit fields are not
                ' changed here.
                _AllUsers = .UserData
                MsgBox("Daten wurden erfolgreich aus der Datei geladen...!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Daten aus Datei lesen")
                FillUserList(_AllUsers)
            Else
                MsgBox("Daten konnten nicht gelesen werden!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Daten aus Datei lesen")
            End If
        End With
    End Sub
    '
    Private Sub btnAddRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddRight.Click
        ' Selected items are first copied into Coll and removed afterwards, because removing them
        ' from the list while enumerating SelectedItems would change the collection being
        ' iterated.
        Dim Coll As New Collection, Singl As String
        If lstAvailRights.SelectedItems.Count > 0 Then
            For Each Singl In lstAvailRights.SelectedItems
                lstGrantedRights.Items.Add(Singl)
                Coll.Add(Singl)
            Next Singl
            For Each Singl In Coll
                lstAvailRights.Items.Remove(Singl)
            Next Singl
        End If
    End Sub
    Private Sub btnRemoveRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveRight.Click
        Dim Coll As New Collection, Singl As String
        If lstGrantedRights.SelectedItems.Count > 0 Then
            For Each Singl In lstGrantedRights.SelectedItems
                lstAvailRights.Items.Add(Singl)
                Coll.Add(Singl)
            Next Singl
            For Each Singl In Coll
                lstGrantedRights.Items.Remove(Singl)
            Next Singl
        End If
    End Sub
    ''' <summary>
    ''' The whole list is cleared only after the loop, so no copy is needed here.
    ''' </summary>
    Private Sub btnAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddAll.Click
        Dim Singl As String
        If lstAvailRights.Items.Count > 0 Then
            For Each Singl In lstAvailRights.Items
                lstGrantedRights.Items.Add(Singl)
            Next Singl
            lstAvailRights.Items.Clear()
        End If
    End Sub
    Private Sub btnRemoveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveAll.Click
        Dim Singl As String
        If lstGrantedRights.Items.Count > 0 Then
            For Each Singl In lstGrantedRights.Items
                lstAvailRights.Items.Add(Singl)
            Next Singl
            lstGrantedRights.Items.Clear()
        End If
    End Sub
    '
    Private Sub btnSaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveFile.Click
        ' Only records already stored with Take are in _AllUsers, so edits still sitting in the
        ' fields are not written.
        _DataMachine.UserDataSource = txtDataSource.Text
        If _DataMachine.WriteUserData(_AllUsers) Then
            MsgBox("Daten wurden erfolgreich in die Datei geschreiben!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "Daten in Datei schreiben")
        Else
            MsgBox("Beim Schreiben der Daten in die Datei traten Fehler auf!", MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Daten in Datei schreiben")
        End If
    End Sub
    '
    Private Sub lstAvailRights_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAvailRights.SelectedIndexChanged
        ' Both selection events update the button, so it follows every change of selection.
        btnAddRight.Enabled = lstAvailRights.SelectedItems.Count > 0
    End Sub
    Private Sub lstAvailRights_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstAvailRights.SelectedValueChanged
        btnAddRight.Enabled = lstAvailRights.SelectedItems.Count > 0
    End Sub
    Private Sub lstGrantedRights_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrantedRights.SelectedIndexChanged
        btnRemoveRight.Enabled = lstGrantedRights.SelectedItems.Count > 0
    End Sub
    Private Sub lstGrantedRights_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstGrantedRights.SelectedValueChanged
        btnRemoveRight.Enabled = lstGrantedRights.SelectedItems.Count > 0
    End Sub
    '
    Private Sub chkIsOp_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkIsOp.CheckedChanged
        ' Rebuilds the available list for the new operator state; the granted list is left as it
        ' is.
        ResetRightsAV(chkIsOp.Checked)
    End Sub
    Private Sub lstUsers_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.DoubleClick
        If lstUsers.SelectedItems.Count > 0 Then
            ' The list shows user IDs, which are used here as dictionary keys, so the record being
            ' edited is the stored object itself.
            _User = _AllUsers.Item(CType(lstUsers.SelectedItems(0), String))
            btnDelete.Enabled = True
            SetItems(_User)
        End If
    End Sub
    '

    Private Function GetFileNameOfDialog() As String
        Dim Ret As String = String.Empty
        With ofdDataBase
            .DefaultExt = "txt"
            .Filter = "Textdateien (*.txt)|*.txt|Ini-Dateien (*.ini)|*.ini|Access-Dateien (*.dbf)|*.dbf|Alle Dateien (*.*)|*.*"
            .FilterIndex = 0
            .InitialDirectory = _LastDir
            .Multiselect = False
            .Title = "Festlegen der Datenquelle für Benutzerdaten"
            If .ShowDialog = Windows.Forms.DialogResult.OK Then
                Ret = .FileName
                ' The folder is remembered only after the dialog is confirmed.
                Dim FiInfo As New System.IO.FileInfo(.FileName)
                If FiInfo.Directory.Exists Then
                    _LastDir = FiInfo.DirectoryName
                End If
            End If
        End With

        Return Ret
    End Function
    Private Sub FillUserList(ByVal Users As Generic.Dictionary(Of String, IKsDexUserAdmin))
        Dim User As IKsDexUserAdmin
        lstUsers.Items.Clear()
        ' Sorting is off while adding and switched on afterwards, so the list is sorted once
        ' rather than on every insert.
        lstUsers.Sorted = False
        For Each User In Users.Values
            lstUsers.Items.Add(User.UserID)
        Next User
        lstUsers.Sorted = True
        If lstUsers.Items.Count > 0 Then
            lstUsers.TopIndex = 0
        End If
    End Sub
    '    
    Private Sub SetItems(ByVal User As IKsDexUserAdmin)
        txtUserID.Text = User.UserID
        txtUserName.Text = User.UserName
        chkIsOp.Checked = User.IsOp
        chkLocked.Checked = _User.IsLocked
        _AddDataString = _User.AdditionalData
        ' The order matters: ResetRightsAV refills the available list, and SetRights then moves
        ' the record's rights from it into the granted list. Example: available "A;B", record
        ' "B;C" gives available A and granted B; C is not shown.
        ResetRightsAV(User.IsOp)
        SetRights(User.RightList)
    End Sub
    Private Function GetItems(ByRef User As IKsDexUserAdmin) As Boolean
        Dim Ret As Boolean
        With User
            .UserID = txtUserID.Text
            .UserName = txtUserName.Text
            .IsOperator = chkIsOp.Checked
            .IsLocked = chkLocked.Checked
            .AdditionalData = _AddDataString
            ' 0 means both boxes are blank, and the stored password stays as it is. 1 means a
            ' mismatch or a failed check: focus moves to the first box and False is returned,
            ' although the fields above have already been written to the object. 2 stores the
            ' Base64 form of KsSvrMakeKeyS's result.
            Select Case CheckPwd()
                Case 0
                    Ret = True
                Case 1
                    txtPwd1.Focus()
                    Ret = False
                Case 2
                    .UserPwd = Convert.ToBase64String(KsSvrCrypt.KsSvrMakeKeyS(txtPwd1.Text))
                    Ret = True
            End Select
            '
            .RightList = String.Empty
            Dim ua As Object
            For Each ua In lstGrantedRights.Items
                User.AddRight(CStr(ua))
            Next ua
        End With

        Return Ret
    End Function
    '
    Private Sub ResetRightsAV(ByVal IsOp As Boolean)
        Dim RightArray As String() = Nothing
        If IsOp Then
            ' For operators the two strings are joined with ";", so an empty side leaves an empty
            ' element, which the loop skips. Example: "X; Y" and "" give "X; Y;", which becomes X
            ' and Y.
            RightArray = (_RightsAvailOp & ";" & _RightsAvailUsr).Split(";".ToCharArray)
        Else
            RightArray = _RightsAvailUsr.Split(";".ToCharArray)
        End If
        lstAvailRights.Items.Clear()
        lstAvailRights.Sorted = False
        Dim c As Integer
        For c = 0 To RightArray.GetUpperBound(0)
            ' Prefixing String.Empty guards against a Nothing element; only trimmed, non-blank
            ' names are added.
            If (String.Empty + RightArray(c)).Trim.Length > 0 Then
                lstAvailRights.Items.Add(RightArray(c).Trim)
            End If
        Next c
        lstAvailRights.Sorted = True
        lstAvailRights.TopIndex = 0
    End Sub
    Private Sub SetRights(ByVal UserRightList As String)
        Dim RightArray As String() = UserRightList.Split(";".ToCharArray)
        Dim c As Integer
        lstGrantedRights.Items.Clear()
        lstGrantedRights.Sorted = False
        For c = 0 To RightArray.GetUpperBound(0)
            If (String.Empty + RightArray(c)).Trim.Length > 0 Then
                ' Only names present in the available list are granted, and each one is removed
                ' from that list so it does not appear in both.
                If lstAvailRights.Items.Contains(RightArray(c).Trim) Then
                    lstGrantedRights.Items.Add(RightArray(c).Trim)
                    lstAvailRights.Items.Remove(RightArray(c).Trim)
                End If
            End If
        Next c
        lstGrantedRights.Sorted = True
        If lstGrantedRights.Items.Count > 0 Then
            lstGrantedRights.TopIndex = 0
        End If
    End Sub

    Private Function CheckPwd() As Integer
        Dim Ret As Integer
        ' The comparison is exact and case-sensitive; a password made only of blanks counts as
        ' empty.
        If txtPwd1.Text.Equals(txtPwd2.Text) Then
            If txtPwd1.Text.Trim.Length > 0 Then
                If KsSvrCrypt.KsSvrCheckPwd(txtPwd1.Text, 6, True) = False Then
                    Ret = 1 ' Unsicheres Paßwort
                Else
                    Ret = 2 ' Sicheres Paßwort
                End If
            Else
                Ret = 0 ' Leeres Paßwort (okay)
            End If
        Else
            MsgBox("Die eingegebenen Paßworte stimmen nicht überein!", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Paßwort-Prüfung")
            Ret = 1 ' Unterschiedliche Eingabe
        End If

        Return Ret
    End Function

    Private Sub btnTake_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTake.Click
        ' When GetItems returns False, nothing is stored and the fields remain for correction.
        If GetItems(_User) Then
            ' An entry still stored under an earlier ID of this same object is dropped.
            For Each Key As String In New Generic.List(Of String)(_AllUsers.Keys)
                ' The key list is copied first so entries can be removed while looping over it.
                If _AllUsers.Item(Key) Is _User AndAlso Not Key.Equals(_User.UserID) Then
                    _AllUsers.Remove(Key)
                    FillUserList(_AllUsers)
                End If
            Next Key
            ' The list is refilled when a key is dropped or a new key appears; replacing an entry
            ' keeps the same ID in the list.
            If _AllUsers.ContainsKey(_User.UserID) Then
                _AllUsers.Item(_User.UserID) = _User
            Else
                _AllUsers.Add(_User.UserID, _User)
                FillUserList(_AllUsers)
            End If
            ' After storing, a fresh blank record is shown, ready for the next entry.
            _User = _DataMachine.CreateNewUserAdmin
            SetItems(_User)
        End If
    End Sub

    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' Acts only when the current ID is a key; a new, not yet stored record is not found, so
        ' nothing happens.
        If _AllUsers.ContainsKey(_User.UserID) Then
            _AllUsers.Remove(_User.UserID)
            FillUserList(_AllUsers)
            _User = _DataMachine.CreateNewUserAdmin
            SetItems(_User)
        End If
    End Sub

#End Region
End Class
