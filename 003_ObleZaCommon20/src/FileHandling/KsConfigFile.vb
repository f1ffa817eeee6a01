Imports System.IO
Imports System.Text
Imports ObleZa.Common20.Security


Namespace FileHandling


  ''' <summary>
  ''' Handling of configuration files.
  ''' </summary>
  Public Class KsConfigFile


#Region "init header strings"

    Private cHdrTagO As String = "<HEADER>"     'header begin
    Private cHdrTagC As String = "</HEADER>"    'header end

    Private cHdrTitle As String = "<T>"  'title tag
    Private cHdrDesc As String = "<D>"  'description tag
    Private cHdrUser As String = "<U>"  'User tag
    Private cHdrFVrs As String = "<F>"  'file version tag
    Private cHdrDVrs As String = "<F>"  'version tag
    Private cHdrDate As String = "<I>"  'initial date tag
    Private cHdrChge As String = "<C>"  'changes tag
    Private cHdrEntr As String = "<E>"  'entries tag
    Private cHdrRemk As String = "<R>"  'remark for the user

#End Region


#Region "init constants"


    Private _CI As New System.Globalization.CultureInfo("de-DE")
    'culture used by the class to print datetime information in the header
    'only this format and this culture is allowed
    Private _ENC As New UTF8Encoding

#End Region


#Region "init variables"

    'general fileinfo
    Private _FileName As String = String.Empty 'the name/path of the file
    Private _Title As String = String.Empty
    Private _Desc As String = String.Empty 'file / app description
    Private _User As String = String.Empty
    Private _FleVers As New Version(1, 0, 0, 0)   'file version
    ''' <summary>
    ''' Defaults to construction time. ReadFile overwrites it when an "&lt;I&gt;" line is read.
    ''' </summary>
    Private _InitDate As DateTime = Now
    Private _InitVers As New Version(1, 0)

    Private _Changes As New ArrayList
    Private _MaxChge As Integer = 25

    Private _Pwd As String = String.Empty                        'password for (at least partially) encoding the file
    Private _CryptHdr As Boolean = False  'flag that indicates whether the header is encrypted
    Private _UTF8cdr As New UTF8Encoding   'static UTF8-coder

    'data objects
    Private _dictSetts As New Dictionary(Of String, KsSettingEntry)


#End Region

#Region "handle methods"

#Region "public properties"


    ''' <summary>
    ''' title of the file
    ''' </summary>
    Public Property Title() As String
      Get
        Return _Title
      End Get
      Set(ByVal Value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string. CR and LF are
        ' removed because the title is written on one header line and read back with one ReadLine.
        Value = String.Empty & Value
        Value = Value.Replace(vbCr, String.Empty)
        Value = Value.Replace(vbLf, String.Empty)
        _Title = Value
      End Set

    End Property

    ''' <summary>
    ''' username that created the file
    ''' </summary>
    Public Property InitialUser() As String
      Get
        Return _User
      End Get
      Set(ByVal value As String)
        _User = value
      End Set
    End Property

    ''' <summary>
    ''' datetime, when the file was created
    ''' </summary>
    Public Property InitialDate() As DateTime
      Get
        Return _InitDate
      End Get
      Set(ByVal value As DateTime)
        _InitDate = value
      End Set
    End Property

    ''' <summary>
    ''' version, when the file was created or first changed
    ''' </summary>
    Public Property InitialVersion() As System.Version
      Get
        Return _InitVers
      End Get
      Set(ByVal value As System.Version)
        ' Nothing is replaced by Version 0.0 so MakeHeader can always call ToString.
        If value Is Nothing Then
          _InitVers = New Version
        Else
          _InitVers = value
        End If
      End Set
    End Property


    ''' <summary>
    ''' file description
    ''' </summary>
    Public Property Description() As String
      Get
        Return _Desc
      End Get
      Set(ByVal Value As String)
        ' Nothing becomes empty. Line breaks are kept, and each line is written as its own "<D>"
        ' line.
        _Desc = String.Empty & Value
      End Set

    End Property

    ''' <summary>
    ''' actual version of the file
    ''' </summary>
    Public ReadOnly Property FileVersion() As System.Version
      Get
        Return _FleVers
      End Get
    End Property

    ''' <summary>
    ''' the maximum number of change entries
    ''' </summary>
    Public Property MaxChangeEntries() As Integer
      Get
        Return _MaxChge
      End Get
      Set(ByVal Value As Integer)
        ' Clamped to 5..200, e.g. 3 becomes 5 and 500 becomes 200.
        Select Case Value
          Case Is < 5 : _MaxChge = 5
          Case Is > 200 : _MaxChge = 200
          Case Else : _MaxChge = Value
        End Select
      End Set
    End Property


    ''' <summary>The password for encrypting the file
    ''' </summary>
    Public Property PassWord() As String
      Get
        Return _Pwd
      End Get
      Set(ByVal value As String)
        ' Nothing becomes empty, and surrounding spaces are dropped.
        value = (String.Empty & value).Trim
        _Pwd = value
      End Set
    End Property

    ''' <summary>If true the file header will be encrypted with the password.
    ''' Password MUST have been set !
    ''' </summary>
    Public Property CryptHeader() As Boolean
      Get
        Return _CryptHdr
      End Get
      Set(ByVal value As Boolean)
        _CryptHdr = value
      End Set
    End Property

    ''' <summary>The filename of the file to be read or written
    ''' </summary>
    Public Property FileName() As String
      Get
        Return _FileName
      End Get
      Set(ByVal prmValue As String)
        prmValue = (String.Empty & prmValue).Trim
        _FileName = prmValue
      End Set
    End Property


