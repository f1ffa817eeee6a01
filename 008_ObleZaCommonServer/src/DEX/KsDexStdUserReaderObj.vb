' Loads user records from a Windows-1252 text file into a dictionary keyed by user ID and hands
' out deep copies of it. ReadUserData opens the data source exclusively through OpenFile, turns
' each line into a user object with GetUserObjOfLine, and always releases the stream through
' CloseFile. User objects come from GetNewUserObj. It builds the built-in KsDexUser unless an
' assembly is configured, either directly or as a file path, and then it creates the named type
' from that assembly by reflection. The data source and type settings must be in place before
' ReadUserData is called, and failures inside the read are reported as False.
Option Explicit On
Option Strict On

Namespace DEX

    Friend Class KsDexStdUserReaderObj : Implements IKsDexUserReaderObject

        ''' <summary>
        ''' Users keyed by IKsDexUser.UserID. This instance is also the lock object for filling and
        ''' for copying.
        ''' </summary>
        Private _UserData As New Generic.Dictionary(Of String, IKsDexUser)
        Private _DataSource As String = String.Empty
        ''' <summary>
        ''' Code page 1252 is used to decode the data file in ReadUserData.
        ''' </summary>
        Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
        Private _UEnc As System.Text.Encoding = New System.Text.UnicodeEncoding
        ''' <summary>
        ''' Holds the stream of the current read only between OpenFile and CloseFile.
        ''' </summary>
        Private _FS As System.IO.FileStream = Nothing
        ''' <summary>
        ''' Once loaded from _UserAssemblyFile it is cached, so later user objects reuse the same
        ''' assembly.
        ''' </summary>
        Private _UserClassAssembly As System.Reflection.Assembly = Nothing
        Private _UserAssemblyFile As String = String.Empty
        Private _UserClassObj As String = String.Empty

        Public Sub New()
        End Sub

        Public Sub New(ByVal DataSource As String)

            Me.UserDataSource = DataSource

        End Sub

        Public Sub New(ByVal DataSource As String, ByVal UserAssemblyFile As String, ByVal UserClassObj As String)

            Me.UserDataSource = DataSource
            ' Concatenating with String.Empty turns a Nothing argument into an empty string before
            ' Trim, so Nothing never reaches these fields.
            Me._UserAssemblyFile = (String.Empty & UserAssemblyFile).Trim
            Me._UserClassObj = (String.Empty & UserClassObj).Trim

        End Sub

        ''' <summary>
        ''' Takes an already loaded assembly, so GetNewUserObj skips loading a file as long as this
        ''' assembly is not Nothing.
        ''' </summary>
        Public Sub New(ByVal DataSource As String, ByVal UserClassAssembly As System.Reflection.Assembly, _
                       ByVal UserClassObj As String)

            Me.UserDataSource = DataSource
            Me._UserClassAssembly = UserClassAssembly
            Me._UserClassObj = (String.Empty & UserClassObj).Trim

        End Sub

        ''' <summary>
        ''' Replaces the stored users with those parsed from the data source and returns True on
        ''' success. If the file cannot be opened, OpenFile yields Nothing, the StreamReader
        ''' constructor throws, and the result is False. A duplicate UserID makes Dictionary.Add
        ''' throw, which also returns False and leaves the users read so far in the dictionary.
        ''' </summary>
        Public Function ReadUserData() As Boolean Implements IKsDexUserReaderObject.ReadUserData

            Try
                Dim RS As System.IO.StreamReader
                Dim Res As IKsDexUser
                Dim Line As String

                Me._FS = Me.OpenFile(False)
                RS = New System.IO.StreamReader(Me._FS, Me._Enc)
                Res = Nothing
                SyncLock Me._UserData
                    Me._UserData.Clear()
                    Line = Nothing
                    ' The loop runs once more after end of file. ReadLine returns Nothing, the
                    ' concatenation turns it into an empty string, and GetUserObjOfLine rejects
                    ' that, so nothing is added.
                    Do
                        Line = RS.ReadLine
                        Res = Me.GetUserObjOfLine(String.Empty & Line)
                        If Not Res Is Nothing Then
                            Me._UserData.Add(Res.UserID, Res)
                        End If
                    Loop Until Line Is Nothing
                End SyncLock
            Catch ex As Exception
                Return False
            Finally
                ' Runs on both success and failure, so the exclusive lock taken by OpenFile is
                ' released before the method returns.
                Me.CloseFile(Me._FS)
            End Try

            Return True

        End Function

        ''' <summary>
        ''' Returns an independent deep copy made by a BinaryFormatter round trip, so callers can
        ''' change it without affecting the stored users. Every stored user object must be
        ''' serializable, otherwise Serialize throws.
        ''' </summary>
        ReadOnly Property UserData() As System.Collections.Generic.Dictionary(Of String, IKsDexUser) Implements IKsDexUserReaderObject.UserData
            Get
                Try
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim ms As New System.IO.MemoryStream
                    SyncLock Me._UserData
                        bf.Serialize(ms, Me._UserData)
                    End SyncLock
                    ms.Position = 0
                    Return DirectCast(bf.Deserialize(ms), System.Collections.Generic.Dictionary(Of String, IKsDexUser))
                Catch ex As Exception
                    ' On any failure the stored users are dropped, and the new empty dictionary
                    ' itself is returned rather than a copy.
                    Me._UserData = New Generic.Dictionary(Of String, IKsDexUser)
                    Return Me._UserData
                End Try
            End Get
        End Property

        Public Property UserDataSource() As String Implements IKsDexUserReaderObject.UserDataSource
            Get
                Return Me._DataSource
            End Get
            Set(ByVal value As String)
                Me._DataSource = (String.Empty & value).Trim
            End Set
        End Property

        WriteOnly Property UserObjAsm() As System.Reflection.Assembly Implements IKsDexUserReaderObject.UserObjAsm
            Set(ByVal value As System.Reflection.Assembly)
                Me._UserClassAssembly = value
            End Set
        End Property

        WriteOnly Property UserObjAsmFile() As String Implements IKsDexUserReaderObject.UserObjAsmFile
            Set(ByVal value As String)
                ' Unlike the other setters, no Trim is applied here.
                Me._UserAssemblyFile = String.Empty & value
            End Set
        End Property

        WriteOnly Property UserObjName() As String Implements IKsDexUserReaderObject.UserObjName
            Set(ByVal value As String)
                Me._UserClassObj = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Opens the data source for exclusive read/write access. A missing file is created empty
        ''' together with its folder, and Truncate True empties an existing file. Any error, such as
        ''' an empty or invalid path or a file held by another process, yields Nothing.
        ''' </summary>
        Private Function OpenFile(ByVal Truncate As Boolean) As System.IO.FileStream

            Try
                Dim finfo As New System.IO.FileInfo(Me._DataSource)
                If Not finfo.Exists Then
                    If Not finfo.Directory.Exists Then finfo.Directory.Create()
                    Return New System.IO.FileStream(Me._DataSource, IO.FileMode.Create, _
                                                    IO.FileAccess.ReadWrite, IO.FileShare.None)
                Else
                    If Truncate Then
                        Return New System.IO.FileStream(Me._DataSource, IO.FileMode.Truncate, _
                                                        IO.FileAccess.ReadWrite, IO.FileShare.None)
                    Else
                        Return New System.IO.FileStream(Me._DataSource, IO.FileMode.Open, _
                                                        IO.FileAccess.ReadWrite, IO.FileShare.None)
                    End If
                End If
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' The nested Try/Finally blocks make Close and Dispose run even if Flush or Close throws,
        ''' and the exception still reaches the caller. Stream is passed ByVal, so clearing it at
        ''' the end does not clear the caller's variable.
        ''' </summary>
        Private Sub CloseFile(ByVal Stream As System.IO.FileStream)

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
                        Stream = Nothing
                    End Try
                End Try
            End Try

        End Sub

        ''' <summary>
        ''' Everything after the first colon is taken as the transfer string of one user, and the
        ''' text before it is ignored. For "u1: abc", idx is 2 and ConnData is "abc". Nothing is
        ''' returned in these cases: a line with no colon or starting with one (idx -1 or 0), a
        ''' failed FromTransferString, or any exception. The user object must also implement
        ''' IKsDexCommDataInterf, otherwise the cast throws and the line is skipped.
        ''' </summary>
        Private Function GetUserObjOfLine(ByVal Line As String) As IKsDexUser

            Try
                Dim idx As Integer = Line.IndexOf(":")
                If idx < 1 Then Return Nothing
                Dim ConnData As String = Line.Substring(idx + 1, Line.Length - (idx + 1)).Trim
                Dim Res As IKsDexUser = Me.GetNewUserObj()
                If DirectCast(Res, IKsDexCommDataInterf).FromTransferString(ConnData) Then Return Res
                Return Nothing
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Without an assembly or assembly file, the built-in KsDexUser is returned. Otherwise
        ''' _UserClassObj names the type to create. CreateInstance yields Nothing for an unknown
        ''' name, and a type not implementing IKsDexUser makes the cast throw, which also returns
        ''' Nothing. In either case every line is then skipped.
        ''' </summary>
        Private Function GetNewUserObj() As IKsDexUser

            Try
                If Me._UserClassAssembly Is Nothing Then
                    If Me._UserAssemblyFile.Length < 1 Then Return New KsDexUser
                    Me._UserClassAssembly = System.Reflection.Assembly.LoadFrom(Me._UserAssemblyFile)
                    Return DirectCast(Me._UserClassAssembly.CreateInstance(Me._UserClassObj), IKsDexUser)
                Else
                    Return DirectCast(Me._UserClassAssembly.CreateInstance(Me._UserClassObj), IKsDexUser)
                End If
            Catch ex As Exception
                Return Nothing
            End Try

        End Function

    End Class

End Namespace
