Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit

Namespace P019_IxnoRio

    ''' <summary>
    ''' The client's start as StartModule.Main runs it: NwSettings read from the settings file
    ''' (GblAppSetting.NwSettingsFile, CommonApplicationData\Weltenor\Client10\NwSetts.txt, written here and put back
    ''' afterwards), frmHpt shown with them, and its login dialog answered as a user would. Under Mono the settings
    ''' path needs MONO_IOMAP=all, as for every run of the client.
    ''' </summary>
    Public Class StartAndLogInTests

        Private Const ClientId As String = "P019"

        <Fact>
        Public Sub Start_LogInCancelled_MainWindowShowsSideBarAndLoggedOutOverview()
            Using env As New SettingsFile(25552)
                Dim seen As UiSeen = RunMainWindow(env, userName:=Nothing)

                Assert.Equal(True, seen.SettingsRead)
                Assert.Equal(ClientId, seen.LogInClientId)
                Assert.Contains("Die Anmeldung wurde auf Ihren Wunsch hin abgebrochen!", seen.Messages)
                Assert.True(seen.SideBarHome)
                Assert.False(seen.SideBarMore)
                Assert.Equal({"100;Benutzeranmeldung", "107;Online-Hilfe", "105;Programm-Einstellungen"}, seen.Overview)
            End Using
        End Sub

        ''' <summary>The data server (a listener on the port of the settings) is never asked: the connection refuses
        ''' an empty user name before it connects, the dialog hands back no connection and frmHpt reports the failure.</summary>
        <Fact>
        Public Sub LogIn_EmptyUserName_RefusedWithoutContactingTheServer()
            Dim server As New TcpListener(IPAddress.Loopback, 0)
            server.Start()
            Try
                Using env As New SettingsFile(CType(server.LocalEndpoint, IPEndPoint).Port)
                    Dim seen As UiSeen = RunMainWindow(env, userName:=String.Empty)

                    Assert.Contains("Die Anmeldung am Server schlug fehl!", seen.Messages)
                    Assert.False(server.Pending(), "the login connected to the server with an empty user name")
                    Assert.False(seen.SideBarMore)
                    Assert.Equal(3, seen.Overview.Length)
                End Using
            Finally
                server.Stop()
            End Try
        End Sub

        ''' <summary>The password dialog (entry 111) used from the keyboard: Enter on "Passwort
        ''' speichern" asks for confirmation, Enter on "Ja" confirms, and the empty password is refused with the
        ''' dialog left open.</summary>
        <Fact>
        Public Sub PasswordChange_EnterOnSaveWithEmptyPassword_ConfirmsThenRefuses()
            Dim messages As New List(Of String)
            Dim result As DialogResult = DialogResult.Abort
            UiThread.Run(
                Sub()
                    Using dlg As New IxnoRio.frmPwdChange
                        Dim hwnd As IntPtr = dlg.Handle
                        Using tmr As New Windows.Forms.Timer With {.Interval = 150}
                            AddHandler tmr.Tick,
                                Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                        If f IsNot dlg AndAlso f.Modal Then
                                            messages.Add(f.Text)
                                            If messages.Count = 1 Then PressEnter(f.Controls.Find("btn1", True)(0)) Else f.Close()
                                        End If
                                    Next
                                End Sub
                            tmr.Start()
                            dlg.Show()
                            PressEnter(dlg.Controls("btnSave"))
                            result = dlg.DialogResult
                            tmr.Stop()
                        End Using
                    End Using
                End Sub)

            Assert.Equal({"Möchten Sie das neue Passwort endgültig übernehmen?", "Ein leeres Passwort ist nicht zulässig"}, messages.ToArray)
            Assert.Equal(DialogResult.None, result)
        End Sub

#Region " Helpers "

        ''' <summary>The Enter key on a focused control, as the keyboard delivers it.</summary>
        Private Shared Sub PressEnter(ByVal ctl As Control)
            ctl.Focus()
            GetType(Control).GetMethod("OnKeyDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(ctl, {New KeyEventArgs(Keys.Enter)})
        End Sub

        ''' <summary>What the user saw of the start.</summary>
        Private Class UiSeen
            Public SettingsRead As Object
            Public LogInClientId As String
            Public Messages As New List(Of String)
            Public SideBarHome As Boolean
            Public SideBarMore As Boolean
            Public Overview As String() = {}
        End Class

        ''' <summary>
        ''' Reads the settings and shows frmHpt with them, as StartModule.Main does. Its Shown handler opens the login
        ''' dialog: with userName Nothing the user cancels, otherwise presses "Anmelden" with that name and a password.
        ''' Message boxes are read and closed; then the side bar and the overview are read.
        ''' </summary>
        Private Shared Function RunMainWindow(ByVal env As SettingsFile, ByVal userName As String) As UiSeen
            Dim seen As New UiSeen
            Dim all As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
            UiThread.Run(
                Sub()
                    Dim nwType As Type = GetType(IxnoRio.frmHpt).Assembly.GetType("IxnoRio.NwSettings")
                    Dim nw As Object = Activator.CreateInstance(nwType, True)
                    seen.SettingsRead = nwType.GetMethod("ReadData", all).Invoke(nw, Nothing)
                    Using frm As New IxnoRio.frmHpt
                        GetType(IxnoRio.frmHpt).GetProperty("QuavitoNwSettings", all).SetValue(frm, nw)
                        Dim loginSeen As Boolean = False
                        ' Mono starts a timer only on a thread that already has a window; the login dialog opens
                        ' while frmHpt is being shown.
                        Dim hwnd As IntPtr = frm.Handle
                        Using tmr As New Windows.Forms.Timer With {.Interval = 150}
                            AddHandler tmr.Tick,
                                Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToArray
                                        If TypeOf f Is IxnoRio.frmLogIn AndAlso Not loginSeen Then
                                            loginSeen = True
                                            seen.LogInClientId = f.Controls("txtCltId").Text
                                            If userName Is Nothing Then
                                                CType(f.Controls("btnCancel"), ccQuavitoButton).QuavitoClickExtern()
                                            Else
                                                f.Controls("txtUsrNme").Text = userName
                                                f.Controls("txtPwd").Text = "geheim12"
                                                CType(f.Controls("BtnLogIn"), ccQuavitoButton).QuavitoClickExtern()
                                            End If
                                        ElseIf f IsNot frm AndAlso f.Modal AndAlso Not TypeOf f Is IxnoRio.frmLogIn Then
                                            seen.Messages.Add(f.Text)
                                            f.Close()
                                        End If
                                    Next
                                End Sub
                            tmr.Start()
                            frm.Show()
                            Dim until As Date = Date.Now.AddSeconds(40)
                            Do Until loginSeen AndAlso seen.Messages.Count > 0 AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(f) f.Modal)
                                If Date.Now > until Then Throw New TimeoutException("frmHpt: the login did not finish")
                                Application.DoEvents()
                                Thread.Sleep(20)
                            Loop
                            tmr.Stop()
                        End Using
                        Dim sideBar As ccQuavitoSideBar = CType(frm.Controls.Find("ucMainSelect", True)(0), ccQuavitoSideBar)
                        seen.SideBarHome = sideBar.QuavitoContainsFctnID(0)
                        seen.SideBarMore = {1, 2, 4, 5}.Any(Function(id) sideBar.QuavitoContainsFctnID(id))
                        Dim overview As Control = frm.Controls.Find("QuavitoAllSelect", True)(0)
                        seen.Overview = CType(overview.Controls("lvwSel"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) CStr(i.Tag)).ToArray
                        frm.Close()
                    End Using
                End Sub)
            Return seen
        End Function

        ''' <summary>The client's settings file with the data server at 127.0.0.1:port and the client id; the file
        ''' that was there before is put back afterwards.</summary>
        Private Class SettingsFile
            Implements IDisposable

            Private ReadOnly _Path As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Weltenor", "Client10", "NwSetts.txt")
            Private ReadOnly _Saved As Byte()

            Friend Sub New(ByVal port As Integer)
                If Type.GetType("Mono.Runtime") IsNot Nothing Then
                    Assert.True(String.Equals(Environment.GetEnvironmentVariable("MONO_IOMAP"), "all", StringComparison.OrdinalIgnoreCase),
                                "the client's settings paths need MONO_IOMAP=all under Mono (run: MONO_IOMAP=all xvfb-run -a dotnet test ...)")
                End If
                Directory.CreateDirectory(System.IO.Path.GetDirectoryName(_Path))
                _Saved = If(File.Exists(_Path), File.ReadAllBytes(_Path), Nothing)
                File.WriteAllText(_Path, "xS = 127.0.0.1:" & port & vbCrLf & ClientId & vbCrLf)
            End Sub

            Public Sub Dispose() Implements IDisposable.Dispose
                If _Saved Is Nothing Then File.Delete(_Path) Else File.WriteAllBytes(_Path, _Saved)
            End Sub
        End Class

#End Region

    End Class

End Namespace