#End Region

#Region "public methods"

#Region "file handling"


    ''' <summary>
    ''' Reads the data from a file and fills the data objects.
    ''' The change history is emptied before reading is done.
    ''' </summary>
    ''' <remarks>Returns TRUE if successful.</remarks>
    Public Function ReadFile() As Boolean

      Dim IsOk As Boolean
      Dim dNfo As FileInfo = Nothing
      Dim srData As StreamReader = Nothing
      Dim LneData As String = String.Empty
      Dim SetClear As KsSettingEntry = Nothing
      Dim IsCmpRd As Boolean = False

      Try

        dNfo = New FileInfo(_FileName)
        ' A missing file returns False without touching any data.
        If dNfo.Exists() = False Then
          IsOk = False
          Exit Try
        End If
        dNfo = Nothing

        srData = New StreamReader(_FileName, _ENC)

        LneData = Nothing
        SetClear = Nothing
        IsCmpRd = False

        'clear change history
        _Changes.Clear()

        Do
          LneData = srData.ReadLine()
          If String.IsNullOrEmpty(LneData) = False Then
            ' Header lines are tried first. Only lines that TakeHdrLines rejects go to a setting
            ' entry.
            If TakeHdrLines(LneData) = False Then
              'hdr line not recognized,
              'try to take the line as data line
              If SetClear Is Nothing Then SetClear = New KsSettingEntry 'create entry
              ' AddLine receives the current password, so PassWord must be set before ReadFile.
              ' While AddLine leaves IsCmpRd True, the entry is kept and also gets the following
              ' lines. It is stored only once a call returns True with IsCmpRd False.
              If SetClear.AddLine(LneData, _Pwd, IsCmpRd) Then
                If IsCmpRd = False Then
                  'looks good, takeover
                  _dictSetts.Add(SetClear.DataName.ToLower, SetClear)
                  SetClear = Nothing
                End If
              End If
            End If
          End If
          ' Checked for Nothing rather than empty, so blank lines do not end the loop and only end
          ' of file does.
          If LneData Is Nothing Then Exit Do
        Loop

        srData.Close()
        IsOk = True

      Catch ex As Exception
        If srData Is Nothing = False Then
          Try
            srData.Close()
          Finally
            Try
              srData.Dispose()
            Finally
              srData = Nothing
            End Try
          End Try
        End If
      End Try

      Return IsOk

    End Function

    ''' <summary>
    ''' Creates and write all objects to disk.
    ''' </summary>
    Public Function WriteFile() As Boolean

      Dim IsOk As Boolean
      Dim fsWrte As FileStream = Nothing
      Dim FleBytes() As Byte


      Try
        Try
          Dim fInfo As New FileInfo(Me._FileName)
          ' Missing folders are created so a new path can be written.
          If fInfo.Directory.Exists = False Then fInfo.Directory.Create()
          fInfo = Nothing

          fsWrte = New FileStream(_FileName, FileMode.OpenOrCreate, FileAccess.ReadWrite)
          ' OpenOrCreate plus SetLength(0) truncates an existing file, so shorter content leaves
          ' no old bytes behind.
          fsWrte.SetLength(0)
          fsWrte.Position = 0

          ' Header and all setting lines come as one string. MakeHeader returns an empty string on
          ' any error, which leaves a zero-length file.
          FleBytes = _ENC.GetBytes(MakeHeader())

          fsWrte.Write(FleBytes, 0, FleBytes.Length)
          fsWrte.Flush()

          IsOk = True


        Catch ex As Exception
          IsOk = False
        End Try

      Finally
        'close stream
        If fsWrte Is Nothing = False Then
          Try
            If fsWrte.CanWrite Then fsWrte.Flush()
          Finally
            Try
              fsWrte.Close()
            Finally
              Try
                fsWrte.Dispose()
              Finally
                fsWrte = Nothing
              End Try
            End Try
          End Try
        End If
      End Try

      Return IsOk
    End Function

