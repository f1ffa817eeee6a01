' Keeps KsInstCreator objects in a dictionary keyed by upper-cased creator name. It forwards
' instance-creation requests either to one named creator or to each creator in turn until one
' yields an object. Creators are loaded from registry subkeys under a base key, or from *.KICDT
' and *.KICDB files in a directory. Creators backed by files can be written back with
' WriteToFiles. Failures surface as False or Nothing rather than as exceptions.
Namespace Misc
Public Class KsInstCreatorDict
    Inherits Dictionary(Of String, KsInstCreator)

    Private _RegHdl As New RegEdit.KsRegEdit

    ''' <summary>
    ''' Refuses duplicates instead of replacing them. A second creator whose name differs only in
    ''' case returns False, and the first creator stays. A creator that is Nothing also returns
    ''' False.
    ''' </summary>
    Public Overloads Function Add(Creator As KsInstCreator) As Boolean

        Try
            If Creator Is Nothing Then Return False
            If ContainsKey(Creator.CreatorData.Name.ToUpper) Then
                Return False
            Else
                MyBase.Add(Creator.CreatorData.Name.ToUpper, Creator) : Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The key is upper-cased, so lookups ignore case. An unknown or Nothing key yields Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Key As String) As KsInstCreator
        Get

            Try
                If ContainsKey(Key.ToUpper) Then
                    Return MyBase.Item(Key.ToUpper)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Calls the ByRef overload, discards its Boolean result and returns only the instance. It
    ''' returns Nothing when the creator is unknown or creation fails.
    ''' </summary>
    Public Overridable Function CreateInstance(CreatorName As String, TypeName As String, IgnoreCase As Boolean) As Object
        Dim SrcName As String = KsStdHelper.GetSourceName()
        Dim NwInst As Object = Nothing

        Try
            CreateInstance(CreatorName, TypeName, IgnoreCase, NwInst) : Return NwInst
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Overridable Function CreateInstance(CreatorName As String, TypeName As String, IgnoreCase As Boolean, ByRef NewInstance As Object) As Boolean
        Dim SrcName As String = KsStdHelper.GetSourceName()

        Try
            ' Either branch's Return overwrites this True. The result is the named creator's own
            ' result, or False when no creator has that name.
            CreateInstance = True
            If ContainsKey(CreatorName.ToUpper) Then
                Return MyBase.Item(CreatorName.ToUpper).CreateInstance(TypeName, IgnoreCase, NewInstance)
            Else
                NewInstance = Nothing : Return False
            End If
        Catch ex As Exception
            NewInstance = Nothing : Return False
        End Try
    End Function

    Public Overridable Function CreateInstance(TypeName As String, IgnoreCase As Boolean) As Object
        Dim SrcName As String = KsStdHelper.GetSourceName()
        Dim NwInst As Object = Nothing

        Try
            CreateInstance(TypeName, IgnoreCase, NwInst) : Return NwInst
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Tries the creators in the dictionary's enumeration order and stops at the first that reports
    ''' success with a non-Nothing instance. A creator that reports True with Nothing does not stop
    ''' the loop. If no creator succeeds, the result is False and NewInstance holds whatever the
    ''' last creator call left in it.
    ''' </summary>
    Public Overridable Function CreateInstance(TypeName As String, IgnoreCase As Boolean, ByRef NewInstance As Object) As Boolean
        Dim SrcName As String = KsStdHelper.GetSourceName()

        Try
            CreateInstance = False
            For Each Creator As KsInstCreator In Values
                If Creator.CreateInstance(TypeName, IgnoreCase, NewInstance) Then
                    If NewInstance IsNot Nothing Then CreateInstance = True : Exit Function
                End If
            Next
        Catch ex As Exception
            NewInstance = Nothing : Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns False without clearing when the base key is missing. Each subkey becomes a
    ''' KsInstCreatorDataReg, and only data with a non-empty FileName is turned into a creator. Add
    ''' silently skips a duplicate name, and the method still returns True.
    ''' </summary>
    Public Function LoadFromRegistry(IsUser As Boolean, BaseDir As String, ClearBeforeLoad As Boolean) As Boolean
        Dim SubKeys() As String
        Dim Name As String
        Dim CrtData As KsInstCreatorData = Nothing
        Dim CrtInst As KsInstCreator = Nothing

        Try
            LoadFromRegistry = True
            If Not _RegHdl.KeyExists(IsUser, BaseDir) Then Return False
            If ClearBeforeLoad Then Clear()
            SubKeys = _RegHdl.GetSubkeys(IsUser, BaseDir)
            For Each Name In SubKeys
                CrtData = New KsInstCreatorDataReg(BaseDir, Name, IsUser)
                If Not String.IsNullOrEmpty(CrtData.FileName) Then
                    CrtInst = New KsInstCreator(CrtData) : Add(CrtInst)
                End If
            Next
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function LoadFileDirectory(BaseDir As String, ClearBeforeLoad As Boolean) As Boolean
        Dim DirInf As IO.DirectoryInfo
        Dim FileInfs() As IO.FileInfo
        Dim CrtInst As KsInstCreator
        Dim CrtData As KsInstCreatorDataFile
        Dim FileInf As IO.FileInfo

        Try
            LoadFileDirectory = True
            If String.IsNullOrEmpty(BaseDir) Then Return False
            ' Appending the separator means every KsInstCreatorDataFile receives the directory in
            ' one form. For example, "Data" becomes "Data" followed by the platform separator.
            If Not BaseDir.EndsWith(IO.Path.DirectorySeparatorChar) Then BaseDir &= IO.Path.DirectorySeparatorChar
            DirInf = New IO.DirectoryInfo(BaseDir)
            If Not DirInf.Exists Then Return False
            If ClearBeforeLoad Then Clear()
            ' .KICDT files are read before .KICDB files. Add keeps the first creator under a name,
            ' so if both extensions yield the same creator name, the one from the .KICDT file is
            ' kept. Files whose Read fails are skipped, and the method still returns True.
            FileInfs = DirInf.GetFiles("*.KICDT", IO.SearchOption.TopDirectoryOnly)
            CrtData = Nothing : CrtInst = Nothing
            For Each FileInf In FileInfs
                CrtData = New KsInstCreatorDataFile(BaseDir, IO.Path.GetFileNameWithoutExtension(FileInf.Name))
                If CrtData.Read(False) Then CrtInst = New KsInstCreator(CrtData) : Add(CrtInst)
            Next
            FileInfs = DirInf.GetFiles("*.KICDB", IO.SearchOption.TopDirectoryOnly)
            For Each FileInf In FileInfs
                CrtData = New KsInstCreatorDataFile(BaseDir, IO.Path.GetFileNameWithoutExtension(FileInf.Name))
                If CrtData.Read(False) Then CrtInst = New KsInstCreator(CrtData) : Add(CrtInst)
            Next
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creators whose data is not a KsInstCreatorDataFile are skipped. The result is True only if
    ''' every attempted Write succeeded.
    ''' </summary>
    Public Function WriteToFiles(AsBinary As Boolean) As Boolean
        Dim CrtInst As KsInstCreator
        Dim CrtData As KsInstCreatorDataFile
        Dim IsFail As Boolean = False

        Try
            WriteToFiles = True
            For Each CrtInst In Values
                If TypeOf CrtInst.CreatorData Is KsInstCreatorDataFile Then
                    ' Write runs before its result is ORed into IsFail, so every file-backed
                    ' creator is still written after an earlier failure.
                    CrtData = CrtInst.CreatorData : IsFail = IsFail Or Not CrtData.Write(AsBinary) : CrtData = Nothing
                End If
            Next
            Return Not IsFail
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
