' Keeps a map from user ID to KsHttpUser, locking the dictionary on every access, and saves it as
' a text file with one transport string per line. ReadFromFile clears the map and passes each line
' to AddUser(String), which parses it into a new user, so a file from WriteToFile reloads into the
' same set of IDs. GetUser returns clones, while the default User property returns the stored
' instance itself.
Imports System.IO
Imports System.Text
Imports System.Runtime.CompilerServices

Public Class KsHttpUserCtrl

  ''' <summary>
  ''' Keys are the UserID held when a user was added, compared case-sensitively. Changing a stored
  ''' user's UserID later does not rekey its entry.
  ''' </summary>
  Private _Dict As Dictionary(Of String, KsHttpUser)

  Public Sub New()
    _Dict = New Dictionary(Of String, KsHttpUser)
  End Sub

  ''' <summary>
  ''' Synchronized locks the instance. The other overload separately locks _Dict.
  ''' </summary>
  <MethodImpl(MethodImplOptions.Synchronized)> _
  Public Function AddUser(ByVal DataString As String) As Boolean
    Dim oUser As KsHttpUser
    Try
      oUser = New KsHttpUser
      If oUser.FromTransportString(DataString) Then
        Return AddUser(oUser)
      Else
        Return False
      End If

    Catch ex As System.Exception
      Return False

    End Try
  End Function

  ''' <summary>
  ''' An existing ID is overwritten with a clone, but a new ID stores the caller's own instance, so
  ''' only in that case do later changes by the caller reach the stored entry. A Nothing user throws
  ''' and gives False.
  ''' </summary>
  Public Function AddUser(ByVal User As KsHttpUser) As Boolean
    Try
      SyncLock _Dict
        If _Dict.ContainsKey(User.UserID) Then
          _Dict(User.UserID) = User.MyClone
        Else
          _Dict.Add(User.UserID, User)
        End If
      End SyncLock

      Return True

    Catch ex As System.Exception
      Return False

    End Try
  End Function

  Public Function RemoveUser(ByVal UserID As String) As Boolean
    Try
      SyncLock _Dict
        ' Removing an absent ID still returns True, while a Nothing ID throws and gives False.
        _Dict.Remove(UserID)
      End SyncLock

      Return True

    Catch ex As System.Exception
      Return False

    End Try
  End Function

  Public Function ContainsUser(ByVal UserID As String) As Boolean
    Try
      SyncLock _Dict
        Return _Dict.ContainsKey(UserID)
      End SyncLock

    Catch ex As System.Exception
      Return False

    End Try
  End Function

  Public Function Clear() As Boolean
    Try
      SyncLock _Dict
        _Dict.Clear()
      End SyncLock

      Return True

    Catch ex As System.Exception
      Return False

    End Try
  End Function

  Public Function WriteToFile(ByVal FileName As String, ByVal WithPwd As Boolean) As Boolean
    Dim fs As FileStream = Nothing
    Dim sw As StreamWriter = Nothing
    Dim sOut As String
    Dim oUser As KsHttpUser
    Dim oFI As FileInfo

    Try
      WriteToFile = True
      SyncLock _Dict
        WriteToFile = True

        oFI = New FileInfo(FileName)
        If Not oFI.Exists Then
          If Not oFI.Directory.Exists Then
            oFI.Directory.Create()
          End If
        End If
        oFI = Nothing

        ' FileMode.Create truncates an existing file. ASCII is enough because every line is Base64
        ' text.
        fs = New FileStream(FileName, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
        sw = New StreamWriter(fs, New ASCIIEncoding)

        sOut = String.Empty
        For Each oUser In _Dict.Values
          sOut = oUser.ToTransportString(WithPwd)
          If String.IsNullOrEmpty(sOut) Then
            ' A user that cannot be serialised makes the result False, but the remaining users are
            ' still written.
            WriteToFile = False
          Else
            sw.WriteLine(sOut)
          End If
        Next
      End SyncLock
    Catch ex As System.Exception
      Return False
    Finally
      If Not (sw Is Nothing) Then
        Try
          sw.Flush()
        Finally
          Try
            sw.Close()
          Finally
            sw.Dispose()
          End Try
        End Try
      End If
      If Not (fs Is Nothing) Then
        Try
          If fs.CanWrite Then
            fs.Flush()
          End If
        Finally
          Try
            fs.Close()
          Finally
            fs.Dispose()
          End Try
        End Try
      End If
    End Try
  End Function

  Public Function ReadFromFile(ByVal FileName As String) As Boolean
    Dim fs As FileStream = Nothing
    Dim sr As StreamReader = Nothing
    Dim sOut As String
    Dim oFI As FileInfo

    Try
      ReadFromFile = True
      SyncLock _Dict

        oFI = New FileInfo(FileName)
        ' A missing file returns False before the dictionary is cleared. The GoTo leaves the
        ' SyncLock and the Try, and the Finally still runs.
        If Not oFI.Exists Then
          ReadFromFile = False
          GoTo END_OF_METHOD
        End If
        oFI = Nothing

        fs = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.None)
        sr = New StreamReader(fs, New ASCIIEncoding)

        sOut = String.Empty

        ' The map is cleared before parsing, so after a failed line it holds only the users read
        ' so far. AddUser(String) re-enters the _Dict lock on the same thread.
        _Dict.Clear()

        Do
          sOut = sr.ReadLine()
          If Not String.IsNullOrEmpty(sOut) Then
            If Not AddUser(sOut) Then
              ReadFromFile = False
            End If
          End If
        Loop Until (sOut Is Nothing)

      End SyncLock
    Catch ex As System.Exception
      Return False
    Finally
      If Not (sr Is Nothing) Then
        Try
          sr.Close()
        Finally
          sr.Dispose()
        End Try
      End If
      If Not (fs Is Nothing) Then
        Try
          fs.Close()
        Finally
          fs.Dispose()
        End Try
      End If
    End Try
END_OF_METHOD:
  End Function

  Default Public ReadOnly Property User(ByVal UserID As String) As KsHttpUser
    Get
      Try
        SyncLock _Dict
          ' An unknown ID raises KeyNotFoundException, which is caught, so the property returns
          ' Nothing.
          Return _Dict.Item(UserID)
        End SyncLock

      Catch ex As System.Exception
        Return Nothing

      End Try
    End Get
  End Property

  <MethodImpl(MethodImplOptions.Synchronized)> _
  Public Function GetUser(ByVal UserID As String) As KsHttpUser
    Dim oFC As KsHttpUser
    Dim oRet As KsHttpUser
    Try
      oRet = Nothing
      SyncLock _Dict
        If _Dict.ContainsKey(UserID) Then
          oFC = _Dict(UserID)
          If Not (oFC Is Nothing) Then
            ' The entry is cloned while the entry itself is locked. A failed clone returns
            ' Nothing.
            SyncLock oFC
              oRet = oFC.MyClone
            End SyncLock
          End If
        End If
      End SyncLock

      Return oRet

    Catch ex As System.Exception
      Return Nothing

    End Try
  End Function

  Public Function FillUserCtrl() As Boolean
    ' Returns False in every case here.
    Return False 'Overriden-Version muss verwendet werden!
  End Function

End Class