#End Region

#Region "ChangeData handling"

    ''' <summary>
    ''' Returns the changelist as entries sorted by change date.
    ''' </summary>
    ''' <param name="Desc">Sort order descending</param>
    Public Function GetChanges(ByVal Desc As Boolean) As Collection

      Dim Returns As Collection = Nothing

      Try
        ' Sorting happens in place, so the stored order of _Changes changes too.
        Me._Changes.Sort(New SettChgeSort(Desc))
        Returns = New Collection

        For Each Change As KsSettingChange In Me._Changes
          Returns.Add(Change)
        Next
      Catch ex As Exception
      Finally
        If Returns Is Nothing Then Returns = New Collection
      End Try

      Return Returns
    End Function

    Public Sub ClearChanges()
      Try
        _Changes.Clear()
      Catch ex As Exception
      End Try
    End Sub

    Public Sub AddChange(ByVal ChgeItm As KsSettingChange)
      _Changes.Add(ChgeItm)
    End Sub


    Public Sub AddChange(ByVal User As String, ByVal Comment As String)
      Dim Chge As New KsSettingChange
      With Chge
        .User = User
        .Comment = Comment
        .ChangeDate = Now
      End With
      _Changes.Add(Chge)
    End Sub

    Public Sub AddChange(ByVal User As String, ByVal Comment As String, ByVal VersStr As String)
      Dim Chge As New KsSettingChange
      With Chge
        .User = User
        .Comment = Comment
        .ChangeDate = Now
        ' A Nothing or unparsable version string throws from the Version constructor, and the
        ' change is not added.
        .Vers = New Version(VersStr)
      End With
      _Changes.Add(Chge)
    End Sub

#End Region

