Imports ObleZa.Common.Server.DEX
Imports ObleZa.Common.Server.IO
Imports ObleZa.Common.Server.Events
Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports System.Text
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Runtime.Serialization.Formatters.Binary

Namespace DEX
''' <summary>
''' Contains standard DEX user adminsitration functionailty.
''' </summary>
Public Class KsDexStandardUserAdmin
    Implements IKsDexUserAdminObject

#Region " Private Members "

    ''' <summary>
    ''' Pause lengths in milliseconds for OpenFile's retries. The loop reads them from index 9 down
    ''' to 0.
    ''' </summary>
    Private WaitTimes() As Integer = New Integer() {5, 100, 2000, 30, 500, 700, 100, 1000, 50, 1000, 50}
    Private _DataSource As String = String.Empty
    Private _Enc As Encoding = Encoding.GetEncoding(1252)
    Private _UEnc As Encoding = New UnicodeEncoding
    Private _FS As FileStream = Nothing
    Private _UserClassAssembly As Assembly = Nothing
    Private _UserAssemblyFile As String = String.Empty
    Private _UserClassObj As String = String.Empty
    Private _UserAdminClassObj As String = String.Empty
    Private _UserData As New Dictionary(Of String, IKsDexUser)
    Private _UserAdminData As New Dictionary(Of String, IKsDexUserAdmin)

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Opens the data source with exclusive read/write access. Returns Nothing when the path is
    ''' invalid or every attempt fails.
    ''' </summary>
    Private Function OpenFile(ByVal Truncate As Boolean) As FileStream
        Try
            Dim xfi As New FileInfo(_DataSource)
            Dim xfm As FileMode
            Dim n As Integer

            OpenFile = Nothing
            ' A missing file and folder are created, so the first write to a new data source works
            ' without setup.
            If Not xfi.Exists Then
                If Not xfi.Directory.Exists Then
                    xfi.Directory.Create()
                End If
                xfm = FileMode.Create
            Else
                If Truncate = True Then
                    xfm = FileMode.Truncate
                Else
                    xfm = FileMode.Open
                End If
            End If

            ' At most ten attempts. After each failure n drops first and then picks the wait, so
            ' index 9 (1000 ms) comes first and index 0 (5 ms) last, 5485 ms in total.
            n = 10
            Do
                Try
                    ' FileShare.None makes any other open of the file fail until this stream is
                    ' closed. Such failures go through the retry waits.
                    OpenFile = New FileStream(_DataSource, xfm, FileAccess.ReadWrite, FileShare.None)
                    n = -1
                Catch ex As Exception
                    n = n - 1
                    System.Threading.Thread.Sleep(WaitTimes(n))
                End Try
            Loop Until n <= 0

            ' Callers hand this Nothing to a StreamReader or StreamWriter constructor. That
            ' constructor throws, so the caller's Catch returns False or Nothing.
            If n = 0 Then
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' The nested Finally blocks make Close and Dispose run even when Flush throws.
    ''' </summary>
    Private Sub CloseFile(ByVal Stream As FileStream)

        If Stream Is Nothing Then Exit Sub

        Try
            Stream.Flush()
        Finally
            Try
                Stream.Close()
            Finally
                Try
                    Stream.Dispose()
                Finally
                    ' This clears only the ByVal parameter; the caller's variable, such as _FS,
                    ' still holds the closed stream.
                    Stream = Nothing
                End Try
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Returns the decoded user ID in front of the first colon, or an empty string for blank,
    ''' colon-less or undecodable lines.
    ''' </summary>
    Private Function GetUserIdOfLine(ByVal Line As String) As String

        Try
            Dim xs As String

            Dim n As Integer = Line.IndexOf(":")
            ' A colon at position 0 means an empty ID field, which is handled like a missing one.
            If n < 1 Then
                Return String.Empty
            End If

            xs = Line.Substring(0, n).Trim
            ' The ID field is Base64 of UTF-16LE bytes. For example, "A" is stored as "QQA=".
            ' Base64 never contains a colon, so colons inside the transfer string do not shift the
            ' split.
            Return _UEnc.GetString(Convert.FromBase64String(xs))

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Parses the transfer string after the first colon into a new user object. Any failure returns
    ''' Nothing.
    ''' </summary>
    Private Function GetUserObjOfLine(ByVal Line As String) As IKsDexUser
        Dim xs As String

        Try
            Dim n As Integer = Line.IndexOf(":")
            If n < 1 Then
                Return Nothing
            End If

            xs = Line.Substring(n + 1, Line.Length - (n + 1)).Trim

            Dim xu As IKsDexUser = Nothing
            ' If CreateNewUser returns Nothing, the next call throws and the Catch returns
            ' Nothing.
            xu = CreateNewUser()
            If xu.FromTransferString(xs) = True Then
                Return xu
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds "Base64(UTF-16 ID):transfer string". Setting NextTransfStrWithPwd changes the
    ''' caller's object as a side effect.
    ''' </summary>
    Private Function GetNewUserLine(ByVal User As IKsDexUser) As String
        Dim xs As String
        Dim bn As String
        Dim bxs As String

        xs = User.UserID
        bn = Convert.ToBase64String(_UEnc.GetBytes(User.UserID))
        User.NextTransfStrWithPwd = True
        bxs = User.ToTransferString
        Return bn & ":" & bxs

    End Function

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' With no assembly and no assembly file set, this returns KsDexUser. Any failure returns
    ''' Nothing.
    ''' </summary>
    Public Function CreateNewUser() As IKsDexUser Implements IKsDexUserAdminObject.CreateNewUser
        Try
            If _UserClassAssembly Is Nothing Then
                If _UserAssemblyFile.Length < 1 Then
                    Return New KsDexUser
                Else
                    ' The loaded assembly is cached, so later calls skip LoadFrom until UserObjAsm
                    ' replaces it.
                    _UserClassAssembly = Assembly.LoadFrom(_UserAssemblyFile)
                    Return DirectCast(_UserClassAssembly.CreateInstance(_UserClassObj), IKsDexUser)
                End If
            Else
                Return DirectCast(_UserClassAssembly.CreateInstance(_UserClassObj), IKsDexUser)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Shares the assembly cache with CreateNewUser, so UserAdminObjName is resolved in whichever
    ''' assembly was loaded first.
    ''' </summary>
    Public Function CreateNewUserAdmin() As IKsDexUserAdmin Implements IKsDexUserAdminObject.CreateNewUserAdmin
        Try
            If _UserClassAssembly Is Nothing Then
                If _UserAssemblyFile.Length < 1 Then
                    Return New KsDexUser
                Else
                    _UserClassAssembly = Assembly.LoadFrom(_UserAssemblyFile)
                    Return DirectCast(_UserClassAssembly.CreateInstance(_UserAdminClassObj), IKsDexUserAdmin)
                End If
            Else
                Return DirectCast(_UserClassAssembly.CreateInstance(_UserAdminClassObj), IKsDexUserAdmin)
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

