' Describes where a creator's file lives and how to search for it, keeping each setting in the
' registry per creator name. The abstract base holds the trimmed name, the combined full file name
' and a FileInfo built from that name. The registry subclass reads each property from a registry
' key, built from its base directory and name, on every get and writes it on every set. Setting
' FileName or DirectoryName rebuilds the full name and the FileInfo only when the combined path
' changes. FileExists, MyFileInfo and FullFileName therefore follow the last change made through
' this instance.
Imports Microsoft.Win32
Imports ObleZa.Common20.RegEdit

Namespace Misc

  Public MustInherit Class KsInstCreatorData

#Region " V Der offene Teil "
    Protected Const cPrmFleNme As String = "FileName"
    Protected Const cPrmDirNme As String = "DirectoryName"
    Protected Const cPrmSearchParent As String = "SearchParentDir"
    Protected Const cPrmSearchSub As String = "SearchSubDir"
    Protected Const cPrmAsmblNme As String = "AssemblyName"

    ''' <summary>
    ''' Nothing whenever the full file name could not be turned into a FileInfo, for example when it
    ''' is empty; HasFileInfo and FileExists test for this.
    ''' </summary>
    Protected _FI As IO.FileInfo = Nothing

    Protected _CreatorName As String = String.Empty
    Protected _FullFileName As String = String.Empty

    Public ReadOnly Property FileExists As Boolean
      Get
        ' FileInfo caches its state, so Refresh re-reads the disk before Exists is checked; a
        ' missing FileInfo reads as False.
        If _FI IsNot Nothing Then _FI.Refresh() : Return _FI.Exists Else Return False
      End Get
    End Property

    Public Property Name As String
      Get
        Name = _CreatorName
      End Get
      Set(value As String)
        ' Appending String.Empty turns Nothing into an empty string before Trim, so the stored
        ' name is never Nothing.
        _CreatorName = (value & String.Empty).Trim
      End Set
    End Property

    Public MustOverride Property FileName As String
    Public MustOverride Property DirectoryName As String
    Public MustOverride Property SearchParentDir As Boolean
    Public MustOverride Property SearchSubDirs As Boolean
    Public MustOverride Property AssemblyName As String

    ''' <summary>
    ''' Returns the FileInfo's directory when FileName ends in .EXE, .DLL or .OCX in any letter
    ''' case, for example "Tool.Dll". An empty FileName gives Nothing, and any exception, such as
    ''' from _FI being Nothing, is caught and also gives Nothing.
    ''' </summary>
    Public Function GetDirInfoOfFileName() As IO.DirectoryInfo
      Try
        Dim xfn As String = FileName
        If String.IsNullOrEmpty(xfn) Then Return Nothing
        Dim xdp As String = IO.Path.GetDirectoryName(FileName)
        If xfn.ToUpper.EndsWith(".EXE") Or xfn.ToUpper.EndsWith(".DLL") Or xfn.ToUpper.EndsWith(".OCX") Then
          Return _FI.Directory
        Else
          Dim xddn As String = IO.Path.GetDirectoryName(xfn)
          Return New IO.DirectoryInfo(xfn)
        End If
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

#End Region
#Region " Standard caller für string "

#End Region
#Region " Public, read Only "

    Public ReadOnly Property HasFileInfo As Boolean
      Get
        Return Not _FI Is Nothing
      End Get
    End Property
    Public ReadOnly Property MyFileInfo As IO.FileInfo
      Get
        Return _FI
      End Get
    End Property

    Public ReadOnly Property FullFileName As String
      Get
        Return _FullFileName
      End Get
    End Property

#End Region

  End Class

  ''' <summary>
  ''' Keeps every setting under one registry key fixed at construction from the base directory, the
  ''' trimmed name and the user flag. Later changes to Name do not move the key, because the
  ''' accessors use the private copy _Name.
  ''' </summary>
  Public Class KsInstCreatorDataReg
    Inherits KsInstCreatorData

#Region " V Der offene Teil "

    Private _RegAcc As New KsRegEdit
    Private _IsUser As Boolean = False
    Private _Name As String = String.Empty
    Private _BaseDir As String = String.Empty