#Region "Data handling"

    Public Sub ClearEntries()
      Try
        _dictSetts.Clear()
      Catch ex As Exception
      End Try
    End Sub


    ''' <summary>
    ''' Returns all data as Collection of KsSettingEntry. The data objects can be set and used like standard data
    ''' but without the dictionary key.
    ''' </summary>
    Public Function GetEntries() As Collection
      Dim Returns As Collection = Nothing
      Try
        Returns = New Collection
        For Each Sett As KsSettingEntry In _dictSetts.Values
          ' The key is the lowercased name. A key collision makes the catch clear the collection,
          ' so the caller gets it empty rather than partial.
          Returns.Add(Sett, Sett.DataName.ToLower)
        Next
      Catch ex As Exception
        Try
          Returns.Clear()
        Catch ie As Exception
        End Try
      Finally
        If Returns Is Nothing Then Returns = New Collection
      End Try
      Return Returns
    End Function

    ''' <summary>
    ''' Add or replace a KsSettingEntry. Wether the given data is added or replaces the existing data is
    ''' decided by the DataName which is used as key.
    ''' </summary>
    Public Sub AddEntry(ByVal Entry As KsSettingEntry)
      Try
        ' Keys are lowercased, so names that differ only by case map to one entry. A Nothing entry
        ' or name is ignored silently.
        If _dictSetts.ContainsKey(Entry.DataName.ToLower) Then
          _dictSetts(Entry.DataName.ToLower) = Entry
        Else
          _dictSetts.Add(Entry.DataName.ToLower, Entry)
        End If
      Catch ex As Exception
      End Try
    End Sub

    Public Function ContainsEntry(ByVal EntryName As String) As Boolean
      Try
        Return _dictSetts.ContainsKey(EntryName.ToLower)
      Catch ex As Exception
        Return False
      End Try
    End Function

    Default Public ReadOnly Property Entry(ByVal EntryName As String) As KsSettingEntry
      Get
        Try
          ' A missing or Nothing name throws inside and returns Nothing.
          Return _dictSetts.Item(EntryName.ToLower)
        Catch ex As Exception
          Return Nothing
        End Try
      End Get
    End Property

    ''' <summary>
    ''' Returns als Int.
    ''' Sets Int, if no entry with the name exist, a new entry with given name and Int as value is added.
    ''' If existing entry with name is not an Int (using the GetValue() method of the entry) existing entry is overwritten with a new entry as Int.
    ''' </summary>
    Public Property ValInt(ByVal EntryName As String) As Integer
      Get
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
        Catch ex As Exception
          SetItem = Nothing
        End Try
        ' A missing or Nothing name yields 0 instead of throwing. The other typed getters return
        ' their own default the same way.
        If SetItem Is Nothing Then
          Return 0
        Else
          Return SetItem.ValInt
        End If
      End Get
      Set(ByVal value As Integer)
        ' If assigning to the existing entry throws, a new entry with this value replaces it under
        ' the same lowercased key. A missing name adds a new entry.
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
          SetItem.ValInt = value
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          'add new entry
          AddEntry(New KsSettingEntry(EntryName, value))
        End If
      End Set
    End Property

    ''' <summary>
    ''' Returns als String.
    ''' Sets String, if no entry with the name exist, a new entry with given name and String as value is added.
    ''' If existing entry with name is not a String (using the GetValue() method of the entry) existing entry is overwritten with a new entry as String.
    ''' </summary>
    Public Property ValStr(ByVal EntryName As String) As String
      Get
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          Return String.Empty
        Else
          Return SetItem.ValStr
        End If

      End Get
      Set(ByVal value As String)
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
          SetItem.ValStr = value
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          'add new entry
          AddEntry(New KsSettingEntry(EntryName, value))
        End If

      End Set
    End Property

    ''' <summary>
    ''' Returns als Bool.
    ''' Sets Bool, if no entry with the name exist, a new entry with given name and Bool as value is added.
    ''' If existing entry with name is not a Bool (using the GetValue() method of the entry) existing entry is overwritten with a new entry as Bool.
    ''' </summary>
    Public Property ValBool(ByVal EntryName As String) As Boolean
      Get
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          Return False
        Else
          Return SetItem.ValBool
        End If

      End Get
      Set(ByVal value As Boolean)
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
          SetItem.ValBool = value
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          'add new entry
          AddEntry(New KsSettingEntry(EntryName, value))
        End If

      End Set
    End Property

    ''' <summary>
    ''' Returns als TimeSpan.
    ''' Sets TimeSpan, if no entry with the name exist, a new entry with given name and TimeSpan as value is added.
    ''' If existing entry with name is not a TimeSpan (using the GetValue() method of the entry) existing entry is overwritten with a new entry as TimeSpan.
    ''' </summary>
    Public Property ValTime(ByVal EntryName As String) As TimeSpan
      Get
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          Return New TimeSpan
        Else
          Return SetItem.ValTime
        End If

      End Get
      Set(ByVal value As TimeSpan)
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
          SetItem.ValTime = value
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          'add new entry
          AddEntry(New KsSettingEntry(EntryName, value))
        End If

      End Set
    End Property

    ''' <summary>
    ''' Returns als Date.
    ''' Sets Date, if no entry with the name exist, a new entry with given name and Date as value is added.
    ''' If existing entry with name is not a Date (using the GetValue() method of the entry) existing entry is overwritten with a new entry as Date.
    ''' </summary>
    Public Property ValDate(ByVal EntryName As String) As DateTime
      Get
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          ' Default is DateTime.MinValue, 01.01.0001 00:00. .Date leaves it unchanged.
          Return New DateTime().Date
        Else
          Return SetItem.ValDate
        End If

      End Get
      Set(ByVal value As DateTime)
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
          SetItem.ValDate = value
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          'add new entry
          AddEntry(New KsSettingEntry(EntryName, value))
        End If

      End Set
    End Property

    ''' <summary>
    ''' Returns als DateTime.
    ''' Sets DateTime, if no entry with the name exist, a new entry with given name and DateTime as value is added.
    ''' If existing entry with name is not a DateTime (using the GetValue() method of the entry) existing entry is overwritten with a new entry as DateTime.
    ''' </summary>
    Public Property ValDateTime(ByVal EntryName As String) As DateTime
      Get
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          Return New DateTime()
        Else
          Return SetItem.ValDateTime
        End If

      End Get
      Set(ByVal value As DateTime)
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
          SetItem.ValDateTime = value
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          'add new entry
          AddEntry(New KsSettingEntry(EntryName, value))
        End If
      End Set
    End Property

    ''' <summary>
    ''' Returns als Object.
    ''' Sets Object, if no entry with the name exist, a new entry with given name and Object as value is added.
    ''' </summary>
    Public Property ValObj(ByVal EntryName As String) As Object
      Get
        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          Return Nothing
        Else
          Return SetItem.ValObj
        End If
      End Get
      Set(ByVal value As Object)

        Dim SetItem As KsSettingEntry
        Try
          SetItem = _dictSetts.Item(EntryName.ToLower)
          SetItem.ValObj = value
        Catch ex As Exception
          SetItem = Nothing
        End Try
        If SetItem Is Nothing Then
          'add new entry
          AddEntry(New KsSettingEntry(EntryName, value))
        End If
      End Set
    End Property


