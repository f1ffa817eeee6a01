Imports System.Net.Sockets
Imports System.Runtime.CompilerServices

''' <summary>
''' Stellt Funktionen zur erleichterung der TCP-Kommunikation zur Verfügung.
''' </summary>
Public Class KsTcpStdHelper

    ''' <summary>
    ''' Speichert Entsprechungen von Extensions und Mime-Typen.
    ''' </summary>
    Private Shared _sDictMime As New Dictionary(Of String, String)

    ''' <summary>
    ''' Gibt den Mime-Tpyn anhand der Endung zurück.
    ''' </summary>
    ''' <param name="FileName">Endung einer Datei.</param>
    ''' <returns>Der zur Extension passenden Mime-Typ oder 
    ''' einen leeren String, wenn der Typ unbekannt ist oder die Angabe nicht dem Format entspricht.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetMimeType(ByVal FileName As String) As String

        ' Any exception ends in an empty string, including the one from a null FileName.
        ' Callers therefore cannot tell an unknown type from a failure.
        Try

            ' Prüfen, ob die Dictionary noch leer ist und ggf. einlesen.

            SyncLock _sDictMime

            If _sDictMime.Count = 0 Then

                ' The table is loaded on first use. If the file is missing or yields no
                ' entries, the dictionary stays empty and every later call reads the file
                ' again.
                ReadMimeTypes()

            End If

            ' Extbension ermitteln und und zur übereinstimmung suchen.

            Dim ext As String = IO.Path.GetExtension(FileName).ToLower()

            ' Lookup uses the lowercased extension with its dot, e.g. "Report.PDF" gives
            ' ".pdf". Keys in the mapping file need the leading dot to match.
            If _sDictMime.ContainsKey(ext) Then

                Return _sDictMime(ext)

            End If

            End SyncLock

            Return String.Empty


        Catch ex As Exception

            Return String.Empty

        End Try


    End Function

    ''' <summary>
    ''' Gibt den Mime-Tpyn zu einer Datei anhand der Endung zurück.
    ''' </summary>
    ''' <param name="File">Dateiname.</param>
    ''' <returns>Der zur Extension passenden Mime-Typ oder 
    ''' einen leeren String, wenn der Typ unbekannt ist.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetMimeType(ByVal File As IO.FileInfo) As String

        Try

            Dim ext As String = String.Empty

            If File Is Nothing Then

                Return String.Empty

            End If

            ext = File.Extension.ToLower()

            ' Passing only the extension works because Path.GetExtension(".pdf") returns
            ' ".pdf" unchanged.
            Return GetMimeType(ext)

        Catch ex As Exception

            Return String.Empty

        End Try

    End Function


    ''' <summary>
    ''' Prüft, ob eine Socket-Verbindung noch besteht.
    ''' </summary>
    ''' <param name="Socket">Das zu testende geöffnete Socket.</param>
    ''' <returns>Gibt True zurück, wenn das Socket verbunden ist, ansonsten wird 
    ''' False übergen.</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Shared Function TcpIsConnected(ByVal Socket As Socket) As Boolean

        ' Nothing assigned to an Integer is 0.
        Dim dmyNativeErrCode As Integer = Nothing
        Dim dmySendBlock As Boolean

        Return TcpIsConnected(Socket, dmyNativeErrCode, dmySendBlock)

    End Function

    ''' <summary>
    ''' Prüft, ob eine Socket-Verbindung noch besteht.
    ''' </summary>
    ''' <param name="Socket">Das zu testende geöffnete Socket.</param>
    ''' <param name="SendBlock">gibt an, ob die Verbindung blockiert hat.</param>
    ''' <returns>Gibt True zurück, wenn das Socket verbunden ist, ansonsten wird 
    ''' False übergen.</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Shared Function TcpIsConnected(ByVal Socket As Socket, ByRef SendBlock As Boolean) As Boolean

        Dim dmyNativeErrCode As Integer = Nothing

        Return TcpIsConnected(Socket, dmyNativeErrCode, SendBlock)

    End Function

    ''' <summary>
    ''' Prüft, ob eine Socket-Verbindung noch besteht.
    ''' </summary>
    ''' <param name="Socket">Das zu testende geöffnete Socket.</param>
    ''' <param name="SendBlock">gibt an, ob die Verbindung blockiert hat.</param>
    ''' <param name="NatErrCode">Gibt im Fehlerfall den Nativen Fehlercode zurück.</param>
    ''' <returns>Gibt True zurück, wenn das Socket verbunden ist, ansonsten wird 
    ''' False übergen.</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Shared Function TcpIsConnected(ByVal Socket As Socket, ByRef NatErrCode As Integer,
                                       ByRef SendBlock As Boolean) As Boolean

        ' Synchronized on a Shared method locks on the type, so all connection checks in the
        ' process run one at a time. The nested call from the other overloads re-enters the
        ' same lock, which Monitor allows.
        Try

            ' Starts as False, so every path that does not reach a successful or would-block
            ' send reports a lost connection.
            TcpIsConnected = False

            If Socket Is Nothing Then

                TcpIsConnected = False
                Return False

            End If

            ' Also excludes any other code that locks the same socket object while the probe
            ' runs.
            SyncLock Socket

                ' The blocking mode is saved here and restored after the probe. The inner
                ' Catch blocks take every exception from Send, so the restore is always
                ' reached.
                Dim OrgBlocking As Boolean = Socket.Blocking
                Dim buffer(0) As Byte

                SendBlock = False
                NatErrCode = Nothing

                Try

                    ' A zero-byte send puts no payload on the wire, but it still raises a
                    ' SocketException when the connection is broken.
                    Socket.Send(buffer, 0, SocketFlags.None)
                    TcpIsConnected = True

                Catch ex As SocketException

                    ' Durch Aufruf von Send() kann Blockade (NativeError 10035) auftreten.

                    If ex.NativeErrorCode = SocketError.WouldBlock Then

                        TcpIsConnected = True
                        SendBlock = True

                    Else

                        ' Any other socket error leaves the result False and hands the native
                        ' code to the caller. NatErrCode stays 0 when the send succeeds or
                        ' only would block.
                        NatErrCode = ex.NativeErrorCode

                    End If

                Catch ex As ObjectDisposedException

                    TcpIsConnected = False

                Catch ex As Exception

                    TcpIsConnected = False

                End Try

                Socket.Blocking = OrgBlocking

            End SyncLock

        Catch ex As Exception

            TcpIsConnected = False

        End Try

    End Function

    ''' <summary>
    ''' Prüft, ob eine Socket-Verbindung noch besteht.
    ''' </summary>
    ''' <param name="TcpClient">Der zu testende geöffnete TCP-Client.</param>
    ''' <returns>Gibt True zurück, wenn das Socket verbunden ist, ansonsten wird 
    ''' False übergen.</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Shared Function TcpIsConnected(ByVal TcpClient As TcpClient) As Boolean

        Dim dmyNativeErrCode As Integer = Nothing
        Dim dmySendBlock As Boolean

        ' A null client returns False here, because reading .Client from it would throw.
        If TcpClient Is Nothing Then

            Return False

        End If

        Return TcpIsConnected(TcpClient.Client, dmyNativeErrCode, dmySendBlock)

    End Function

    ''' <summary>
    ''' Prüft, ob eine Socket-Verbindung noch besteht.
    ''' </summary>
    ''' <param name="TcpClient">Der zu testende geöffnete TCP-Client.</param>
    ''' <param name="SendBlock">gibt an, ob die Verbindung blockiert hat.</param>
    ''' <returns>Gibt True zurück, wenn das Socket verbunden ist, ansonsten wird 
    ''' False übergen.</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Shared Function TcpIsConnected(ByVal TcpClient As TcpClient, ByRef SendBlock As Boolean) As Boolean

        Dim dmyNativeErrCode As Integer = Nothing

        If TcpClient Is Nothing Then

            Return False

        End If

        Return TcpIsConnected(TcpClient.Client, dmyNativeErrCode, SendBlock)

    End Function

    ''' <summary>
    ''' Prüft, ob eine Socket-Verbindung noch besteht.
    ''' </summary>
    ''' <param name="TcpClient">Der zu testende geöffnete TCP-Client.</param>
    ''' <param name="SendBlock">gibt an, ob die Verbindung blockiert hat.</param>
    ''' <param name="NatErrCode">Gibt im Fehlerfall den Nativen Fehlercode zurück.</param>
    ''' <returns>Gibt True zurück, wenn das Socket verbunden ist, ansonsten wird 
    ''' False übergen.</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Overloads Shared Function TcpIsConnected(ByVal TcpClient As TcpClient, ByRef NatErrCode As Integer,
                                       ByRef SendBlock As Boolean) As Boolean

        If TcpClient Is Nothing Then

            Return False

        End If

        Return TcpIsConnected(TcpClient.Client, NatErrCode, SendBlock)

    End Function

    ''' <summary>
    ''' Stellt die MimeTypes bereit.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub ReadMimeTypes()

        Dim mimeStrm As IO.StreamReader = Nothing

        Try

            ' Clearing first makes each load a full replacement. If reading fails midway, the
            ' table is emptied again so that the next lookup reloads it.
            _sDictMime.Clear()

            ' Datei vorbereiten (Zu lesende Datei).

            Dim strPath As String = AppDomain.CurrentDomain.BaseDirectory & COMPONENT_MIMETYPES
            Dim file As IO.FileInfo = New IO.FileInfo(strPath)

            If Not file.Exists Then

                ' Der Dictionary bereits geleert worden, da hier ein 
                ' explizites überschreiben der Daten stattfindet.

                Return

            End If

            ' Datei öffnen und zum Stream hinzufügen.

            Dim strLine As String = vbNullString
            Dim arrLine() As String = Nothing

            mimeStrm = file.OpenText

            ' The loop ends after ReadLine returns Nothing at end of file. That last Nothing
            ' is skipped by the IsNullOrEmpty test.
            Do

                strLine = mimeStrm.ReadLine()

                ' Blank lines are skipped, and lines starting with an apostrophe or with REM
                ' in any case are treated as comments.
                If Not String.IsNullOrEmpty(strLine) AndAlso
                    Not (strLine.StartsWith("'") Or strLine.ToUpper().StartsWith("REM")) Then

                    ' Daten aufteilen und in Dictionary ablegen.

                    arrLine = strLine.Split(New Char() {"|"c})
                    ' Expected line format is "extension|type", e.g. ".txt|text/plain". Keys
                    ' are lowercased to match the lowercased lookup. A line without "|" is
                    ' skipped.
                    arrLine(0) = arrLine(0).ToLower()

                    ' A repeated extension takes the type from its last line in the file.
                    If arrLine.Length < 2 Then

                    ElseIf _sDictMime.ContainsKey(arrLine(0)) Then

                        _sDictMime(arrLine(0)) = arrLine(1)

                    Else

                        _sDictMime.Add(arrLine(0), arrLine(1))

                    End If


                End If

            Loop While Not strLine Is Nothing

        Catch ex As Exception

            ' Der Dictionry bereits geleert worden, da hier ein 
            ' explizites überschreiben der Daten stattfindet.
            _sDictMime.Clear()

        Finally

            ' Close and Dispose are guarded separately so that an error in one cannot escape
            ' the Finally block.
            If Not mimeStrm Is Nothing Then

                Try

                    mimeStrm.Close()

                Catch

                End Try

                Try

                    mimeStrm.Dispose()

                Catch

                End Try

            End If

        End Try

    End Sub

End Class
