' Checks an HTTP update server for newer builds of the running application and downloads the
' listed update files into the configured update folder. A caller runs CheckForUpdates first. It
' picks a reachable update server from the network settings and asks whether the running four-part
' version has an update. It then parses the update records, fetches the Base64 log and file list,
' and sets CanUpdate, CanRestart and the info text. DownloadUpdate relies on the server and file
' list that call left in fields, and raises progress events while streaming each file. ReadUpdLog
' repeats only the server search and fetches the version history; status text and progress reach
' the caller solely through the two events.
Imports System.IO
Imports System.Text
Imports System.Net
Imports System.Net.Sockets
Imports System.Convert
Imports System.Net.Mime.MediaTypeNames
Imports System.Runtime.InteropServices
Imports Weltenor.Server.Clients


''' <summary>
''' Keeps the results of one check in fields, so a download must follow a check on the same
''' instance. Every private request helper builds its URL from the chosen server's protocol,
''' address, port and base URL, followed by _UpdateBase.
''' </summary>
Friend Class QuavitoUpdCheck


    ''' <summary>
    ''' One update record as filled by GetUpdInfo from four consecutive lines; the parse reads
    ''' version, then type, then stand, then status, which differs from the numbering beside the
    ''' fields.
    ''' </summary>
    Friend Structure QuavitoUpdateType

        Friend VersStr As String              '0
        Friend Stand As String    '1
        Friend Type As String     '2
        Friend Status As String   '3


        ''' <summary>
        ''' A status that begins with "$$" marks the record as mandatory; a Nothing status raises
        ''' NullReferenceException here and in GetStatus.
        ''' </summary>
        Friend Function IsMandatory() As Boolean
            Return Me.Status.StartsWith("$$")
        End Function   ' IsMandatory

        ''' <summary>
        ''' Strips the "$$" mandatory marker for display, e.g. "$$Bugfix" becomes "Bugfix", while an
        ''' unmarked status is returned unchanged.
        ''' </summary>
        Friend Function GetStatus() As String
            If Me.Status.StartsWith("$$") Then
                Return Me.Status.Substring(2)
            Else
                Return Me.Status
            End If
        End Function

        ''' <summary>
        ''' Falls back to an empty Version (0.0) when VersStr is Nothing or not a valid version
        ''' string, instead of letting the exception escape.
        ''' </summary>
        Friend Function GetVersion() As System.Version
            Try
                Return New System.Version(Me.VersStr)
            Catch ex As Exception
                Return New System.Version()
            End Try
        End Function


    End Structure  ' QuavitoUpdateType


    ''' <summary>
    ''' One entry of the update file list, taken from a "|"-separated line whose first field is the
    ''' name and whose second field is the size in bytes.
    ''' </summary>
    Private Structure FileItem
        Friend FileName As String
        Friend FileSize As Integer
        Friend FileHashStr As String
    End Structure  ' FileItem

    ''' <summary>
    ''' Carries human-readable status text for each step; DownloadUpdate finishes by raising it with
    ''' an empty string.
    ''' </summary>
    Friend Event QuavitoUpdateAction As QuavitoGatewayAccessActionEventHandler
    ''' <summary>
    ''' Carries current and maximum progress in the scaled units computed by DownloadUpdate; at the
    ''' end the progress is reset to 0 of 100.
    ''' </summary>
    Friend Event QuavitoUpdateProgress As QuavitoGatewayAccessProgressEventHandler


#Region "interne Variablen zum Verwalten der Updatedaten"

    ''' <summary>
    ''' Sent as the User-Agent header of every request; it ends with the full four-part version of
    ''' the running application.
    ''' </summary>
    Private _UserAgent As String = "Quavito Update-Manager 0.9.1.0 <-> " + My.Application.Info.Version.ToString(4)


    ''' <summary>
    ''' Supplies the preferred update server and the candidate list; the server searches write the
    ''' server that answered back into it as the new preference.
    ''' </summary>
    Private _NwSetts As NwSettings

    ''' <summary>
    ''' First record parsed by GetUpdInfo, i.e. the newest version the server lists; it drives the
    ''' info text and the CanRestart decision.
    ''' </summary>
    Private _UpdType As QuavitoUpdateType

    Private _updLog As String = String.Empty    ' Updateinfos des Servers (Readme/Protokoll)
    Private _updList As String = String.Empty   ' Update-Datei-Liste vom Server
    Private _updProt As String = String.Empty   ' Erstellung des Updates als Protokoll 
    Private _updInfo As String = String.Empty   ' Infos für Update (nach Suche)
    ''' <summary>
    ''' Set by GetUpdInfo when any kept record from the running version upward carries the "$$"
    ''' mark.
    ''' </summary>
    Private _updMandatory As Boolean = False    ' Update muss installiert werden

    ''' <summary>
    ''' Server chosen by the last search; DownloadUpdate requests every file from it, so a check
    ''' must have found a server first.
    ''' </summary>
    Private _Svr As QuavitoSvrInfo = Nothing

    ''' <summary>
    ''' Polled by the download loops; when True, the current transfer stops after the chunk in
    ''' progress and no further files are requested.
    ''' </summary>
    Private _Abbort As Boolean = False
    Private _IsSetup As Boolean = False
    Private _RestartProg As Boolean = False

    ''' <summary>
    ''' Path prefix placed after the server base URL in every update request; CheckForUpdates
    ''' replaces it based on the running version.
    ''' </summary>
    Private _UpdateBase As String = "Quavito/Updt/0.9/"

    Private _CanUpdate As Boolean = False
    Private _CanRestart As Boolean = False