#End Region


#End Region

#Region "private methods"

    'Handle hdr lines as text lines
    Private Function TakeHdrLines(ByVal Line As String) As Boolean
      Dim IsOk As Boolean
      Dim Pos As Integer

      Try
        IsOk = True
        Pos = Line.IndexOf(":")
        Select Case True

          ' Select Case True takes the first matching case, so the order of cases matters for the
          ' shared "<F>" tag. IsOk stays True for every recognized tag even when its value is not
          ' usable, so such a line is never passed on as setting data.
          Case Line.TrimStart.StartsWith(cHdrTagO) : IsOk = True
          Case Line.TrimStart.StartsWith(cHdrTagC) : IsOk = True
          Case Line.TrimStart.StartsWith(cHdrTitle) : Title = Line.Substring(3).Trim : Exit Try
          ' Offset 7 skips "<D>" plus the four spaces MakeHeader writes before each description
          ' line. Each line is appended to the current Description, so reading into an object that
          ' already has a description adds to it.
          Case Line.TrimStart.StartsWith(cHdrDesc) : Description = Description & vbNewLine & Line.Substring(7) : Description = Description.Trim(vbCrLf.ToCharArray) : Exit Try
          Case Line.TrimStart.StartsWith(cHdrUser) : If Pos <= -1 Then Exit Try Else InitialUser = Line.Substring(Pos + 1).Trim : Exit Try
          ' "<F>" is also the initial-version tag, so this branch takes only a line without a
          ' colon, as written for the file version ("<F>1.0.0"). A "<F>" line with a colon, like
          ' the initial-version line, falls through to the next case.
          Case Line.TrimStart.StartsWith(cHdrFVrs) And Pos <= -1
            Try : _FleVers = New Version(Line.Substring(3).Trim) : Exit Try
            Catch ex As Exception : _FleVers = New Version : Exit Try
            End Try
          Case Line.TrimStart.StartsWith(cHdrDVrs)
            Try : _InitVers = New Version(Line.Substring(Pos + 1).Trim) : Exit Try
            Catch ex As Exception : _InitVers = New Version : Exit Try
            End Try
          ' The "/" in the pattern is the culture's date separator, so with de-DE the stored form
          ' looks like "31.12.2020 14:05:09". MakeHeader writes with the same pattern and culture.
          ' A value that does not match throws, the catch returns False, and ReadFile then offers
          ' the line to a setting entry.
          Case Line.TrimStart.StartsWith(cHdrDate) : If Pos <= -1 Then Exit Try Else InitialDate = DateTime.ParseExact(Line.Substring(Pos + 1).Trim, "dd/MM/yyyy HH:mm:ss", _CI) : Exit Try
          ' Whether to decrypt depends on CryptHeader, which is set from the "<E>" line. A change
          ' line that cannot be read is dropped but still counts as a header line.
          Case Line.TrimStart.StartsWith(cHdrChge)
            Dim Chge As New KsSettingChange
            If _CryptHdr Then
              If Chge.FromDataString(Line, _Pwd) = False Then Exit Try
              _Changes.Add(Chge)
            Else
              If Chge.FromDataString(Line, "") Then _Changes.Add(Chge)
            End If
            Exit Try
          ' The hash fields are passed as literals, so only the max change count and the
          ' header-crypt flag take effect here.
          Case Line.TrimStart.StartsWith(cHdrEntr) : Me.TakeEnstLne(Line, "", "", "") : Exit Try
          ' Remark lines carry only the history caption and are skipped.
          Case Line.TrimStart.StartsWith(cHdrRemk) : Exit Try 'comment
          Case Else : IsOk = False : Exit Try
        End Select

      Catch ex As Exception
        IsOk = False
      End Try
      Return IsOk
    End Function

    'Take encryption settings
    Private Function TakeEnstLne(ByVal Data As String, ByRef HshClear As String, ByRef HshChgne As String, ByRef HshSetts As String) As Boolean
      Dim IsOk As Boolean
      Dim Flds() As String

      Try
        If Data.StartsWith(cHdrEntr) = False Then IsOk = False : Exit Try
        ' Fields by position: 0 max change entries, 1 coded-settings flag (not read here), 2
        ' header-crypt flag, 3 to 5 hashes. Fewer than six fields throw, and the function returns
        ' False.
        Flds = Data.Substring(3).Trim.Split(";".ToCharArray)
        ' Set through the property, so a value read from the file is clamped to 5..200 as well.
        Me.MaxChangeEntries = Integer.Parse(Flds(0))
        Me.CryptHeader = Flds(2).Equals("1")
        HshClear = Flds(3)
        HshChgne = Flds(4)
        HshSetts = Flds(5)
        IsOk = True
      Catch ex As Exception
        IsOk = False
      End Try

      Return IsOk

    End Function

    ''' <summary>
    ''' Builds the same field layout as the "&lt;E&gt;" line in MakeHeader, without the padding
    ''' after the tag.
    ''' </summary>
    Private Function MakeEnstLne(ByVal HshClear As String, ByVal HshChgne As String, ByVal HshSetts As String) As String
      Dim Info As String

      Info = cHdrEntr & Me.MaxChangeEntries.ToString & ";"
      If Me.HasCodedSets Then
        Info &= "1" & ";"
      Else
        Info &= "0" & ";"
      End If
      If Me.CryptHeader Then
        Info &= "1" & ";"
      Else
        Info &= "0" & ";"
      End If
      Info &= HshClear & ";" & HshChgne & ";" & HshSetts

      Return Info

    End Function