#End Region

    Public Sub New(xBaseDir As String, xName As String, xIsUser As Boolean)
      ' Nothing becomes empty, spaces are trimmed and trailing backslashes are stripped, so "
      ' Software\Tools\ " becomes "Software\Tools".
      _BaseDir = (xBaseDir & String.Empty).Trim.TrimEnd("\"c)
      Name = xName
      _Name = Name
      ' These three fields must be set before the Try block, because the DirectoryName and
      ' FileName reads there use them to locate the registry key.
      _IsUser = xIsUser
      Try
        ' Built from DirectoryName and FileName, as the setters do. An empty full name makes the
        ' FileInfo constructor throw, leaving _FI Nothing.
        _FullFileName = DirectoryName & FileName
        _FI = New IO.FileInfo(_FullFileName)
      Catch ex As Exception
        _FI = Nothing
      End Try
    End Sub

#Region " overrides "

    Public Overrides Property AssemblyName As String
      Get
        Return _RegAcc.ReadKey(_IsUser, _BaseDir & "\\" & _Name, cPrmAsmblNme, "")
      End Get
      Set(value As String)
        value = (value & String.Empty).Trim
        _RegAcc.WriteKey(_IsUser, _BaseDir & "\\" & _Name, cPrmAsmblNme, value)
      End Set
    End Property

    Public Overrides Property FileName As String
      Get
        Return _RegAcc.ReadKey(_IsUser, _BaseDir & "\\" & _Name, cPrmFleNme, "")
      End Get
      Set(value As String)
        value = (value & String.Empty).Trim
        ' An unchanged name returns early, skipping the registry write and the FileInfo rebuild.
        If value = FileName Then Exit Property
        _RegAcc.WriteKey(_IsUser, _BaseDir & "\\" & _Name, cPrmFleNme, value)
        ' The cached full name and FileInfo are rebuilt only when the combined path differs;
        ' DirectoryName "C:\Tools\" with "app.exe" gives "C:\Tools\app.exe".
        If DirectoryName & value <> _FullFileName Then
          _FullFileName = DirectoryName & value
          Try : _FI = New IO.FileInfo(_FullFileName) : Catch ex As Exception : _FI = Nothing : End Try
        End If
      End Set
    End Property

    Public Overrides Property DirectoryName As String
      Get
        Return _RegAcc.ReadKey(_IsUser, _BaseDir & "\\" & _Name, cPrmDirNme, "")
      End Get
      Set(value As String)
        value = (value & String.Empty).Trim
        ' A separator is appended to any non-empty directory, so "C:\Tools" is stored as
        ' "C:\Tools\" and joins FileName directly; an empty value stays empty.
        If (Not String.IsNullOrEmpty(value)) AndAlso (Not value.EndsWith(IO.Path.DirectorySeparatorChar)) Then value &= IO.Path.DirectorySeparatorChar
        ' Unlike FileName, there is no unchanged-value check here, so every set writes to the
        ' registry.
        _RegAcc.WriteKey(_IsUser, _BaseDir & "\\" & _Name, cPrmDirNme, value)
        If value & FileName <> _FullFileName Then
          _FullFileName = value & FileName
          Try : _FI = New IO.FileInfo(_FullFileName) : Catch ex As Exception : _FI = Nothing : End Try
        End If
      End Set
    End Property

    Public Overrides Property SearchParentDir As Boolean
      Get
        ' True is passed as the last ReadKey argument for this flag, in the place where the string
        ' settings pass an empty string.
        Return _RegAcc.ReadKey(_IsUser, _BaseDir & "\\" & _Name, cPrmSearchParent, True)
      End Get
      Set(value As Boolean)
        _RegAcc.WriteKey(_IsUser, _BaseDir & "\\" & _Name, cPrmSearchParent, value)
      End Set
    End Property

    Public Overrides Property SearchSubDirs As Boolean
      Get
        Return _RegAcc.ReadKey(_IsUser, _BaseDir & "\\" & _Name, cPrmSearchSub, True)
      End Get
      Set(value As Boolean)
        _RegAcc.WriteKey(_IsUser, _BaseDir & "\\" & _Name, cPrmSearchSub, value)
      End Set
    End Property

#End Region

#Region " neues "

    Public Sub Delete()
      Try
        ' Deletion is attempted only when the key exists; any exception is swallowed, so Delete
        ' gives no sign of failure.
        If _RegAcc.KeyExists(_IsUser, _BaseDir & "\\" & _Name) Then _RegAcc.DeleteKey(_IsUser, _BaseDir, _Name, True)
      Catch ex As Exception

      End Try
    End Sub

#End Region

  End Class

End Namespace
