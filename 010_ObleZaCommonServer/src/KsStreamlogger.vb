' Logs input and output traffic to two append-mode files, "<path><name>_inp.txt" and
' "<path><name>_out.txt". Open builds both paths, creates the directory, opens both files and sets
' the access flag. Every append is refused until that flag is set. Each chunk is written as Base64
' ASCII text. With Reopen set, the file is closed after each write and reopened on the next one.
' Close or Dispose flushes and releases the streams.
Imports System.IO

Public Class KsStreamlogger
    Implements IDisposable

    'Const-Section
    Private Const cDIROUT As String = "_out.txt"
    ''' <summary>
    ''' Suffixes added after FileName to form the input and output file names.
    ''' </summary>
    Private Const cDIRINP As String = "_inp.txt"

    'PrivateMembers-Section
    Private _FilePath As String
    Private _FileName As String
    ''' <summary>
    ''' Set only by a successful Open; AppendData refuses all writes until it is True.
    ''' </summary>
    Private _AccChked As Boolean
    ''' <summary>
    ''' When True, each write closes its file right after flushing, so the file is not held open
    ''' between writes.
    ''' </summary>
    Private _Reopen As Boolean
    Private _FleINP As String
    Private _FleOUT As String
    Private _FSinp As FileStream
    Private _FSout As FileStream

    Public Sub New(ByVal xFilePath As String, ByVal xFileName As String, ByVal xReopen As Boolean)
        Me._FilePath = String.Empty
        Me._FileName = String.Empty
        Me._AccChked = False
        Me._Reopen = False
        Me._FleINP = String.Empty
        Me._FleOUT = String.Empty
        Me._FSinp = Nothing
        Me._FSout = Nothing
        ' These go through the property setters so that the trimming and the trailing backslash
        ' are applied from the start.
        Me.FilePath = xFilePath
        Me.FileName = xFileName
        Me.Reopen = xReopen
    End Sub

    Public Property FilePath As String
        Get
            Return Me._FilePath
        End Get
        Set(value As String)
            ' Trims the value and adds a trailing "\" when it is missing. For example, "C:\logs"
            ' becomes "C:\logs\", so pvtChkAcc can join it directly with the file name.
            Me._FilePath = (String.Empty & value).Trim()

            If Not String.IsNullOrEmpty(Me._FilePath) Then
                If Not Me._FilePath.EndsWith("\") Then Me._FilePath = Me._FilePath & "\"
            End If
        End Set
    End Property

    Public Property FileName As String
        Get
            Return Me._FileName
        End Get
        Set(value As String)
            Me._FileName = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property Reopen As Boolean
        Get
            Return Me._Reopen
        End Get
        Set(value As Boolean)
            Me._Reopen = value
        End Set
    End Property

    Public ReadOnly Property AccessChecked As Boolean
        Get
            Return Me._AccChked
        End Get
    End Property

    ''' <summary>
    ''' Core writer shared by every public append method; IsInput chooses the _inp or _out file.
    ''' </summary>
    Private Function AppendData(ByVal Data() As Byte, ByVal Length As Integer, ByVal IsInput As Boolean) As Boolean
        Try
            If Not Me._AccChked Then
                AppendData = False
                Exit Function
            End If

            If IsInput Then
                ' The stream is Nothing after a Reopen close, or if it was never opened, so it is
                ' reopened here in append mode.
                If Me._FSinp Is Nothing Then Me._FSinp = Me.CreateFile(Me._FleINP)

                ' A negative Length means the whole array is written.
                If Length < 0 Then
                    Me._FSinp.Write(Data, 0, Data.Length)
                    Me._FSinp.Flush()
                Else
                    Me._FSinp.Write(Data, 0, Length)
                    Me._FSinp.Flush()
                End If

                ' CloseFile takes the stream ByRef and sets the field to Nothing, which makes the
                ' next write reopen the file.
                If Me._Reopen Then Me.CloseFile(Me._FSinp)
            Else
                If Me._FSout Is Nothing Then Me._FSout = Me.CreateFile(Me._FleOUT)

                If Length < 0 Then
                    Me._FSout.Write(Data, 0, Data.Length)
                    Me._FSout.Flush()
                Else
                    Me._FSout.Write(Data, 0, Length)
                    Me._FSout.Flush()
                End If

                If Me._Reopen Then Me.CloseFile(Me._FSout)
            End If

            AppendData = True
        Catch ex As Exception
            AppendData = False
        End Try
    End Function

    ''' <summary>
    ''' Turns text into the bytes that get logged. If IsB64 is True, Data is taken as Base64 text
    ''' that is already encoded and is written as ASCII. Otherwise Data is encoded as UTF-8 and then
    ''' as Base64 first, so every log entry is Base64.
    ''' </summary>
    Public Function AppendData(ByVal Data As String, ByVal IsB64 As Boolean, ByVal IsInput As Boolean) As Boolean
        Try
            Dim MyByts() As Byte

            If IsB64 Then
                MyByts = New Text.ASCIIEncoding().GetBytes(Data)
            Else
                MyByts = New Text.ASCIIEncoding().GetBytes(Convert.ToBase64String(New Text.UTF8Encoding().GetBytes(Data)))
            End If

            If Not (MyByts Is Nothing) Then
                Return Me.AppendData(MyByts, MyByts.Length, IsInput)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function InpAppendData(ByVal Data() As Byte, ByVal Length As Integer) As Boolean
        ' Only the first Length bytes are encoded. For example, Length 3 gives 4 Base64
        ' characters.
        Return Me.AppendData(Convert.ToBase64String(Data, 0, Length), True, True)
    End Function

    Public Function InpAppendData(ByVal Data As String, ByVal IsB64 As Boolean) As Boolean
        Return Me.AppendData(Data, IsB64, True)
    End Function

    Public Function OutAppendData(ByVal Data() As Byte, ByVal Length As Integer) As Boolean
        Return Me.AppendData(Convert.ToBase64String(Data, 0, Length), True, False)
    End Function

    Public Function OutAppendData(ByVal Data As String, ByVal IsB64 As Boolean) As Boolean
        Return Me.AppendData(Data, IsB64, False)
    End Function

    ''' <summary>
    ''' Builds the paths, closes any open streams and opens both files. Access is granted only if
    ''' both files open; otherwise both are closed, writes stay refused and the method returns
    ''' False.
    ''' </summary>
    Public Function Open() As Boolean
        Try
            If Me.pvtChkAcc() Then
                Me.Close()
                Me._FSinp = Me.CreateFile(Me._FleINP)
                Me._FSout = Me.CreateFile(Me._FleOUT)

                ' The And operator evaluates both conditions; access is granted only when both
                ' streams are open.
                If (Not Me._FSinp Is Nothing) And (Not Me._FSout Is Nothing) Then
                    Me._AccChked = True
                    Open = True
                Else
                    Me.Close()
                    Me._AccChked = False
                    Open = False
                End If
            Else
                Open = False
            End If
        Catch ex As Exception
            Me.Close()
            Open = False
        End Try
    End Function

    Public Sub Close()
        Me.CloseFile(Me._FSinp)
        Me.CloseFile(Me._FSout)
    End Sub

    ''' <summary>
    ''' Needs a non-empty path and file name. It builds both file paths and creates their directory
    ''' if needed, but opens no file itself.
    ''' </summary>
    Private Function pvtChkAcc() As Boolean
        Try
            If String.IsNullOrEmpty(Me._FileName) Or String.IsNullOrEmpty(Me._FilePath) Then
                pvtChkAcc = False
                Exit Function
            End If

            ' For example, path "C:\logs\" and name "sess" give "C:\logs\sess_inp.txt" and
            ' "C:\logs\sess_out.txt".
            Me._FleINP = Me.FilePath & Me.FileName & cDIRINP
            Me._FleOUT = Me.FilePath & Me.FileName & cDIROUT

            Dim myFle As FileInfo = New FileInfo(Me._FleINP)

            If Not myFle.Exists Then
                If Not myFle.Directory.Exists Then
                    myFle.Directory.Create()
                End If
            End If

            myFle = New FileInfo(Me._FleOUT)

            If Not myFle.Exists Then
                If Not myFle.Directory.Exists Then
                    myFle.Directory.Create()
                End If
            End If

            pvtChkAcc = True
        Catch ex As Exception
            pvtChkAcc = False
        End Try
    End Function


    ''' <summary>
    ''' Opens for writing in append mode, creating the file if needed; any failure returns Nothing
    ''' instead of throwing.
    ''' </summary>
    Private Function CreateFile(ByVal FleNme As String) As FileStream
        Try
            CreateFile = New FileStream(FleNme, FileMode.Append, FileAccess.Write)
        Catch ex As Exception
            CreateFile = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Flushes, closes and disposes a writable stream, then clears the caller's reference through
    ''' ByRef. Nothing counts as success. A stream that cannot write is neither closed nor cleared,
    ''' and the method returns False for it.
    ''' </summary>
    Private Function CloseFile(ByRef FS As FileStream) As Boolean
        Try
            If FS Is Nothing Then
                CloseFile = True
            ElseIf FS.CanWrite Then
                Try
                    FS.Flush()
                Finally
                    Try
                        FS.Close()
                    Finally
                        Try
                            FS.Dispose()
                            CloseFile = True
                        Catch ex As Exception
                            CloseFile = False
                        End Try

                        ' Clearing the reference here tells AppendData to reopen the file on the
                        ' next write.
                        FS = Nothing
                    End Try
                End Try
            End If
        Catch ex As Exception
            CloseFile = False
        End Try
    End Function

    Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me.disposedValue
        End Get
    End Property

    ''' <summary>
    ''' When disposing is True, both log streams are closed. The flag is set afterwards even on the
    ''' first call, so later calls do nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me.CloseFile(Me._FSinp)
                Me.CloseFile(Me._FSout)
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der obigen Dispose(ByVal disposing As Boolean)-Überladung ein.
        Dispose(True)
        ' The class has no finalizer of its own, so this only marks the object as already cleaned
        ' up.
        GC.SuppressFinalize(Me)
    End Sub

End Class