#Region "handle header"

    'complete header with all changes and entries from all information
    Private Function MakeHeader() As String

      Dim HdrMake As String
      Dim SettChg As String
      Dim SettEnt As String
      Dim EntryLine As String
      Dim HshChge As String
      Dim HshSetts As String
      Dim HshClear As String 'hash of the clear header and data

      Dim Hasher As KsHashing

      Dim HdrText As System.Text.StringBuilder
      Dim HdrResult As String

      Dim Strdr As IO.StringReader
      Dim CLne As String

      Try
        HdrText = New StringBuilder
        Hasher = New KsHashing

        'create the clear header and data hash
        HshClear = Hasher.GetSHA1Hash(_UTF8cdr.GetBytes(_Title + vbCrLf + _Desc))
        SettChg = Me.MakeChanges()
        'create the changes hash
        HshChge = Hasher.GetSHA1Hash(_UTF8cdr.GetBytes(SettChg))
        'create the setting hash
        SettEnt = Me.MakeSetts
        HshSetts = Hasher.GetSHA1Hash(_UTF8cdr.GetBytes(SettEnt))
        'create entry string
        EntryLine = cHdrEntr & "    " & _MaxChge.ToString & ";"
        If Me.HasCodedSets Then
          EntryLine &= "1" & ";"
        Else
          EntryLine &= "0" & ";"
        End If
        If Me._CryptHdr Then
          EntryLine &= "1" & ";"
        Else
          EntryLine &= "0" & ";"
        End If
        EntryLine &= HshClear & ";" & HshChge & ";" & HshSetts

        HdrText.AppendLine(cHdrTagO)
        ' The "<E>" line must come before the change lines, because reading them depends on the
        ' CryptHeader flag it carries.
        HdrText.AppendLine(EntryLine)
        HdrText.AppendLine(cHdrFVrs & _FleVers.ToString(3) & vbCrLf & vbCrLf & vbCrLf)

        HdrText.AppendLine(cHdrTitle & "        " & _Title & vbCrLf)
        Strdr = New StringReader(_Desc)
        CLne = Nothing
        Do
          CLne = Strdr.ReadLine
          If CLne Is Nothing = False Then
            HdrText.AppendLine(cHdrDesc & "    " & CLne)
          End If
          If CLne Is Nothing Then Exit Do
        Loop

        HdrText.AppendLine(vbCrLf)
        ' Reading takes everything after the first colon in the line, so the label text before it
        ' must not contain a colon.
        HdrText.AppendLine(cHdrUser & "    Erstellt von ....: " & _User)
        HdrText.AppendLine(cHdrDate & "    Erstellt am .....: " & _InitDate.ToString("dd/MM/yyyy HH:mm:ss", _CI))
        HdrText.AppendLine(cHdrDVrs & "    Initalversion ...: " & _InitVers.ToString & vbCrLf & vbCrLf)
        HdrText.AppendLine(cHdrRemk & "    Änderungshistorie:")
        HdrText.AppendLine(cHdrRemk & "    ------------------")
        HdrText.AppendLine(SettChg)

        ' Setting lines follow the closing tag. Blank lines in between are skipped on read.
        HdrText.AppendLine(cHdrTagC & vbCrLf & vbCrLf & vbCrLf & vbCrLf & SettEnt)

        HdrResult = HdrText.ToString

      Catch ex As Exception
        HdrResult = String.Empty
      End Try

      Return HdrResult

    End Function

    ''' <summary>Create change history lines sorted by date ascending including encryption if given.
    ''' </summary>
    Private Function MakeChanges() As String

      Dim ChgText As String
      Dim ChgCount As Integer
      Dim Strs As System.Text.StringBuilder
      Dim TMPs As String
      Dim ChgPwd As String
      Dim ChgLine As String

      Try
        ChgCount = 0
        Strs = New Text.StringBuilder
        ChgText = String.Empty
        ' Sorts _Changes in place, ascending by date.
        Me._Changes.Sort(New SettChgeSort())

        'clear data and check change if pwd given
        ChgPwd = String.Empty
        ' With CryptHeader set, change lines are written with the password. Title, description,
        ' user and date lines are written as plain text either way.
        If Me._CryptHdr Then ChgPwd = Me._Pwd

        ChgLine = String.Empty
        TMPs = String.Empty
        For Each Anchg As KsSettingChange In Me._Changes
          ChgLine = Anchg.ToDataString(ChgPwd)
          ChgCount += 1
          ' Changes are sorted oldest first, so only the newest MaxChangeEntries are written. With
          ' 30 changes and a limit of 25, the five oldest are left out of the file.
          If ChgCount <= Me._Changes.Count - Me._MaxChge Then
            Continue For
          Else
            TMPs &= Anchg.ToDataString(ChgPwd) & vbNewLine
            Strs.AppendLine(Anchg.ToDataString(ChgPwd))
          End If
        Next

        ChgText = Strs.ToString.Trim(vbCrLf.ToCharArray)

      Catch ex As Exception
        ChgText = String.Empty
      End Try

      Return ChgText

    End Function

    Private Function MakeSetts() As String
      Dim Setts As String

      Dim Sb As StringBuilder
      Dim Setitm As KsSettingEntry

      Try
        Sb = New StringBuilder

        For Each Setitm In _dictSetts.Values
          Sb.AppendLine(Setitm.ToFileLine(""))
        Next

        Setts = Sb.ToString.Trim(vbCrLf.ToCharArray)

      Catch ex As Exception
        Setts = String.Empty
      End Try
      Return Setts

    End Function

    Private Function HasCodedSets() As Boolean
      Dim CryptFound As Boolean

      Try
        CryptFound = False
        For Each Setts As KsSettingEntry In _dictSetts.Values
          ' One entry with a nonempty CryptEntry is enough to make the second "<E>" field "1".
          If String.IsNullOrEmpty(Setts.CryptEntry) = False Then CryptFound = True : Exit For
        Next

      Catch ex As Exception
        CryptFound = False
      End Try

      Return CryptFound

    End Function


