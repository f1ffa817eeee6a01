Friend Class GblAppSetting
  ''' <summary>
  ''' The leading and trailing backslash let this be appended straight to a special-folder path,
  ''' which has no trailing separator. For example, "C:\ProgramData" becomes
  ''' "C:\ProgramData\Weltenor\Client10\".
  ''' </summary>
  Private Const DATAFILEPATH = "\Weltenor\Client10\"
  Private Const NWDATAFILENAME = "NwSetts.txt"
  Private Const SERVERSFILENAME = "Servers.txt"
  Private Const TMPUPDATEPATH = "TmpUpdate\"

  'colors
  Friend Const COLOR_QuavitoBlue = &HC437A
  Friend Const COLOR_QuavitoGreen = &H8EBD43

  Friend Const SVRINITADRESS = "gateway.example"
  Friend Const SVRINITPORT = 25552

  Public Const cPRIMEBOOKMARKER As String = "!=>"

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  ''' <summary>
  ''' This is the shared data folder for all users; NwSettingsFile and NwServersFile both live
  ''' here.
  ''' </summary>
  Friend Shared ReadOnly Property AppPath As String
    Get
      Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & DATAFILEPATH
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  ''' <summary>
  ''' Same subfolder as AppPath, but under the current user's documents folder.
  ''' </summary>
  Friend Shared ReadOnly Property UsrPath As String
    Get
      Return Environment.GetFolderPath(Environment.SpecialFolder.Personal) & DATAFILEPATH
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  Friend Shared ReadOnly Property UpdatePath As String
    Get
      ' The update folder is a subfolder of AppPath and ends with a backslash.
      Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & DATAFILEPATH & TMPUPDATEPATH
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  Friend Shared ReadOnly Property NwSettingsFile As String
    Get
      Return AppPath & NWDATAFILENAME
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  Friend Shared ReadOnly Property NwServersFile As String
    Get
      Return AppPath & SERVERSFILENAME
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  Friend Shared ReadOnly Property MyVers As String
    Get
      Return "weltenor Progressive Data Client (TPDC), Version: " & My.Application.Info.Version.ToString()
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

  ''' <summary>
  ''' These folder properties return relative paths with a trailing backslash. They form a full
  ''' path only once a base folder ending in a separator is put in front.
  ''' </summary>
  Friend Shared ReadOnly Property PdfAbrDir As String
    Get
      Return "PDF\Abrchng\"
    End Get
  End Property

  Friend Shared ReadOnly Property PdfShiftDir As String
    Get
      Return "PDF\Schichten\"
    End Get
  End Property

  Friend Shared ReadOnly Property PdfCarDir As String
    Get
      Return "PDF\Fahrzeuge\"
    End Get
  End Property

  Friend Shared ReadOnly Property PdfDrvDir As String
    Get
      Return "PDF\Personal\"
    End Get
  End Property


  Friend Shared ReadOnly Property ExptCsvDir As String
    Get
      Return "Export\CSV\"
    End Get
  End Property

  Friend Shared ReadOnly Property ExptInsikaDir As String
    Get
      Return "Export\Insika\"
    End Get
  End Property

  Friend Shared ReadOnly Property ExptKasseDir As String
    Get
      Return "Export\Kasse\"
    End Get
  End Property

  Friend Shared ReadOnly Property ExptLexwDir As String
    Get
      Return "Export\Lexware\"
    End Get
  End Property

  Friend Shared ReadOnly Property LogFileDir As String
    Get
      ' TrimEnd keeps the join to a single backslash. The log folder uses "Client", not the
      ' "Client10" of DATAFILEPATH.
      Return Environment.GetFolderPath(Environment.SpecialFolder.Personal).TrimEnd("\"c) & "\Weltenor\Client\LogFiles\"
    End Get
  End Property

End Class
