' Runs an update check and download as a WinForms dialog. When the form is first shown, it reads
' command-line switches. In copy-only mode it copies previously downloaded files from the update
' folder into the application folder. Otherwise it asks the first configured update server over
' HTTP whether a newer version exists, then loads the server's info, log and file list, each
' returned as Base64 text. The update button streams each listed file into the update folder
' behind one shared progress bar, and for the direct ("cnp") type it then copies them into the
' application folder. The stop button sets a flag that the download loop polls between chunks, and
' restart mode launches the program executable afterwards.
Imports System.Runtime.Remoting.Messaging
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Text

Public Class frmHpt

    ''' <summary>
    ''' Guards the Shown handler so the check and the user agent suffix run only on the first
    ''' showing; without it a second Shown would append the version again.
    ''' </summary>
    Private _firstCall As Boolean = True
    ''' <summary>
    ''' Sent as the HTTP User-Agent on every request; the Shown handler appends the four-part
    ''' application version once, e.g. this text followed by 1.2.3.4.
    ''' </summary>
    Private _UserAgent As String = "Quavito Update-Manager "
    Private _NwSetts As New NwSettings

    ''' <summary>
    ''' Filled by GetUpdInfo from the server's info text; its Type decides whether btnUpdate_Click
    ''' copies files into the application folder.
    ''' </summary>
    Private _UpdType As UpdateType
    ''' <summary>
    ''' Decoded update log, shown by btnNews_Click.
    ''' </summary>
    Private _updLog As String = String.Empty
    ''' <summary>
    ''' Decoded file list with one name|size entry per line; btnUpdate is enabled only when this is
    ''' non-empty.
    ''' </summary>
    Private _updList As String = String.Empty
    ''' <summary>
    ''' Set only when the first update server answers HasUpdate successfully; btnUpdate_Click
    ''' downloads from it, and Nothing after the check means no usable server.
    ''' </summary>
    Private _Svr As QuavitoSvrInfo = Nothing
    ''' <summary>
    ''' Abort flag set by btnStop_Click and polled by the download loop and the per-file loop; it is
    ''' reset at the start of each check and each update run.
    ''' </summary>
    Private _Abbort As Boolean = False
    Private _IsSetup As Boolean = False
    ''' <summary>
    ''' Set by a "restart" command-line argument so the program executable is started after a
    ''' successful copy; btnUpdate_Click clears it on any exception.
    ''' </summary>
    Private _RestartProg As Boolean = False
    ''' <summary>
    ''' Set by a "copyonly" argument; it switches the Shown handler to copying already downloaded
    ''' files instead of contacting a server.
    ''' </summary>
    Private _CopyOnly As Boolean = False

    ''' <summary>
    ''' Holds the values of the server info text, filled in line order: version, type, date string,
    ''' status.
    ''' </summary>
    Private Structure UpdateType
        Friend VersStr As String
        Friend Stand As String
        Friend Type As String
        Friend Status As String
    End Structure

    ''' <summary>
    ''' One entry of an update list; FileName and FileSize come from the first two '|'-separated
    ''' fields of a line.
    ''' </summary>
    Private Structure FileItem
        Friend FileName As String
        Friend FileSize As Integer
        Friend FileHashStr As String
    End Structure

#Region " Funktionen "

    ''' <summary>
    ''' All work runs on the UI thread, so the Refresh calls are what make the label text visible
    ''' between the blocking network and file steps.
    ''' </summary>
    Private Sub frmHpt_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        If _firstCall Then

            _UserAgent &= My.Application.Info.Version.ToString(4)

            _firstCall = False

            _Abbort = False

            Me.btnNews.Enabled = False
            Me.btnUpdate.Enabled = False

            Dim tmpVer As String = String.Empty

            Try
                ' Arguments are matched ignoring case, and their order does not matter.
                Dim st() As String = System.Environment.GetCommandLineArgs()

                For i As Integer = st.GetLowerBound(0) To st.GetUpperBound(0)
                    If st(i).ToLower.Equals("restart") Then
                        _RestartProg = True
                    End If
                    If st(i).ToLower.StartsWith("vers") Then
                        tmpVer = st(i).Substring(4, st(i).Length - 4)
                    End If
                    If st(i).ToLower.Equals("copyonly") Then
                        _CopyOnly = True
                    End If
                Next

                Dim tmpCtrlVers As New Version(tmpVer)
            Catch ex As Exception
                tmpVer = "0.5.0.0"
            End Try

            If Not _CopyOnly Then

                Me.Label1.Text = "Lese Programmeinstellungen ... "
                Me.Refresh()

                ' Without readable settings there is no server list, so the whole check is
                ' skipped.
                If _NwSetts.ReadData Then

                    Me.Label1.Text = "Suche Updateserver ... "
                    Me.Refresh()

                    Dim tmpUpdServerFnd As Boolean

                    ' Only the first server marked as an update server is tried: the GoTo below
                    ' leaves the loop whether or not that server answered.
                    For Each Svr As QuavitoSvrInfo In _NwSetts.ServersExt
                        If Svr.IsUpdateServer Then
                            ' A failed request here leaves _Svr Nothing, which produces the
                            ' no-server message after the loop.
                            tmpUpdServerFnd = HasUpdate(tmpVer, Svr)

                            If tmpUpdServerFnd Then
                                ' Gefundenen Server speichern und suchen nach UpdInfo starten
                                _Svr = Svr

                                Me.Label1.Text = "Updateserver gefunden, suche nach Updates ... "
                                Me.Refresh()

                                ' Aktuelle Update-Infos aud dem Update-Server laden
                                tmpUpdServerFnd = GetUpdInfo(tmpVer, Svr, _UpdType)

                                If tmpUpdServerFnd Then
                                    ' Wenn Infos gefunden wurden - Infoteil ausgeben und Button frei geben
                                    Me.Label1.Text = "Updates gefunden, lade Update-Log ... "
                                    Me.Refresh()

                                    ' The news button depends only on the log download succeeding,
                                    ' even when the log is empty.
                                    Me.btnNews.Enabled = GetUpdLog(tmpVer, Svr, _updLog)

                                    Me.Label1.Text = "Updates gefunden, lade Update-Liste ... "
                                    Me.Refresh()

                                    ' On failure GetUpdList clears _updList, so the update button
                                    ' stays disabled.
                                    tmpUpdServerFnd = GetUpdList(tmpVer, Svr, _updList)

                                    If tmpUpdServerFnd Then
                                        Me.btnUpdate.Enabled = _updList.Length > 0
                                    End If

                                    Dim tmpAusgabe As String = String.Empty

                                    Me.Label1.TextAlign = ContentAlignment.MiddleLeft

                                    tmpAusgabe = "Gefundenes Update: " & vbNewLine & "Version: " & _UpdType.VersStr & vbNewLine

                                    ' "cnp" means files are copied directly after download;
                                    ' "setup" is only labelled here, as btnUpdate_Click copies
                                    ' nothing for it.
                                    Select Case _UpdType.Type.ToLower
                                        Case Is = "cnp"
                                            tmpAusgabe &= "Update-Typ: Direkt" & vbNewLine
                                        Case Is = "setup"
                                            tmpAusgabe &= "Update-Typ: Setup-Datei ausführen" & vbNewLine
                                        Case Else
                                            tmpAusgabe &= "Update-Typ: Unbekannt. Bitte ggf. vorhandene ""Readme.txt""-Datei lesen" & vbNewLine
                                    End Select

                                    tmpAusgabe &= "Stand: " & _UpdType.Stand & vbNewLine & "Status: " & _UpdType.Status

                                    Me.Label1.Text = tmpAusgabe

                                    Me.Label1.Refresh()
                                Else
                                    Me.Label1.Text = "Keine Updates für die gesuchte Version """ & tmpVer & """ gefunden"
                                    Me.Label1.Refresh()
                                End If

                            End If

                            GoTo EndFor

                        End If
                    Next
EndFor:

                    If _Svr Is Nothing Then
                        Me.Label1.Text = "Keine Update-Server gefunden..."
                        Me.Label1.Refresh()
                    End If
                Else
                    Me.Label1.Text = "Programmeinstellungen konnten nicht gelesen werden." & Chr(13) & _
                                     Chr(10) & "Automatisches Update ist nicht möglich!"
                End If


            Else
                ' Copy-only mode: the files named in the list file in the update folder are copied
                ' over those in the application folder, and then the form closes on its own.
                Me.Refresh()

                Me.btnNews.Enabled = False
                Me.btnStop.Enabled = False
                Me.btnUpdate.Enabled = False

                Dim tmpColReadOk As Boolean = False
                ' An unreadable list, or any name that would resolve outside either folder, gives
                ' an empty collection, which the message box below reports.
                Dim tmpColUpdFiles As Microsoft.VisualBasic.Collection = Me.ReadUpdateListFile(tmpColReadOk)
                Dim tmpFiles As Integer = 0

                If tmpColUpdFiles.Count > 0 Then
                    For Each tmpFile As FileItem In tmpColUpdFiles
                        tmpFiles += 1
                        Me.Label1.Text = "Kopiere Datei """ & tmpFile.FileName & """ (" & tmpFiles.ToString & " von " & tmpColUpdFiles.Count.ToString & ")"
                        Me.Label1.Refresh()
                        ' The pause keeps each file name readable on the label; it blocks the UI
                        ' thread for half a second per file, so ten files take at least five
                        ' seconds.
                        Threading.Thread.Sleep(500)
                        Dim tmpSrcFile As New FileInfo(GblAppSetting.UpdatePath & tmpFile.FileName)
                        ' Overwrites the existing file; both paths are formed by plain
                        ' concatenation, so the folders are expected to end with a separator.
                        tmpSrcFile.CopyTo(System.AppDomain.CurrentDomain.BaseDirectory & tmpFile.FileName, True)
                    Next

                    If _RestartProg Then
                        Me.Label1.Text = "Das Update wurde erfolgreich abgeschlossen." & vbNewLine & _
                                         "Der Weltenor - Progressive Data Client wird jetzt wieder gestartet..."
                        Me.Label1.Refresh()
                        Me.Refresh()

                        System.Threading.Thread.Sleep(1000)

                        ' Starts the executable by its relative file name just before this form
                        ' closes.
                        System.Diagnostics.Process.Start("IxnoRio.exe")

                    Else
                        Me.Label1.Text = "Das Update wurde erfolgreich abgeschlossen"
                        Me.Label1.Refresh()
                        Me.Refresh()

                        System.Threading.Thread.Sleep(2000)
                    End If
                Else
                    MsgBox("Es konnten keine Informationen zum Kopieren geladen werden...", MsgBoxStyle.Information, _
                        "Update-Fehler")
                End If

                ' Reached in both outcomes, so copy-only mode never leaves the dialog open.
                Me.Close()

            End If

        End If

    End Sub

    ''' <summary>
    ''' Shows the decoded log modally, centred on this form, with the caret placed after the last
    ''' character.
    ''' </summary>
    Private Sub btnNews_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNews.Click

        Dim frm As New frmShowNews

        With frm
            .txtNews.Text = Me._updLog
            If .txtNews.Text.Length > 0 Then
                .txtNews.SelectionLength = 0
                .txtNews.SelectionStart = .txtNews.Text.Length
            End If
            .WindowState = FormWindowState.Normal
            .StartPosition = FormStartPosition.CenterParent
            .ShowDialog(Me)
        End With

        frm = Nothing

    End Sub

#End Region

#Region " Update-Server Funktionen "

    ''' <summary>Ermittelt, ob ein Update vorliegt. Vergleibar ist mit dem Request von "GetUpdateInfo".
    ''' Das Ergebnis ist jedoch weniger Aufwand, da nur das Vorhandensein eruirt wird.</summary>
    ''' <param name="Vers">Vergleichs-Version</param>
    ''' <param name="Svr">Infos zum Update-Server</param>
    ''' <returns>True, wenn es ein Update gibt</returns>
    ''' <remarks></remarks>
    Private Function HasUpdate(ByVal Vers As String, ByVal Svr As QuavitoSvrInfo) As Boolean

        Try
            ' Any response that GetResponse accepts counts as an update; a non-success HTTP status
            ' or a network error raises an exception and yields False.
            HasUpdate = True
            Dim tmpUri As String = "http://" & Svr.SvrIp & ":" & Svr.SvrPort.ToString & Svr.SvrBaseURL
            If Not tmpUri.EndsWith("/") Then
                tmpUri &= "/"
            End If
            tmpUri &= "Quavito/Update/HasUpdate/" & Vers
            Dim tmpSend As HttpWebRequest = WebRequest.Create(tmpUri)
            Dim tmpResp As HttpWebResponse = Nothing

            With tmpSend
                .UserAgent = _UserAgent
                .Method = "Get"
                .KeepAlive = False
                tmpResp = .GetResponse()
            End With
            ' Only the status matters here, so the body is never read and the response is closed
            ' to free the connection.
            tmpResp.Close()

        Catch ex As Exception
            HasUpdate = False
        End Try

    End Function

    ''' <summary>Ermittelt Infos zum Update.</summary>
    ''' <param name="Vers">Vergleichs-Version</param>
    ''' <param name="Svr">Update-Server Infos</param>
    ''' <param name="UpdTyp">Struktur zur Aufnahme der Infos</param>
    ''' <returns>True, wenn ein Update existiert</returns>
    ''' <remarks></remarks>
    Private Function GetUpdInfo(ByVal Vers As String, ByVal Svr As QuavitoSvrInfo, ByRef UpdTyp As UpdateType) As Boolean

        Try
            GetUpdInfo = True

            Dim tmpUri As String = "http://" & Svr.SvrIp & ":" & Svr.SvrPort.ToString & Svr.SvrBaseURL
            If Not tmpUri.EndsWith("/") Then
                tmpUri &= "/"
            End If
            ' Unlike HasUpdate, no version is sent; the comparison happens locally below.
            tmpUri &= "Quavito/Update/UpdateInfo/"

            Dim tmpSend As HttpWebRequest = WebRequest.Create(tmpUri)
            Dim tmpResp As HttpWebResponse = Nothing

            With tmpSend
                .UserAgent = _UserAgent
                .Method = "Get"
                .KeepAlive = False
                tmpResp = .GetResponse()
            End With

            ' The body is read as ASCII because it is Base64 text; the decoded bytes are then read
            ' as UTF-8.
            Dim tmpSR As New StreamReader(tmpResp.GetResponseStream, New System.Text.ASCIIEncoding())

            Dim tmpStrB64 As String = tmpSR.ReadToEnd
            tmpSR.Close()
            tmpResp.Close()
            Dim tmpStr As String = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(tmpStrB64))

            Dim tmpDta As New IO.StringReader(tmpStr)
            Dim tmpLine As String = Nothing
            Dim tmpProperty As Integer = 0

            Do
                tmpLine = tmpDta.ReadLine

                ' Prefixing String.Empty turns the final Nothing into an empty string so Trim
                ' cannot fail; blank lines and lines starting with an apostrophe are skipped and
                ' do not advance the field counter.
                If (String.Empty & tmpLine).Trim.Length > 0 Then
                    If Not tmpLine.Trim.StartsWith("'") Then

                        ' The counter maps the n-th content line to a field, and a fifth or later
                        ' content line is ignored.
                        Select Case tmpProperty
                            Case Is = 0
                                UpdTyp.VersStr = tmpLine.Trim
                            Case Is = 1
                                UpdTyp.Type = tmpLine.Trim
                            Case Is = 2
                                UpdTyp.Stand = tmpLine.Trim
                            Case Is = 3
                                UpdTyp.Status = tmpLine.Trim
                        End Select

                        tmpProperty += 1

                    End If
                End If

            Loop Until tmpLine Is Nothing

            Dim tmpVersData As Version = Nothing
            ' Throws when no content line arrived or the first one is not a version, which the
            ' Catch turns into False.
            tmpVersData = New Version(UpdTyp.VersStr)

            If Not tmpVersData Is Nothing Then
                GetUpdInfo = tmpVersData.CompareTo(New Version(Vers)) > 0
            End If

        Catch ex As Exception
            GetUpdInfo = False
        End Try

    End Function

    ''' <summary>Ruft das Update-Log vom Weltenor-Update-Server ab.</summary>
    ''' <param name="Vers">Vers.-String</param>
    ''' <param name="Svr">Infos zum Server</param>
    ''' <param name="UpdLog">Übergabe des gefundenen Logs</param>
    ''' <returns>True, wenn das Laden erfolgreich war</returns>
    ''' <remarks></remarks>
    Private Function GetUpdLog(ByVal Vers As String, ByVal Svr As QuavitoSvrInfo, ByRef UpdLog As String) As Boolean

        Try
            GetUpdLog = True

            Dim tmpUri As String = "http://" & Svr.SvrIp & ":" & Svr.SvrPort.ToString & Svr.SvrBaseURL
            If Not tmpUri.EndsWith("/") Then
                tmpUri &= "/"
            End If
            tmpUri &= "Quavito/Update/UpdateLog/"

            Dim tmpSend As HttpWebRequest = WebRequest.Create(tmpUri)
            Dim tmpResp As HttpWebResponse = Nothing

            With tmpSend
                .UserAgent = _UserAgent
                .Method = "Get"
                .KeepAlive = False
                tmpResp = .GetResponse()
            End With

            Dim tmpSR As New StreamReader(tmpResp.GetResponseStream, New System.Text.ASCIIEncoding())

            Dim tmpStr As String = tmpSR.ReadToEnd
            tmpSR.Close()
            tmpResp.Close()

            ' Invalid Base64 throws FormatException, so UpdLog stays unchanged and the result is
            ' False.
            UpdLog = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(tmpStr))

        Catch ex As Exception
            GetUpdLog = False
        End Try

    End Function

    ''' <summary>Ruft die Liste (Inhalt Kopie für Update) auf dem Weltenor-Update-Server ab.</summary>
    ''' <param name="Vers">Vers.-String</param>
    ''' <param name="Svr">Infos zum Server</param>
    ''' <param name="UpdList">Übergabe der gefundenen Liste</param>
    ''' <returns>True, wenn das Laden erfolgreich war</returns>
    ''' <remarks></remarks>
    Private Function GetUpdList(ByVal Vers As String, ByVal Svr As QuavitoSvrInfo, ByRef UpdList As String) As Boolean

        Try
            GetUpdList = True

            Dim tmpUri As String = "http://" & Svr.SvrIp & ":" & Svr.SvrPort.ToString & Svr.SvrBaseURL
            If Not tmpUri.EndsWith("/") Then
                tmpUri &= "/"
            End If
            tmpUri &= "Quavito/Update/UpdateList/"

            Dim tmpSend As HttpWebRequest = WebRequest.Create(tmpUri)
            Dim tmpResp As HttpWebResponse = Nothing

            With tmpSend
                .UserAgent = _UserAgent
                .Method = "Get"
                .KeepAlive = False
                tmpResp = .GetResponse()
            End With

            Dim tmpSR As New StreamReader(tmpResp.GetResponseStream, New System.Text.ASCIIEncoding())

            Dim tmpStrB64 As String = tmpSR.ReadToEnd
            tmpSR.Close()
            tmpResp.Close()
            Dim tmpStr As String = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(tmpStrB64))

            UpdList = tmpStr

        Catch ex As Exception
            GetUpdList = False
            ' Cleared on any failure so the caller can treat an empty list as no update.
            UpdList = String.Empty
        End Try

    End Function

    ''' <summary>Einen File vom Ziel-Server laden.
    ''' Verwendet für Dateien, deren Größe max. 2 GByte beträgt.</summary>
    ''' <param name="Svr">Das Weltenor-Dataserver Info-Obj.</param>
    ''' <param name="FileName">Dateiname mit voller Pfadangabe (Pfad relativ zur BaseUri!)</param>
    ''' <param name="Data">Die Übergabevariable für den Inhalt des Files</param>
    ''' <returns>True wenn der Download erfolgreich war, andernfalß false</returns>
    ''' <remarks></remarks>
    Private Function GetUpdFile(ByVal Svr As QuavitoSvrInfo, ByVal FileName As String, ByRef Data As String) As Boolean

        Try
            GetUpdFile = True

            Dim tmpUri As String = "http://" & Svr.SvrIp & ":" & Svr.SvrPort.ToString & Svr.SvrBaseURL
            If Not tmpUri.EndsWith("/") Then
                tmpUri &= "/"
            End If
            ' FileName is appended without encoding, so it may carry subfolders relative to the
            ' update endpoint.
            tmpUri &= "Quavito/Update/UpdateFile/" & FileName
            Dim tmpSend As HttpWebRequest = WebRequest.Create(tmpUri)
            Dim tmpResp As HttpWebResponse = Nothing

            With tmpSend
                .UserAgent = _UserAgent
                .Method = "Get"
                .KeepAlive = False
                tmpResp = .GetResponse()
            End With

            Dim tmpSR As New StreamReader(tmpResp.GetResponseStream, New System.Text.ASCIIEncoding())

            ' The whole body is handed back as ASCII text without any decoding.
            Data = tmpSR.ReadToEnd

        Catch ex As Exception
            GetUpdFile = False
        End Try

    End Function

    ''' <summary>Eine Datei anhand der gegebenen Daten üfrschreiben oder neu erzeugen.</summary>
    ''' <param name="FileName">Voller Dateiname (Pfad und Name)</param>
    ''' <param name="FileData">Dateiinhalt als Base64-String</param>
    ''' <returns>True, wenn der Vorgang erfolgreich war.</returns>
    ''' <remarks></remarks>
    Private Function WriteFile(ByVal FileName As String, ByVal FileData As String) As Boolean

        Dim wFs As FileStream = Nothing

        Try
            WriteFile = True

            Dim tmpFInfo As New FileInfo(FileName)

            ' Creates the parent folder only when needed; FileMode.Create then truncates an
            ' existing file or creates a new one.
            If Not tmpFInfo.Exists Then
                If Not tmpFInfo.Directory.Exists Then
                    tmpFInfo.Directory.Create()
                End If
            End If

            wFs = New FileStream(FileName, FileMode.Create)
            ' Decoding happens after the file is opened, so invalid Base64 leaves an empty file
            ' behind and returns False.
            Dim tmpByteData() As Byte = Convert.FromBase64String(FileData)
            wFs.Write(tmpByteData, 0, tmpByteData.Length)

            wFs.Flush()

        Catch ex As Exception
            WriteFile = False

        Finally
            ' Closing in Finally releases the handle on every path; errors while closing are
            ' swallowed.
            If Not wFs Is Nothing Then
                Try
                    wFs.Close()
                    wFs.Dispose()
                Catch ex As Exception
                End Try
            End If
        End Try

    End Function

    ''' <summary>Diene Funktion dient für Downloads von mehr als 2 Gig und enthält
    ''' eine Abbruchmöglichkeit.</summary>
    ''' <param name="Svr">Serverinfo-Objekt vom eigenen Programm</param>
    ''' <param name="FileName">Der "reine" Filename (also ohne Pfadangabe)</param>
    ''' <param name="FileSize">Filegröße für die Argumentübergabe</param>
    ''' <param name="TargetPath">Übergabe des Zielpfades</param>
    ''' <param name="ProgrBar">Der Progressbar der im Aufrufenden Programm angezeigt werden soll.</param>
    ''' <param name="Fakt">Der Verkleinerungsfaktor</param>
    ''' <returns>True, wenn der Download erfolgreich war, ansonsten false</returns>
    ''' <remarks></remarks>
    Private Function DownLoadFile(ByVal Svr As QuavitoSvrInfo, ByVal FileName As String, ByVal FileSize As Integer, _
                                  ByVal TargetPath As String, ByRef ProgrBar As ProgressBar, ByVal Fakt As Integer) As Boolean
        Dim wFs As FileStream = Nothing
        Dim tmpBR As BinaryReader = Nothing

        Try
            ' Creates the target folder first; TargetPath is concatenated directly with FileName,
            ' so it must end with a separator.
            Dim tmpDirInf As New DirectoryInfo(TargetPath)
            If Not tmpDirInf.Exists Then
                tmpDirInf.Create()
            End If

            DownLoadFile = True
            Dim tmpUri As String = "http://" & Svr.SvrIp & ":" & Svr.SvrPort.ToString & Svr.SvrBaseURL
            If Not tmpUri.EndsWith("/") Then
                tmpUri &= "/"
            End If
            tmpUri &= "Quavito/Update/UpdateFile/" & FileName
            Dim tmpSend As HttpWebRequest = WebRequest.Create(tmpUri)
            Dim tmpResp As HttpWebResponse = Nothing

            With tmpSend
                .UserAgent = _UserAgent
                .Method = "Get"
                .KeepAlive = False
                tmpResp = .GetResponse()
            End With

            ' An 8 KB buffer; each read may return fewer bytes, and only that count is written.
            Dim tmpBD(8191) As Byte
            tmpBR = New BinaryReader(tmpResp.GetResponseStream)

            wFs = New FileStream(TargetPath & FileName, FileMode.Create)
            Dim tmpBW As New BinaryWriter(wFs)
            Dim tmpAnz As Integer = 0
            Dim tmpGesAnz As Integer = 0
            Dim tmpSumme As Long = 0

            Do
                tmpAnz = tmpBR.Read(tmpBD, 0, tmpBD.Length)
                tmpGesAnz += tmpAnz
                tmpBW.Write(tmpBD, 0, tmpAnz)

                ' The bar counts in units of Fakt bytes, so its value is turned back into bytes,
                ' the chunk added, and the sum scaled down again; e.g. Fakt 10, value 500 and 8192
                ' bytes read give 13192 \ 10 = 1319. The cap keeps Value within Maximum, since a
                ' larger value would throw.
                tmpSumme = (ProgrBar.Value * Fakt) + tmpAnz
                If CInt(tmpSumme \ Fakt) > ProgrBar.Maximum Then
                    ProgrBar.Value = ProgrBar.Maximum
                Else
                    ProgrBar.Value = CInt(tmpSumme \ Fakt)
                End If

                ProgrBar.Update()
                ' DoEvents lets the stop button's click run during the download, which is how
                ' _Abbort can change inside this loop.
                Application.DoEvents()

            Loop Until (tmpGesAnz >= FileSize) Or _Abbort Or tmpAnz = 0

            ' The stream ending (a read returning 0) before FileSize bytes arrived counts as
            ' failure; stopping by size or by abort keeps the True result.
            If tmpAnz = 0 AndAlso tmpGesAnz < FileSize Then
                DownLoadFile = False
            End If

            tmpBW.Flush()
            wFs.Flush()

            tmpBR.Close()
            tmpBW.Close()

        Catch ex As Exception
            DownLoadFile = False

        Finally
            ' Both streams are closed again in Finally, so a failure mid-download still releases
            ' the file and the connection; errors while closing are swallowed.
            If Not wFs Is Nothing Then
                Try
                    wFs.Close()
                Catch ex As Exception
                End Try
            End If
            If Not tmpBR Is Nothing Then
                Try
                    tmpBR.Close()
                Catch ex As Exception
                End Try
            End If
        End Try

    End Function

#End Region

    ''' <summary>Das Vorhandene File lesen und Zielstruktur für Aktivitäten anpassen.</summary>
    ''' <param name="IsOk">Ok = true, Fehler = False + leere Struktur.</param>
    ''' <returns>Die anzupassenden Files</returns>
    ''' <remarks></remarks>
    Private Function ReadUpdateListFile(ByRef IsOk As Boolean) As Microsoft.VisualBasic.Collection

        Dim wFs As FileStream = Nothing

        Try
            ' Reads a fixed-name list file from the update folder; FileMode.Open throws if the
            ' file is missing, which yields an empty collection.
            wFs = New FileStream(GblAppSetting.UpdatePath & "$$$_UpdList.txt", FileMode.Open)
            Dim tmpFileReader As New StreamReader(wFs)
            Dim tmpLine As String = Nothing
            Dim tmpColItem As New Microsoft.VisualBasic.Collection

            Do
                tmpLine = tmpFileReader.ReadLine

                If (String.Empty & tmpLine).Trim.Length > 0 Then
                    ' Only the first '|' field is used here, so sizes in the file are ignored and
                    ' FileSize stays 0.
                    Dim tmpStru() As String = tmpLine.Trim.Split("|".ToCharArray)
                    Dim tmpItm As New FileItem

                    tmpItm.FileName = tmpStru(0).Trim

                    If tmpItm.FileName.Length > 0 Then
                        ' Each name is checked against both the update folder and the application
                        ' folder, since it is read from one and copied into the other; a single
                        ' bad name discards the whole list.
                        If Not IsInsideFolder(GblAppSetting.UpdatePath, tmpItm.FileName) OrElse _
                           Not IsInsideFolder(System.AppDomain.CurrentDomain.BaseDirectory, tmpItm.FileName) Then
                            Throw New IOException("Ungültiger Dateiname in der Update-Liste: " & tmpItm.FileName)
                        End If
                        tmpColItem.Add(tmpItm)
                    End If
                End If

            Loop Until tmpLine Is Nothing

            Return tmpColItem

        Catch ex As Exception
            IsOk = False
            ' On any error IsOk becomes False and an empty collection is returned, so callers can
            ' also just test Count.
            Return New Microsoft.VisualBasic.Collection

        Finally
            ' Releases the file handle on every path, including errors.
            If Not wFs Is Nothing Then
                Try
                    wFs.Dispose()
                Finally
                    Try
                        wFs.Close()
                    Catch ex As Exception
                    End Try
                End Try
            End If
        End Try

    End Function

    ''' <summary>Prüft, ob der Dateiname zusammen mit dem Basisordner innerhalb dieses Ordners bleibt.</summary>
    Private Shared Function IsInsideFolder(ByVal BaseFolder As String, ByVal FileName As String) As Boolean
        ' An empty base resolves to the current directory; the added trailing separator stops a
        ' sibling such as C:\AppX from passing as inside C:\App.
        Dim tmpBase As String = Path.GetFullPath(If(String.IsNullOrEmpty(BaseFolder), ".", BaseFolder))
        If Not tmpBase.EndsWith(Path.DirectorySeparatorChar.ToString) Then
            tmpBase &= Path.DirectorySeparatorChar
        End If
        ' The name is joined to the raw base without inserting a separator, so BaseFolder must
        ' already end with one; e.g. base C:\App\ and name ..\x.dll resolve to C:\x.dll, which
        ' does not start with C:\App\ and so returns False. Case is ignored in the comparison, and
        ' invalid path characters make GetFullPath throw, which the callers' Catch blocks handle.
        Dim tmpFull As String = Path.GetFullPath(BaseFolder & FileName)
        Return tmpFull.StartsWith(tmpBase, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>Fileliste lesen und alle Files downloaden</summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Dim tmpHasError As Boolean = False

        Try
            _Abbort = False

            Dim tmpStrd As New IO.StringReader(_updList)
            Dim tmpLine As String = Nothing
            Dim tmpSize As Long = 0
            Dim tmpCol As New Microsoft.VisualBasic.Collection
            Me.prgBar.Value = 0

            ' Clears earlier downloads so the update folder holds only this run's files; only
            ' top-level files are deleted, and subfolders stay.
            Dim tmpUpdTestDir As New DirectoryInfo(GblAppSetting.UpdatePath)
            If tmpUpdTestDir.Exists Then
                Dim tmpUpdTestFiles() As FileInfo = tmpUpdTestDir.GetFiles
                For Each file As FileInfo In tmpUpdTestFiles
                    file.Delete()
                Next
            End If

            Do
                tmpLine = tmpStrd.ReadLine

                If (String.Empty & tmpLine).Trim.Length > 0 Then
                    ' Each line is name|size; a line without '|' makes tmpStru(1) throw, which
                    ' ends the whole run in the error path.
                    Dim tmpStru() As String = tmpLine.Trim.Split("|".ToCharArray)
                    Dim tmpItm As New FileItem

                    tmpItm.FileName = tmpStru(0).Trim

                    If tmpItm.FileName.Length > 0 Then
                        If Not IsInsideFolder(GblAppSetting.UpdatePath, tmpItm.FileName) OrElse _
                           Not IsInsideFolder(System.AppDomain.CurrentDomain.BaseDirectory, tmpItm.FileName) Then
                            Throw New IOException("Ungültiger Dateiname in der Update-Liste: " & tmpItm.FileName)
                        End If

                        ' A size that is not an integer stays 0 and is not counted toward the
                        ' total.
                        If Integer.TryParse(tmpStru(1), tmpItm.FileSize) Then
                            tmpSize += tmpItm.FileSize
                        End If

                        tmpCol.Add(tmpItm)
                    End If
                End If

            Loop Until tmpLine Is Nothing

            Dim tmpFakt As Integer = 1

            ' ProgressBar.Maximum is an Integer, so large totals are scaled down and the same
            ' factor is passed to DownLoadFile; e.g. 3,000,000,000 bytes exceeds Integer.MaxValue
            ' (2,147,483,647) but is below ten times it, giving Maximum 300,000,000 and factor 10.
            Select Case tmpSize
                Case Is < Integer.MaxValue
                    Me.prgBar.Maximum = CInt(tmpSize)
                    tmpFakt = 1
                Case Is < 10L * Integer.MaxValue
                    Me.prgBar.Maximum = CInt(tmpSize \ 10)
                    tmpFakt = 10
                Case Is < 100L * Integer.MaxValue
                    Me.prgBar.Maximum = CInt(tmpSize \ 100)
                    tmpFakt = 100
                Case Is < 1024L * Integer.MaxValue
                    Me.prgBar.Maximum = CInt(tmpSize \ 1024)
                    tmpFakt = 1024
                Case Is < 1048576L * Integer.MaxValue
                    Me.prgBar.Maximum = CInt(tmpSize \ 1048576)
                    tmpFakt = 1048576
                Case Else

            End Select

            tmpHasError = False
            Dim tmpFileCnt As Integer = 0

            Me.Label1.TextAlign = ContentAlignment.MiddleCenter

            For Each itm As FileItem In tmpCol
                tmpFileCnt += 1

                Me.Label1.Text = "Download Datei " & tmpFileCnt.ToString & " von " & tmpCol.Count.ToString()
                Me.Label1.Refresh()

                ' A failed file is recorded but the loop moves on, so one error still lets the
                ' remaining files download.
                If Not Me.DownLoadFile(_Svr, itm.FileName, itm.FileSize, GblAppSetting.UpdatePath, Me.prgBar, tmpFakt) Then
                    tmpHasError = True
                End If

                ' Checked after each file; the abort itself is noticed inside DownLoadFile between
                ' chunks.
                If _Abbort Then
                    Exit For
                End If
            Next

            If _Abbort Then
                MsgBox("Das Update wurde abgebrochen...!", MsgBoxStyle.Exclamation, "Update-Warnung")

            Else
                ' Shows the application folder path in a message box before copying.
                MsgBox(System.AppDomain.CurrentDomain.BaseDirectory, MsgBoxStyle.OkOnly)

                ' Only the direct type copies into the application folder, and only when every
                ' download succeeded; for other types the files remain in the update folder.
                If _UpdType.Type.ToLower = "cnp" AndAlso Not tmpHasError Then

                    For Each itm As FileItem In tmpCol
                        Me.Label1.Text = "Kopiere Datei """ & itm.FileName & """"
                        Me.Label1.Refresh()
                        Dim tmpSrcFile As New FileInfo(GblAppSetting.UpdatePath & itm.FileName)
                        tmpSrcFile.CopyTo(System.AppDomain.CurrentDomain.BaseDirectory & itm.FileName, True)
                    Next

                    If _RestartProg Then
                        Me.Label1.Text = "Das Update wurde erfolgreich abgeschlossen." & vbNewLine & _
                                         "Der Weltenor - Progressive Data Client wird jetzt wieder gestartet..."
                    Else
                        Me.Label1.Text = "Das Update wurde erfolgreich abgeschlossen"
                    End If

                End If
            End If

        Catch ex As Exception
            tmpHasError = True
            ' Any exception cancels the restart, so the program is not launched after a failed
            ' run.
            _RestartProg = False

        End Try

        If tmpHasError Then
            MsgBox("Beim Update traten Fehler auf!", MsgBoxStyle.OkOnly)
        Else
            ' Restarting and closing happen only for the direct type and only when no error was
            ' recorded.
            If _RestartProg = True And _UpdType.Type.ToLower = "cnp" Then
                System.Diagnostics.Process.Start("IxnoRio.exe")
                Me.Close()
            End If
        End If

    End Sub

    ''' <summary>Abbruch-Handling</summary>
    ''' <param name="sender">automat.</param>
    ''' <param name="e">automat.</param>
    ''' <remarks></remarks>
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click

        ' Takes effect only while a loop is polling the flag, during the DoEvents calls inside
        ' DownLoadFile.
        _Abbort = True

    End Sub

End Class