#Region " Constructor, Destructor "

    ''' <summary>
    ''' Creates a new instance of the KsDexStandardUserAdmin class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Creates a new instance of the KsDexStandardUserAdmin class.
    ''' </summary>
    ''' <param name="DataSource">Data source to be used for user administartion.</param>
    Public Sub New(ByVal DataSource As String)
        MyBase.New()

        UserDataSource = DataSource

    End Sub

    ''' <summary>
    ''' Creates a new instance of the KsDexStandardUserAdmin class.
    ''' </summary>
    ''' <param name="DataSource">Data source to be used for user administartion.</param>
    ''' <param name="UserAssemblyFile">Assembly file to be used for creating user objects.</param>
    ''' <param name="UserClassObj">Class object to be created from user assembly file.</param>
    Public Sub New(ByVal DataSource As String, ByVal UserAssemblyFile As String, ByVal UserClassObj As String)
        MyBase.New()

        UserDataSource = DataSource
        ' Concatenating with String.Empty turns Nothing into an empty string before Trim.
        _UserAssemblyFile = (String.Empty & UserAssemblyFile).Trim
        _UserClassObj = (String.Empty & UserClassObj).Trim

    End Sub

    ''' <summary>
    ''' Creates a new instance of the KsDexStandardUserAdmin class.
    ''' </summary>
    ''' <param name="DataSource">Data source to be used for user administartion.</param>
    ''' <param name="UserClassAssembly">Assembly to be used for creating user objects.</param>
    ''' <param name="UserClassObj">Class object to be created from user assembly.</param>
    Public Sub New(ByVal DataSource As String, ByVal UserClassAssembly As Assembly, ByVal UserClassObj As String)
        MyBase.New()

        UserDataSource = DataSource
        _UserClassAssembly = UserClassAssembly
        _UserClassObj = (String.Empty & UserClassObj).Trim

    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Deletes a user identified by it's user ID.
    ''' </summary>
    ''' <param name="UserID">User ID of user to be deleted.</param>
    ''' <returns>Returns true in case of success, false otherwise.</returns>
    ''' <remarks>
    ''' The line of the user in the data source file will be overwritten with blanks.
    ''' </remarks>
    Public Function DeleteUser(ByVal UserID As String) As Boolean Implements IKsDexUserAdminObject.DeleteUser
        ' Blanks the first matching line in place instead of rewriting the file.
        Try
            Dim xfound As Boolean
            Dim ls As String
            Dim li As String
            Dim lp As Long
            Dim sr As StreamReader
            Dim ln() As Byte
            Dim n As Integer

            ' Stays True when no line matches, so deleting an unknown ID counts as success.
            DeleteUser = True
            lp = 0
            xfound = False
            _FS = OpenFile(False)
            sr = New StreamReader(_FS, _Enc)
            ls = Nothing
            li = String.Empty
            DeleteUser = True
            Do
                ls = sr.ReadLine
                li = GetUserIdOfLine(String.Empty & ls)
                If li.Equals(UserID) Then
                    ' lp is a byte offset. It equals the character count only because code page
                    ' 1252 uses one byte per character and each line ends in a two-byte CRLF.
                    _FS.Position = lp
                    n = ls.Length
                    ' Blanks of the same length keep the offsets of all following lines unchanged.
                    ' A blank line has no colon, so readers skip it.
                    ls = New StringBuilder().Append(CChar(" "), ls.Length).ToString
                    ln = _Enc.GetBytes(ls)
                    _FS.Write(ln, 0, ln.Length)
                    xfound = True
                End If
                If Not ls Is Nothing Then
                    ' Example: "abc:xyz" is 7 characters, so the next line starts at byte 9.
                    lp = lp + ls.Length + 2
                End If
            Loop Until (ls Is Nothing) Or xfound = True
        Catch ex As Exception
            DeleteUser = False
        Finally
            CloseFile(_FS)
        End Try

    End Function

    ''' <summary>
    ''' Edits (add/delete/modify) a user in the data source for user administration.
    ''' </summary>
    ''' <param name="User">User object to be edited.</param>
    ''' <returns>Returns true in case of success, false otherwise.</returns>
    ''' <remarks>
    ''' This function will delete a user and append the edited user object to the user data base file.
    ''' </remarks>
    Public Function EditUser(ByVal User As IKsDexUser) As Boolean Implements IKsDexUserAdminObject.EditUser
        ' Deletes and then appends, so an unknown user is simply added. The two steps use separate
        ' opens of the file.
        Dim xs As String

        EditUser = True
        If DeleteUser(User.UserID) Then
            Try
                _FS = OpenFile(False)
                ' Moving to the end appends the new line after the blanked old one.
                _FS.Position = _FS.Length
                Dim sw As New StreamWriter(_FS, _Enc)
                sw.WriteLine(GetNewUserLine(User))
                sw.Flush()
            Catch ex As Exception
                EditUser = False
            Finally
                CloseFile(_FS)
            End Try
        Else
            EditUser = False
        End If

    End Function

    ''' <summary>
    ''' Writes entire user data to data source.
    ''' </summary>
    ''' <param name="UserData">User data to be written to data source.</param>
    ''' <returns>Returns true in case of success, false in case of failure.</returns>
    Public Function WriteUserData(ByVal UserData As Dictionary(Of String, IKsDexUserAdmin)) As Boolean Implements IKsDexUserAdminObject.WriteUserData
        ' Replaces the whole file with one line per entry. Lines blanked by DeleteUser disappear
        ' here.
        Try
            WriteUserData = True
            ' Truncate empties an existing file. For a missing file, OpenFile switches to Create.
            _FS = OpenFile(True)
            Dim sw As New StreamWriter(_FS, _Enc)
            Dim ui As IKsDexUser = Nothing
            SyncLock UserData
                For Each ui In UserData.Values
                    sw.WriteLine(GetNewUserLine(ui))
                Next
                sw.Flush()
            End SyncLock
        Catch ex As Exception
            WriteUserData = False
        Finally
            CloseFile(_FS)
        End Try

    End Function

    ''' <summary>
    ''' Read user data from data source.
    ''' </summary>
    ''' <returns>Returns true in case of success, false in case of failure.</returns>
    ''' <remarks>User data will be returned with function <see cref="UserData">UserData</see>.</remarks>
    Public Function ReadUserData() As Boolean Implements IKsDexUserAdminObject.ReadUserData
        Dim xs As String
        Dim xi As IKsDexUser

        ' Reloads both dictionaries from the file. If this fails partway, they may be left partly
        ' filled.
        Try
            ReadUserData = True
            _FS = OpenFile(False)
            Dim sr As New StreamReader(_FS, _Enc)
            xi = Nothing
            SyncLock _UserData
                ' Both dictionaries are cleared under the _UserData lock before any line is read.
                _UserData.Clear()
                _UserAdminData.Clear()
                xs = Nothing
                Do
                    xs = sr.ReadLine
                    ' At end of file ReadLine returns Nothing, which becomes an empty line and
                    ' yields no user. That ends the loop without an extra check.
                    xi = GetUserObjOfLine(String.Empty & xs)
                    If Not xi Is Nothing Then
                        ' A later line replaces an earlier one with the same ID, so a line
                        ' appended by EditUser wins.
                        If _UserData.ContainsKey(xi.UserID) Then
                            _UserData.Remove(xi.UserID)
                        End If
                        _UserData.Add(xi.UserID, xi)
                        ' The interface is looked up by name, so only types implementing an
                        ' interface named IKsDexUserAdmin enter _UserAdminData.
                        If Not (xi.GetType.GetInterface("IKsDexUserAdmin") Is Nothing) Then
                            If _UserAdminData.ContainsKey(xi.UserID) Then
                                _UserAdminData.Remove(xi.UserID)
                            End If
                            _UserAdminData.Add(xi.UserID, CType(xi, IKsDexUserAdmin))
                        End If
                    End If
                Loop Until xs Is Nothing
            End SyncLock
        Catch ex As Exception
            ReadUserData = False
        Finally
            CloseFile(_FS)
        End Try

    End Function

    ''' <summary>
    ''' Read special user data identified by its user ID from data source.
    ''' </summary>
    ''' <param name="UserID">User ID of special user to be read from data source.</param>
    ''' <returns>Returns user data or nothin in case of failure.</returns>
    Public Function ReadSpecialUser(ByVal UserID As String) As IKsDexUserAdmin Implements IKsDexUserAdminObject.ReadSpecialUser
        ReadSpecialUser = Nothing
        Dim xs As String
        Dim xi As IKsDexUser

        ' Returns the first line whose ID matches and whose object implements IKsDexUserAdmin.
        ' Matching lines of other types are skipped.
        Try
            _FS = OpenFile(False)
            Dim sr As New StreamReader(_FS, _Enc)
            xi = Nothing
            xs = Nothing
            Do
                xs = sr.ReadLine
                xi = GetUserObjOfLine(String.Empty & xs)
                If Not xi Is Nothing Then
                    If xi.UserID = UserID Then
                        If Not (xi.GetType.GetInterface("IKsDexUserAdmin") Is Nothing) Then
                            ReadSpecialUser = CType(xi, IKsDexUserAdmin)
                            ' Clearing xs ends the loop right after the match.
                            xs = Nothing
                        End If
                    End If
                End If
            Loop Until xs Is Nothing
        Catch ex As Exception
            ReadSpecialUser = Nothing
        Finally
            CloseFile(_FS)
        End Try

    End Function

    ''' <summary>
    ''' Gets user data of this user administration.
    ''' </summary>
    ''' <returns>Copy of the user data.</returns>
    Public ReadOnly Property UserData() As Dictionary(Of String, IKsDexUser) Implements IKsDexUserReaderObject.UserData
        Get
            ' The serialize/deserialize round trip returns a deep copy, so callers cannot change
            ' _UserData. Every stored user type must be serializable.
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream()
                SyncLock _UserData
                    bf.Serialize(ms, _UserData)
                End SyncLock
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), Dictionary(Of String, IKsDexUser))
            Catch ex As Exception
                ' On failure a new empty dictionary is returned and the internal one is kept.
                Return New Dictionary(Of String, IKsDexUser)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Same copy rules as UserData, applied to the administration users.
    ''' </summary>
    Private ReadOnly Property UserData1() As Dictionary(Of String, IKsDexUserAdmin) Implements IKsDexUserAdminObject.UserData
        Get
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream()
                SyncLock _UserData
                    bf.Serialize(ms, _UserAdminData)
                End SyncLock
                ms.Position = 0
                Return DirectCast(bf.Deserialize(ms), Dictionary(Of String, IKsDexUserAdmin))
            Catch ex As Exception
                Return New Dictionary(Of String, IKsDexUserAdmin)
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Gets or set the data source for user administration.
    ''' </summary>
    ''' <value>Data sorce for user administration.</value>
    ''' <returns>Data source for user administration.</returns>
    Public Property UserDataSource() As String Implements IKsDexUserAdminObject.UserDataSource
        Get
            Return _DataSource
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes an empty string. An empty path makes OpenFile return Nothing.
            _DataSource = (String.Empty & Value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Sets the assembly for creating user objects.
    ''' </summary>
    ''' <value>Assembly for user objects.</value>
    ''' <remarks>
    ''' <note>If this property is not set and no assembly file is given, the default DEX user
    ''' will be used (KsDexUser).</note>
    ''' </remarks>
    Public WriteOnly Property UserObjAsm() As Assembly Implements IKsDexUserAdminObject.UserObjAsm
        Set(ByVal Value As Assembly)
            _UserClassAssembly = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets the assembly file for creating user objects.
    ''' </summary>
    ''' <value>Assembly file for user objects.</value>
    ''' <remarks>
    ''' <note>If neither an assembly nor an assembly file is set, the default DEX user
    ''' will be used (KsDexUser).</note>
    ''' </remarks>
    Public WriteOnly Property UserObjAsmFile() As String Implements IKsDexUserAdminObject.UserObjAsmFile
        Set(ByVal Value As String)
            _UserAssemblyFile = String.Empty & Value
        End Set
    End Property
    ''' <summary>
    ''' Sets the name of class "namespace.classname" for creating user objects.
    ''' </summary>
    ''' <value>Class name for user objects.</value>
    ''' <remarks>
    ''' <note>If neither an assembly nor an assembly file is set, the default DEX user
    ''' will be used (KsDexUser).</note>
    ''' </remarks>
    Public WriteOnly Property UserObjName() As String Implements IKsDexUserAdminObject.UserObjName
        Set(ByVal Value As String)
            _UserClassObj = (String.Empty & Value).Trim
        End Set

    End Property
    Public WriteOnly Property UserAdminObjName() As String Implements IKsDexUserAdminObject.UserAdminObjName
        Set(ByVal Value As String)
            _UserAdminClassObj = (String.Empty & Value).Trim
        End Set

    End Property
#End Region

End Class
End Namespace
