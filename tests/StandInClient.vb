Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit

Namespace StandIn

    ''' <summary>
    ''' The data-server stand-in (stubs/DataServer) run in the test's own process on a free loopback port (the
    ''' DALLAVEL API on the client's port 25580), on a fresh copy of stubs/DataServer/Data. One at a time: the
    ''' stand-in's DataStore is shared.
    ''' </summary>
    Friend Class StandInServer
        Implements IDisposable

        Friend ReadOnly DataDir As String = Path.Combine(Path.GetTempPath(), "StandIn_" & Guid.NewGuid.ToString("N"))
        Friend ReadOnly Port As Integer
        Friend ReadOnly ApiPort As Integer = 25580

        Friend Sub New(Optional ByVal GrantTariff As Boolean = False)
            Dim D As New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
            Do Until File.Exists(Path.Combine(D.FullName, "stubs", "DataServer", "DataServer.vbproj"))
                D = D.Parent
            Loop
            Directory.CreateDirectory(DataDir)
            For Each F As String In Directory.GetFiles(Path.Combine(D.FullName, "stubs", "DataServer", "Data"))
                File.Copy(F, Path.Combine(DataDir, Path.GetFileName(F)))
            Next
            Dim Probe As New TcpListener(IPAddress.Loopback, 0)
            Probe.Start()
            Port = CType(Probe.LocalEndpoint, IPEndPoint).Port
            Probe.Stop()
            DataServer.DataStore.TariffGrantedForTests = GrantTariff
            Assert.Equal(0, DataServer.DataServerStub.Start({DataDir, "--port", Port.ToString, "--api-port", ApiPort.ToString}))
            ' The DEX server starts listening a moment after StartServer returns (a login sooner is refused).
            Dim Until As Date = Date.Now.AddSeconds(20)
            Do
                Try
                    Using C As New TcpClient("127.0.0.1", Port)
                    End Using
                    Exit Do
                Catch ex As SocketException
                    If Date.Now > Until Then Throw
                    Thread.Sleep(50)
                End Try
            Loop
        End Sub

        ''' <summary>The records of a data file as they are now on disk, each split at |.</summary>
        Friend Function Rows(ByVal FileName As String) As String()()
            Return File.ReadAllLines(Path.Combine(DataDir, FileName)).Select(Function(l) l.Trim).
                Where(Function(l) l.Length > 0 AndAlso Not l.StartsWith("'") AndAlso Not l.StartsWith("#")).
                Select(Function(l) l.Split("|"c)).ToArray
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            DataServer.DataServerStub.Stop()
            DataServer.DataStore.TariffGrantedForTests = False
            Try
                Directory.Delete(DataDir, True)
            Catch ex As IOException
            End Try
        End Sub
    End Class

    ''' <summary>
    ''' The client as a user runs it: frmHpt shown with settings that point at the stand-in (as StartModule.Main
    ''' reads them), logged in through its login dialog. Message boxes and other modal forms are handed to the
    ''' test's handler (OnModal) or else recorded (their text) and closed.
    ''' </summary>
    Friend Class ClientSession

        Private Const All As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        Friend Main As IxnoRio.frmHpt
        Friend ReadOnly Messages As New List(Of String)
        Private ReadOnly _Seen As New HashSet(Of Form)
        Private _Handler As Func(Of Form, Boolean)

        ''' <summary>Logs in (customer Test, user chef, password taxi, the work year chosen in the dialog), waits for
        ''' the start-up lists, runs Body and closes the client; all on the shared UI thread.</summary>
        Friend Shared Sub Run(ByVal Server As StandInServer, ByVal Body As Action(Of ClientSession), Optional ByVal WorkYear As Integer = 2026,
                              Optional ByVal Password As String = "taxi")
            Dim SetFile As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Weltenor", "Client10", "NwSetts.txt")
            Directory.CreateDirectory(Path.GetDirectoryName(SetFile))
            Dim Saved As Byte() = If(File.Exists(SetFile), File.ReadAllBytes(SetFile), Nothing)
            File.WriteAllText(SetFile, "xS = 127.0.0.1:" & Server.Port & vbCrLf & "Test" & vbCrLf)
            Try
                UiThread.Run(Sub() RunOnUi(Body, WorkYear, Password), 600000)
            Finally
                If Saved Is Nothing Then File.Delete(SetFile) Else File.WriteAllBytes(SetFile, Saved)
            End Try
        End Sub

        Private Shared Sub RunOnUi(ByVal Body As Action(Of ClientSession), ByVal WorkYear As Integer, ByVal Password As String)
            Dim S As New ClientSession
            Dim NwType As Type = GetType(IxnoRio.frmHpt).Assembly.GetType("IxnoRio.NwSettings")
            Dim Nw As Object = Activator.CreateInstance(NwType, True)
            NwType.GetMethod("ReadData", All).Invoke(Nw, Nothing)
            Dim LoggedIn As Boolean = False
            Using Frm As New IxnoRio.frmHpt
                S.Main = Frm
                GetType(IxnoRio.frmHpt).GetProperty("QuavitoNwSettings", All).SetValue(Frm, Nw)
                ' Mono starts a timer only on a thread that already has a window.
                Dim Hwnd As IntPtr = Frm.Handle
                S.OnModal(Function(F As Form)
                              If Not TypeOf F Is IxnoRio.frmLogIn Then Return False
                              F.Controls("txtUsrNme").Text = "chef"
                              F.Controls("txtPwd").Text = Password
                              CType(F.Controls("btnExtend"), ccQuavitoButton).QuavitoClickExtern()
                              Dim Years As ccQuavitoList = CType(F.Controls.Find("lstYear", True)(0), ccQuavitoList)
                              For I As Integer = 0 To Years.Rows.Count - 1
                                  If Years.Rows(I).ListItem(0).Value = WorkYear.ToString Then Years.SelectedIndex = I
                              Next
                              CType(F.Controls("BtnLogIn"), ccQuavitoButton).QuavitoClickExtern()
                              LoggedIn = True
                              Return True
                          End Function)
                ' The client is a German office program: its date boxes read their text in the German culture.
                Dim Culture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
                Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.GetCultureInfo("de-DE")
                Using Tmr As New Windows.Forms.Timer With {.Interval = 100}
                    AddHandler Tmr.Tick, AddressOf S.Tick
                    Tmr.Start()
                    Try
                        Frm.Show()
                        S.WaitFor(Function() LoggedIn AndAlso Not Application.OpenForms.Cast(Of Form).Any(Function(F) F.Modal) AndAlso S.Gateway IsNot Nothing, 60)
                        S._Handler = Nothing
                        Body(S)
                    Finally
                        ' Modal forms that a failed body left open, or that closing opens, are closed by the timer.
                        S._Handler = Nothing
                        Frm.Close()
                        Tmr.Stop()
                        Thread.CurrentThread.CurrentCulture = Culture
                    End Try
                End Using
            End Using
        End Sub

        ''' <summary>The gateway that frmHpt made at the login (Nothing before it).</summary>
        Friend ReadOnly Property Gateway As Object
            Get
                Return GetType(IxnoRio.frmHpt).GetProperty("_GtwAcc", All).GetValue(Main)  ' WithEvents: a property
            End Get
        End Property

        Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
            For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray
                If F Is Main OrElse Not F.Modal OrElse Not F.Visible OrElse _Seen.Contains(F) Then Continue For
                _Seen.Add(F)
                If _Handler IsNot Nothing AndAlso _Handler(F) Then Continue For
                Messages.Add(F.Text)
                F.Close()
            Next
        End Sub

        ''' <summary>Handler is called once for each modal form that opens; it returns True when it dealt with it.</summary>
        Friend Sub OnModal(ByVal Handler As Func(Of Form, Boolean))
            _Handler = Handler
        End Sub

        ''' <summary>frmHpt's selection handler with this entry, as the overview and the side bar call it; the screen shown.</summary>
        Friend Function Open(ByVal Entry As Integer) As Control
            Dim ArgsType As Type = GetType(IxnoRio.frmHpt).GetMethod("QuavitoSelectionHandling", All).GetParameters()(1).ParameterType
            Dim Args As Object = Activator.CreateInstance(ArgsType, All, Nothing, New Object() {Entry}, Nothing)
            GetType(IxnoRio.frmHpt).GetMethod("QuavitoSelectionHandling", All).Invoke(Main, {Main, Args})
            Pump(300)
            Dim Panel As Control = Main.Controls.Find("SplitContainer1", True)(0)
            Dim Panel2 As Control = CType(Panel, SplitContainer).Panel2
            Return If(Panel2.Controls.Count > 0, Panel2.Controls(Panel2.Controls.Count - 1), Nothing)
        End Function

        ''' <summary>The first control of this name in the main window or an open form.</summary>
        Friend Function Find(Of T As Control)(ByVal Name As String) As T
            For Each F As Form In Application.OpenForms.Cast(Of Form).Reverse.ToArray
                Dim Found As Control() = F.Controls.Find(Name, True)
                If Found.Length > 0 AndAlso TypeOf Found(0) Is T Then Return CType(Found(0), T)
            Next
            Return Nothing
        End Function

        ''' <summary>A click as the user makes it (a ccQuavitoButton's own click, other buttons PerformClick).</summary>
        Friend Sub Click(ByVal Ctl As Control)
            If TypeOf Ctl Is ccQuavitoButton Then
                CType(Ctl, ccQuavitoButton).QuavitoClickExtern()
            ElseIf TypeOf Ctl Is Button Then
                CType(Ctl, Button).PerformClick()
            Else
                GetType(Control).GetMethod("OnClick", All).Invoke(Ctl, {EventArgs.Empty})
            End If
            Pump(200)
        End Sub

        ''' <summary>A left mouse click as the mouse delivers it: Click, then MouseClick (from which a ccQuavitoButton
        ''' raises its QuavitoCtrlEvent); for screens that handle a button's Click.</summary>
        Friend Sub MouseClick(ByVal Ctl As Control)
            GetType(Control).GetMethod("OnClick", All).Invoke(Ctl, {EventArgs.Empty})
            GetType(Control).GetMethod("OnMouseClick", All).Invoke(Ctl, {New MouseEventArgs(MouseButtons.Left, 1, 1, 1, 0)})
            Pump(200)
        End Sub

        ''' <summary>A key pressed on the control as the keyboard delivers it, the control focused first.</summary>
        Friend Sub Key(ByVal Ctl As Control, ByVal K As Keys)
            Ctl.Focus()
            GetType(Control).GetMethod("OnKeyDown", All).Invoke(Ctl, {New KeyEventArgs(K)})
            Pump(300)
        End Sub

        Friend Sub WaitFor(ByVal Cond As Func(Of Boolean), Optional ByVal Seconds As Integer = 20)
            Dim Until As Date = Date.Now.AddSeconds(Seconds)
            Do Until Cond()
                If Date.Now > Until Then Throw New TimeoutException("the client did not get there; messages: " & String.Join(" / ", Messages))
                Application.DoEvents()
                Thread.Sleep(20)
            Loop
        End Sub

        Friend Sub Pump(ByVal Ms As Integer)
            Dim Until As Date = Date.Now.AddMilliseconds(Ms)
            Do
                Application.DoEvents()
                Thread.Sleep(10)
            Loop While Date.Now < Until
        End Sub

    End Class

End Namespace