#End Region

    ''' <summary>
    ''' Records from the last GetUpdInfo call whose version is at least the running version, kept in
    ''' server order (newest first).
    ''' </summary>
    Private _VersCol As New Collection()

    Public Sub New(ByVal NwSetts As NwSettings)
        Me._NwSetts = NwSetts
    End Sub  ' New


#Region "Properties"

    ''' <summary>
    ''' Decoded file list from the last successful GetUpdList call, one "name|size" entry per line;
    ''' DownloadUpdate parses this text.
    ''' </summary>
    Public ReadOnly Property UpdataData() As String
        Get
            Return Me._updList
        End Get
    End Property

    Public ReadOnly Property UpdateNews() As String
        Get
            Return Me._updLog
        End Get
    End Property

    Public ReadOnly Property UpdateProtocoll() As String
        Get
            Return Me._updProt
        End Get
    End Property

    Public ReadOnly Property UpdateInfo() As String
        Get
            Return Me._updInfo
        End Get
    End Property

    ''' <summary>
    ''' Returned as a copy of the structure, so changes made by the caller do not reach the checker.
    ''' </summary>
    Public ReadOnly Property UpdateType() As QuavitoUpdateType
        Get
            Return Me._UpdType
        End Get
    End Property

    Public ReadOnly Property UpdateIsMandatory() As Boolean
        Get
            Return Me._updMandatory
        End Get
    End Property


    ''' <summary>
    ''' True only after a check found an update with a non-empty file list, and no download has
    ''' since failed or been cancelled.
    ''' </summary>
    Public ReadOnly Property CanUpdate() As Boolean
        Get
            Return Me._CanUpdate
        End Get
    End Property

    ''' <summary>
    ''' True when the found update has type "cnp"; a failed or cancelled download clears it.
    ''' </summary>
    Public ReadOnly Property CanRestart() As Boolean
        Get
            Return Me._CanRestart
        End Get
    End Property

#End Region

