' Keeps users in a dictionary keyed by GetUserKey and saves or loads them as text with one Base64
' user record per line. Whether it reads a file or a MemoryStream, it clears the dictionary and
' then passes each non-empty line to AddUser(String). AddUser(String) gets an object from
' GetNewInstance, loads the line into it and then calls AddUser(IKsNetUser). Writing asks each
' stored user for its record. Callers read users through GetUserClone, which returns copies made
' by GetMyClone.
Imports System.IO

Public Class KsNetUserDict

    ''' <summary>
    ''' The key is the user's GetUserKey value, so two users with the same name and company share
    ''' one entry.
    ''' </summary>
    Private _myDict As Dictionary(Of String, IKsNetUser)

    Public Sub New()
        Me._myDict = New Dictionary(Of String, IKsNetUser)
    End Sub

    Public Sub Clear()
        Me._myDict.Clear()
    End Sub

    ''' <summary>
    ''' A new key stores the passed object itself. An existing key keeps the stored object and
    ''' overwrites its fields by loading the new user's record into it, so references already held
    ''' to that entry see the update. Nothing returns False.
    ''' </summary>
    Public Function AddUser(ByVal User As IKsNetUser) As Boolean
        Try
            AddUser = True

            If User Is Nothing Then
                AddUser = False
                Exit Function
            End If

            If Me._myDict.ContainsKey(User.GetUserKey()) Then
                Dim Line As String = String.Empty
                If User.ToDataString(Line) Then
                    ' Returns the result of FromDataString on the stored object; the object that
                    ' was passed in is not kept.
                    AddUser = Me._myDict(User.GetUserKey()).FromDataString(Line)
                Else
                    AddUser = False
                End If
            Else
                Me._myDict.Add(User.GetUserKey(), User)
            End If

        Catch ex As Exception
            AddUser = False
        End Try
    End Function

    ''' <summary>
    ''' Builds a user from one record line and adds it; a line that cannot be parsed returns False
    ''' and changes nothing.
    ''' </summary>
    Public Function AddUser(ByVal DataLine As String) As Boolean
        Try
            ' Going through the overridable GetNewInstance lets a subclass load lines into its own
            ' IKsNetUser type.
            Dim NewUser As IKsNetUser = Me.GetNewInstance()
            If NewUser.FromDataString(DataLine) Then
                AddUser = Me.AddUser(NewUser)
            Else
                AddUser = False
            End If
        Catch ex As Exception
            AddUser = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True whether or not the key was present.
    ''' </summary>
    Public Function RemoveUser(ByVal Key As String) As Boolean
        Try
            RemoveUser = True

            If Me._myDict.ContainsKey(Key) Then Me._myDict.Remove(Key)
        Catch ex As Exception
            RemoveUser = False
        End Try
    End Function

    ''' <summary>
    ''' Returns a copy instead of the stored object, so changes to the result do not touch the
    ''' dictionary; an unknown key returns Nothing.
    ''' </summary>
    Public Function GetUserClone(ByVal Key As String) As IKsNetUser
        Try
            Dim DataLine As String = String.Empty

            If Me._myDict.ContainsKey(Key) Then
                Return Me._myDict(Key).GetMyClone()
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A subclass overrides this factory to change the user type that both AddUser(String) and the
    ''' read methods create.
    ''' </summary>
    Public Overridable Function GetNewInstance() As IKsNetUser
        Return New KsNetBasicUser()
    End Function

    ''' <summary>
    ''' Replaces the whole dictionary with the users read from a file. A missing file returns False
    ''' and leaves the dictionary unchanged.
    ''' </summary>
    Public Function ReadFromFile(ByVal FileName As String) As Boolean
        Dim FS As FileStream = Nothing
        Dim SR As StreamReader = Nothing

        Try
            If Not (New FileInfo(FileName)).Exists Then
                ReadFromFile = False
                Exit Function
            End If

            FS = New FileStream(FileName, FileMode.Open)
            ' ASCII is enough because every line is Base64 text.
            SR = New StreamReader(FS, New Text.ASCIIEncoding)

            Dim Line As String
            Line = Nothing

            ' The clear happens only after the file has opened, so a failure to open leaves the
            ' old entries in place.
            Me._myDict.Clear()
            Do
                Line = SR.ReadLine()
                ' AddUser's result is ignored, so a bad line is skipped and the read still returns
                ' True.
                If Not String.IsNullOrEmpty(Line) Then Me.AddUser(Line)
            Loop Until (Line Is Nothing)

            ReadFromFile = True
        Catch ex As Exception
            ReadFromFile = False
        Finally
            If Not (SR Is Nothing) Then
                Try
                    SR.Close()
                Finally
                    Try
                        SR.Dispose()
                    Finally
                        SR = Nothing
                    End Try
                End Try
            End If
            If Not (FS Is Nothing) Then
                Try
                    FS.Close()
                Finally
                    Try
                        FS.Dispose()
                    Finally
                        FS = Nothing
                    End Try
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes every user as one line. FileMode.Create empties an existing file first, and the
    ''' parent directory is created if it does not exist.
    ''' </summary>
    Public Function WriteToFile(ByVal FileName As String) As Boolean
        Dim FS As FileStream = Nothing
        Dim SW As StreamWriter = Nothing

        Try
            Dim Fle As FileInfo = New FileInfo(FileName)

            If Not Fle.Exists Then
                If Not Fle.Directory.Exists Then
                    Fle.Directory.Create()
                End If
            End If
            Fle = Nothing

            FS = New FileStream(FileName, FileMode.Create)
            SW = New StreamWriter(FS, New Text.ASCIIEncoding)

            Dim Line As String = String.Empty

            ' A user whose ToDataString fails is left out of the file without any error.
            For Each User As IKsNetUser In Me._myDict.Values
                If User.ToDataString(Line) Then
                    If Not String.IsNullOrEmpty(Line) Then SW.WriteLine(Line)
                End If
            Next

            SW.Flush()

            WriteToFile = True
        Catch ex As Exception
            WriteToFile = False
        Finally
            If Not (SW Is Nothing) Then
                Try
                    SW.Flush()
                Finally
                    Try
                        SW.Close()
                    Finally
                        Try
                            SW.Dispose()
                        Finally
                            SW = Nothing
                        End Try
                    End Try
                End Try
            End If
            If Not (FS Is Nothing) Then
                Try
                    If FS.CanWrite Then FS.Flush()
                Finally
                    Try
                        FS.Close()
                    Finally
                        Try
                            FS.Dispose()
                        Finally
                            FS = Nothing
                        End Try
                    End Try
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Replaces the dictionary with users read from the stream's current position. The stream is
    ''' closed and disposed in every case, including failure, so the caller cannot use it
    ''' afterwards.
    ''' </summary>
    Public Function ReadFromStream(ByVal MS As MemoryStream) As Boolean
        Dim SR As StreamReader = Nothing

        Try
            SR = New StreamReader(MS, New Text.ASCIIEncoding)
            Me._myDict.Clear()

            Dim Line As String = String.Empty

            Do
                Line = SR.ReadLine()
                If Not String.IsNullOrEmpty(Line) Then Me.AddUser(Line)
            Loop Until (Line Is Nothing)

            ReadFromStream = True
        Catch ex As Exception
            ReadFromStream = False
        Finally
            If Not (SR Is Nothing) Then
                Try
                    SR.Close()
                Finally
                    Try
                        SR.Dispose()
                    Finally
                        SR = Nothing
                    End Try
                End Try
            End If
            ' MS is passed ByVal, so setting it to Nothing here does not clear the caller's
            ' variable, which still refers to the disposed stream.
            If Not (MS Is Nothing) Then
                Try
                    MS.Close()
                Finally
                    Try
                        MS.Dispose()
                    Finally
                        MS = Nothing
                    End Try
                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes all users to MS and may replace it through ByRef: Nothing gets a new MemoryStream,
    ''' and a non-writable stream is disposed and replaced. Writing starts at the stream's current
    ''' position.
    ''' </summary>
    Public Function WriteToStream(ByRef MS As MemoryStream) As Boolean
        Dim SW As StreamWriter = Nothing

        Try
            If MS Is Nothing Then
                MS = New MemoryStream
            ElseIf Not MS.CanWrite Then
                MS.Dispose()
                MS = Nothing
                MS = New MemoryStream
            End If

            ' Closing this writer in the Finally block also closes MS. A caller can still get the
            ' bytes with MemoryStream.ToArray, which works on a closed MemoryStream.
            SW = New StreamWriter(MS, New Text.ASCIIEncoding)

            Dim Line As String = String.Empty

            For Each User As IKsNetUser In Me._myDict.Values
                If User.ToDataString(Line) Then
                    If Not String.IsNullOrEmpty(Line) Then SW.WriteLine(Line)
                End If
            Next

            SW.Flush()

            WriteToStream = True
        Catch ex As Exception
            WriteToStream = False
        Finally
            If Not (SW Is Nothing) Then
                Try
                    SW.Flush()
                Finally
                    Try
                        SW.Close()
                    Finally
                        Try
                            SW.Dispose()
                        Finally
                            SW = Nothing
                        End Try
                    End Try
                End Try
            End If
        End Try
    End Function

End Class
