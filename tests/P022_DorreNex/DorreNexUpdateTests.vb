Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Windows.Forms
Imports Xunit

Namespace P022_DorreNex

    ''' <summary>
    ''' The updater window (DorreNex.frmHpt) against the update-server stand-in (stubs/UpdateServer) on loopback.
    ''' frmHpt reads its server list from GblAppSetting.NwServersFile (CommonApplicationData\Weltenor\Client10\):
    ''' under Mono that path needs MONO_IOMAP=all, as for every run of the client. frmHpt copies updates into the
    ''' base folder of the running program, here the tests' bin folder: the update files are named p022_*.
    ''' </summary>
    Public Class DorreNexUpdateTests

        ' frmHpt falls back to this version when no "vers..." argument is on the command line (the test host has none).
        Private Const ClientVersion As String = "0.5.0.0"

        <Fact>
        Public Sub UpdateRun_NewerVersion_DownloadsAndPutsNewFilesInPlace()
            Using env As New UpdateEnvironment()
                env.AddUpdateFile("p022_alpha.txt", Text.Encoding.UTF8.GetBytes("neue Fassung"))
                env.AddUpdateFile("p022_beta.bin", RandomBytes(150000))
                env.PutInstalledFile("p022_alpha.txt", "alte Fassung")
                env.StartServer("1.2.0.0")

                Dim seen As UiSeen = RunUpdater(clickNews:=True, clickUpdate:=True, abortWhenStalled:=False)

                Assert.StartsWith("Gefundenes Update:", seen.FirstLabel)
                Assert.Contains("Version: 1.2.0.0", seen.FirstLabel)
                Assert.Contains("Update-Typ: Direkt", seen.FirstLabel)
                Assert.Contains("p022_beta.bin  150000 Bytes", seen.News)
                Assert.Equal("Das Update wurde erfolgreich abgeschlossen", seen.FinalLabel)
                Assert.DoesNotContain("Beim Update traten Fehler auf!", seen.Messages)
                For Each name As String In {"p022_alpha.txt", "p022_beta.bin"}
                    Assert.Equal(File.ReadAllBytes(env.UpdateFile(name)), File.ReadAllBytes(env.InstalledFile(name)))
                Next
            End Using
        End Sub

        <Fact>
        Public Sub UpdateRun_ServerVersionNotNewer_OffersNoUpdate()
            Using env As New UpdateEnvironment()
                env.AddUpdateFile("p022_alpha.txt", Text.Encoding.UTF8.GetBytes("gleiche Fassung"))
                env.PutInstalledFile("p022_alpha.txt", "installiert")
                env.StartServer(ClientVersion)

                Dim seen As UiSeen = RunUpdater(clickNews:=False, clickUpdate:=False, abortWhenStalled:=False)

                Assert.Equal("Keine Updates für die gesuchte Version """ & ClientVersion & """ gefunden", seen.FirstLabel)
                Assert.False(seen.UpdateEnabled)
                Assert.False(seen.NewsEnabled)
                Assert.Equal("installiert", File.ReadAllText(env.InstalledFile("p022_alpha.txt")))
            End Using
        End Sub

        ''' <summary>The line drops partway through the second file: DownLoadFile stops at the missing bytes without the
        ''' user pressing "Abbruch"; the update then ends with an error and nothing is copied.</summary>
        <Fact>
        Public Sub UpdateRun_DownloadBreaksPartway_ReportsErrorAndLeavesInstalledFilesAlone()
            Using env As New UpdateEnvironment()
                env.AddUpdateFile("p022_alpha.txt", Text.Encoding.UTF8.GetBytes("neue Fassung"))
                env.AddUpdateFile("p022_beta.bin", RandomBytes(150000))
                env.PutInstalledFile("p022_alpha.txt", "alte Fassung")
                env.PutInstalledFile("p022_beta.bin", "alte Fassung")
                env.StartServer("1.2.0.0", "--cut", "40000")

                Dim seen As UiSeen = RunUpdater(clickNews:=False, clickUpdate:=True, abortWhenStalled:=True)

                Assert.DoesNotContain("Das Update wurde abgebrochen...!", seen.Messages)
                Assert.Contains("Beim Update traten Fehler auf!", seen.Messages)
                Assert.Equal("Download Datei 2 von 2", seen.FinalLabel)
                Assert.Equal("alte Fassung", File.ReadAllText(env.InstalledFile("p022_alpha.txt")))
                Assert.Equal("alte Fassung", File.ReadAllText(env.InstalledFile("p022_beta.bin")))
            End Using
        End Sub

        ''' <summary>The client's half of the job: its update screen (IxnoRio.UcUpdate, side-bar entry 106) asks the
        ''' stand-in through QuavitoUpdCheck, shows the newer version, and "Download und Programmneustart" fetches the
        ''' files into the update folder with the list that DorreNex ("copyonly restart") copies from, then asks the
        ''' client to close for the update.</summary>
        <Fact>
        Public Sub ClientUpdateScreen_NewerVersion_DownloadsForDorreNexAndAsksToRestart()
            Using env As New UpdateEnvironment()
                env.AddUpdateFile("p022_gamma.bin", RandomBytes(70000))
                env.StartServer("1.2.0.0")
                Dim all As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic
                Dim seen As New Dictionary(Of String, Object)
                UiThread.Run(Sub()
                                        Try
                                            ' NwSettings and QuavitoInitControl are Friend: called as frmHpt calls them.
                                            Dim nw As Object = Activator.CreateInstance(GetType(IxnoRio.UcUpdate).Assembly.GetType("IxnoRio.NwSettings"), True)
                                            seen("read") = nw.GetType.GetMethod("ReadData", all).Invoke(nw, Nothing)
                                            Using frm As New Form With {.Size = New Drawing.Size(1100, 800)}
                                                Dim uc As New IxnoRio.UcUpdate
                                                AddHandler uc.CloseMe, Sub(s, e) seen("close") = True
                                                frm.Controls.Add(uc)
                                                frm.Show()
                                                uc.GetType.GetMethod("QuavitoInitControl", all).Invoke(uc, {Nothing, nw})
                                                seen("version") = uc.Controls("lblVersRem").Text
                                                seen("info") = uc.Controls("updInfo").Text
                                                Dim btn As Control = uc.Controls("btnDwn")
                                                seen("button") = btn.Visible AndAlso btn.Text = "Download und Programmneustart"
                                                GetType(Control).GetMethod("OnClick", all).Invoke(btn, {EventArgs.Empty})
                                                seen("restart") = nw.GetType.GetProperty("UpdateAndRestart", all).GetValue(nw)
                                            End Using
                                        Catch ex As Exception
                                            seen("failure") = ex.ToString
                                        End Try
                                    End Sub)
                Assert.False(seen.ContainsKey("failure"), CStr(If(seen.ContainsKey("failure"), seen("failure"), "")))
                Assert.Equal(True, seen("read"))
                Assert.Equal("1.2.0.0", seen("version"))
                Assert.Contains("p022_gamma.bin  70000 Bytes", CStr(seen("info")))
                Assert.Equal(True, seen("button"))
                Assert.Equal(True, seen("restart"))
                Assert.True(seen.ContainsKey("close"))
                Dim updDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Weltenor", "Client10", "TmpUpdate")
                Assert.Equal(File.ReadAllBytes(env.UpdateFile("p022_gamma.bin")), File.ReadAllBytes(Path.Combine(updDir, "p022_gamma.bin")))
                Assert.Equal("p022_gamma.bin|70000", File.ReadAllText(Path.Combine(updDir, "$$$_UpdList.txt")).Trim)
            End Using
        End Sub

#Region " Helpers "

        Private Shared Function RandomBytes(ByVal n As Integer) As Byte()
            Dim b(n - 1) As Byte
            Dim r As New Random(22)
            r.NextBytes(b)
            Return b
        End Function

        ''' <summary>Runs frmHpt in an application domain of its own whose base folder (where frmHpt copies the
        ''' update to) ends with a separator, as a program's does; the test host's domain has none there. The
        ''' domain is made once and never unloaded: Mono crashes later when a domain with Windows Forms in it goes.</summary>
        Private Shared ReadOnly UpdaterDomain As New Lazy(Of AppDomain)(
            Function() AppDomain.CreateDomain("P022_DorreNex", Nothing,
                New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar}))

        Private Shared Function RunUpdater(ByVal clickNews As Boolean, ByVal clickUpdate As Boolean, ByVal abortWhenStalled As Boolean) As UiSeen
            Dim runner As UpdaterRunner = CType(UpdaterDomain.Value.CreateInstanceAndUnwrap(GetType(UpdaterRunner).Assembly.FullName, GetType(UpdaterRunner).FullName), UpdaterRunner)
            Return runner.Run(clickNews, clickUpdate, abortWhenStalled)
        End Function

        ''' <summary>What the user saw during one run of frmHpt.</summary>
        <Serializable>
        Public Class UiSeen
            Public FirstLabel As String = String.Empty
            Public UpdateEnabled As Boolean
            Public NewsEnabled As Boolean
            Public News As String = String.Empty
            Public Messages As New List(Of String)
            Public FinalLabel As String = String.Empty
            Public AbortPressed As Boolean
            Public Failure As String
        End Class

        ''' <summary>Shows frmHpt as My.Application does, waits until its Shown handler has asked the server, and
        ''' clicks as a user would; message boxes and the news window are read and closed.</summary>
        Public Class UpdaterRunner
            Inherits MarshalByRefObject

            Private WithEvents _Timer As Windows.Forms.Timer
            Private _Form As Form
            Private ReadOnly _Seen As New UiSeen
            Private _AbortWhenStalled As Boolean
            Private _LastValue As Integer = -1
            Private _Still As Integer

            Public Function Run(ByVal clickNews As Boolean, ByVal clickUpdate As Boolean, ByVal abortWhenStalled As Boolean) As UiSeen
                ' DorreNex.exe.config raises the connection limit; this domain
                ' does not read that file, so the same limit is set here.
                ServicePointManager.DefaultConnectionLimit = 64
                _AbortWhenStalled = abortWhenStalled
                Dim t As New Thread(Sub()
                                        Try
                                            Using frm As New DorreNex.frmHpt
                                                _Form = frm
                                                frm.Show()
                                                ' Mono starts a timer only on a thread that already has a window.
                                                _Timer = New Windows.Forms.Timer With {.Interval = 150}
                                                _Timer.Start()
                                                WaitFor(Function() frm.Controls("Label1").Text.Length > 0 AndAlso
                                                            Not frm.Controls("Label1").Text.EndsWith("... "), 30000)
                                                _Seen.FirstLabel = frm.Controls("Label1").Text
                                                _Seen.UpdateEnabled = frm.Controls("btnUpdate").Enabled
                                                _Seen.NewsEnabled = frm.Controls("btnNews").Enabled
                                                If clickNews Then CType(frm.Controls("btnNews"), Button).PerformClick()
                                                If clickUpdate Then CType(frm.Controls("btnUpdate"), Button).PerformClick()
                                                _Seen.FinalLabel = frm.Controls("Label1").Text
                                                _Timer.Stop()
                                                frm.Close()
                                            End Using
                                        Catch ex As Exception
                                            _Seen.Failure = ex.ToString
                                        End Try
                                    End Sub)
                t.SetApartmentState(ApartmentState.STA)
                t.Start()
                If Not t.Join(120000) Then _Seen.Failure = "frmHpt did not finish"
                If _Seen.Failure IsNot Nothing Then Throw New Exception("UI run failed: " & _Seen.Failure)
                Return _Seen
            End Function

            Private Sub WaitFor(ByVal cond As Func(Of Boolean), ByVal ms As Integer)
                Dim until As Date = Date.Now.AddMilliseconds(ms)
                Do Until cond()
                    If Date.Now > until Then Throw New TimeoutException("frmHpt: " & _Form.Controls("Label1").Text)
                    Application.DoEvents()
                    Thread.Sleep(20)
                Loop
            End Sub

            Private Sub _Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _Timer.Tick
                For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                    If TypeOf f Is DorreNex.frmShowNews Then
                        _Seen.News = f.Controls("txtNews").Text
                        f.Close()
                    ElseIf f IsNot _Form AndAlso f.Modal Then
                        _Seen.Messages.Add(MessageText(f))
                        f.Close()
                    End If
                Next
                If _AbortWhenStalled AndAlso Not _Seen.AbortPressed AndAlso _Form.Controls("Label1").Text = "Download Datei 2 von 2" Then
                    ' The progress bar no longer moves: the user presses "Abbruch".
                    Dim v As Integer = CType(_Form.Controls("prgBar"), ProgressBar).Value
                    If v = _LastValue Then _Still += 1 Else _Still = 0
                    _LastValue = v
                    If _Still >= 4 Then
                        _Seen.AbortPressed = True
                        CType(_Form.Controls("btnStop"), Button).PerformClick()
                    End If
                End If
            End Sub

            ''' <summary>The text of a message box (Mono keeps it in a field of its message box form).</summary>
            Private Shared Function MessageText(ByVal f As Form) As String
                For Each fi As Reflection.FieldInfo In f.GetType.GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                    If fi.FieldType Is GetType(String) AndAlso fi.Name.ToLower.Contains("text") Then
                        Return CStr(fi.GetValue(f))
                    End If
                Next
                Return f.Text
            End Function
        End Class

        ''' <summary>An update folder, the stand-in serving it, DorreNex's server list pointing at it, and the
        ''' program folder the update goes into; all put back afterwards.</summary>
        Private Class UpdateEnvironment
            Implements IDisposable

            Private ReadOnly _UpdDir As String = Path.Combine(Path.GetTempPath(), "p022_upd_" & Guid.NewGuid.ToString("N"))
            Private ReadOnly _CfgDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Weltenor", "Client10")
            Private ReadOnly _Saved As New Dictionary(Of String, Byte())
            Private ReadOnly _Installed As New List(Of String)
            Private _Server As Process

            Friend Sub New()
                If Type.GetType("Mono.Runtime") IsNot Nothing Then
                    Assert.True(String.Equals(Environment.GetEnvironmentVariable("MONO_IOMAP"), "all", StringComparison.OrdinalIgnoreCase),
                                "DorreNex's settings paths need MONO_IOMAP=all under Mono (run: MONO_IOMAP=all xvfb-run -a dotnet test ...)")
                End If
                Directory.CreateDirectory(_UpdDir)
                Directory.CreateDirectory(_CfgDir)
                For Each name As String In {"NwSetts.txt", "Servers.txt"}
                    Dim p As String = Path.Combine(_CfgDir, name)
                    _Saved(p) = If(File.Exists(p), File.ReadAllBytes(p), Nothing)
                Next
            End Sub

            Friend Function UpdateFile(ByVal name As String) As String
                Return Path.Combine(_UpdDir, name)
            End Function

            Friend Function InstalledFile(ByVal name As String) As String
                Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
            End Function

            Friend Sub AddUpdateFile(ByVal name As String, ByVal data() As Byte)
                File.WriteAllBytes(UpdateFile(name), data)
                If Not _Installed.Contains(name) Then _Installed.Add(name)
            End Sub

            Friend Sub PutInstalledFile(ByVal name As String, ByVal text As String)
                File.WriteAllText(InstalledFile(name), text)
                If Not _Installed.Contains(name) Then _Installed.Add(name)
            End Sub

            ''' <summary>Writes DorreNex's settings for a free loopback port and starts the stand-in, which takes
            ''' its port from that server list.</summary>
            Friend Sub StartServer(ByVal version As String, ByVal ParamArray more() As String)
                Dim probe As New TcpListener(IPAddress.Loopback, 0)
                probe.Start()
                Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
                probe.Stop()
                File.WriteAllText(Path.Combine(_CfgDir, "NwSetts.txt"), "xS = 127.0.0.1:" & port & vbCrLf & "P022" & vbCrLf)
                File.WriteAllText(Path.Combine(_CfgDir, "Servers.txt"), "TUS;|127.0.0.1|" & port & "||http|UpdateServer|" & vbCrLf)

                Dim stubArgs As String = """" & _UpdDir & """ " & version & " " & String.Join(" ", more)
                Dim psi As ProcessStartInfo
                If Type.GetType("Mono.Runtime") IsNot Nothing Then
                    psi = New ProcessStartInfo("mono", """" & StubExe() & """ " & stubArgs)
                Else
                    psi = New ProcessStartInfo(StubExe(), stubArgs)
                End If
                psi.UseShellExecute = False
                psi.RedirectStandardOutput = True
                psi.RedirectStandardError = True
                _Server = Process.Start(psi)
                Dim errText As New Text.StringBuilder
                AddHandler _Server.ErrorDataReceived, Sub(o, e) errText.AppendLine(e.Data)
                _Server.BeginOutputReadLine()
                _Server.BeginErrorReadLine()
                Dim until As Date = Date.Now.AddSeconds(20)
                Do
                    Try
                        Using c As New TcpClient("127.0.0.1", port)
                        End Using
                        Exit Do
                    Catch ex As SocketException
                        If Date.Now > until OrElse _Server.HasExited Then Throw New Exception("stand-in did not start: " & errText.ToString)
                        Thread.Sleep(100)
                    End Try
                Loop
            End Sub

            Private Shared Function StubExe() As String
                Dim d As DirectoryInfo = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
                Do While d IsNot Nothing AndAlso Not File.Exists(Path.Combine(d.FullName, "stubs", "UpdateServer", "UpdateServer.vbproj"))
                    d = d.Parent
                Loop
                Assert.True(d IsNot Nothing, "stubs/UpdateServer not found above " & AppDomain.CurrentDomain.BaseDirectory)
                Dim exe As String = Path.Combine(d.FullName, "stubs", "UpdateServer", "bin", "Debug", "UpdateServer.exe")
                If Not File.Exists(exe) Then exe = Path.Combine(d.FullName, "stubs", "UpdateServer", "bin", "Release", "UpdateServer.exe")
                Assert.True(File.Exists(exe), "build the stand-in first: dotnet build stubs/UpdateServer/UpdateServer.vbproj")
                Return exe
            End Function

            Public Sub Dispose() Implements IDisposable.Dispose
                If _Server IsNot Nothing Then
                    Try
                        If Not _Server.HasExited Then _Server.Kill()
                        _Server.WaitForExit(5000)
                    Catch
                    End Try
                End If
                For Each kv As KeyValuePair(Of String, Byte()) In _Saved
                    If kv.Value Is Nothing Then File.Delete(kv.Key) Else File.WriteAllBytes(kv.Key, kv.Value)
                Next
                For Each name As String In _Installed
                    File.Delete(InstalledFile(name))
                    If File.Exists(Path.Combine(_CfgDir, "TmpUpdate", name)) Then File.Delete(Path.Combine(_CfgDir, "TmpUpdate", name))
                Next
                Try
                    Directory.Delete(_UpdDir, True)
                Catch
                End Try
            End Sub
        End Class

#End Region

    End Class

End Namespace