#Region "Server-Kommunikation / HTTP ( Client <--> WebServer )"

    ''' <summary>
    ''' Clears the previous text results and runs the steps in order: server search, HasUpdate,
    ''' GetUpdInfo, GetUpdLog and GetUpdList. A step that returns False stops the later steps
    ''' without failing the call. Any exception clears CanUpdate and returns False.
    ''' </summary>
    Friend Function CheckForUpdates(ByVal Type As Integer) As Boolean
        Dim Result As Boolean = True

        Dim Vers As String
        Dim Svr As QuavitoSvrInfo
        Dim ex As Exception

        Try
            Me._CanUpdate = False
            Me._updLog = String.Empty
            Me._updList = String.Empty
            Me._updProt = String.Empty
            Me._updInfo = String.Empty


            Select Case Type
                Case 0   ' Pivate Builds
                    Me._UpdateBase = "Quavito/Updt/" + My.Application.Info.Version.ToString(2) + "/"

                Case Else   ' Public Builds
                    Me._UpdateBase = "Quavito/Updt/" + My.Application.Info.Version.ToString(2) + "/"
            End Select


            Vers = My.Application.Info.Version.ToString(4)
            Me._Abbort = False

            RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Suche Updateserver..."))
            ' The stored preferred server is probed first; the full server list is scanned only
            ' when it is missing or does not answer.
            Me._Svr = Me._NwSetts.UpdateServerInfo
            Dim AllesOK As Boolean = False
            If Not (Me._Svr Is Nothing) Then
                RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Suche Updateserver... prüfe """ + Me._Svr.SvrBez + """"))
                If Not Me.IsServerAvailable(Me._Svr) Then Me._Svr = Nothing Else AllesOK = True
            End If

            If Me._Svr Is Nothing Then
                ' Scans the configured servers in list order and keeps the first one flagged as an
                ' update server that answers the availability probe.
                For Each Svr In Me._NwSetts.ServersExt
                    If Svr.IsUpdateServer Then
                        RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Suche Updateserver... prüfe """ + Svr.SvrBez + """"))
                        If Me.IsServerAvailable(Svr) Then
                            Me._Svr = Svr
                            Me._NwSetts.UpdateServerInfo = Me._Svr
                            AllesOK = True
                            Exit For
                        End If
                    End If
                Next
            End If

            Vers = My.Application.Info.Version.ToString(4)
            ' AllesOK is set only together with a reachable _Svr, so this condition means the
            ' search succeeded.
            If Not Me._Svr Is Nothing And AllesOK Then
                ' A non-OK reply or a request error here skips every later step, which leaves the
                ' info text and lists empty.
                If Me.HasUpdate(Vers, Me._Svr) Then

                    RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Updateserver gefunden, suche nach Updates ..."))
                    ' _UpdType is passed ByRef and also written directly inside GetUpdInfo, so
                    ' after the call it holds the newest record. The call returns True only when
                    ' that record is newer than the running version.
                    If Me.GetUpdInfo(Vers, Me._Svr, Me._UpdType) Then

                        RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Updates gefunden, lade Update-Log ..."))
                        ' The log is fetched without checking its result; on failure _updLog stays
                        ' empty because it was cleared at the start.
                        Me.GetUpdLog(Vers, Me._Svr, Me._updLog)
                        RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Updates gefunden, lade Update-Daten ..."))
                        ' CanUpdate needs both a successful list download and at least one
                        ' character of decoded list text.
                        If Me.GetUpdList(Vers, Me._Svr, Me._updList) Then Me._CanUpdate = Me._updList.Length > 0

                        Me._updInfo = "Gefundenes Update: " + vbCrLf + "Version: " + Me._UpdType.VersStr + vbCrLf
                        ' The type is compared case-insensitively. Only "cnp" sets CanRestart;
                        ' "setup" and any other type clear it and change only the info text.
                        Select Case Me._UpdType.Type.ToLower()
                            Case "cnp"
                                Me._updInfo += "Update-Typ: Direkt" + vbCrLf
                                Me._CanRestart = True

                            Case "setup"
                                Me._updInfo += "Update-Typ: Setup-Datei ausführen" + vbCrLf
                                Me._CanRestart = False

                            Case Else
                                Me._updInfo += "Update-Typ: Unbekannt. Bitte nach dem Download die ggf. vorhandene ""Readme.txt""-Datei lesen" + vbCrLf
                                Me._CanRestart = False

                        End Select

                        Me._updInfo += "Stand: " + Me._UpdType.Stand + vbCrLf + "Status: " + Me._UpdType.Status


                    Else
                        Me._updInfo = "Keine Updates für die gesuchte Version """ + Vers + """ gefunden"

                        RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("keine neuen Updates gefunden, lade Update-Log ..."))
                        Me.GetUpdLog(Vers, Me._Svr, Me._updLog)

                    End If

                End If
            End If

            ' Reached when no server answered. MsgBox is modal and blocks the calling thread until
            ' the user closes it.
            If Me._Svr Is Nothing Then
                Me._CanUpdate = False
                If Not AllesOK Then
                    MsgBox("Keine verfügbaren Update-Server gefunden!", MsgBoxStyle.Exclamation, "Update nicht möglich!")
                Else
                    MsgBox("Update-Server liefert keine Updateinformationen!", MsgBoxStyle.Exclamation, "Update nicht möglich!")
                End If
            End If

        Catch ex
            ' The exception itself is discarded; the return value is the only sign of failure, and
            ' the final action event still fires.
            Me._CanUpdate = False
            Result = False
        End Try

        RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Updatesuche abgeschlossen"))
        Return Result
    End Function  ' CheckForUpdates

    ''' <summary>
    ''' Performs the same server search as CheckForUpdates, without per-server status texts, and
    ''' then downloads only the version history into _updLog. Both Type branches set the same fixed
    ''' "Quavito/Updt/0.9/" base.
    ''' </summary>
    Friend Function ReadUpdLog(ByVal Type As Integer) As Boolean
        Dim Result As Boolean = True

        Dim Vers As String
        Dim Svr As QuavitoSvrInfo
        Dim ex As Exception

        Try
            ' Only the log is cleared, so the lists and info text from an earlier check stay
            ' readable through the properties.
            Me._updLog = String.Empty


            Select Case Type
                Case 0   ' Pivate Builds
                    Me._UpdateBase = "Quavito/Updt/0.9/"

                Case Else   ' Public Builds
                    Me._UpdateBase = "Quavito/Updt/0.9/"
            End Select


            Vers = My.Application.Info.Version.ToString(4)
            Me._Abbort = False

            RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Suche Updateserver..."))
            Me._Svr = Me._NwSetts.UpdateServerInfo
            Dim AllesOK As Boolean = False
            If Not (Me._Svr Is Nothing) Then
                ' A stored server that does not answer is dropped so that the scan below runs.
                If Not Me.IsServerAvailable(Me._Svr) Then Me._Svr = Nothing Else AllesOK = True
            End If

            If Me._Svr Is Nothing Then
                For Each Svr In Me._NwSetts.ServersExt
                    If Svr.IsUpdateServer Then
                        If Me.IsServerAvailable(Svr) Then
                            Me._Svr = Svr
                            Me._NwSetts.UpdateServerInfo = Me._Svr
                            AllesOK = True
                            Exit For
                        End If
                    End If
                Next
            End If

            If Not Me._Svr Is Nothing And AllesOK Then
                RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Server gefunden, lade Versionshistorie ..."))
                ' The version history is fetched with the same UpdateLog request that
                ' CheckForUpdates uses.
                Me.GetUpdLog(Vers, Me._Svr, Me._updLog)
            End If

            If Me._Svr Is Nothing Then
                Me._CanUpdate = False
                If Not AllesOK Then
                    MsgBox("Keine verfügbaren Update-Server gefunden!", MsgBoxStyle.Exclamation, "Update nicht möglich!")
                Else
                    MsgBox("Update-Server liefert keine Updateinformationen!", MsgBoxStyle.Exclamation, "Update nicht möglich!")
                End If
            End If


        Catch ex
            Me._CanUpdate = False
            Result = False
        End Try

        RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Updatesuche abgeschlossen"))
        Return Result
    End Function  ' ReadUpdLog

    ''' <summary>
    ''' Empties the update folder, saves the file list kept by CheckForUpdates, and then downloads
    ''' every entry in order into GblAppSetting.UpdatePath. It returns False and clears CanUpdate
    ''' and CanRestart when a file fails or an exception occurs. A cancellation also clears both
    ''' flags but still returns True.
    ''' </summary>
    Friend Function DownloadUpdate() As Boolean
        Dim Result As Boolean = True
        Dim ErrorOCured As Boolean = False


        Dim FileInf As FileItem


        Dim FSr As StringReader


        Dim FileList As Collection
        Dim FileCount As Integer
        Dim CurretCount As Integer
        Dim CurrDir As DirectoryInfo

        Dim Fakt, CurrSize, FileSize As Integer
        Dim FileString As String = Nothing


        Try
            Me._Abbort = False

            FSr = New StringReader(Me._updList)

            Dim FullSize As Long = 0
            CurretCount = 0
            FileString = Nothing
            FileList = New Collection()
            FileCount = 0
            CurrSize = 0

            ' Every file directly inside the update folder is deleted first, so files from an
            ' earlier download do not mix with this one; subfolders are left in place.
            CurrDir = New DirectoryInfo(GblAppSetting.UpdatePath)
            If CurrDir.Exists Then
                ' Aufräumen
                For Each Datei As System.IO.FileInfo In CurrDir.GetFiles()
                    Datei.Delete()
                Next
            End If
            ' The list is written as plain UTF-8 after the cleanup, because the copy that
            ' GetUpdList saved under the same name was deleted by the loop above.
            WriteFile(GblAppSetting.UpdatePath + "$$$_UpdList.txt", Me._updList, False)

            ' Liste erstellen

            Do
                ' The loop runs once more after the last line, with FileString set to Nothing;
                ' concatenating String.Empty turns that into an empty string, so the entry is
                ' skipped before the loop ends.
                FileString = FSr.ReadLine()

                If (String.Empty + FileString).Trim().Length > 0 Then
                    ' Each non-empty line needs at least "name|size". A named line without "|"
                    ' makes FieldList(1) raise IndexOutOfRangeException, and the Catch turns that
                    ' into a failed download of the whole update.
                    Dim FieldList As String() = FileString.Trim().Split("|".ToCharArray())
                    Dim FileInfo As FileItem = New FileItem()
                    FileInfo.FileName = FieldList(0).Trim()

                    If FileInfo.FileName.Length > 0 Then
                        ' An unparsable size leaves FileSize at 0, which DownLoadFile treats as
                        ' unknown and reads until the stream ends; such a file adds nothing to
                        ' FullSize.
                        If Integer.TryParse(FieldList(1), FileInfo.FileSize) Then FullSize += FileInfo.FileSize
                        FileList.Add(FileInfo)
                    End If
                End If

            Loop While Not FileString Is Nothing

            ' ####################################

            ' Prozentwert für Dateigröße ermitteln

            ' ####################################

            Fakt = 1
            ' Scales the total byte count so the progress maximum fits an Integer; each bound is
            ' Integer.MaxValue times the factor used in its branch. Example: 5,000,000,000 bytes
            ' falls in the second case, giving FileCount 500,000,000 and Fakt 10. A total at or
            ' above the last bound matches no case and leaves FileCount 0 and Fakt 1.
            Select Case FullSize

                Case Is < 2147483647
                    FileCount = CInt(FullSize)
                    Fakt = 1
                Case Is < 21474836470L
                    FileCount = CInt(FullSize \ 10)
                    Fakt = 10
                Case Is < 214748364700L
                    FileCount = CInt(FullSize \ 100)
                    Fakt = 100
                Case Is < 2199023254528L
                    FileCount = CInt(FullSize \ 1024)
                    Fakt = 1024
                Case Is < 2251799812636672L
                    FileCount = CInt(FullSize \ 1048576)
                    Fakt = 1048576
            End Select

            ErrorOCured = False
            Dim I As Integer = 0

            ' CurrSize is passed ByRef, so progress accumulates across all files against the
            ' single maximum FileCount.
            For Each FItem As FileItem In FileList

                I += 1
                RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg("Download Datei " + I.ToString() + " von " + FileList.Count.ToString()))


                ' Stops at the first file that fails; files already written stay in the update
                ' folder.
                If Me.DownLoadFile(Me._Svr, FItem.FileName, FItem.FileSize, GblAppSetting.UpdatePath, CurrSize, FileCount, Fakt) Then
                Else
                    ErrorOCured = True
                    Exit For
                End If

                ' Checks for cancellation between files, in addition to the per-chunk check inside
                ' DownLoadFile.
                If Me._Abbort Then Exit For

            Next


            If Me._Abbort Then

                Me._CanUpdate = False
                Me._CanRestart = False
                MsgBox("Das Update wurde abgebrochen...!", MsgBoxStyle.Exclamation, "Update-Warnung")
            End If

        Catch ex As Exception
            ErrorOCured = True
            Me._CanUpdate = False
            Me._CanRestart = False
            Result = False

        End Try

        ' The error box appears once, whether the error came from a failed file or from an
        ' exception.
        If ErrorOCured Then
            Me._CanUpdate = False
            Me._CanRestart = False
            Result = False
            MsgBox("Beim Update traten Fehler auf!", MsgBoxStyle.Critical, "Update-Warnung")
        End If

        RaiseEvent QuavitoUpdateAction(Me, New QuavitoGatewayAccessActionEventArg(""))
        RaiseEvent QuavitoUpdateProgress(Me, New QuavitoGatewayAccessProgressEventArgs(0, 100))

        Return Result
    End Function  ' DownloadUpdate

