' Writes a byte array or MemoryStream to a file, either at a given path or at one chosen in a Save
' dialog that opens in a base directory fixed by the constructor. The constructors normalize and
' create that directory, optionally with a subfolder appended. The dialog variant of SaveData
' builds the dialog with InitSaveDialog and hands the chosen name to pvtWriteData, which streams
' the data in 32 KB blocks. Each operation clears _LastExcpt at its start and stores any caught
' exception, so HasException and LastException describe only the most recent step. When
' ShowErrMsgBox is set, most failures also show a message box parented to Owner. Results are
' reported as DialogResult or Boolean values rather than exceptions.
Option Explicit On
Option Strict On

Imports System.IO
Imports Weltenor.Common.Gui.QuavitoMsgBox

Friend Class QuavitoSaveData

#Region "Declarations"
    ''' <summary>
    ''' After construction this is non-empty and ends with a backslash, because any subfolder is
    ''' appended only in its normalized form.
    ''' </summary>
    Private _InitDir As String = String.Empty
    ''' <summary>
    ''' Off unless set. The constructors that take ShowErrMsg set it before creating the directory,
    ''' so a failed pvtMakeDir there already shows its message.
    ''' </summary>
    Private _ShowErrMsg As Boolean = False
    Private _Owner As System.Windows.Forms.IWin32Window = Nothing
    'Der Letzte Fehler
    Private _LastExcpt As Exception = Nothing
#End Region

