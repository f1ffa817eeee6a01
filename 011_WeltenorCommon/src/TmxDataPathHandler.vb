' Builds file paths of the form base\client\year\[type\]id+extension, and checks, reads and writes
' those files, plus randomly named files in a temp subfolder. Base path, client, year and
' extension are normalized by property setters and held on the instance; the overloads that take a
' client and year overwrite those settings before the name is built. Read and write requests go
' through GetFileName and then the private helpers, which retry opening the file for up to five
' seconds. Most failures are caught rather than thrown: the exception is kept for HasException and
' LastException, the method returns an empty or False result, and an error box is shown when
' ShowErrMsg is set.
Imports System.IO

Public Class TmxDataPathHandler
  ''' <summary>
  ''' A base path starting with this token, matched case-insensitively, has it replaced by the
  ''' application's base directory in GetValidatedDir.
  ''' </summary>
  Private Const cAPPPATHTOKEN As String = "[$$App$$]\"
  ''' <summary>
  ''' Used both as the fallback ClientID and as the name of the temp subfolder.
  ''' </summary>
  Private Const cCLIENTBASE As String = "TmxCommon"

  Private _BasePath As String = String.Empty
  Private _ClientID As String = cCLIENTBASE
  ''' <summary>
  ''' Defaults to the current year at construction; only values assigned through WorkYear are
  ''' range-checked.
  ''' </summary>
  Private _Year As Integer = Now.Year
  Private _Extension As String = ".pdf"
  Private _DirOfTmp As String = Path.GetTempPath
  Private _ShowErrMsg As Boolean = False
  Private _Owner As System.Windows.Forms.IWin32Window
  ''' <summary>
  ''' Cleared at the start of each operation, so it only ever describes the most recent call.
  ''' </summary>
  Private _LastExcpt As Exception

  Sub New()
    If _DirOfTmp.EndsWith(Path.DirectorySeparatorChar) Then _DirOfTmp &= Path.DirectorySeparatorChar
    ' The temp folder becomes the system temp path plus TmxCommon, the same for every instance
    ' whatever its ClientID.
    _DirOfTmp &= cCLIENTBASE & Path.DirectorySeparatorChar
  End Sub

  Sub New(ByVal xBasePath As String, _
          ByVal xExtension As String)
    ' call the constructor without param to set default values and preset directory name for OutputFiles
    MyClass.New()


    Me.BasePath = xBasePath
    Me.Extension = xExtension
  End Sub

  Sub New(ByVal xBaseDir As String, _
          ByVal xExtension As String, _
          ByVal xClientID As String, _
          ByVal xWrkYear As Integer)
    ' call the constructor without param to set default values and preset directory name for OutputFiles
    MyClass.New()


    ' The setters normalize these values: a blank client becomes TmxCommon and a year outside
    ' 2000–2099 becomes the current year.
    Me.ClientID = xClientID
    Me.WorkYear = xWrkYear
    Me.Extension = xExtension
    Me.BasePath = xBaseDir

  End Sub

  Sub New(ByVal ShowErrors As Boolean)
    ' call the constructor without param to set default values and preset directory name for OutputFiles
    MyClass.New()

    Me.ShowErrMsg = ShowErrors
  End Sub

  Sub New(ByVal xBasePath As String, _
          ByVal xExtension As String, _
          ByVal ShowErrors As Boolean)
    ' call the constructor without param to set default values and preset directory name for OutputFiles
    MyClass.New()

    ' ShowErrMsg is set before BasePath so that a failure inside GetValidatedDir can already be
    ' shown in a message box.
    Me.ShowErrMsg = ShowErrors

    Me.BasePath = xBasePath
    Me.Extension = xExtension
  End Sub

  Sub New(ByVal xBaseDir As String, _
          ByVal xExtension As String, _
          ByVal xClientID As String, _
          ByVal xWrkYear As Integer, _
          ByVal ShowErrors As Boolean)
    ' call the constructor without param to set default values and preset directory name for OutputFiles
    MyClass.New()

    ' Same order as above: error display is enabled before the base path is validated.
    Me.ShowErrMsg = ShowErrors

    Me.ClientID = xClientID
    Me.WorkYear = xWrkYear
    Me.Extension = xExtension
    Me.BasePath = xBaseDir

  End Sub

  ''' <summary>
  ''' Gibt an, ob beim letzten Zugriff ein Fehler (Exception) aufgetreten ist.
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property HasException() As Boolean
    Get
      ' True only if the latest operation failed, because each operation clears the stored
      ' exception when it starts.
      Return (_LastExcpt IsNot Nothing)
    End Get
  End Property

  ''' <summary>
  ''' Fehlerinformationen des letzten Zugriffs
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ReadOnly Property LastException() As Exception
    Get
      Return _LastExcpt
    End Get
  End Property

  Property ShowErrMsg() As Boolean
    Get
      Return _ShowErrMsg
    End Get
    Set(ByVal value As Boolean)
      _ShowErrMsg = value
    End Set
  End Property

  Property ClientID() As String
    Get
      Return _ClientID
    End Get
    Set(ByVal value As String)
      _ClientID = (String.Empty & value).Trim
      ' Nothing or blank input falls back to TmxCommon; " C1 " is stored as "C1".
      If _ClientID.Length = 0 Then _ClientID = cCLIENTBASE
    End Set
  End Property

  ''' <summary>
  ''' Parent for Form based error display
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Property Owner() As System.Windows.Forms.IWin32Window
    Get
      ' Passed as the parent window to every error box; it may be Nothing.
      Return _Owner
    End Get
    Set(ByVal value As System.Windows.Forms.IWin32Window)
      _Owner = value
    End Set
  End Property

  Property WorkYear() As Integer
    Get
      Return _Year
    End Get
    Set(ByVal value As Integer)
      ' For example, 1999 or 2100 is replaced by the current year, while 2031 is kept.
      If value < 2000 Or value > 2099 Then _Year = Now.Year Else _Year = value
    End Set
  End Property

  Property BasePath() As String
    Get
      Return _BasePath
    End Get
    Set(ByVal value As String)
      ' Stored in normalized form with a trailing separator; if validation fails, the base path
      ' becomes an empty string.
      _BasePath = GetValidatedDir(value)
    End Set
  End Property

  Property Extension() As String
    Get
      Return _Extension
    End Get
    Set(ByVal value As String)
      ' Only trimmed, so the caller must include the dot: "pdf" would give names like
      ' "0000000042pdf". A blank value falls back to ".pdf".
      _Extension = (String.Empty & value).Trim
      If _Extension.Length = 0 Then _Extension = ".pdf"
    End Set
  End Property

  Function GetFileName(ByVal DataID As Integer, ByVal DataType As String) As String
    Dim result As String
    Dim FNameRet As String

    'Init
    Me._LastExcpt = Nothing

    Try
      ' Example: BasePath "C:\Data\", ClientID "C1", year 2031, DataType "Inv" and DataID 42 give
      ' "C:\Data\C1\2031\Inv\0000000042.pdf". The segments after the base path are joined with a
      ' literal backslash.
      result = _BasePath & ClientID & "\" & _Year.ToString("0000") & "\"
      ' DataType is optional; a blank or Nothing value adds no folder level.
      If (String.Empty & DataType).Trim.Length > 0 Then result &= DataType.Trim & "\"
      ' The ID is zero-padded to ten digits, so 42 becomes "0000000042".
      FNameRet = DataID.ToString("0000000000") & _Extension
      result &= FNameRet

      Return result

    Catch ex As Exception
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, einen Dateinamen zu erstellten" & vbNewLine & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Der Vorgang wurde abgebrochen!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenverarbeitung", msg, "TmxDataPathHandler.GetFileName: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      ' Callers get an empty string on error; the exception is available through LastException.
      Return String.Empty
    End Try

  End Function

  ''' <summary>
  ''' Writes the client and year into the instance settings (normalized by their setters), so later
  ''' calls without these arguments keep using them.
  ''' </summary>
  Function GetFileName(ByVal ClntID As String, ByVal Year As Integer, ByVal DataID As Integer, ByVal DataType As String) As String
    ClientID = ClntID
    WorkYear = Year
    Return GetFileName(DataID, DataType)
  End Function

  ''' <summary>
  ''' Builds the name, then reports whether that file exists; the result is False on any error.
  ''' </summary>
  Function ExistsFile(ByVal DataID As Integer, ByVal DataType As String) As Boolean
    Dim result As Boolean
    Dim FName As String = String.Empty

    'Init
    Me._LastExcpt = Nothing

    Try
      ' GetFileName clears and sets the stored exception itself; if it returns an empty name, the
      ' FileInfo constructor throws and the catch below reports False.
      FName = GetFileName(DataID, DataType)

      Dim FInfo As New FileInfo(FName)
      result = FInfo.Exists

    Catch ex As Exception
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, die  Datei" & vbNewLine & vbNewLine & _
                """" & FName & """" & vbNewLine & vbNewLine & "zu überprüfen " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Überprüfung wurde abgebrochen!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenzugriff", msg, "TmxDataPathHandler.ExistsFile [1]: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      result = False

    End Try

    Return result
  End Function

  ''' <summary>
  ''' Same as the overload above, but it goes through the GetFileName overload that stores the
  ''' client and year.
  ''' </summary>
  Function ExistsFile(ByVal ClntID As String, ByVal Year As Integer, ByVal DataID As Integer, ByVal DataType As String) As Boolean
    Dim result As Boolean
    Dim FName As String = String.Empty

    'Init
    Me._LastExcpt = Nothing

    Try
      FName = GetFileName(ClntID, Year, DataID, DataType)

      Dim FInfo As New FileInfo(FName)
      result = FInfo.Exists

    Catch ex As Exception
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, die  Datei" & vbNewLine & vbNewLine & _
                """" & FName & """" & vbNewLine & vbNewLine & "zu überprüfen " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Überprüfung wurde abgebrochen!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenzugriff", msg, "TmxDataPathHandler.ExistsFile [2]: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      result = False

    End Try

    Return result
  End Function

  ''' <summary>
  ''' IsOk tells success apart from empty content: a missing file returns an empty array with IsOk
  ''' False and no stored exception.
  ''' </summary>
  Function ReadExistingFile(ByVal DataID As Integer, ByVal DataType As String, ByRef IsOk As Boolean) As Byte()
    Dim FName As String = String.Empty

    'Init
    Me._LastExcpt = Nothing

    Try
      FName = GetFileName(DataID, DataType)
      Return pvtReadExistingFile(FName, IsOk)

    Catch ex As Exception
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, Daten aus der Datei" & vbNewLine & vbNewLine & _
                """" & FName & """" & vbNewLine & vbNewLine & "zu lesen " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Daten wurden nicht gelesen!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenzugriff", msg, "TmxDataPathHandler.ReadExistingFile [1]: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      ' pvtReadExistingFile catches its own errors, so this branch handles only failures outside
      ' it.
      Return New Byte() {}

    End Try
  End Function

  Function ReadExistingFile(ByVal ClntID As String, ByVal Year As Integer, ByVal DataID As Integer, ByVal DataType As String, ByRef IsOk As Boolean) As Byte()
    Dim FName As String = String.Empty

    'Init
    Me._LastExcpt = Nothing

    Try
      FName = GetFileName(ClntID, Year, DataID, DataType)
      Return pvtReadExistingFile(FName, IsOk)

    Catch ex As Exception
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, Daten aus der Datei" & vbNewLine & vbNewLine & _
                """" & FName & """" & vbNewLine & vbNewLine & "zu lesen " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Daten wurden nicht gelesen!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenzugriff", msg, "TmxDataPathHandler.ReadExistingFile [2]: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      Return New Byte() {}

    End Try
  End Function

  ''' <summary>
  ''' Every WriteFile overload resolves a path and hands it to pvtWriteFile, which creates missing
  ''' folders and overwrites an existing file.
  ''' </summary>
  Function WriteFile(ByVal Data() As Byte, ByVal DataID As Integer, ByVal DataType As String) As Boolean
    Return pvtWriteFile(GetFileName(DataID, DataType), Data)
  End Function

  Function WriteFile(ByVal Data As MemoryStream, ByVal DataID As Integer, ByVal DataType As String) As Boolean
    Return pvtWriteFile(GetFileName(DataID, DataType), Data)
  End Function

  Function WriteFile(ByVal Data() As Byte, ByVal ClntID As String, ByVal Year As Integer, ByVal DataID As Integer, ByVal DataType As String) As Boolean
    Return pvtWriteFile(GetFileName(ClntID, Year, DataID, DataType), Data)
  End Function

  Function WriteFile(ByVal Data As MemoryStream, ByVal ClntID As String, ByVal Year As Integer, ByVal DataID As Integer, ByVal DataType As String) As Boolean
    Return pvtWriteFile(GetFileName(ClntID, Year, DataID, DataType), Data)
  End Function

  ''' <summary>
  ''' The given path is used as it is; base path, client, year and extension rules do not apply.
  ''' </summary>
  Function WriteFile(ByVal Data() As Byte, ByVal FileName As String) As Boolean
    Return pvtWriteFile(FileName, Data)
  End Function

  ''' <summary>
  ''' With Extension "txt" or ".txt", FileName becomes the temp folder plus a random name plus
  ''' ".txt"; a null or empty extension gives ".tmp". The random name already contains a dot, so the
  ''' final name has two. FileName is ByRef so the caller learns the path that was written.
  ''' </summary>
  Function WriteTempFile(ByVal Data() As Byte, ByRef FileName As String, ByVal Extension As String) As Boolean
    If Not String.IsNullOrEmpty(Extension) Then
      If Extension.StartsWith(".") Then
        FileName = _DirOfTmp & Path.GetRandomFileName & Extension
      Else
        FileName = _DirOfTmp & Path.GetRandomFileName & "." & Extension
      End If
    Else
      FileName = _DirOfTmp & Path.GetRandomFileName & ".tmp"
    End If
    Return pvtWriteFile(FileName, Data)
  End Function

  ''' <summary>
  ''' Deletes every file in the temp folder and then the folder itself. DirectoryInfo.Delete without
  ''' arguments removes only an empty folder, so a leftover subfolder makes this return False. The
  ''' first file that cannot be deleted stops the loop.
  ''' </summary>
  Function DeleteTempFiles() As Boolean
    Dim result As Boolean

    'Init
    Me._LastExcpt = Nothing

    Try
      Dim DirInfo As New DirectoryInfo(_DirOfTmp)
      If DirInfo.Exists Then
        For Each FInfo As FileInfo In DirInfo.GetFiles
          FInfo.Delete()
        Next
      End If
      DirInfo.Delete()
      result = True
    Catch ex As Exception
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, temporäre Dateien aus dem Verzeichnis" & vbNewLine & vbNewLine & _
                """" & _DirOfTmp & """" & vbNewLine & vbNewLine & "zu löschen " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Daten wurden nicht oder nicht vollständig gelöscht!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenzugriff", msg, "TmxDataPathHandler.DeleteTempFiles: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      result = False
    End Try

    Return result
  End Function

  ''' <summary>
  ''' liest  Daten aus einer Datei
  ''' </summary>
  ''' <param name="FileName">Kompletter Pfad- und Dateiname</param>
  ''' <param name="IsOk">Lesezugriff erfolgreich (true)</param>
  ''' <returns>Bytearr mit den Daten aus der Datei</returns>
  ''' <remarks>
  ''' Bei Fehlern liegt FileName (leer) in Form einer ByteArray 0 (LEN=0) zurück.
  ''' Der Property IsOk gibt true (Ok) zurück, wenn die Daten erfolgreich gelesen wurde
  ''' Im Fehlefall liegt der Fehlercode der Exception in LastException und wird,
  ''' wenn die Property ShowErrMsg vor dem Aufruf der Funktion auf true gesetzt wurde,
  ''' als Message-Box dargestellt.
  ''' </remarks>
  <System.Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
  Private Function pvtReadExistingFile(ByVal FileName As String, ByRef IsOk As Boolean) As Byte()
    Dim StrmR As FileStream = Nothing
    Dim StrmW As MemoryStream = Nothing
    Dim resRet() As Byte = New Byte() {}

    'Init
    Me._LastExcpt = Nothing

    Try
      IsOk = True
      ' A missing file returns at once with IsOk False, before any retry.
      If Not (New FileInfo(FileName).Exists) Then
        IsOk = False
        resRet = New Byte() {}
        Return resRet
      End If

      'Warten
      Dim StartCount As DateTime = Now
      ' Retries the open until it succeeds or 5000 ms have passed, sleeping 2–99 ms after each
      ' failure; for example, a file briefly held open by another process is read once it is
      ' released.
      Do
        Try
          StrmR = New FileStream(FileName, FileMode.Open)
        Catch ex As Exception
          StrmR = Nothing
          System.Threading.Thread.Sleep(GetRandomTime)
        End Try
      Loop While Not (StrmR IsNot Nothing Or Now.Subtract(StartCount).TotalMilliseconds > 5000)

      If StrmR IsNot Nothing Then
        ' The upper bound 32767 gives a buffer of 32768 bytes.
        Dim Buffer(32767) As Byte
        Dim BytesRead As Integer = 0
        StrmW = New MemoryStream
        'Lesen
        Do
          BytesRead = StrmR.Read(Buffer, 0, Buffer.Length)
          StrmW.Write(Buffer, 0, BytesRead)
        Loop While BytesRead >= Buffer.Length
        resRet = StrmW.ToArray
      End If

    Catch ex As Exception
      resRet = New Byte() {}
      IsOk = False
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, Daten aus der Datei" & vbNewLine & vbNewLine & _
                """" & FileName & """" & vbNewLine & vbNewLine & "zu lesen " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Daten wurden nicht gelesen!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenzugriff", msg, "TmxDataPathHandler.pvtReadExistingFile: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
    Finally
      ' Both streams are released on the success path and the error path alike.
      If StrmR IsNot Nothing Then
        Try
          StrmR.Dispose()
        Finally
          Try
            StrmR.Close()
          Catch ex As Exception

          End Try
        End Try
      End If
      If StrmW IsNot Nothing Then
        Try
          StrmW.Dispose()
        Finally
          Try
            StrmW.Close()
          Catch ex As Exception

          End Try
        End Try
      End If
    End Try

    Return resRet
  End Function

  <System.Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
  Private Function pvtWriteFile(ByVal FileName As String, ByVal Data() As Byte) As Boolean
    Dim result As Boolean

    'Init
    Me._LastExcpt = Nothing

    Try
      result = pvtWriteFile(FileName, New MemoryStream(Data))
    Catch ex As Exception
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, Daten in die Datei" & vbNewLine & vbNewLine & _
                """" & FileName & """" & vbNewLine & vbNewLine & "zu schreiben " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Daten wurden nicht geschrieben!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenzugriff (Vorbereitung)", msg, "TmxDataPathHandler.pvtWriteFile [1]: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      result = False
    End Try

    Return result
  End Function

  <System.Runtime.CompilerServices.MethodImpl(Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
  Private Function pvtWriteFile(ByVal Filename As String, ByVal MS As MemoryStream) As Boolean
    Dim StrmW As FileStream = Nothing
    Dim result As Boolean

    'Init
    Me._LastExcpt = Nothing

    Try
      result = True
      Dim FInfo As New FileInfo(Filename)
      If Not FInfo.Exists Then
        ' DirectoryInfo.Create also creates any missing parent folders, so a new client, year or
        ' type folder needs no extra setup.
        If Not FInfo.Directory.Exists Then FInfo.Directory.Create()
      End If

      'Warten
      Dim StartCount As DateTime = Now
      Do
        Try
          ' FileMode.Create truncates an existing file, so the new data fully replaces the old
          ' content.
          StrmW = New FileStream(Filename, FileMode.Create)
        Catch ex As Exception
          StrmW = Nothing
          System.Threading.Thread.Sleep(GetRandomTime)
        End Try
      Loop While Not (StrmW IsNot Nothing Or Now.Subtract(StartCount).TotalMilliseconds > 5000)

      If StrmW IsNot Nothing Then
        Dim Buffer(32767) As Byte
        Dim BytesRead As Integer = 0
        'Schreiben
        MS.Position = 0
        Do
          BytesRead = MS.Read(Buffer, 0, Buffer.Length)
          StrmW.Write(Buffer, 0, BytesRead)
        Loop While BytesRead >= Buffer.Length
        StrmW.Flush()
      End If

    Catch ex As Exception
      Me._LastExcpt = ex
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, Daten in die Datei" & vbNewLine & vbNewLine & _
                """" & Filename & """" & vbNewLine & vbNewLine & "zu schreiben " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Daten wurden nicht geschrieben!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenzugriff", msg, "TmxDataPathHandler.pvtWriteFile [2]: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      result = False
    Finally
      If StrmW IsNot Nothing Then
        Try
          StrmW.Dispose()
        Finally
          Try
            StrmW.Close()
          Catch ex As Exception

          End Try
        End Try
      End If
    End Try

    Return result
  End Function

  Private Function GetRandomTime() As Integer
    ' The upper bound of Next is exclusive, so the result is 2 to 99 milliseconds.
    Return New Random().Next(2, 100)
  End Function

  ''' <summary>
  ''' Returns the normalized directory string; it does not check for or create the directory. For
  ''' Nothing input, Trim throws and the catch returns an empty string without storing the
  ''' exception.
  ''' </summary>
  Private Function GetValidatedDir(ByVal Data As String) As String
    Dim DirSep As String
    Dim result As String

    'Init
    Me._LastExcpt = Nothing

    Try
      DirSep = Path.DirectorySeparatorChar
      Data = Data.Trim
      result = String.Empty
      ' The separator is added first, so the checks below see it. Blank input becomes a lone
      ' separator of length 1 and falls back to the common application data folder, while "D"
      ' becomes "D\" and is kept. "[$$App$$]\Out" becomes the application base directory followed
      ' by "Out\".
      If Not Data.EndsWith(DirSep) Then Data &= DirSep

      'Verzeichnis existiert -> wenn nicht, wird es von der DLL erstellt
      If Data.ToLower.StartsWith(cAPPPATHTOKEN.ToLower) Then
        'append de current Application Base Directory
        result = AppDomain.CurrentDomain.BaseDirectory & Data.Substring(cAPPPATHTOKEN.Length, Data.Length - cAPPPATHTOKEN.Length)
      Else
        'Default
        If Data.Length < 2 Then
          'Alte Konfig kann noch ein Minimun-Directory (nur ein char) enthalten
          'Was soll damit geschehen? -> Alles auf Default-Basis umstellen
          Data = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
          ' The trailing separator is added to the special-folder path as well.
          If Not Data.EndsWith(DirSep) Then Data &= DirSep
        End If
        result = Data
      End If

      Return result

    Catch ex As Exception
      If _ShowErrMsg = True Then
        Dim msg As String = "Beim Versuch, den Verzeichnisnamen" & vbNewLine & vbNewLine & _
                """" & Data & """" & vbNewLine & vbNewLine & "zu überprüfen " & _
                            "trat der nachfolgend aufgeführte Fehler auf." & vbNewLine & _
                            "Die Überprüfung wurde nicht abgeschlossen!"
        Gui.QuavitoMsgBox.ShowError(Owner, "Fehler Datenverarbeitung", msg, "TmxDataPathHandler.GetValidatedDir: ", ex, Gui.ucQuavitoMsg.SymbolMode.Error)
      End If
      ' With an empty result, BasePath becomes empty, and GetFileName then builds a relative path
      ' that starts with the client ID.
      Return String.Empty
    End Try

  End Function

End Class
