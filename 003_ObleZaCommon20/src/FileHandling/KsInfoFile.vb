' Records the name, folder, size, hash and hash type of a plain file and of its encrypted
' counterpart, plus an encryption type, and saves or loads them as a UTF-8 text file of
' "Key:value" lines with the .KIF extension. Constructors and the
' SetFileDataFromFile/SetCryptFileDataFromFile pair fill only name, folder and size from files
' that exist; hashes and types come only from the properties or from a read. WriteToFile takes an
' explicit target, forcing the .KIF extension, or builds one from FileName and FilePath.
' ReadFromFile accepts only an existing .KIF file and clears every field before parsing it. Public
' methods report failure as False instead of throwing.
Option Strict On
Option Explicit On

Imports System.IO

Namespace FileHandling
Public Class KsInfoFile

#Region "Constants"

  '###################################################
  '
  Private Const cSTDFILEEXT As String = ".KIF"
  '
  '-----
  Private Const cTkkFileName As String = "FileName:"
  ''' <summary>
  ''' Each key is written directly in front of its value with no separator, and reading matches it
  ''' case-insensitively as a line prefix.
  ''' </summary>
  Private Const cTkkFilePath As String = "FilePath:"
  Private Const cTkkFileSize As String = "FileSize:"
  Private Const cTkkFileHash As String = "FileHash:"
  ''' <summary>
  ''' The trailing colon keeps "FileHash:" and "FileHashType:" distinct: a "FileHashType:" line does
  ''' not start with "FileHash:", so the first-match Select in pvtRead cannot confuse them; the
  ''' Crypt hash keys rely on the same rule.
  ''' </summary>
  Private Const cTkkFileHashType As String = "FileHashType:"
  '
  '-----
  Private Const cTkkCryptName As String = "CryptName:"
  Private Const cTkkCryptPath As String = "CryptPath:"
  Private Const cTkkCryptSize As String = "CryptSize:"
  Private Const cTkkCryptType As String = "CryptType:"
  Private Const cTkkCryptHash As String = "CryptHash:"
  Private Const cTkkCryptHashType As String = "CryptHashType:"
  '
  '###################################################
#End Region


  Private _FileName As String
  Private _FilePath As String
  ''' <summary>
  ''' A size of -1 means unknown; the setters, constructor and pvtClearData all map missing or
  ''' negative sizes to it.
  ''' </summary>
  Private _FileSize As Long
  Private _FileHash As String
  Private _FileHashType As String
  Private _CryptName As String
  Private _CryptPath As String
  Private _CryptSize As Long
  Private _CryptType As String
  Private _CryptHash As String
  Private _CryptHashType As String


  ''' <summary>
  ''' Every string starts empty rather than Nothing, so getters never return Nothing.
  ''' </summary>
  Public Sub New()
    _FileName = String.Empty
    _FilePath = String.Empty
    _FileSize = -1
    _FileHash = String.Empty
    _FileHashType = String.Empty
    _CryptName = String.Empty
    _CryptPath = String.Empty
    _CryptSize = -1
    _CryptType = String.Empty
    _CryptHash = String.Empty
    _CryptHashType = String.Empty
  End Sub

  ''' <summary>
  ''' The Boolean result is ignored, so a missing or invalid file leaves the object at its defaults
  ''' without any error.
  ''' </summary>
  Public Sub New(ByVal FileName As String)
    Me.New()
    Me.SetFileDataFromFile(FileName)
  End Sub

  Public Sub New(ByVal FileInfo As FileInfo)
    Me.New()
    Me.SetFileDataFromFile(FileInfo)
  End Sub

  Public Sub New(ByVal FileName As String, _
                 ByVal CryptFileName As String)
    Me.New()
    Me.SetFileDataFromFile(FileName)
    Me.SetCryptFileDataFromFile(CryptFileName)
  End Sub

  Public Sub New(ByVal FileInfo As FileInfo, _
                 ByVal CryptFileInfo As FileInfo)
    Me.New()
    Me.SetFileDataFromFile(FileInfo)
    Me.SetCryptFileDataFromFile(CryptFileInfo)
  End Sub