#Region "New"
    Friend Sub New()
        ' The default base is the common application data folder plus Weltenor\Client10\, created
        ' if missing. Because messages are off here, a failure is only recorded in LastException.
        _InitDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Weltenor\Client10\"
        pvtMakeDir(_InitDir)
    End Sub
    Friend Sub New(ByVal InitDir As String)
        ' Concatenating with String.Empty turns Nothing into an empty string, so a missing path
        ' falls back to the default folder below instead of throwing.
        _InitDir = (String.Empty & InitDir).Trim
        ' A trailing backslash is appended so later concatenation with subfolder or file names
        ' stays a valid path, for example D:\Exports becomes D:\Exports\.
        If _InitDir.Length > 0 And _InitDir.EndsWith("\") = False Then : _InitDir = _InitDir & "\"
        End If
        If _InitDir.Length = 0 Then : _InitDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Weltenor\Client10\"
        End If
        pvtMakeDir(_InitDir)
    End Sub
    Friend Sub New(ByVal InitDir As String, ByVal DirExt As String)
        _InitDir = (String.Empty & InitDir).Trim
        DirExt = (String.Empty & DirExt).Trim
        If _InitDir.Length > 0 And _InitDir.EndsWith("\") = False Then : _InitDir = _InitDir & "\"
        End If
        If _InitDir.Length = 0 Then : _InitDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Weltenor\Client10\"
        End If
        If DirExt.Length > 0 And DirExt.EndsWith("\") = False Then : DirExt = DirExt & "\"
        End If
        ' The subfolder is adopted only if it exists or could be created: with base D:\Exports\
        ' and DirExt Sub, D:\Exports\Sub\ is tried. Otherwise the base stays and LastException
        ' holds the error.
        If pvtMakeDir(_InitDir & DirExt) = True Then
            _InitDir = _InitDir & DirExt
        End If
    End Sub
    Friend Sub New(ByVal ShowErrMsg As Boolean)
        ShowErrMsgBox = ShowErrMsg
        _InitDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Weltenor\Client10\"
        pvtMakeDir(_InitDir)
    End Sub
    Friend Sub New(ByVal InitDir As String, ByVal ShowErrMsg As Boolean)
        ShowErrMsgBox = ShowErrMsg
        _InitDir = (String.Empty & InitDir).Trim
        If _InitDir.Length > 0 And _InitDir.EndsWith("\") = False Then : _InitDir = _InitDir & "\"
        End If
        If _InitDir.Length = 0 Then : _InitDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Weltenor\Client10\"
        End If
        pvtMakeDir(_InitDir)
    End Sub
    Friend Sub New(ByVal InitDir As String, ByVal DirExt As String, ByVal ShowErrMsg As Boolean)
        ShowErrMsgBox = ShowErrMsg
        _InitDir = (String.Empty & InitDir).Trim
        DirExt = (String.Empty & DirExt).Trim
        If _InitDir.Length > 0 And _InitDir.EndsWith("\") = False Then : _InitDir = _InitDir & "\"
        End If
        If _InitDir.Length = 0 Then : _InitDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Weltenor\Client10\"
        End If
        If DirExt.Length > 0 And DirExt.EndsWith("\") = False Then : DirExt = DirExt & "\"
        End If
        ' Same subfolder rule as the two-argument constructor, but here a failure can also show a
        ' message because ShowErrMsgBox was set first.
        If pvtMakeDir(_InitDir & DirExt) = True Then
            _InitDir = _InitDir & DirExt
        End If
    End Sub
#End Region

#Region "Properties"
    Friend Property ShowErrMsgBox() As Boolean
        Get
            Return _ShowErrMsg
        End Get
        Set(ByVal value As Boolean)
            _ShowErrMsg = value
        End Set
    End Property
    Friend Property Owner() As System.Windows.Forms.IWin32Window
        Get
            Return _Owner
        End Get
        Set(ByVal value As System.Windows.Forms.IWin32Window)
            _Owner = value
        End Set
    End Property
    ''' <summary>
    ''' Reflects only the latest operation, since each one resets the stored exception before
    ''' running.
    ''' </summary>
    Friend ReadOnly Property HasException() As Boolean
        Get
            Return _LastExcpt IsNot Nothing
        End Get
    End Property
    Friend ReadOnly Property LastException() As Exception
        Get
            Return _LastExcpt
        End Get
    End Property
#End Region

    Friend Function SaveData(ByVal Data As Byte(), ByVal FileFilter As String, ByVal Ext As String, ByVal xOwner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        ' The array is wrapped in a new MemoryStream and then handled by the stream overload.
        Return SaveData(New MemoryStream(Data), FileFilter, Ext, xOwner)
    End Function

    Friend Function SaveData(ByVal Data As MemoryStream, ByVal FileFilter As String, ByVal Ext As String, ByVal xOwner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        Try
            ' Cleared first so that an earlier failure is not reported for this call.
            _LastExcpt = Nothing
            Dim strSaveText As String = String.Empty
            ' The given owner replaces Owner, which also parents the error boxes of later calls.
            Me.Owner = xOwner
            Ext = (String.Empty & Ext).Trim
            FileFilter = (String.Empty & FileFilter).Trim
            Dim FileDial As System.Windows.Forms.SaveFileDialog = Me.InitSaveDialog(Ext, FileFilter)
            ' The dialog is modal to Owner when one is set; otherwise it opens unowned.
            Select Case If(Me.Owner IsNot Nothing, FileDial.ShowDialog(Me.Owner), FileDial.ShowDialog)
                Case System.Windows.Forms.DialogResult.OK
                    ' OK only when the file was written; a write failure returns Ignore, with the
                    ' exception kept by pvtWriteData. Cancel or any other dialog result matches no
                    ' Case, so the function ends returning DialogResult.None, the enum's zero
                    ' value.
                    If pvtWriteData(FileDial.FileName, Data) Then
                        Return System.Windows.Forms.DialogResult.OK
                    Else
                        Return System.Windows.Forms.DialogResult.Ignore
                    End If
            End Select
        Catch excpt As Exception
            _LastExcpt = excpt
            If _ShowErrMsg Then
                Dim strErrMsg As String = "Fehler bei der Datenverarbeitung (Vorbereitung) zum Speichern." & vbCrLf _
                    & "Daten wurden u.U. nicht oder nicht vollständig gespeichert."
                ShowError(Me.Owner, "Fehler beim Datenspeichern (Vorbereitung)", strErrMsg, "QuavitoSaveData." & "QuavitoSaveData[2]", excpt, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.ErrorSymbol)
            End If
            Return System.Windows.Forms.DialogResult.Ignore
        End Try
    End Function

    ''' <summary>
    ''' No dialog is shown: the path is used as given, and pvtWriteData creates its folder if it is
    ''' missing.
    ''' </summary>
    Friend Function SaveData(ByVal Data As MemoryStream, ByVal FilePathName As String) As System.Windows.Forms.DialogResult
        If pvtWriteData(FilePathName, Data) Then
            Return System.Windows.Forms.DialogResult.OK
        Else
            Return System.Windows.Forms.DialogResult.Ignore
        End If
    End Function

    Friend Function SaveData(ByVal Data As Byte(), ByVal FilePathName As String) As System.Windows.Forms.DialogResult
        If pvtWriteData(FilePathName, New System.IO.MemoryStream(Data)) Then
            Return System.Windows.Forms.DialogResult.OK
        Else
            Return System.Windows.Forms.DialogResult.Ignore
        End If
    End Function


#Region "DialogInits"
    ''' <summary>
    ''' Ext is normalized to start with a dot, so pdf and .pdf both give DefaultExt pdf, while an
    ''' empty Ext leaves DefaultExt unset. A Nothing Ext throws at the length check, and the Catch
    ''' then returns an unconfigured dialog.
    ''' </summary>
    Friend Function InitSaveDialog(ByVal Ext As String, ByVal Filter As String) As System.Windows.Forms.SaveFileDialog
        _LastExcpt = Nothing
        Try
            Dim FileDialog As New System.Windows.Forms.SaveFileDialog
            If Ext.Length > 0 And Ext.StartsWith(".") = False Then
                Ext = "." & Ext
            End If
            With FileDialog
                .Title = "Speichern von Dateien"
                .AddExtension = True
                If Ext.Length > 0 Then
                    .DefaultExt = Ext.Substring(1, Ext.Length - 1)
                End If
                ' An invalid filter string makes this setter throw, so control goes to the Catch
                ' and the caller gets a default dialog without title, extension or initial
                ' directory.
                .Filter = Filter
                .FilterIndex = 1
                .InitialDirectory = _InitDir
                ' The dialog asks before an existing file is chosen, because pvtWriteData replaces
                ' files with FileMode.Create.
                .OverwritePrompt = True
            End With
            Return FileDialog
        Catch excpt As Exception
            _LastExcpt = excpt
            If _ShowErrMsg Then
                Dim strExcptMsg As String = "Der ""Datei speichern"" - Dialog konnte nicht" & _
                    " initialisiert werden." & vbCrLf & _
                    "Der Dialog wird mit Standard-Einstellungen geöffnet."
                ShowError(Me.Owner, "Fehler Dialoginitialisierung", strExcptMsg, "QuavitoSaveData.InitSaveDialog: ", excpt, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.WarningSymbol)
            End If
            ' A fresh default dialog is returned instead of Nothing, so ShowDialog in SaveData can
            ' still run.
            Return New System.Windows.Forms.SaveFileDialog
        End Try
    End Function
    ''' <summary>
    ''' Same setup as InitSaveDialog, but for an open dialog and without the overwrite prompt.
    ''' </summary>
    Friend Function InitOpenDialog(ByVal Ext As String, ByVal Filter As String) As System.Windows.Forms.OpenFileDialog
        _LastExcpt = Nothing
        Try
            Dim FileDialog As New System.Windows.Forms.OpenFileDialog
            If Ext.Length > 0 And Ext.StartsWith(".") = False Then
                Ext = "." & Ext
            End If
            With FileDialog
                .Title = "Öffnen von Dateien"
                .AddExtension = True
                If Ext.Length > 0 Then
                    .DefaultExt = Ext.Substring(1)
                End If
                .Filter = Filter
                .FilterIndex = 1
                .InitialDirectory = _InitDir
            End With
            Return FileDialog
        Catch excpt As Exception
            _LastExcpt = excpt
            If _ShowErrMsg Then
                Dim strExcptMsg As String = "Der ""Datei öffnen"" - Dialog konnte nicht" & _
                    " initialisiert werden." & vbCrLf & _
                    "Der Dialog wird mit Standard-Einstellungen geöffnet."
                ShowError(Me.Owner, "Fehler Dialoginitialisierung", strExcptMsg, "QuavitoSaveData.InitOpenDialog: ", excpt, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.WarningSymbol)
            End If
            Return New System.Windows.Forms.OpenFileDialog
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Returns only a file name, not a path, built from the current date as year_month_day_ plus
    ''' the first free four-digit counter, with leading dots trimmed from Ext. Dir is concatenated
    ''' directly, so it must end with a separator.
    ''' </summary>
    Friend Function GetNewFileNameInDir(ByVal Dir As String, ByVal Ext As String) As String
        _LastExcpt = Nothing
        Try
            Dim CheckValue As String = Now.ToString("yyyy\_MM\_dd\_")
            Dim intNext As Integer = 1
            If Not String.IsNullOrEmpty(Ext) Then : Ext = Ext.TrimStart(".".ToCharArray)
            End If
            Dim strNewFilePath As String = String.Empty
            ' Exit For leaves intNext at the first free counter; if every slot is taken, the loop
            ' ends with intNext 10001.
            For intNext = 1 To 10000
                If Not String.IsNullOrEmpty(Ext) Then
                    strNewFilePath = Dir & CheckValue & intNext.ToString("0000") & "." & Ext
                Else
                    strNewFilePath = Dir & CheckValue & intNext.ToString("0000")
                End If
                Dim myFileInfo As New System.IO.FileInfo(strNewFilePath)
                If myFileInfo.Exists = False Then : Exit For
                End If
            Next
            'Dieser Fehler dürfte nie auftreten:
            If intNext > 9999 Then : Return String.Empty
            End If
            ' Only counters 1 to 9999 reach this point, because larger values returned an empty
            ' string just above.
            If Not String.IsNullOrEmpty(Ext) Then
                GetNewFileNameInDir = CheckValue & intNext.ToString("0000") & "." & Ext
            Else
                GetNewFileNameInDir = CheckValue & intNext.ToString("0000")
            End If
        Catch excpt As Exception
            ' Errors such as an invalid Dir are recorded but not shown, and an empty string is
            ' returned.
            _LastExcpt = excpt
            GetNewFileNameInDir = String.Empty
        End Try
    End Function

    Private Function pvtWriteData(ByVal FileName As String, ByVal MS As MemoryStream) As Boolean
        _LastExcpt = Nothing
        Dim FS As FileStream = Nothing
        Dim blnAbort As Boolean
        Try
            pvtWriteData = True
            Dim fi As New System.IO.FileInfo(FileName)
            ' Missing parent folders are created first so that the FileStream can open the file.
            If fi.Directory.Exists = False Then : fi.Directory.Create()
            End If
            ' FileMode.Create truncates an existing file or creates a new one.
            FS = New FileStream(FileName, FileMode.Create)
            ' An upper bound of 32767 gives a 32768-byte buffer.
            Dim Buffer(32767) As Byte
            Dim intBytesRead As Integer = 0
            Dim intBytesLenght As Integer = CInt(MS.Length)
            Dim intBytesWrote As Integer = 0
            ' The stream is rewound, so its whole content is written whatever position the caller
            ' left it at.
            MS.Position = 0
            ' The loop stops at the first read shorter than the buffer: 70000 bytes are written as
            ' 32768, 32768 and 4464, while exactly 65536 bytes end with a final read of 0 that
            ' writes nothing.
            Do
                intBytesRead = MS.Read(Buffer, 0, Buffer.Length)
                FS.Write(Buffer, 0, intBytesRead)
                intBytesWrote = intBytesWrote + intBytesRead
            Loop Until (intBytesRead < Buffer.Length) Or blnAbort
        Catch excpt As Exception
            _LastExcpt = excpt
            If _ShowErrMsg Then
                Dim strExcptMsg As String = "Beim Versuch, Daten in die Datei" & vbCrLf & vbCrLf _
                    & """" & FileName & """" & vbCrLf & vbCrLf _
                    & "zu schreiben trat der nachfolgend aufgeführte Fehler auf." & vbCrLf & "Die Daten wurden nicht geschrieben!"
                ShowError(Me.Owner, "Fehler Datenzugriff", strExcptMsg, "QuavitoSaveData.pvtWriteData: ", excpt, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.ErrorSymbol)
            End If
            Return False
        Finally
            ' The file stream is closed and disposed on both the success and the failure path,
            ' releasing the file handle before the result is returned.
            If FS IsNot Nothing Then
                Try : FS.Close()
                Finally
                    Try : FS.Dispose()
                    Catch : End Try
                End Try
            End If
            Try
            Catch : End Try
        End Try
    End Function

    ''' <summary>
    ''' DirectoryInfo.Create also builds missing parent folders. Returns True when the directory
    ''' exists afterwards; on failure it records the exception, optionally shows it, and returns
    ''' False, which the DirExt constructors use to keep the base directory.
    ''' </summary>
    Private Function pvtMakeDir(ByVal DirExt As String) As Boolean
        _LastExcpt = Nothing
        Try
            pvtMakeDir = True
            Dim myDirInfo As New DirectoryInfo(DirExt)
            If myDirInfo.Exists = False Then : myDirInfo.Create()
            End If
        Catch excpt As Exception
            _LastExcpt = excpt
            If _ShowErrMsg Then
                Dim strExcptMsg As String = "Beim Versuch, das Verzeichnis" & vbCrLf & vbCrLf _
                    & """" & DirExt & """" & vbCrLf & vbCrLf _
                    & "zu erstellen trat der nachfolgend aufgeführte Fehler auf." & vbCrLf & "Das Verzeichnis wurde nicht erstellt!"
                ShowError(Me.Owner, "Fehler Datenzugriff", strExcptMsg, "QuavitoSaveData.pvtMakeDir: ", excpt, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.ErrorSymbol)
            End If
            Return False
        End Try
    End Function

End Class
