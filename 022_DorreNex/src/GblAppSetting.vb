''' <summary>
''' Builds the shared file-system locations and the version text the client uses. AppPath and
''' UsrPath join the all-users or per-user application-data folder with the same relative folder.
''' The settings and server-list file paths are built from AppPath, so both files are shared by
''' every user on the machine. UpdatePath resolves to the same folder as AppPath plus a temporary
''' update subfolder. MyVers adds the running assembly's version number to a fixed product name.
''' </summary>
Friend Class GblAppSetting
#Region "Private Konstanten"
    Private Const DATAFILEPATH As String = "\Weltenor\Client10\"
    Private Const NWDATAFILENAME As String = "NwSetts.txt"
    Private Const SERVERSFILENAME As String = "Servers.txt"
    Private Const TMPUPDATEPATH As String = "TmpUpdate\"
#End Region ' Private Konstanten


#Region "GblAppSetting - Properties"
    '''<summary>Pfad Anwendungsdaten für alle Benutzer</summary>
    Friend Shared ReadOnly Property AppPath() As String
        Get
            ' GetFolderPath returns the folder without a trailing separator, which is why
            ' DATAFILEPATH begins with a backslash. The result ends with a backslash, so
            ' NwSettingsFile and NwServersFile can append a bare file name.
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + DATAFILEPATH
        End Get
    End Property
    '''<summary>Pfad Anwendungsdaten für akt. Benutzer</summary>
    Friend Shared ReadOnly Property UsrPath() As String
        Get
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + DATAFILEPATH
        End Get
    End Property
    Friend Shared ReadOnly Property UpdatePath() As String
        Get
            Return System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\Weltenor\Client10\TmpUpdate\"
        End Get
    End Property
    Friend Shared ReadOnly Property NwSettingsFile() As String
        Get
            Return AppPath + NWDATAFILENAME
        End Get
    End Property
    Friend Shared ReadOnly Property NwServersFile() As String
        Get
            Return AppPath + SERVERSFILENAME
        End Get
    End Property
    Friend Shared ReadOnly Property MyVers() As String
        Get
            Return "Weltenor Progressive Data Client (TPDC), Version: " + _
                 My.Application.Info.Version.ToString
        End Get
    End Property
#End Region ' GblAppSetting - Properties


#Region "GblAppSetting - Methoden"

#End Region ' GblAppSetting - Methoden
End Class
