' Wraps an open-file dialog, a save-file dialog and a folder browser behind one set of properties,
' so a screen configures them once and picks which one appears through DisplayMode. Most setters
' copy the value into both file dialogs, while getters read back from the open-file dialog only.
' The two file dialogs therefore stay in step as long as they are changed only through this
' control. Folder-only settings go to the folder browser alone, and InitialDirectory feeds all
' three. ShowDialog and the FileName and FileNames getters all branch on the same mode, so set the
' mode before showing the dialog and leave it unchanged until the results are read.
Imports System.Windows.Forms

Public Class ucFileFolderDlg

    ''' <summary>
    ''' Each alias member shares the numeric value of one of the three base modes, so a Select Case
    ''' on BrowseFolder also matches OpenFolder, Ordner_auswählen and the other folder names. Adding
    ''' a real fourth mode needs a new distinct value and new branches in FileName, FileNames and
    ''' ShowDialog.
    ''' </summary>
    Public Enum QuavitoFileFolderDlgMode
        OpenFile = 0
        SaveFile = 1
        BrowseFolder = 2
        ' The other names the screens give the modes.
        GetFile = OpenFile
        fodFileDirectories = OpenFile
        QuavitoCciFileFolderFileModusOpen = OpenFile
        OpenFolder = BrowseFolder
        fodFolderDirectories = BrowseFolder
        Ordner_auswählen = BrowseFolder
        QuavitoCciFileFolderFolderModus = BrowseFolder
    End Enum

    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Never initialised, so it starts at 0, which is OpenFile, until DisplayMode is set.
    ''' </summary>
    Private _DisplMode As QuavitoFileFolderDlgMode
    ''' <summary>
    ''' All three dialogs are created with the control and kept for its lifetime, so their settings
    ''' and the last chosen file or folder carry over between calls to ShowDialog.
    ''' </summary>
    Private WithEvents _FleOpnDlg As New OpenFileDialog
    Private WithEvents _FleSveDlg As New SaveFileDialog
    Private WithEvents _FolderDlg As New FolderBrowserDialog

    ''' <summary>
    ''' The getter reads only the open-file dialog, and the setter writes both file dialogs so they
    ''' stay equal; the same pattern holds for the other shared file settings below.
    ''' </summary>
    Public Property AddExtention As Boolean
        Get
            Return _FleOpnDlg.AddExtension
        End Get
        Set(ByVal value As Boolean)
            _FleOpnDlg.AddExtension = value
            _FleSveDlg.AddExtension = value
        End Set
    End Property

    Public Property CheckFileExists As Boolean
        Get
            Return _FleOpnDlg.CheckFileExists
        End Get
        Set(ByVal value As Boolean)
            _FleOpnDlg.CheckFileExists = value
            _FleSveDlg.CheckFileExists = value
        End Set
    End Property

    Public Property CheckPathExists As Boolean
        Get
            Return _FleOpnDlg.CheckPathExists
        End Get
        Set(ByVal value As Boolean)
            _FleOpnDlg.CheckPathExists = value
            _FleSveDlg.CheckPathExists = value
        End Set
    End Property

    Public Property DefaultExt As String
        Get
            Return _FleOpnDlg.DefaultExt
        End Get
        Set(ByVal value As String)
            ' Nothing or empty clears the extension on both dialogs; any other value is trimmed,
            ' so " txt " becomes "txt".
            If String.IsNullOrEmpty(value) = True Then
                _FleOpnDlg.DefaultExt = String.Empty
                _FleSveDlg.DefaultExt = String.Empty
            Else
                _FleOpnDlg.DefaultExt = value.Trim
                _FleSveDlg.DefaultExt = value.Trim
            End If
        End Set
    End Property

    Public Property Description As String
        Get
            Return _FolderDlg.Description
        End Get
        Set(ByVal value As String)
            ' A whitespace-only value is not empty here, so it is trimmed to an empty description
            ' instead of receiving the default text.
            If String.IsNullOrEmpty(value) = True Then
                _FolderDlg.Description = "Ordner auswählen"
            Else
                _FolderDlg.Description = (String.Empty & value).Trim
            End If
        End Set
    End Property

    Public Property DialogTitle As String
        Get
            Return _FleOpnDlg.Title
        End Get
        Set(ByVal value As String)
            ' Each file dialog gets its own fallback title, but an explicit title is used for
            ' both, so a given title also replaces the save-specific default.
            If String.IsNullOrEmpty(value) = True Then
                _FleOpnDlg.Title = "Datei öffnen"
                _FleSveDlg.Title = "Datei speichern"
            Else
                _FleOpnDlg.Title = (String.Empty & value).Trim
                _FleSveDlg.Title = (String.Empty & value).Trim
            End If
        End Set
    End Property

    Public Property DisplayMode As QuavitoFileFolderDlgMode
        Get
            Return _DisplMode
        End Get
        Set(ByVal value As QuavitoFileFolderDlgMode)
            _DisplMode = value
        End Set
    End Property

    Public Property FileName As String
        Get
            ' Returns the name chosen in the dialog that matches the current mode; folder mode has
            ' no file, so the chosen folder must be read from SelectedPath instead.
            Select Case _DisplMode
                Case QuavitoFileFolderDlgMode.BrowseFolder
                    Return String.Empty
                Case QuavitoFileFolderDlgMode.OpenFile
                    Return _FleOpnDlg.FileName
                Case QuavitoFileFolderDlgMode.SaveFile
                    Return _FleSveDlg.FileName
                Case Else
                    Return String.Empty
            End Select
        End Get
        Set(ByVal value As String)
            ' Writes both file dialogs regardless of mode, so a preset name appears in whichever
            ' file dialog is shown next.
            _FleOpnDlg.FileName = value
            _FleSveDlg.FileName = value
        End Set
    End Property

    Public ReadOnly Property FileNames As String()
        Get
            Select Case _DisplMode
                Case QuavitoFileFolderDlgMode.BrowseFolder
                    ' New String(-1) {} is a zero-length array, so callers can loop over the
                    ' result in folder mode without a null check.
                    Return New String(-1) {}
                Case QuavitoFileFolderDlgMode.OpenFile
                    Return _FleOpnDlg.FileNames
                Case QuavitoFileFolderDlgMode.SaveFile
                    Return _FleSveDlg.FileNames
                Case Else
                    Return New String(-1) {}
            End Select
        End Get
    End Property

    Public Property Filter As String
        Get
            Return _FleOpnDlg.Filter
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim. A
            ' non-empty filter must use the Description|Pattern pair form, otherwise the file
            ' dialog throws ArgumentException, which passes to the caller.
            _FleOpnDlg.Filter = (String.Empty & value).Trim
            _FleSveDlg.Filter = (String.Empty & value).Trim
        End Set
    End Property

    Public Property FilterIndex As Integer
        Get
            Return _FleOpnDlg.FilterIndex
        End Get
        Set(ByVal value As Integer)
            ' FileDialog counts FilterIndex from 1, so 1 selects the first Description|Pattern
            ' pair of Filter.
            _FleOpnDlg.FilterIndex = value
            _FleSveDlg.FilterIndex = value
        End Set
    End Property

    Public Property InitialDirectory As String
        Get
            Return _FleOpnDlg.InitialDirectory
        End Get
        Set(ByVal value As String)
            ' The same folder goes to both file dialogs and becomes the folder browser's
            ' SelectedPath. Setting SelectedPath afterwards therefore overrides it for folder mode
            ' only. Empty, non-existent and malformed paths all fall back to the desktop.
            If String.IsNullOrEmpty(value) = True Then
                _FleOpnDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                _FleSveDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                _FolderDlg.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Else
                Try
                    ' The DirectoryInfo constructor can throw for a malformed path; that case
                    ' lands in the Catch below and also falls back to the desktop.
                    If New System.IO.DirectoryInfo(value).Exists = True Then
                        _FleOpnDlg.InitialDirectory = value
                        _FleSveDlg.InitialDirectory = value
                        _FolderDlg.SelectedPath = value
                    Else
                        _FleOpnDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                        _FleSveDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                        _FolderDlg.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                    End If
                Catch ex As Exception   ' wrong Syntax
                    _FleOpnDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                    _FleSveDlg.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                    _FolderDlg.SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                End Try
            End If
        End Set
    End Property

    Public Property MultiSelect As Boolean
        Get
            Return _FleOpnDlg.Multiselect
        End Get
        Set(ByVal value As Boolean)
            ' Multiselect exists only on the open-file dialog, so this setting and the read-only
            ' settings below have no effect in save or folder mode.
            _FleOpnDlg.Multiselect = value
        End Set
    End Property

    Public Property ReadOnlyChecked As Boolean
        Get
            Return _FleOpnDlg.ReadOnlyChecked
        End Get
        Set(ByVal value As Boolean)
            _FleOpnDlg.ReadOnlyChecked = value
        End Set
    End Property

    ''' <summary>
    ''' Restores each dialog's own defaults, discarding values given through this control's setters,
    ''' including the fallback titles and the desktop folder; DisplayMode is not touched.
    ''' </summary>
    Public Sub Reset()
        _FleOpnDlg.Reset()
        _FleSveDlg.Reset()
        _FolderDlg.Reset()
    End Sub

    Public Property RootFolder As Environment.SpecialFolder
        Get
            Return _FolderDlg.RootFolder
        End Get
        Set(ByVal value As Environment.SpecialFolder)
            _FolderDlg.RootFolder = value
        End Set
    End Property

    Public Property SelectedPath As String
        Get
            Return _FolderDlg.SelectedPath
        End Get
        Set(ByVal value As String)
            ' Only trims the path and does not check that it exists, unlike InitialDirectory.
            _FolderDlg.SelectedPath = (String.Empty & value).Trim
        End Set
    End Property

    Public Property ShowHelp As Boolean
        Get
            Return _FleOpnDlg.ShowHelp
        End Get
        Set(ByVal value As Boolean)
            _FleOpnDlg.ShowHelp = value
            _FleSveDlg.ShowHelp = value
        End Set
    End Property

    Public Property ShowNewFolderButton As Boolean
        Get
            Return _FolderDlg.ShowNewFolderButton
        End Get
        Set(ByVal value As Boolean)
            _FolderDlg.ShowNewFolderButton = value
        End Set
    End Property

    Public Property ShowReadOnly As Boolean
        Get
            Return _FleOpnDlg.ShowReadOnly
        End Get
        Set(ByVal value As Boolean)
            _FleOpnDlg.ShowReadOnly = value
        End Set
    End Property

    Public Property ValidateNames As Boolean
        Get
            Return _FleOpnDlg.ValidateNames
        End Get
        Set(ByVal value As Boolean)
            _FleOpnDlg.ValidateNames = value
            _FleSveDlg.ValidateNames = value
        End Set
    End Property

    ''' <summary>
    ''' Shows only the dialog for the current mode, with the parent control as owner window. After
    ''' the user confirms, FileName, FileNames or SelectedPath hold the choice.
    ''' </summary>
    Public Function ShowDialog() As DialogResult
        Select Case _DisplMode
            Case QuavitoFileFolderDlgMode.BrowseFolder
                Return _FolderDlg.ShowDialog(Me.Parent)
            Case QuavitoFileFolderDlgMode.OpenFile
                Return _FleOpnDlg.ShowDialog(Me.Parent)
            Case QuavitoFileFolderDlgMode.SaveFile
                Return _FleSveDlg.ShowDialog(Me.Parent)
        End Select
    End Function

End Class
