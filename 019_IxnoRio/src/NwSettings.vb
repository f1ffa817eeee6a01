' Loads and saves the client's network settings from two text files under the common application
' data folder. The settings file holds, by position, the initial server, then the client id, then
' "xs" server lines and "prm_" parameter lines. The server-list file holds entries that
' QuavitoSvrInfo parses. ReadData clears all state and parses the settings file. It then calls
' CheckParams to add default parameters, derives a log file name, and reads the server list.
' WriteData writes the settings back in the order ReadData expects. Read and write failures are
' caught, kept in _LastEx, and reported through the Boolean result, HasException, LastException
' and GetExceptionMsg.
Imports System.IO
Imports System.Text

Imports QuavitoKd.CtrlDtaTransDef01

Friend Class NwSettings
  Private Const cAUTOUPDTE As String = "AutoUpdate"
  Private Const cSHOWTIPOFDAY As String = "ShowTipOfDay"
  Private Const cDIRBASEOUT As String = "BaseOutDir"

  Private Const cACCMASK As String = "AccountMask"
  Private Const cUSELOGFILE As String = "UseLogFile"

  ''' <summary>
  ''' RemoteServer entries taken from "xs" lines of the settings file; WriteData writes them back
  ''' after the client id.
  ''' </summary>
  Private _SvrColl As Collection = New Collection
  Private _CltID As String = String.Empty

  ''' <summary>
  ''' Filled from the first counted line of the settings file; the InitialSvr getter patches a
  ''' missing address or port in place.
  ''' </summary>
  Private _InitSvr As New RemoteServer
  Private _UpdtSvr As RemoteServer = Nothing  ' collect from station input

  Private _UpdtSvrInfo As QuavitoSvrInfo          ' info memory for update server

  ''' <summary>
  ''' QuavitoSvrInfo entries from the server-list file, refilled by both ReadData and
  ''' ReadServerList.
  ''' </summary>
  Private _SvrExtColl As Collection = New Collection

  Private _UdtAndRestart As Boolean = False
  Private _NewLoaderUpd As Boolean = False
  Private _LoaderVers As String = String.Empty

  ''' <summary>
  ''' Keyed parameter store that round-trips through "prm_" lines; its keys are the constants above.
  ''' </summary>
  Private _params As New Weltenor.Common.FktHdl.TmxParameters

  ''' <summary>
  ''' Reset at the start of each read or write method, so HasException reflects only the latest
  ''' call; WriteLog never sets it.
  ''' </summary>
  Private _LastEx As Exception = Nothing

  ''' <summary>
  ''' An empty name turns WriteLog into a no-op.
  ''' </summary>
  Private _LogFileName As String = String.Empty

  '--------------------------------------------------------------------------------
  Friend Function ReadData() As Boolean
    ' Result is True unless an exception escapes. A missing file is not an error: that part is
    ' skipped and the state stays cleared or at defaults.
    Dim lBln As Boolean = True
    Try
      _LastEx = Nothing
      _LogFileName = String.Empty
      ' Clearing first keeps a repeated call from duplicating entries, and a removed "prm_" line
      ' falls back to its CheckParams default.
      _SvrColl.Clear()
      _SvrExtColl.Clear()
      _params.Clear()

      Dim lFInfo As New FileInfo(GblAppSetting.NwSettingsFile)
      If lFInfo.Exists Then
        _SvrColl.Clear()
        Dim lDtaRdr As StreamReader = lFInfo.OpenText
        Try
        Dim lStr As String = Nothing
        Dim lSvr As RemoteServer = Nothing
        Dim lIdx As Integer = 0
        ' ReadLine returns Nothing at end of file, and the body still runs once more with that
        ' Nothing before the loop test ends it.
        Do
          lStr = lDtaRdr.ReadLine
          ' Concatenating with String.Empty turns Nothing into "". Only lines starting with an
          ' apostrophe after trimming are skipped and left uncounted. Blank lines are counted, so
          ' a blank first line makes the initial server parse "". A file with one counted line
          ' gives the end-of-file pass position 2, and CltId becomes "".
          If (String.Empty & lStr).Trim.StartsWith("'") = False Then
            lIdx += 1
            Select Case lIdx
              Case 1 ' first line, initial server
                ' Position is counted only over non-comment lines, so comment lines may precede
                ' this one.
                _InitSvr.FromFileString(lStr)

              Case 2 ' 2. line Client-ID
                CltId = lStr


              Case Else
                Dim lLinStg As String = (String.Empty & lStr).Trim
                ' The prefix test is case-insensitive on the trimmed text, but the untrimmed line
                ' is handed to the constructor.
                If lLinStg.ToLower.StartsWith("xs") Then
                  ' A line the constructor rejects is dropped on its own instead of aborting the
                  ' whole read.
                  Try
                    lSvr = New RemoteServer(lStr)
                  Catch ex As Exception
                    lSvr = Nothing
                  End Try
                  If lSvr IsNot Nothing Then _SvrColl.Add(lSvr)
                ElseIf lLinStg.ToLower.StartsWith("prm_") Then
                  ' Drops the four-character prefix; "prm_AutoUpdate..." passes "AutoUpdate..." to
                  ' the item parser. Lines matching neither prefix are ignored.
                  _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(lLinStg.Substring(4, lLinStg.Length - 4)))
                End If
            End Select
          End If

        Loop While lStr IsNot Nothing
        Finally
        ' Closes the reader even when parsing throws; the exception still reaches the outer Catch.
        lDtaRdr.Close()
        End Try

      End If

      ' Runs after parsing so values from the file win and only missing keys get defaults;
      ' prmUseLogFile below depends on its key existing.
      CheckParams()

      ' Logfile ?
      If prmUseLogFile Then ' manually enabled logfile
        ' The name carries the time down to the second, so each ReadData call with logging on
        ' starts a new file.
        _LogFileName = GblAppSetting.LogFileDir & "Log_" & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & ".txt"
      End If

      ' extraserver
      lFInfo = New FileInfo(GblAppSetting.NwServersFile)

      ' Unlike ReadServerList, the list was already cleared above, so a missing file leaves it
      ' empty.
      If lFInfo.Exists Then
        _SvrExtColl.Clear()
        Dim lDtaRdr As StreamReader = lFInfo.OpenText
        Dim lStr As String = Nothing
        Dim lSvr As QuavitoSvrInfo = Nothing
        Dim lIdx As Integer = 0
        Do
          lStr = lDtaRdr.ReadLine
          ' A fresh instance per line keeps each accepted entry a separate object; lines
          ' FromDataLine rejects, including the end-of-file Nothing, are discarded.
          lSvr = New QuavitoSvrInfo
          If lSvr.FromDataLine(lStr) Then _SvrExtColl.Add(lSvr)
        Loop While lStr IsNot Nothing
        lDtaRdr.Close()

      End If


    Catch ex As Exception
      _LastEx = ex
      lBln = False
    End Try
    Return lBln
  End Function
  '--------------------------------------------------------------------------------
  Friend Function ReadServerList() As Boolean
    ' Refreshes only the extra server list. Clear sits inside the Exists check, so a missing file
    ' keeps the current list, while ReadData would have emptied it.
    Dim lBln As Boolean = True
    Try
      _LastEx = Nothing
      ' extraserver
      Dim lFInfo As New FileInfo(GblAppSetting.NwServersFile)

      If lFInfo.Exists Then
        _SvrExtColl.Clear()
        Dim lDtaRdr As StreamReader = lFInfo.OpenText
        Dim lStr As String = Nothing
        Dim lSvr As QuavitoSvrInfo = Nothing
        Dim lIdx As Integer = 0
        Do
          lStr = lDtaRdr.ReadLine
          lSvr = New QuavitoSvrInfo
          If lSvr.FromDataLine(lStr) Then _SvrExtColl.Add(lSvr)
        Loop While lStr IsNot Nothing
        lDtaRdr.Close()

      End If

    Catch ex As Exception
      _LastEx = ex
      lBln = False
    End Try

    Return lBln
  End Function

  '--------------------------------------------------------------------------------

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  ''' <summary>
  ''' Returns the live collection, so a caller's Add or Remove changes what WriteData writes.
  ''' </summary>
  Friend ReadOnly Property Servers As Collection
    Get
      Return _SvrColl
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

  Friend ReadOnly Property ServersExt As Collection
    Get
      Return _SvrExtColl
    End Get
  End Property

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  ''' <summary>
  ''' Repairs the stored object itself, so the defaults persist and reach the next WriteData. For
  ''' example, port 0 or 70000 becomes SVRINITPORT.
  ''' </summary>
  Friend ReadOnly Property InitialSvr As RemoteServer
    Get

      If _InitSvr Is Nothing Then _InitSvr = New RemoteServer

      If String.IsNullOrEmpty(_InitSvr.Address) Then _InitSvr.Address = GblAppSetting.SVRINITADRESS
      If (_InitSvr.Port < 1) Or (_InitSvr.Port > 65535) Then _InitSvr.Port = GblAppSetting.SVRINITPORT
      Return _InitSvr
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  ''' <summary>
  ''' Live store; changes made through it are written by WriteData.
  ''' </summary>
  Friend ReadOnly Property Parameter As Weltenor.Common.FktHdl.TmxParameters
    Get
      Return _params
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
  '--------------------------------------------------------------------------------
  Friend Property BaseOutDir As String
    Get
      Dim lStr As String = String.Empty
      Try
        If _params Is Nothing Then
          lStr = String.Empty
        Else
          ' Reading adds the key with AppPath when it is absent, so this getter can change
          ' _params.
          If _params.ContainsKey(cDIRBASEOUT) = False Then _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cDIRBASEOUT,
                                                                                                              GblAppSetting.AppPath,
                                                                                                              Weltenor.Common.FktHdl.QuavitoParamDataTypes.UnicodeText))
          lStr = _params.ParamByName(cDIRBASEOUT).String
        End If
      Catch ex As Exception
        lStr = String.Empty
      End Try
      ' An empty value or a failure yields AppPath; otherwise a separator is appended, so "D:\Out"
      ' becomes "D:\Out\".
      If String.IsNullOrEmpty(lStr) Then
        Return GblAppSetting.AppPath
      Else
        If lStr.EndsWith(Path.DirectorySeparatorChar) = False Then lStr &= Path.DirectorySeparatorChar
      End If
      Return lStr
    End Get
    Set(value As String)
      Dim lStr As String = Path.DirectorySeparatorChar
      ' Trims and makes Nothing into "". An empty value is stored as empty, which the getter turns
      ' back into AppPath; " D:\Out " is stored as "D:\Out\".
      value = (String.Empty & value).Trim
      If (value.Length > 0) And (value.EndsWith(lStr) = False) Then value &= lStr

      If _params Is Nothing Then _params = New Weltenor.Common.FktHdl.TmxParameters
      ' Adds the item the first time, otherwise overwrites its text.
      If _params.ContainsKey(cDIRBASEOUT) = False Then _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cDIRBASEOUT,
                                                                                                          value,
                                                                                                          Weltenor.Common.FktHdl.QuavitoParamDataTypes.UnicodeText)) Else _params(cDIRBASEOUT).String = value
    End Set
  End Property
  '--------------------------------------------------------------------------------

  Friend Property CltId As String
    Get
      Return _CltID
    End Get
    Set(value As String)
      ' Nothing is stored as "" through the concatenation, and whitespace is trimmed.
      _CltID = (String.Empty & value).Trim
    End Set
  End Property
  '--------------------------------------------------------------------------------
  Friend Function WriteData() As Boolean
    Dim lBln As Boolean = True
    Dim lFStrm As FileStream = Nothing
    Try
      _LastEx = Nothing
      ' writing settings file

      Dim lFInfo As New FileInfo(GblAppSetting.NwSettingsFile)
      ' The folder must exist before FileMode.Create, which also truncates an existing file.
      If lFInfo.Exists = False Then
        If lFInfo.Directory.Exists = False Then lFInfo.Directory.Create
      End If
      lFStrm = New FileStream(GblAppSetting.NwSettingsFile, FileMode.Create)
      Dim lStrWrtr As StreamWriter = New StreamWriter(lFStrm, New UTF8Encoding())

      ' Order matches ReadData's positional parse. This writes _InitSvr directly, so InitialSvr's
      ' defaults appear only if that property was read first. An empty client id still takes a
      ' line, which ReadData counts as position 2.
      lStrWrtr.WriteLine(_InitSvr.ToFileString)
      lStrWrtr.WriteLine(CltId)

      ' ReadData reads these back only if the trimmed line starts with "xs".
      For Each lSvr As RemoteServer In _SvrColl
        lStrWrtr.WriteLine(lSvr.ToFileString)
      Next
      ' Ensures every default key exists, so all five parameters are persisted even if never set.
      CheckParams()

      ' write params

      For Each lItm As Weltenor.Common.FktHdl.QuavitoParamItem In _params.Values
        ' The prefix that ReadData strips again when reading.
        lStrWrtr.WriteLine("prm_" & lItm.MakeParamLine)
      Next

      ' Flushing the writer pushes its buffer into the stream before the Finally closes the
      ' stream. An exception before this point loses the buffered text.
      lStrWrtr.Flush()
      lFStrm.Flush()
    Catch ex As Exception
      _LastEx = ex
      lBln = False
    Finally
      ' Errors on close are swallowed so they cannot replace the result or the stored exception.
      If lFStrm IsNot Nothing Then
        Try
          lFStrm.Close()
          lFStrm.Dispose()
        Catch ex As Exception
        End Try
      End If
    End Try
    Return lBln
  End Function

  Friend Function WriteServerList(Data As String) As Boolean
    ' Header is included by default.
    Return WriteServerList(Data, True)
  End Function

  ''' <summary>
  ''' Data is written verbatim without validation, and FileMode.Create replaces the whole file.
  ''' </summary>
  Friend Function WriteServerList(Data As String, WithHeader As Boolean) As Boolean
    Dim lBln As Boolean = True
    Dim lFStrm As FileStream = Nothing
    Try
      Dim ldrCnst As String = String.Empty

      _LastEx = Nothing
      If WithHeader Then
        ' Every header line starts with an apostrophe, the marker ReadData treats as a comment in
        ' the settings file. The timestamp and assembly version change on every write.
        ldrCnst = "'+---------------------------------------------------------" & ControlChars.CrLf &
                "'|" & ControlChars.CrLf &
                "'| Weltenor-Server-Liste" & ControlChars.CrLf &
                "'|" & ControlChars.CrLf &
                "'| Stand............: " & Now.ToString("dd/MM/yyyy HH:mm:ss") & ControlChars.CrLf &
                "'| Status...........: dynamisch" & ControlChars.CrLf &
                "'| Generiert durch..: " & My.Application.Info.AssemblyName & ", Version: " & My.Application.Info.Version.ToString(4) & ControlChars.CrLf &
                "'|" & ControlChars.CrLf &
                "'| Aufbau der Datensätze" & ControlChars.CrLf &
                "'| ---------------------" & ControlChars.CrLf &
                "'| ServerTypen|IP|Port|URLBasis|Protokoll|Svr-Bez|Svr-Bem" & ControlChars.CrLf &
                "'|" & ControlChars.CrLf &
                "'+---------------------------------------------------------" & ControlChars.CrLf & ControlChars.CrLf

      End If

      ' writing server file

      Dim lFInfo As New FileInfo(GblAppSetting.NwServersFile)
      If lFInfo.Exists = False Then
        If lFInfo.Directory.Exists = False Then lFInfo.Directory.Create
      End If
      lFStrm = New FileStream(GblAppSetting.NwServersFile, FileMode.Create)
      Dim lStrWrtr As StreamWriter = New StreamWriter(lFStrm, New UTF8Encoding())
      ' WriteLine adds one more line break after the header's own two, leaving blank lines before
      ' Data.
      If ldrCnst.Length > 0 Then lStrWrtr.WriteLine(ldrCnst)
      lStrWrtr.Write(Data)
      lStrWrtr.Flush()
      lFStrm.Flush()
    Catch ex As Exception
      _LastEx = ex
      lBln = False
    Finally
      If lFStrm IsNot Nothing Then
        Try
          lFStrm.Close()
          lFStrm.Dispose()
        Catch ex As Exception
        End Try
      End If
    End Try
    Return lBln
  End Function

  '--------------------------------------------------------------------------------
  Friend Property prmAutoUpdate As Boolean
    Get
      ' No key check here, unlike prmAccountMask. It relies on ReadData or WriteData having run
      ' CheckParams.
      Return _params.ParamByName(cAUTOUPDTE).Boolean
    End Get

    Set(value As Boolean)
      If _params.ContainsKey(cAUTOUPDTE) Then
        _params(cAUTOUPDTE).Boolean = value
      Else
        _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cAUTOUPDTE,
                                                          value, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Boolean))
      End If
    End Set
  End Property

  '--------------------------------------------------------------------------------
  Friend Property prmShowTips As Boolean
    Get
      Return _params.ParamByName(cSHOWTIPOFDAY).Boolean
    End Get

    Set(value As Boolean)
      If _params.ContainsKey(cSHOWTIPOFDAY) Then
        _params(cSHOWTIPOFDAY).Boolean = value
      Else
        _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cSHOWTIPOFDAY,
                                                          value, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Boolean))
      End If
    End Set
  End Property

  '--------------------------------------------------------------------------------
  Friend Property prmAccountMask As Integer
    Get
      ' Falls back to 1, the CheckParams default, without adding the key.
      If _params.ContainsKey(cACCMASK) = False Then Return 1 Else Return _params.ParamByName(cACCMASK).Int32
    End Get

    Set(value As Integer)
      If _params.ContainsKey(cACCMASK) Then
        _params(cACCMASK).Int32 = value
      Else
        _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cACCMASK,
                                                          value, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Integer32))
      End If
    End Set
  End Property
  '--------------------------------------------------------------------------------
  Friend Property prmUseLogFile As Boolean
    Get
      Return _params.ParamByName(cUSELOGFILE).Boolean
    End Get

    Set(value As Boolean)
      If _params.ContainsKey(cUSELOGFILE) Then
        _params(cUSELOGFILE).Boolean = value
      Else
        _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cUSELOGFILE,
                                                          value, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Boolean))
      End If
    End Set
  End Property


  '--------------------------------------------------------------------------------
  Friend Property UpdateAndRestart As Boolean
    Get
      ' Runtime-only flag; WriteData does not persist it.
      Return _UdtAndRestart
    End Get
    Set(value As Boolean)
      _UdtAndRestart = value
    End Set
  End Property
  '--------------------------------------------------------------------------------
  Friend Property UpdateServer As RemoteServer
    Get
      Return _UpdtSvr
    End Get
    Set(value As RemoteServer)
      _UpdtSvr = value
    End Set
  End Property
  '--------------------------------------------------------------------------------
  Friend Property UpdateServerInfo As QuavitoSvrInfo
    Get
      Return _UpdtSvrInfo
    End Get
    Set(value As QuavitoSvrInfo)
      _UpdtSvrInfo = value
    End Set
  End Property

  '--------------------------------------------------------------------------------
  Friend Property LogFileName As String
    Get
      Return _LogFileName
    End Get
    Set(value As String)
      ' Trimmed, with Nothing stored as ""; an empty name disables WriteLog.
      _LogFileName = (String.Empty & value).Trim
    End Set
  End Property
  '--------------------------------------------------------------------------------
  Friend ReadOnly Property HasException As Boolean
    Get
      Return _LastEx IsNot Nothing
    End Get
  End Property
  '--------------------------------------------------------------------------------

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  Friend ReadOnly Property LastException As Exception
    Get
      Return _LastEx
    End Get
  End Property
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

  '--------------------------------------------------------------------------------

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
  ''' <summary>
  ''' Gives only the exception type name and message, without a stack trace; the result is empty
  ''' when no exception is stored.
  ''' </summary>
  Friend Function GetExceptionMsg() As String
    Try
      If _LastEx Is Nothing Then Return String.Empty

      Return "Fehlertyp: " & _LastEx.GetType.Name & ControlChars.CrLf & ControlChars.CrLf &
        "Fehlermeldung:" & ControlChars.CrLf &
        "----------------------------" & ControlChars.CrLf &
         _LastEx.Message


    Catch ex As Exception
      Return String.Empty
    End Try
  End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
  '--------------------------------------------------------------------------------

  Friend Sub WriteLog(Text As String)
    Dim lFStrm As FileStream = Nothing
    Dim lStrWrtr As StreamWriter = Nothing
    ' Every failure is swallowed, so logging never throws into the caller.
    Try
      If String.IsNullOrEmpty(_LogFileName) Then Exit Sub
      Dim lFInfo As New FileInfo(_LogFileName)
      ' A new file gets its folder created first; an existing one is appended to.
      If lFInfo.Exists = False Then
        If lFInfo.Directory.Exists = False Then lFInfo.Directory.Create
        lFStrm = New FileStream(_LogFileName, FileMode.Create)
      Else
        lFStrm = New FileStream(_LogFileName, FileMode.Append)
      End If
      lStrWrtr = New StreamWriter(lFStrm, New UTF8Encoding())
      lFInfo = Nothing
      ' Prefixes day/month/two-digit year and time with milliseconds, then " -> "; the backslashes
      ' make the space, dash and ">" literal.
      Text = Now.ToString("dd/MM/yy HH:mm:ss.fff\ \-\>\ ") & Text
      lStrWrtr.WriteLine(Text)

    Catch ex As Exception
    Finally
      ' Each cleanup step is nested in Finally so later steps still run if one throws. Closing the
      ' writer also closes the underlying stream, so CanWrite is then False and the stream block
      ' only disposes.
      If lStrWrtr IsNot Nothing Then
        Try
          lStrWrtr.Flush()
        Finally
          Try
            lStrWrtr.Close()
          Finally
            Try
              lStrWrtr.Dispose()
            Finally
              lStrWrtr = Nothing
            End Try
          End Try
        End Try
      End If
      If lFStrm IsNot Nothing Then
        Try
          If lFStrm.CanWrite Then
            Try
              lFStrm.Flush()
            Finally
              Try
                lFStrm.Close()
              Catch ex As Exception
                ' ignore
              End Try
            End Try
          End If
        Finally
          Try
            lFStrm.Dispose()
          Finally
            lFStrm = Nothing
          End Try
        End Try
      End If
    End Try
  End Sub

  ''' <summary>
  ''' Adds defaults only for missing keys: AutoUpdate, ShowTipOfDay and UseLogFile False,
  ''' AccountMask 1, and BaseOutDir AppPath. Existing values are untouched and errors are swallowed.
  ''' </summary>
  Private Sub CheckParams()

    Try
      If _params Is Nothing Then _params = New Weltenor.Common.FktHdl.TmxParameters
      If _params.ContainsKey(cAUTOUPDTE) = False Then _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cAUTOUPDTE,
                                                                                                        False,
                                                                                                        Weltenor.Common.FktHdl.QuavitoParamDataTypes.Boolean))
      If _params.ContainsKey(cSHOWTIPOFDAY) = False Then _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cSHOWTIPOFDAY,
                                                                                                           False,
                                                                                                           Weltenor.Common.FktHdl.QuavitoParamDataTypes.Boolean))
      If _params.ContainsKey(cACCMASK) = False Then _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cACCMASK,
                                                                                                      1,
                                                                                                      Weltenor.Common.FktHdl.QuavitoParamDataTypes.Integer32))
      If _params.ContainsKey(cUSELOGFILE) = False Then _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cUSELOGFILE,
                                                                                                         False,
                                                                                                         Weltenor.Common.FktHdl.QuavitoParamDataTypes.Boolean))
      If _params.ContainsKey(cDIRBASEOUT) = False Then _params.Add(New Weltenor.Common.FktHdl.QuavitoParamItem(cDIRBASEOUT,
                                                                                                         GblAppSetting.AppPath,
                                                                                                         Weltenor.Common.FktHdl.QuavitoParamDataTypes.UnicodeText))

    Catch ex As Exception
    End Try
  End Sub
  '--------------------------------------------------------------------------------
End Class
'--------------------------------------------------------------------------------