#End Region

    ''' <summary>
    ''' Probes "Quavito/IsAvailable" under the server base with a 5-second timeout. Unreachable
    ''' hosts, timeouts and error status codes, which HttpWebRequest raises as WebException, all
    ''' give False.
    ''' </summary>
    Private Function IsServerAvailable(ByVal Svr As QuavitoSvrInfo) As Boolean
        Dim Result As Boolean = True
        Dim Answer As HttpWebResponse = Nothing

        Dim HttpReq As HttpWebRequest

        Dim Server As String = String.Empty
        Dim ex, e2 As Exception


        Try
            ' Only "https" selects a TLS URL; any other protocol text, including an empty one,
            ' builds an http URL.
            Select Case Svr.SvrProtocoll.ToLower()
                Case "http"
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case "https"
                    Server = "https://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case Else
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
            End Select
            ' A base URL with or without a trailing slash yields the same request path, e.g.
            ' "/upd" and "/upd/" both lead to "/upd/Quavito/IsAvailable".
            If Not Server.EndsWith("/") Then Server += "/"
            Server += "Quavito/IsAvailable"


            HttpReq = CType(WebRequest.Create(Server), HttpWebRequest)

            With HttpReq
                .Timeout = 5000
                .UserAgent = Me._UserAgent
                .Method = "Get"
                .KeepAlive = False
                Answer = CType(.GetResponse(), HttpWebResponse)
                Result = Answer.StatusCode = HttpStatusCode.OK
            End With

        Catch ex
            Result = False


        Finally
            ' Closing the response releases the connection; errors while closing are ignored so
            ' they cannot change the result.
            If Not Answer Is Nothing Then
                Try
                    Answer.Close()
                Catch e2
                End Try
            End If
        End Try

        Return Result
    End Function  ' IsServerAvailable

    ''' <summary>
    ''' Requests "HasUpdate/" plus the running version under _UpdateBase with a 10-second timeout;
    ''' True means the server answered 200 OK, and the body is never read.
    ''' </summary>
    Private Function HasUpdate(ByVal Vers As String, ByVal Svr As QuavitoSvrInfo) As Boolean
        Dim Result As Boolean = True
        Dim Answer As HttpWebResponse = Nothing
        Dim HttpReq As HttpWebRequest

        Dim Server As String = String.Empty
        Dim ex, e2 As Exception


        Try
            Select Case Svr.SvrProtocoll.ToLower()
                Case "http"
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case "https"
                    Server = "https://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case Else
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
            End Select
            If Not Server.EndsWith("/") Then Server += "/"
            Server += Me._UpdateBase + "HasUpdate/" + Vers

            HttpReq = CType(WebRequest.Create(Server), HttpWebRequest)

            With HttpReq
                .Timeout = 10000
                .UserAgent = Me._UserAgent
                .Method = "Get"
                .KeepAlive = False
                Answer = CType(.GetResponse(), HttpWebResponse)
                Result = Answer.StatusCode = HttpStatusCode.OK
            End With

        Catch ex
            Result = False


        Finally
            If Not Answer Is Nothing Then
                Try
                    Answer.Close()
                Catch e2
                End Try
            End If
        End Try

        Return Result
    End Function ' HasUpdate

    ''' <summary>
    ''' Downloads the update record list, decodes it, keeps the records that are not older than Vers
    ''' in _VersCol, and reports whether the newest record is strictly newer than Vers.
    ''' </summary>
    Private Function GetUpdInfo(ByVal Vers As String, ByVal Svr As QuavitoSvrInfo, ByRef UpdTyp As QuavitoUpdateType) As Boolean

        Dim Result As Boolean = True
        Dim Answer As HttpWebResponse = Nothing
        Dim Update As String

        Dim HttpReq As HttpWebRequest

        Dim Server As String
        Dim Reader As StreamReader
        Dim SR As StringReader
        Dim UpdLine As String = Nothing
        Dim UpdStep As Integer = 0
        Dim Upd As QuavitoUpdateType = Nothing
        Dim CurrUpdTyp As QuavitoUpdateType
        Dim AktversStr As System.Version

        Dim ex, e2 As Exception


        Try

            Server = String.Empty
            Select Case Svr.SvrProtocoll.ToLower()
                Case "http"
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case "https"
                    Server = "https://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case Else
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
            End Select
            If Not Server.EndsWith("/") Then Server += "/"
            Server += Me._UpdateBase + "UpdateInfo/"

            HttpReq = CType(WebRequest.Create(Server), HttpWebRequest)

            With HttpReq

                .Timeout = 10000
                .UserAgent = Me._UserAgent
                .Method = "Get"
                .KeepAlive = False

                Answer = CType(.GetResponse(), HttpWebResponse)

            End With
            ' The body is read as ASCII Base64 text, decoded to bytes, and then interpreted as
            ' UTF-8 before parsing.
            Reader = New StreamReader(Answer.GetResponseStream(), New ASCIIEncoding())
            Update = New UTF8Encoding().GetString(System.Convert.FromBase64String(Reader.ReadToEnd()))


            SR = New StringReader(Update)
            UpdLine = Nothing
            UpdStep = 0
            Upd = New QuavitoUpdateType()


            ' Records are blocks of non-blank lines separated by blank lines; trimmed lines
            ' starting with an apostrophe are skipped and do not count toward a block.
            Me._VersCol.Clear()
            Do
                UpdLine = SR.ReadLine()

                If Not UpdLine Is Nothing Then

                    If Not UpdLine.Trim().StartsWith("'") Then

                        If UpdLine.Trim().Length = 0 Then
                            Upd = New QuavitoUpdateType()
                            UpdStep = 0
                        Else
                            Select Case UpdStep
                                Case 0 : Upd.VersStr = UpdLine.Trim()

                                Case 1 : Upd.Type = UpdLine.Trim()

                                Case 2 : Upd.Stand = UpdLine.Trim()

                                Case 3 : Upd.Status = UpdLine.Trim()
                                    ' vor dem Hinzufügen Auflistung nur des gewünschten Updates

                                    If Me._VersCol.Count = 0 Then Me._UpdType = Upd

                                    If New System.Version(Upd.VersStr).CompareTo(New System.Version(Vers)) >= 0 Then
                                        Me._VersCol.Add(Upd)
                                    Else
                                        Exit Do
                                    End If


                            End Select

                            ' Lines after the fourth of a block still raise UpdStep but match no
                            ' case, until a blank line resets it.
                            UpdStep += 1
                        End If
                    End If
                End If
            Loop While Not UpdLine Is Nothing


            AktversStr = Nothing
            ' If no record was completed, UpdTyp keeps its earlier contents, and a Nothing or
            ' malformed version throws here, so the Catch returns False.
            AktversStr = New System.Version(UpdTyp.VersStr)

            If Not AktversStr Is Nothing Then


                ' Only a strictly newer first record counts as an update. In that case any kept
                ' record with the "$$" mark, including one for the running version itself, makes
                ' the update mandatory.
                If AktversStr.CompareTo(New System.Version(Vers)) > 0 Then

                    For Each Typ As QuavitoUpdateType In Me._VersCol
                        CurrUpdTyp = Typ
                        If CurrUpdTyp.IsMandatory() Then
                            Me._updMandatory = True
                            Exit For
                        End If
                    Next

                    Result = True
                Else
                    Result = False
                    Me._updMandatory = False
                End If
            End If


        Catch ex
            Result = False


        Finally
            If Not Answer Is Nothing Then
                Try
                    Answer.Close()
                Catch e2
                End Try
            End If
        End Try

        Return Result
    End Function  ' GetUpdInfo

    ''' <summary>
    ''' Fetches "UpdateLog/" with a 15-second timeout and decodes the Base64 body to UTF-8 text. On
    ''' failure UpdLog keeps its previous value, which both callers have cleared beforehand.
    ''' </summary>
    Private Function GetUpdLog(ByVal Vers As String, ByVal Svr As QuavitoSvrInfo, ByRef UpdLog As String) As Boolean
        Dim Result As Boolean = True
        Dim Answer As HttpWebResponse = Nothing
        Dim UpdDta As String

        Dim HttpReq As HttpWebRequest

        Dim Server As String
        Dim Reader As StreamReader

        Dim ex, e2 As Exception


        Try

            Server = String.Empty
            Select Case Svr.SvrProtocoll.ToLower()
                Case "http"
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case "https"
                    Server = "https://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case Else
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
            End Select
            If Not Server.EndsWith("/") Then Server += "/"
            Server += Me._UpdateBase + "UpdateLog/"

            HttpReq = CType(WebRequest.Create(Server), HttpWebRequest)

            With HttpReq

                .Timeout = 15000
                .UserAgent = Me._UserAgent
                .Method = "Get"
                .KeepAlive = False

                Answer = CType(.GetResponse(), HttpWebResponse)

            End With

            Reader = New StreamReader(Answer.GetResponseStream(), New ASCIIEncoding())
            UpdDta = Reader.ReadToEnd()


            UpdLog = New UTF8Encoding().GetString(System.Convert.FromBase64String(UpdDta))


        Catch ex
            Result = False

        Finally

            If Not Answer Is Nothing Then
                Try
                    Answer.Close()
                Catch e2
                End Try
            End If
        End Try

        Return Result
    End Function  ' GetUpdLog

    ''' <summary>
    ''' Fetches "UpdateList/" with a 5-second timeout; on failure UpdList becomes empty, so
    ''' CheckForUpdates leaves CanUpdate False.
    ''' </summary>
    Private Function GetUpdList(ByVal Vers As String, ByVal Svr As QuavitoSvrInfo, ByRef UpdList As String) As Boolean
        Dim Result As Boolean = True
        Dim Answer As HttpWebResponse = Nothing

        Dim HttpReq As HttpWebRequest
        Dim UpdDta As String
        Dim Server As String
        Dim Reader As StreamReader

        Dim ex, e2 As Exception


        Try

            Server = String.Empty
            Select Case Svr.SvrProtocoll.ToLower()
                Case "http"
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case "https"
                    Server = "https://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case Else
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
            End Select
            If Not Server.EndsWith("/") Then Server += "/"
            Server += Me._UpdateBase + "UpdateList/"

            HttpReq = CType(WebRequest.Create(Server), HttpWebRequest)

            With HttpReq

                .Timeout = 5000
                .UserAgent = Me._UserAgent
                .Method = "Get"
                .KeepAlive = False

                Answer = CType(.GetResponse(), HttpWebResponse)

            End With

            Reader = New StreamReader(Answer.GetResponseStream(), New ASCIIEncoding())
            UpdDta = Reader.ReadToEnd()


            UpdList = New UTF8Encoding().GetString(System.Convert.FromBase64String(UpdDta))
            ' The raw Base64 text goes to the two-argument WriteFile overload, which decodes it,
            ' so the saved file holds the decoded list.
            WriteFile(GblAppSetting.UpdatePath + "$$$_UpdList.txt", UpdDta)


        Catch ex
            Result = False
            UpdList = String.Empty


        Finally

            If Not Answer Is Nothing Then
                Try
                    Answer.Close()
                Catch e2
                End Try
            End If
        End Try

        Return Result
    End Function  ' GetUpdList


    ''' <summary>
    ''' Fetches "UpdateFile/" plus the name and returns the body as ASCII text without decoding; no
    ''' timeout is set, so the request default applies.
    ''' </summary>
    Private Function GetUpdFile(ByVal Svr As QuavitoSvrInfo, ByVal FileName As String, ByRef Data As String) As Boolean
        Dim Result As Boolean = True
        Dim Answer As HttpWebResponse = Nothing

        Dim HttpReq As HttpWebRequest
        Dim UpdDta As String
        Dim Server As String
        Dim Reader As StreamReader

        Dim ex, e2 As Exception


        Try

            Server = String.Empty
            Select Case Svr.SvrProtocoll.ToLower()
                Case "http"
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case "https"
                    Server = "https://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
                Case Else
                    Server = "http://" + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
            End Select
            If Not Server.EndsWith("/") Then Server += "/"
            Server += Me._UpdateBase + "UpdateFile/" + FileName

            HttpReq = CType(WebRequest.Create(Server), HttpWebRequest)

            With HttpReq

                .UserAgent = Me._UserAgent
                .Method = "Get"
                .KeepAlive = False

                Answer = CType(.GetResponse(), HttpWebResponse)

            End With

            Reader = New StreamReader(Answer.GetResponseStream(), New ASCIIEncoding())
            UpdDta = Reader.ReadToEnd()

            Data = UpdDta

        Catch ex
            Result = False

        Finally

            If Not Answer Is Nothing Then
                Try
                    Answer.Close()
                Catch e2
                End Try
            End If

        End Try

        Return Result
    End Function  ' GetUpdFile

    ''' <summary>
    ''' Treats FileData as Base64 unless told otherwise.
    ''' </summary>
    Private Function WriteFile(ByVal FileName As String, ByVal FileData As String) As Boolean
        Return Me.WriteFile(FileName, FileData, True)
    End Function

    ''' <summary>
    ''' Creates a missing parent folder and overwrites any existing file through FileMode.Create.
    ''' With IsBase64 the text is decoded to bytes; otherwise it is written as UTF-8. Invalid Base64
    ''' fails after the stream is opened, so the result is False and an empty file is left behind.
    ''' </summary>
    Private Function WriteFile(ByVal FileName As String, ByVal FileData As String, ByVal IsBase64 As Boolean) As Boolean
        Dim Result As Boolean = True


        Dim FStr As FileStream = Nothing

        Dim CurrFile As FileInfo
        Dim ByteArray As Byte()
        Dim ex, e2 As Exception


        Try

            CurrFile = New FileInfo(FileName)

            If CurrFile.Exists Then
            Else
                If CurrFile.Directory.Exists Then
                Else
                    CurrFile.Directory.Create()
                End If
            End If


            FStr = New FileStream(FileName, FileMode.Create)

            ByteArray = Nothing

            If IsBase64 Then
                ByteArray = System.Convert.FromBase64String(FileData)
            Else
                ByteArray = New UTF8Encoding().GetBytes(FileData)
            End If
            FStr.Write(ByteArray, 0, ByteArray.Length)
            FStr.Flush()

        Catch ex
            Result = False

        Finally

            If Not FStr Is Nothing Then
                Try
                    FStr.Close()
                    FStr.Dispose()
                Catch e2
                End Try

            End If

        End Try

        Return Result
    End Function  ' WriteFile


    ''' <summary>
    ''' Streams one file to TargetPath + FileName in 8 KB chunks while updating the shared progress
    ''' counter, with CurrSize and MaxSize in units of Fakt bytes. Returns False when the name
    ''' resolves outside TargetPath, on any exception, or when fewer than FileSize bytes arrived
    ''' without a cancel.
    ''' </summary>
    Private Function DownLoadFile(ByVal Svr As QuavitoSvrInfo, ByVal FileName As String, ByVal FileSize As Integer, ByVal TargetPath As String, ByRef CurrSize As Integer, ByVal MaxSize As Integer, ByVal Fakt As Integer) As Boolean
        Dim Result As Boolean = True

        Dim FStr As FileStream = Nothing
        Dim Answer As HttpWebResponse = Nothing

        Dim Reader As BinaryReader
        Dim ByteArray As Byte()
        Dim Writer As BinaryWriter
        Dim BRead As Integer
        Dim TargPath As DirectoryInfo
        Dim HttpReq As HttpWebRequest

        Dim ByteCount, ByReadFinal As Integer
        Dim ListFullLength As Long
        Dim Server, ListClear As String

        Dim ex, e2, e3, e4 As Exception


        Try
            ' The file name comes from the server list, so its resolved path is checked before any
            ' folder, request or file is created. TargetPath has to end with a separator for the
            ' concatenation to point inside it.
            If Not Me.IsInsideFolder(TargetPath, TargetPath + FileName) Then Return False

            TargPath = New DirectoryInfo(TargetPath)

            If Not TargPath.Exists Then
                TargPath.Create()
            End If

            Result = True

            ' Uses the same protocol rule as the other requests, written as one expression.
            Server = If(Svr.SvrProtocoll.ToLower() = "https", "https://", "http://") + Svr.SvrIp + ":" + Svr.SvrPort.ToString() + Svr.SvrBaseURL
            If Not Server.EndsWith("/") Then Server += "/"
            Server += Me._UpdateBase + "UpdateFile/" + FileName

            HttpReq = CType(WebRequest.Create(Server), HttpWebRequest)

            With HttpReq
                .UserAgent = Me._UserAgent
                .Method = "Get"
                .KeepAlive = False

                Answer = CType(.GetResponse(), System.Net.HttpWebResponse)

            End With


            ByteArray = New Byte(8191) {}
            Reader = New BinaryReader(Answer.GetResponseStream())
            FStr = New FileStream(TargetPath + FileName, FileMode.Create)
            Writer = New BinaryWriter(FStr)


            BRead = 0
            ByteCount = 0
            ListFullLength = 0
            ByReadFinal = 0

            Do
                ' Read may return fewer bytes than the buffer holds, so only BRead bytes are
                ' written.
                BRead = Reader.Read(ByteArray, 0, ByteArray.Length)

                ByReadFinal += BRead
                Writer.Write(ByteArray, 0, BRead)
                ' Converts the counter back to bytes, adds this chunk and scales it down again,
                ' capped at MaxSize. Example with Fakt 1024, CurrSize 100 and a full 8192-byte
                ' chunk: 102400 + 8192 = 110592, and dividing by 1024 gives 108.
                ListFullLength = CurrSize * Fakt + BRead

                If CInt(ListFullLength \ Fakt) > MaxSize Then
                    CurrSize = MaxSize
                Else
                    CurrSize = CInt(ListFullLength \ Fakt)
                End If

                ' The loop ends at the end of the stream, once a known size has been reached, or
                ' on cancel. A final chunk that passes FileSize is still written in full.
                RaiseEvent QuavitoUpdateProgress(Me, New QuavitoGatewayAccessProgressEventArgs(CurrSize, MaxSize))

            Loop While Not (BRead <= 0 Or (FileSize > 0 And ByReadFinal >= FileSize) Or Me._Abbort)

            ' A short transfer of known size fails, but a cancelled one does not; the partial file
            ' stays on disk in both cases.
            If FileSize > 0 And ByReadFinal < FileSize And Not Me._Abbort Then Result = False


            Writer.Flush()
            FStr.Flush()
            ' Closing Writer also closes FStr; the Finally block closes FStr and Answer again and
            ' ignores errors there.
            Reader.Close()
            Writer.Close()
            Try
                Answer.Close()
            Catch e2
            End Try

        Catch ex
            Result = False


        Finally

            If Not Answer Is Nothing Then
                Try
                    Answer.Close()
                Catch e3
                End Try
            End If

            If Not FStr Is Nothing Then
                Try
                    FStr.Close()
                Catch e4
                End Try
            End If
        End Try

        Return Result

    End Function  ' DownLoadFile

    ''' <summary>
    ''' Resolves both paths to absolute form, which collapses "." and ".." segments, and accepts
    ''' FilePath only if it lies strictly below BasePath. The part of FilePath after BasePath's
    ''' length is appended to the base, so FilePath must start with BasePath, as DownLoadFile
    ''' ensures. Example: base "C:\Upd\" with name "..\x.exe" resolves to "C:\x.exe", which does not
    ''' start with "C:\Upd\", so the result is False.
    ''' </summary>
    Private Function IsInsideFolder(ByVal BasePath As String, ByVal FilePath As String) As Boolean
        ' An empty or Nothing base stands for the current directory.
        Dim BaseFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(BasePath), ".", BasePath))
        ' The trailing separator stops a sibling folder such as "C:\Updates" from matching the
        ' base "C:\Upd".
        If Not BaseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then BaseFull += Path.DirectorySeparatorChar
        Dim FileFull As String = Path.GetFullPath(If(String.IsNullOrEmpty(BasePath), ".", BasePath) + FilePath.Substring(If(BasePath, String.Empty).Length))
        ' The length test rejects the folder itself, and the prefix comparison ignores case.
        ' Invalid path characters make GetFullPath throw, which DownLoadFile's Catch turns into
        ' False.
        Return FileFull.Length > BaseFull.Length AndAlso FileFull.StartsWith(BaseFull, StringComparison.OrdinalIgnoreCase)
    End Function  ' IsInsideFolder



End Class  ' QuavitoUpdCheck
