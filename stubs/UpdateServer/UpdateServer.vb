' UpdateServer: a small stand-in for the Weltenor update server, which cannot be had here. It is NOT the
' product's server. DorreNex (022_DorreNex, frmHpt) asks it over HTTP on 127.0.0.1:
'   <base>/Quavito/Update/HasUpdate/<version>  200 while the folder holds update files (404 if none or no
'                                              version), base64 of "1"/"0": newer than <version> or not
'   <base>/Quavito/Update/UpdateInfo/          base64 of UTF-8 lines: version, type, date (Stand), status
'   <base>/Quavito/Update/UpdateLog/           base64 of UTF-8 text: the version and the files it brings
'   <base>/Quavito/Update/UpdateList/          base64 of UTF-8 lines "name|size", one per update file
'   <base>/Quavito/Update/UpdateFile/<name>    the file's bytes as they are (frmHpt.DownLoadFile writes them raw)
'   <base>/Quavito/Updt/<x.y>/<one of the five>  the same five as the client (019, QuavitoUpdCheck) asks them,
'                                              under its own major.minor; any <x.y> is served from the one folder
'   <base>/Quavito/IsAvailable                 200 while the folder exists (the client's check before it asks)
' Every answer is computed from the folder of update files and the version given at start. The log starts with
' "@@<version>", the header line by which the client (UcUpdate) tells the versions' notes apart.
'
' Start: mono UpdateServer.exe <update folder> <version> [--port N] [--servers Servers.txt] [--type cnp|setup]
'                              [--cut N]
'   Without --port the port is read from DorreNex's server list (GblAppSetting.NwServersFile, the line whose
'   roles hold "TUS;"); --servers names another copy of that file. --cut N ends every file download after
'   N bytes by dropping the connection (a line that breaks partway).

Public Module UpdateServerStub

    Private _Folder As DirectoryInfo
    Private _Version As Version
    Private _Type As String = "cnp"
    Private _Cut As Long = -1

    Public Function Main(ByVal args() As String) As Integer
        Dim port As Integer = 0
        Dim serversFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Weltenor", "Client10", "Servers.txt")
        Dim plain As New List(Of String)
        Try
            Dim i As Integer = 0
            Do While i < args.Length
                Select Case args(i).ToLowerInvariant
                    Case "--port" : i += 1 : port = Integer.Parse(args(i))
                    Case "--servers" : i += 1 : serversFile = args(i)
                    Case "--type" : i += 1 : _Type = args(i)
                    Case "--cut" : i += 1 : _Cut = Long.Parse(args(i))
                    Case Else : plain.Add(args(i))
                End Select
                i += 1
            Loop
            If plain.Count <> 2 Then Throw New ArgumentException("folder and version expected")
            _Folder = New DirectoryInfo(plain(0))
            If Not _Folder.Exists Then Throw New ArgumentException("no such folder: " & plain(0))
            _Version = New Version(plain(1))
            If port = 0 Then port = PortFromServerList(serversFile)
        Catch ex As Exception
            Console.Error.WriteLine("UpdateServer: " & ex.Message)
            Console.Error.WriteLine("usage: UpdateServer.exe <update folder> <version> [--port N] [--servers Servers.txt] [--type cnp|setup] [--cut N]")
            Return 2
        End Try

        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & port.ToString & "/")
        listener.Start()
        Console.WriteLine("UpdateServer: http://127.0.0.1:" & port.ToString & "/  folder " & _Folder.FullName & "  version " & _Version.ToString)
        Console.Out.Flush()
        Do
            Dim ctx As HttpListenerContext = listener.GetContext()
            Try
                Answer(ctx)
            Catch ex As Exception
                Console.WriteLine("  failed: " & ex.Message)
                Try
                    ctx.Response.Abort()
                Catch
                End Try
            End Try
        Loop
    End Function

    ''' <summary>The port of the first update server (roles "TUS;") in DorreNex's server list.</summary>
    Private Function PortFromServerList(ByVal serversFile As String) As Integer
        For Each line As String In File.ReadAllLines(serversFile)
            Dim f() As String = line.Trim.Split("|"c)
            If f.Length = 7 AndAlso f(0).ToLowerInvariant.Contains("tus;") Then Return Integer.Parse(f(2).Trim)
        Next
        Throw New ArgumentException("no update server (TUS;) in " & serversFile)
    End Function

    Private Function UpdateFiles() As FileInfo()
        _Folder.Refresh()
        Dim files() As FileInfo = _Folder.GetFiles()
        Array.Sort(files, Function(a, b) String.CompareOrdinal(a.Name, b.Name))
        Return files
    End Function

    Private Sub Answer(ByVal ctx As HttpListenerContext)
        Dim url As String = Uri.UnescapeDataString(ctx.Request.Url.AbsolutePath)
        Console.WriteLine(ctx.Request.HttpMethod & " " & url)
        If url.EndsWith("/Quavito/IsAvailable", StringComparison.OrdinalIgnoreCase) Then
            Send(ctx, If(_Folder.Exists, 200, 404), Nothing)
            Return
        End If
        url = RegularExpressions.Regex.Replace(url, "/Quavito/Updt/[^/]+/", "/Quavito/Update/", RegularExpressions.RegexOptions.IgnoreCase)
        Dim at As Integer = url.IndexOf("/Quavito/Update/", StringComparison.OrdinalIgnoreCase)
        If at < 0 Then
            Send(ctx, 404, Nothing)
            Return
        End If
        Dim rest As String = url.Substring(at + "/Quavito/Update/".Length)
        Dim cmd As String = rest
        Dim arg As String = String.Empty
        If rest.Contains("/") Then
            cmd = rest.Substring(0, rest.IndexOf("/"))
            arg = rest.Substring(rest.IndexOf("/") + 1)
        End If

        Dim files() As FileInfo = UpdateFiles()
        Select Case cmd.ToLowerInvariant
            Case "hasupdate"
                Dim asked As Version = Nothing
                If files.Length = 0 OrElse Not Version.TryParse(arg, asked) Then
                    Send(ctx, 404, Nothing)
                Else
                    SendText(ctx, If(_Version.CompareTo(asked) > 0, "1", "0"))
                End If

            Case "updateinfo"
                Dim sb As New StringBuilder
                sb.AppendLine("' Version, Typ, Stand, Status")
                sb.AppendLine(_Version.ToString)
                sb.AppendLine(_Type)
                sb.AppendLine(Newest(files).ToString("dd.MM.yyyy HH:mm"))
                sb.AppendLine(files.Length.ToString & " Datei(en), " & TotalSize(files).ToString & " Bytes")
                SendText(ctx, sb.ToString)

            Case "updatelog"
                Dim sb As New StringBuilder
                sb.AppendLine("@@" & _Version.ToString)
                sb.AppendLine("Version " & _Version.ToString & " vom " & Newest(files).ToString("dd.MM.yyyy"))
                For Each f As FileInfo In files
                    sb.AppendLine("  " & f.Name & "  " & f.Length.ToString & " Bytes  " & f.LastWriteTime.ToString("dd.MM.yyyy HH:mm"))
                Next
                SendText(ctx, sb.ToString)

            Case "updatelist"
                Dim sb As New StringBuilder
                For Each f As FileInfo In files
                    sb.AppendLine(f.Name & "|" & f.Length.ToString)
                Next
                SendText(ctx, sb.ToString)

            Case "updatefile"
                Dim f As FileInfo = Array.Find(files, Function(x) x.Name = arg)
                If f Is Nothing Then
                    Send(ctx, 404, Nothing)
                Else
                    Dim data() As Byte = File.ReadAllBytes(f.FullName)
                    If _Cut >= 0 AndAlso _Cut < data.Length Then
                        ' The header promises the whole file; the connection drops after _Cut bytes.
                        ctx.Response.ContentLength64 = data.Length
                        ctx.Response.OutputStream.Write(data, 0, CInt(_Cut))
                        ctx.Response.OutputStream.Flush()
                        ctx.Response.Abort()
                        Console.WriteLine("  cut after " & _Cut.ToString & " of " & data.Length.ToString & " bytes")
                    Else
                        Send(ctx, 200, data)
                    End If
                End If

            Case Else
                Send(ctx, 404, Nothing)
        End Select
    End Sub

    Private Function Newest(ByVal files() As FileInfo) As Date
        Dim d As Date = Date.MinValue
        For Each f As FileInfo In files
            If f.LastWriteTime > d Then d = f.LastWriteTime
        Next
        Return d
    End Function

    Private Function TotalSize(ByVal files() As FileInfo) As Long
        Dim n As Long = 0
        For Each f As FileInfo In files
            n += f.Length
        Next
        Return n
    End Function

    Private Sub SendText(ByVal ctx As HttpListenerContext, ByVal text As String)
        Send(ctx, 200, Encoding.ASCII.GetBytes(Convert.ToBase64String(New UTF8Encoding(False).GetBytes(text))))
    End Sub

    Private Sub Send(ByVal ctx As HttpListenerContext, ByVal status As Integer, ByVal data() As Byte)
        ctx.Response.StatusCode = status
        If data Is Nothing Then data = New Byte() {}
        ctx.Response.ContentLength64 = data.Length
        ctx.Response.OutputStream.Write(data, 0, data.Length)
        ctx.Response.Close()
        Console.WriteLine("  " & status.ToString & ", " & data.Length.ToString & " bytes")
    End Sub

End Module