#End Region


#End Region

#End Region

#Region "sort comparer"

    ''' <summary>
    ''' Orders KsSettingChange items by ChangeDate, or by Vers when requested. The parameterless
    ''' constructor sorts ascending by date.
    ''' </summary>
    Public Class SettChgeSort
      Implements IComparer
      Private _SortAsc As Integer = 1
      Private _SortVrs As Boolean = False

      Public Sub New()
        _SortAsc = 1
        _SortVrs = False
      End Sub

      Public Sub New(ByVal SortDesc As Boolean)
        If SortDesc Then
          _SortAsc = -1
        Else
          _SortAsc = 1
        End If
      End Sub

      Public Sub New(ByVal SortDesc As Boolean, ByVal SortByVers As Boolean)
        If SortDesc Then
          _SortAsc = -1
        Else
          _SortAsc = 1
        End If
        _SortVrs = SortByVers
      End Sub

      ''' <summary>
      ''' Compare two change items.
      ''' </summary>
      ''' <param name="x">KsSettingChange.</param>
      ''' <param name="y">KsSettingChange.</param>
      ''' <returns>The result value.</returns>
      Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        Dim Retc As Integer
        Dim CEnt As KsSettingChange = Nothing
        Dim VEnt As KsSettingChange = Nothing

        Retc = 0

        Try
          CEnt = DirectCast(x, KsSettingChange)
          VEnt = DirectCast(y, KsSettingChange)

          Select Case True
            ' In ascending order, Nothing sorts before any item. The multiplier reverses this for
            ' descending order.
            Case CEnt Is Nothing And VEnt Is Nothing : Retc = 0 : Exit Try
            Case CEnt Is Nothing And VEnt Is Nothing = False : Retc = -1 : Exit Try
            Case VEnt Is Nothing And CEnt Is Nothing = False : Retc = 1 : Exit Try
            Case Else

              If _SortVrs Then
                Retc = CEnt.Vers.CompareTo(VEnt.Vers)
              Else
                Retc = CEnt.ChangeDate.CompareTo(VEnt.ChangeDate)
              End If

          End Select

        Catch ex As Exception
          ' Items of another type, or a Nothing Vers, end up here and compare as equal.
          Retc = 0
        End Try

        ' _SortAsc is 1 or -1, so descending order only flips the sign.
        Return Retc * _SortAsc

      End Function
    End Class

#End Region

  End Class


End Namespace
