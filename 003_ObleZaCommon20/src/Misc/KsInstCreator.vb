' Loads an assembly described by a KsInstCreatorData object and creates objects from it by type
' name. The constructors fill one logger slot of the shared _Logger wrapper and can also take the
' creation data. LoadAssembly either loads the described file directly or searches for its name
' and takes the newest match, storing the assembly and its path. CreateInstance loads the assembly
' on first use when none is held, so callers may skip LoadAssembly. Failures are logged and
' reported as False or Nothing rather than thrown.
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.FileHandling

Namespace Misc
Public Class KsInstCreator
    ''' <summary>
    ''' Each logger-taking constructor fills exactly one of this wrapper's LogEngine, LogServer or
    ''' LogStandard slots, and the parameterless constructor sets none.
    ''' </summary>
    Protected _Logger As New KsCombinedLogWrapper

    Private _CreateData As KsInstCreatorData

    Private _Assembly As System.Reflection.Assembly

    Private _FullFileName As String = String.Empty

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal LogEngine As KsSimpleAppLogger)
        MyClass.New()

        _Logger.LogEngine = LogEngine
    End Sub

    Public Sub New(ByVal LogEngine As Logging.Server.KsSvrLoggerBase)
        MyClass.New()

        _Logger.LogServer = LogEngine
    End Sub

    Public Sub New(ByVal LogEngine As KsStandardLogger)
        MyClass.New()

        _Logger.LogStandard = LogEngine
    End Sub

    Public Sub New(ByVal xData As KsInstCreatorData)
        MyClass.New()

        _CreateData = xData
    End Sub

    Public Sub New(ByVal LogEngine As KsSimpleAppLogger, ByVal xData As KsInstCreatorData)
        MyClass.New(LogEngine)

        _CreateData = xData
    End Sub

    Public Sub New(ByVal LogEngine As Logging.Server.KsSvrLoggerBase, ByVal xData As KsInstCreatorData)
        MyClass.New(LogEngine)

        _CreateData = xData
    End Sub

    Public Sub New(ByVal LogEngine As KsStandardLogger, ByVal xData As KsInstCreatorData)
        MyClass.New(LogEngine)

        _CreateData = xData
    End Sub

    Public ReadOnly Property FullFileName() As String
        Get
            Return _FullFileName
        End Get
    End Property

    Public ReadOnly Property CreatorData() As KsInstCreatorData
        Get
            Return _CreateData
        End Get
    End Property

    Public ReadOnly Property HasAssembly() As Boolean
        Get
            Return _Assembly IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property Assembly() As System.Reflection.Assembly
        Get
            Return _Assembly
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when an assembly ends up in _Assembly. Missing creation data, no directory
    ''' or no matching file return False, and exceptions are logged and also give False.
    ''' </summary>
    Public Function LoadAssembly() As Boolean
        Dim meth As String = KsStdHelper.GetSourceName

        Try
            LoadAssembly = True

            If _CreateData Is Nothing Then
                _Logger.AddSysMsg("No valid creationdata-object", meth)
                Return False
            End If

            If _CreateData.FileExists = True Then
                _Assembly = System.Reflection.Assembly.LoadFrom(_CreateData.MyFileInfo.FullName)
                _FullFileName = _CreateData.MyFileInfo.FullName
            Else
                Dim _DirInfo As System.IO.DirectoryInfo = _CreateData.GetDirInfoOfFileName()
                If _DirInfo Is Nothing Then Return False

                Dim FileInfos() As System.IO.FileInfo = Nothing

                Dim _Dir As System.IO.DirectoryInfo = _DirInfo
                Dim _SrchOpt As System.IO.SearchOption = System.IO.SearchOption.TopDirectoryOnly
                ' SearchParentDir wins over SearchSubDirs: it moves one level up and searches that
                ' whole tree, so sibling folders are included. With neither flag set, only the
                ' directory itself is searched.
                If _CreateData.SearchParentDir = True Then
                    ' At a drive root Parent is Nothing, so the GetFiles call below throws and the
                    ' Catch returns False.
                    _DirInfo = _DirInfo.Parent

                    _SrchOpt = IO.SearchOption.AllDirectories
                ElseIf _CreateData.SearchSubDirs = True Then
                    _SrchOpt = IO.SearchOption.AllDirectories
                End If

                FileInfos = _DirInfo.GetFiles(_CreateData.MyFileInfo.Name, _SrchOpt)

                If FileInfos.Length = 0 Then
                    Return False
                End If

                ' Of several matches, the one with the latest UTC write time is taken, and ties
                ' keep the earlier entry. Example: write times 10:00, 12:00 and 11:00 select the
                ' second file.
                Dim FI As System.IO.FileInfo = FileInfos(0)

                For i As Integer = 1 To FileInfos.Length - 1
                    If FI.LastWriteTimeUtc < FileInfos(i).LastWriteTimeUtc Then FI = FileInfos(i)
                Next

                _FullFileName = FI.FullName

                _Assembly = System.Reflection.Assembly.LoadFrom(FI.FullName)
            End If

            If _Assembly Is Nothing Then
                _FullFileName = String.Empty
            End If

            LoadAssembly = _Assembly IsNot Nothing
        Catch ex As Exception
            _Logger.AddError(ex, meth)

            _FullFileName = String.Empty

            LoadAssembly = False
        End Try
    End Function

    Public Overridable Function CreateInstance(ByVal TypeName As String, ByVal IgnoreCase As Boolean) As Object
        Dim meth As String = KsStdHelper.GetSourceName

        Try
            Dim TmpObj As Object = Nothing

            CreateInstance(TypeName, IgnoreCase, TmpObj)

            Return TmpObj
        Catch ex As Exception
            _Logger.AddError(ex, meth)

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True with the object in NewInstance, or False after logging. TypeName must be a full
    ''' type name as Assembly.CreateInstance expects, and the type is built through its public
    ''' parameterless constructor.
    ''' </summary>
    Public Overridable Function CreateInstance(ByVal TypeName As String, ByVal IgnoreCase As Boolean, ByRef NewInstance As Object) As Boolean
        Dim SrcName As String = KsStdHelper.GetSourceName

        Try
            CreateInstance = True

            ' Concatenating with String.Empty turns a Nothing argument into an empty string, so
            ' Trim cannot throw and the empty check catches it.
            TypeName = (String.Empty & TypeName).Trim
            If String.IsNullOrEmpty(TypeName) Then
                _Logger.AddSysMsg("No valid instance-name", SrcName)

                Return False
            End If

            If _Assembly Is Nothing Then
                _Logger.AddTrace("No valid assembly, will try to load!", SrcName)

                If LoadAssembly() = False Then
                    _Logger.AddTrace("LOAD FAILED! Couldn't load assembly", SrcName)

                    Return False
                End If
            End If

            ' Assembly.CreateInstance gives Nothing when the type is not found. A type without a
            ' usable parameterless constructor throws instead and ends in the Catch.
            NewInstance = _Assembly.CreateInstance(TypeName, IgnoreCase)

            If NewInstance Is Nothing Then
                _Logger.AddSysMsg("Couldn't load """ & TypeName & """, IgnoreCase = """ & IgnoreCase.ToString & _
                                  """ from assembly """ & _Assembly.FullName & """", SrcName)

                Return False
            End If
        Catch ex As Exception
            _Logger.AddError(ex, SrcName)

            NewInstance = Nothing

            CreateInstance = False
        End Try
    End Function

End Class
End Namespace