#Region "Properties"

  Public Property FileName() As String
    Get
      Return _FileName
    End Get
    Set(ByVal value As String)
      Try
        ' Splits a full path: "C:\Data\a.txt" gives _FileName "a.txt" and _FilePath "C:\Data\".
        ' Concatenating with String.Empty turns a Nothing result into "". A value without a folder
        ' leaves _FilePath as it was.
        _FileName = String.Empty & Path.GetFileName(value)
        Try
          Dim Pth As String = String.Empty & Path.GetDirectoryName(value)
          If Not String.IsNullOrEmpty(Pth) Then
            If Not Pth.EndsWith("\") Then
              _FilePath = Pth & "\"
            Else
              _FilePath = Pth
            End If
          End If
        Catch ex As Exception
          'do nothing
        End Try
      Catch ex As Exception
        ' If the Path call throws, only the name is cleared; the path keeps its earlier value.
        _FileName = String.Empty
      End Try
    End Set
  End Property

  Public Property FilePath() As String
    Get
      Return _FilePath
    End Get
    Set(ByVal value As String)
      Try
        ' Only the directory part of value is kept, so "C:\Data" gives _FilePath "C:\" and
        ' replaces _FileName with "Data", while "C:\Data\" gives "C:\Data\" and leaves the name
        ' alone because its file part is empty.
        _FilePath = String.Empty & Path.GetDirectoryName(value)
        If Not String.IsNullOrEmpty(_FilePath) Then
          If Not _FilePath.EndsWith("\") Then
            _FilePath = _FilePath & "\"
          End If
        End If
        Try
          Dim FI As String = String.Empty & Path.GetFileName(value)
          If Not String.IsNullOrEmpty(FI) Then
            _FileName = FI
          End If
        Catch ex As Exception
          'do nothing
        End Try
      Catch ex As Exception
        _FilePath = String.Empty
      End Try
    End Set
  End Property

  Public Property FileSize() As Long
    Get
      Return _FileSize
    End Get
    Set(ByVal value As Long)
      ' Any negative value is folded to -1, the unknown marker.
      If value < 0L Then
        _FileSize = -1L
      Else
        _FileSize = value
      End If
    End Set
  End Property

  Public Property FileHash() As String
    Get
      Return _FileHash
    End Get
    Set(ByVal value As String)
      ' The hash is stored as given, while the type setters below trim their input.
      _FileHash = String.Empty & value
    End Set
  End Property

  Public Property FileHashType() As String
    Get
      Return _FileHashType
    End Get
    Set(ByVal value As String)
      _FileHashType = (String.Empty & value).Trim
    End Set
  End Property

  Public Property CryptFileName() As String
    Get
      Return _CryptName
    End Get
    Set(ByVal value As String)
      Try
        ' Same splitting as FileName, applied to the encrypted file's fields.
        _CryptName = String.Empty & Path.GetFileName(value)
        Try
          Dim Pth As String = String.Empty & Path.GetDirectoryName(value)
          If Not String.IsNullOrEmpty(Pth) Then
            If Not Pth.EndsWith("\") Then
              _CryptPath = Pth & "\"
            Else
              _CryptPath = Pth
            End If
          End If
        Catch ex As Exception
          'do nothing
        End Try
      Catch ex As Exception
        _CryptName = String.Empty
      End Try
    End Set
  End Property

  Public Property CryptFilePath() As String
    Get
      Return _CryptPath
    End Get
    Set(ByVal value As String)
      Try
        ' Same directory-only rule as FilePath: a folder given without a trailing backslash
        ' becomes the crypt name.
        _CryptPath = String.Empty & Path.GetDirectoryName(value)
        If Not String.IsNullOrEmpty(_CryptPath) Then
          If Not _CryptPath.EndsWith("\") Then
            _CryptPath = _CryptPath & "\"
          End If
        End If
        Try
          Dim FI As String = String.Empty & Path.GetFileName(value)
          If Not String.IsNullOrEmpty(FI) Then
            _CryptName = FI
          End If
        Catch ex As Exception
          'do nothing
        End Try
      Catch ex As Exception
        _CryptPath = String.Empty
      End Try
    End Set
  End Property

  Public Property CryptFileSize() As Long
    Get
      Return _CryptSize
    End Get
    Set(ByVal value As Long)
      If value < 0L Then
        _CryptSize = -1L
      Else
        _CryptSize = value
      End If
    End Set
  End Property

  Public Property CryptType() As String
    Get
      Return _CryptType
    End Get
    Set(ByVal value As String)
      _CryptType = (String.Empty & value).Trim
    End Set
  End Property

  Public Property CryptFileHash() As String
    Get
      Return _CryptHash
    End Get
    Set(ByVal value As String)
      _CryptHash = String.Empty & value
    End Set
  End Property

  Public Property CryptHashType() As String
    Get
      Return _CryptHashType
    End Get
    Set(ByVal value As String)
      _CryptHashType = (String.Empty & value).Trim
    End Set
  End Property

#End Region


  Public Function SetFileDataFromFile(ByVal FileName As String) As Boolean
    Try
      ' The FileInfo constructor throws on an empty or malformed path, which ends up as False
      ' here.
      Dim FI As New FileInfo(FileName)
      Return Me.SetFileDataFromFile(FI)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function SetFileDataFromFile(ByVal FI As FileInfo) As Boolean
    Try
      With FI
        ' A missing file returns False before any field changes.
        If Not .Exists Then Return False
        ' FullName goes through the FileName property, which also fills FilePath; hash fields are
        ' not touched.
        Me.FileName = FI.FullName
        Me.FileSize = FI.Length
      End With
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function SetCryptFileDataFromFile(ByVal FileName As String) As Boolean
    Try
      Dim FI As New FileInfo(FileName)
      Return Me.SetCryptFileDataFromFile(FI)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function SetCryptFileDataFromFile(ByVal FI As FileInfo) As Boolean
    Try
      With FI
        If Not .Exists Then Return False
        Me.CryptFileName = FI.FullName
        Me.CryptFileSize = FI.Length
      End With
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function WriteToFile(ByVal FileName As String) As Boolean
    Try
      Dim NewFileName As String = String.Empty
      Dim FI As New FileInfo(FileName)
      ' The target folder is created before the name is checked, so it exists even if the write
      ' then fails.
      If Not FI.Directory.Exists Then
        FI.Directory.Create()
      End If
      If Not FI.Extension.ToUpper.Equals(cSTDFILEEXT) Then
        ' Swaps the extension: "C:\x\info.txt" becomes "C:\x\info.KIF"; with no extension,
        ' Extension is "" and ".KIF" is simply appended.
        NewFileName = FI.FullName.Substring(0, FI.FullName.Length - FI.Extension.Length) & cSTDFILEEXT
      Else
        NewFileName = FileName
      End If
      FI = Nothing
      Return pvtWrite(NewFileName)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function WriteToFile() As Boolean
    Try
      ' With FileName "a.txt" and FilePath "C:\Data\" this gives "C:\Data\a.KIF"; an empty
      ' FilePath leaves a name relative to the current directory, and no folder is created here.
      Dim FN As String = Path.GetFileNameWithoutExtension(Me.FileName) & cSTDFILEEXT
      FN = Me.FilePath & FN
      Return pvtWrite(FN)
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function ReadFromFile(ByVal FileName As String) As Boolean
    Try
      Dim FI As New FileInfo(FileName)
      With FI
        If Not .Exists Then Return False
        ' Case-insensitive extension check; any other extension is refused before opening the
        ' file.
        If Not .Extension.ToUpper.Equals(cSTDFILEEXT) Then Return False
      End With
      FI = Nothing
      Return pvtRead(FileName)
    Catch ex As Exception
      Return False
    End Try
  End Function


  '##############################################################################
#Region "Private Functions"
  '
  Private Function pvtRead(ByVal FileName As String) As Boolean
    Dim SR As StreamReader = Nothing
    Try
      ' Clearing first means keys missing from the file keep their defaults, and a failure partway
      ' leaves only the lines parsed so far.
      Me.pvtClearData()
      Dim DataLine As String = Nothing
      SR = New StreamReader(FileName, New System.Text.UTF8Encoding)
      Do
        ' ReadLine returns Nothing at end of file, which ends the loop; blank lines are skipped by
        ' the check below.
        DataLine = SR.ReadLine
        If Not String.IsNullOrEmpty(DataLine) Then

          ' Select Case True takes the first key whose prefix matches; lines matching no key are
          ' ignored.
          Select Case True
            ' Values are assigned to fields directly, bypassing the splitting setters, so name and
            ' path are kept exactly as written.
            Case DataLine.ToLower.StartsWith(cTkkFileName.ToLower) : _FileName = DataLine.Substring(cTkkFileName.Length)
            Case DataLine.ToLower.StartsWith(cTkkFilePath.ToLower) : _FilePath = DataLine.Substring(cTkkFilePath.Length)
            ' Sizes go through the property so negatives become -1; a non-numeric size makes
            ' Long.Parse throw, and the whole read returns False.
            Case DataLine.ToLower.StartsWith(cTkkFileSize.ToLower) : Me.FileSize = Long.Parse(DataLine.Substring(cTkkFileSize.Length))
            Case DataLine.ToLower.StartsWith(cTkkFileHash.ToLower) : _FileHash = DataLine.Substring(cTkkFileHash.Length)
            Case DataLine.ToLower.StartsWith(cTkkFileHashType.ToLower) : _FileHashType = DataLine.Substring(cTkkFileHashType.Length)
            Case DataLine.ToLower.StartsWith(cTkkCryptName.ToLower) : _CryptName = DataLine.Substring(cTkkCryptName.Length)
            Case DataLine.ToLower.StartsWith(cTkkCryptPath.ToLower) : _CryptPath = DataLine.Substring(cTkkCryptPath.Length)
            Case DataLine.ToLower.StartsWith(cTkkCryptSize.ToLower) : Me.CryptFileSize = Long.Parse(DataLine.Substring(cTkkCryptSize.Length))
            Case DataLine.ToLower.StartsWith(cTkkCryptType.ToLower) : _CryptType = DataLine.Substring(cTkkCryptType.Length)
            Case DataLine.ToLower.StartsWith(cTkkCryptHash.ToLower) : _CryptHash = DataLine.Substring(cTkkCryptHash.Length)
            Case DataLine.ToLower.StartsWith(cTkkCryptHashType.ToLower) : _CryptHashType = DataLine.Substring(cTkkCryptHashType.Length)
          End Select

        End If
      Loop Until DataLine Is Nothing
      Return True
    Catch ex As Exception
      Return False
    Finally
      If SR IsNot Nothing Then
        ' Nested Try/Finally blocks make Dispose run and the reference clear even if Close throws.
        Try : SR.Close() : Finally : Try : SR.Dispose() : Finally : SR = Nothing : End Try : End Try
      End If
    End Try
  End Function

  Private Function pvtWrite(ByVal FileName As String) As Boolean
    Dim SW As StreamWriter = Nothing
    Try
      ' False overwrites any existing file; the default UTF8Encoding constructor writes no byte
      ' order mark.
      SW = New StreamWriter(FileName, False, New System.Text.UTF8Encoding)
      With SW
        ' Values are read back through the getters in a fixed order, though pvtRead does not
        ' depend on that order.
        .WriteLine(cTkkFileName & Me.FileName)
        .WriteLine(cTkkFilePath & Me.FilePath)
        .WriteLine(cTkkFileSize & Me.FileSize.ToString)
        .WriteLine(cTkkFileHash & Me.FileHash)
        .WriteLine(cTkkFileHashType & Me.FileHashType)

        .WriteLine(cTkkCryptName & Me.CryptFileName)
        .WriteLine(cTkkCryptPath & Me.CryptFilePath)
        .WriteLine(cTkkCryptSize & Me.CryptFileSize.ToString)
        .WriteLine(cTkkCryptType & Me.CryptType)
        .WriteLine(cTkkCryptHash & Me.CryptFileHash)
        .WriteLine(cTkkCryptHashType & Me.CryptHashType)
        .Flush()
      End With
      Return True
    Catch ex As Exception
      Return False
    Finally
      If SW IsNot Nothing Then
        Try : SW.Flush() : Finally : Try : SW.Close() : Finally : Try : SW.Dispose() : Finally : SW = Nothing : End Try : End Try : End Try
      End If
    End Try
  End Function

  ''' <summary>
  ''' Resets to the same values the parameterless constructor sets.
  ''' </summary>
  Private Sub pvtClearData()
    _FileHash = String.Empty
    _FileHashType = String.Empty
    _FileName = String.Empty
    _FilePath = String.Empty
    _FileSize = -1L
    _CryptHash = String.Empty
    _CryptHashType = String.Empty
    _CryptName = String.Empty
    _CryptPath = String.Empty
    _CryptSize = -1L
    _CryptType = String.Empty
  End Sub
  '
#End Region
  '##############################################################################

End Class
End Namespace
