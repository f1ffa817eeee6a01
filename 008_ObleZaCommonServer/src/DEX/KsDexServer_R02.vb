' Runs a TCP server that accepts client connections on up to four listeners and hands each
' accepted client to its own connection object. The main listener feeds work connections, an
' optional control listener feeds control connections, and each of these can have a matching
' broadcast listener. A StartServer overload loads a config object and starts the base thread,
' which runs DoWork. DoWork wires the loop worker, the broadcasters and the listeners to the
' shared connection dictionaries, then calls the loop worker repeatedly and recreates any listener
' that reports a loop error. When StopServer sets the stop flag, the loop ends and a cleanup pass
' stops listeners, broadcasters, connections and loggers in turn.
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Security.Cryptography.X509Certificates

Namespace DEX
    Public Class KsDexServer_R02
        Inherits KsSvrThreadWrapperBase
        Implements IKsSvrControl


#Region " Properties + Variables "

        ''' <summary>
        ''' File name looked up in the application base directory by the parameterless StartServer.
        ''' </summary>
        Private Const cCNFFILENAME As String = "DexSvrConfig.txt"
        ''' <summary>
        ''' Value returned by the Protocol property.
        ''' </summary>
        Private Const cSERVERPROT As String = "DEX 1.0"
        ''' <summary>
        ''' The four listener names below are passed to each KsSvrTcpListener_R02 when it is created
        ''' and again when the work loop recreates it.
        ''' </summary>
        Private Const cUSERLISTENER As String = "Main Work Listener"
        Private Const cUSERBRDCSTLISTENER As String = "Main BroadCast Listener"
        Private Const cSERVERLISTENER As String = "Server Control Listener"
        Private Const cSERVERBRDCSTLISTENER As String = "Server BroadCast Listener"

        ''' <summary>
        ''' Set again by every StartServer call, even one that fails, and reported through
        ''' InitializedAt.
        ''' </summary>
        Private _InitTime As DateTime = Now
        ''' <summary>
        ''' Stop flag read by the DoWork loop and by the exception handlers. StopServer sets it, and
        ''' a successful StartServer clears it before starting the thread.
        ''' </summary>
        Private _StopWork As Boolean = False

        Protected _ServerID As String = String.Empty

        ''' <summary>
        ''' Connection counters: each NewClient handler increments one sub-counter and hands it to
        ''' the new connection. GetSpecialObject gives out only a clone.
        ''' </summary>
        Protected _TotalValues As New KsTcpTotalValuesHandler

        ''' <summary>
        ''' Pending broadcast connections of the main and control sides. The broadcast NewClient
        ''' handlers look them up by client IP, and cleanup stops every entry.
        ''' </summary>
        Protected _BrdCstTmpDict As New Dictionary(Of String, KsDexBroadCast)
        Protected _SvrBrdCstTmpDict As New Dictionary(Of String, KsDexBroadCast)

        ''' <summary>
        ''' Active work connections, shared by reference with the loop worker, the main broadcaster,
        ''' every new work channel and every worker. CurrentConnCount counts only this dictionary.
        ''' </summary>
        Protected _MainConnDict As New Dictionary(Of String, KsDexControlChannel)
        ''' <summary>
        ''' The listener fields are WithEvents, so when the work loop assigns a new listener, its
        ''' NewClient and CatchedException events are routed to the handlers below without further
        ''' code.
        ''' </summary>
        WithEvents _MainListenerMainChannel As KsSvrTcpListener_R02
        WithEvents _MainListenerBroadCastChannel As KsSvrTcpListener_R02
        ''' <summary>
        ''' Active control connections, shared the same way as _MainConnDict, but with the loop
        ''' worker's ControlConnections and the server broadcaster.
        ''' </summary>
        Protected _SvrCtrlConnDict As New Dictionary(Of String, KsDexControlChannel)
        WithEvents _SvrCtrlListenerChannel As KsSvrTcpListener_R02
        WithEvents _SvrCtrlListenerBroadCast As KsSvrTcpListener_R02

        ''' <summary>
        ''' External code can set this flag to hold DoWork for up to 60 seconds before the listeners
        ''' are created and up to 20 seconds during cleanup. DoWork sets it back to False after each
        ''' wait.
        ''' </summary>
        Protected _WaitForExtern As Boolean = False

        Protected _Settings As KsSvrDexSvrConfig
        Protected _MainLogWrp As KsTcpSvrCommLogWrapper
        Protected _MainBrdCstLogWrp As KsTcpSvrCommLogWrapper
        Protected _SvrLogWrp As KsTcpSvrCommLogWrapper
        Protected _SvrBrdCstLogWrp As KsTcpSvrCommLogWrapper

        Protected _MainBroadCastEngine As IKsDexBroadCaster
        Protected _MainConnWorkerFact As IKsDexWorkerFactory
        Protected _ServerBroadCastEngine As IKsDexBroadCaster
        Protected _ServerConnWorkerFact As IKsDexWorkerFactory

        ''' <summary>
        ''' Replaced on each loop pass with the loop worker's GetUsers result, then handed to new
        ''' workers and to channels that need a logged-in user.
        ''' </summary>
        Protected _Users As Dictionary(Of String, IKsDexUser)

        ''' <summary>
        ''' Optional loop worker injected before start. If it is still Nothing, DoWork takes one
        ''' from the settings.
        ''' </summary>
        Protected _LoopWorker As IKsDexServerLoopWorker = Nothing
        ''' <summary>
        ''' True from the start of DoWork until the end of its cleanup. While it is True, the
        ''' injection properties below return Nothing and ignore assignments.
        ''' </summary>
        Private _IsWorking As Boolean = False

#End Region

#Region " Constructors "

        Public Sub New()
            MyBase.New("Ks-Server", "")
        End Sub

        Public Sub New(ByVal ThreadName As String)
            MyBase.New(ThreadName, "")
        End Sub

        Public Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String)
            MyBase.New(ThreadName, ThreadLogFileName)
        End Sub

#End Region

#Region " Work methods "

        Public Event ServerInfoMessage As KsSvrInfoMessageEventHandler Implements IKsSvrControl.ServerInfoMessage

        ''' <summary>
        ''' The getter returns Nothing while the server is working, and the setter ignores the value
        ''' then. Objects can only be injected or read before start or after stop.
        ''' </summary>
        Public Property LoopWorker() As IKsDexServerLoopWorker
            Get
                If _IsWorking = True Then Return Nothing

                Return _LoopWorker
            End Get
            Set(ByVal Value As IKsDexServerLoopWorker)
                If _IsWorking = True Then Exit Property

                _LoopWorker = Value
            End Set
        End Property

        ''' <summary>
        ''' Same working-state guard as LoopWorker. When this is left Nothing, DoWork asks the
        ''' settings for a broadcaster.
        ''' </summary>
        Public Property MainBroadCastEngine() As IKsDexBroadCaster
            Get
                If _IsWorking = True Then Return Nothing

                Return _MainBroadCastEngine
            End Get
            Set(ByVal Value As IKsDexBroadCaster)
                If _IsWorking = True Then Exit Property

                _MainBroadCastEngine = Value
            End Set
        End Property

        ''' <summary>
        ''' Guarded like LoopWorker. If it is Nothing at start, the control-side broadcaster comes
        ''' from the settings.
        ''' </summary>
        Public Property ServerBroadCastEngine() As IKsDexBroadCaster
            Get
                If _IsWorking = True Then Return Nothing

                Return _ServerBroadCastEngine
            End Get
            Set(ByVal Value As IKsDexBroadCaster)
                If _IsWorking = True Then Exit Property

                _ServerBroadCastEngine = Value
            End Set
        End Property

        ''' <summary>
        ''' Guarded like LoopWorker. When set, the main NewClient handler asks this factory for a
        ''' worker before it falls back to the settings.
        ''' </summary>
        Public Property MainConnWorkerFactory() As IKsDexWorkerFactory
            Get
                If _IsWorking = True Then Return Nothing

                Return _MainConnWorkerFact
            End Get
            Set(ByVal Value As IKsDexWorkerFactory)
                If _IsWorking = True Then Exit Property

                _MainConnWorkerFact = Value
            End Set
        End Property

        ''' <summary>
        ''' Guarded like LoopWorker. This is the control-channel counterpart of
        ''' MainConnWorkerFactory.
        ''' </summary>
        Public Property ServerConnWorkerFactory() As IKsDexWorkerFactory
            Get
                If _IsWorking = True Then Return Nothing

                Return _ServerConnWorkerFact
            End Get
            Set(ByVal Value As IKsDexWorkerFactory)
                If _IsWorking = True Then Exit Property

                _ServerConnWorkerFact = Value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the guarded properties, this returns the live dictionary even while the loop is
        ''' replacing it, so callers may see a different instance on every read.
        ''' </summary>
        Public ReadOnly Property Users() As Dictionary(Of String, IKsDexUser)
            Get
                Return _Users
            End Get
        End Property

        Public ReadOnly Property Settings() As KsSvrDexSvrConfig
            Get
                Return _Settings
            End Get
        End Property

        Public ReadOnly Property IsWorking() As Boolean
            Get
                Return _IsWorking
            End Get
        End Property

        ''' <summary>
        ''' Can be read and written at any time. DoWork polls it during both of its wait phases.
        ''' </summary>
        Public Property WaitForExternProcess() As Boolean
            Get
                Return _WaitForExtern
            End Get
            Set(ByVal Value As Boolean)
                _WaitForExtern = Value
            End Set
        End Property

        ''' <summary>
        ''' Calls the two-argument overload and discards the success flag.
        ''' </summary>
        Public Function GetSpecialObject(ByVal ObjId As String) As Object Implements IKsSvrControl.GetSpecialObject
            Return GetSpecialObject(ObjId, Nothing)
        End Function

        ''' <summary>
        ''' Looks the name up without regard to case and returns the matching shared object. Unknown
        ''' names, and any exception such as one from _Settings being Nothing after cleanup, return
        ''' Nothing with IsOk set to False.
        ''' </summary>
        Public Function GetSpecialObject(ByVal ObjId As String, ByRef IsOk As Boolean) As Object Implements IKsSvrControl.GetSpecialObject
            Try
                IsOk = True

                ' Each case label is lowered as well, so "connmain" and "ConnMain" both match the
                ' same branch.
                Select Case ObjId.ToLower
                    Case "SvrChildList".ToLower
                        ' Known name with no object: IsOk stays True but the result is Nothing.
                        Return Nothing
                    Case "ConnCtrl".ToLower
                        Return _SvrCtrlConnDict
                    Case "ConnMain".ToLower
                        Return _MainConnDict
                    Case "ConnPendCtrl".ToLower
                        Return _SvrBrdCstTmpDict
                    Case "ConnPendMain".ToLower
                        Return _BrdCstTmpDict
                    Case "SvrCtrlLog".ToLower
                        Return _Settings.SvrControlLogger
                    Case "SvrBrdCstLog".ToLower
                        Return _Settings.SvrBrdCstLogger
                    Case "MainLog".ToLower
                        Return _Settings.MainLogger
                    Case "BrdCstLog".ToLower
                        Return _Settings.BrdCstLogger
                    Case "SvrSettObj".ToLower
                        Return _Settings
                    Case "SvrUserAdmin".ToLower
                        Return _Settings.GetUserDataAdminObj
                    Case "SvrUserList".ToLower
                        Return _Users
                    ' The two user-list entries return a text list built from the channels'
                    ' UserIDs, not the dictionaries themselves.
                    Case "SvrCrntCtrlUsrLst".ToLower
                        Return GetCurrentUserList(_SvrCtrlConnDict)
                    Case "SvrCrntMainUsrLst".ToLower
                        Return GetCurrentUserList(_MainConnDict)
                    ' Returns a clone, so callers cannot change the live counters.
                    Case "SvrTotalValues".ToLower
                        Return _TotalValues.MyClone
                    Case Else
                        IsOk = False
                        Return Nothing
                End Select
            Catch ex As Exception
                IsOk = False
                Return Nothing
            End Try
        End Function

        Public ReadOnly Property CurrentConnCount() As Integer Implements IKsSvrControl.CurrentConnCount
            Get
                Return _MainConnDict.Count
            End Get
        End Property

        ''' <summary>
        ''' Overridable hooks required by IKsSvrControl. Here the first two return Nothing and the
        ''' third also reports IsOk False, so a derived class must override whichever one it uses.
        ''' </summary>
        Public Overridable Function HandleControlFunction1(ByVal Request As KsDexRequest) As KsDexResponse Implements IKsSvrControl.HandleControlFunction1
            Return Nothing
        End Function

        Public Overridable Function HandleControlFunction2(ByVal InData As IKsDexCommDataInterf) As IKsDexCommDataInterf Implements IKsSvrControl.HandleControlFunction2
            Return Nothing
        End Function

        Public Overridable Function HandleControlFunction3(ByVal InData As Object, ByRef IsOk As Boolean) As Object Implements IKsSvrControl.HandleControlFunction3
            IsOk = False
            Return Nothing
        End Function

        Public ReadOnly Property InitializedAt() As Date Implements IKsSvrControl.InitializedAt
            Get
                Return _InitTime
            End Get
        End Property

        ''' <summary>
        ''' The setter concatenates with String.Empty, so assigning Nothing stores an empty string.
        ''' </summary>
        Public Property ServerID() As String Implements IKsSvrControl.ServerID
            Get
                Return _ServerID
            End Get
            Set(ByVal Value As String)
                _ServerID = String.Empty & Value
            End Set
        End Property

        ''' <summary>
        ''' Stops the base thread directly. Unlike StopServer, it leaves _StopWork unchanged and
        ''' returns True without waiting.
        ''' </summary>
        Public Function KillServer() As Boolean Implements IKsSvrControl.KillServer
            MyBase.Stop()

            Return True
        End Function

        Public ReadOnly Property Protocol() As String Implements IKsSvrControl.Protocol
            Get
                Return cSERVERPROT
            End Get
        End Property

        ''' <summary>
        ''' Always an empty string for this server.
        ''' </summary>
        Public ReadOnly Property ServerType() As String Implements IKsSvrControl.ServerType
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' Accepts only an already built KsSvrDexSvrConfig. Nothing, any other type, a failed
        ''' ReadData or an exception all return False without starting the thread.
        ''' </summary>
        Public Function StartServer(ByVal ConfigFileObj As Object) As Boolean Implements IKsSvrControl.StartServer
            Try
                StartServer = True

                ' Reset before validation, so even a rejected start updates InitializedAt.
                _InitTime = Now

                If ConfigFileObj Is Nothing Then
                    StartServer = False
                    Exit Try
                End If

                If TypeOf (ConfigFileObj) Is KsSvrDexSvrConfig Then
                    _Settings = CType(ConfigFileObj, KsSvrDexSvrConfig)

                    ' The log file name and the background flag both come from the loaded data, so
                    ' ReadData must succeed before Start is called.
                    If _Settings.ReadData = True Then
                        MyBase.ThreadLogFileName = _Settings.ServerThreadLogFileName
                        _StopWork = False
                        MyBase.Start(_Settings.ServerIsBackgroundWork)
                    Else
                        StartServer = False
                        Exit Try
                    End If
                Else
                    StartServer = False
                    Exit Try
                End If
            Catch ex As Exception
                StartServer = False
                Exit Try
            End Try
        End Function

        ''' <summary>
        ''' Builds the config from the given file path. The return value is ReadData's result, and
        ''' the thread starts only when that result is True.
        ''' </summary>
        Public Function StartServer(ByVal ConfigFile As String) As Boolean Implements IKsSvrControl.StartServer
            Try
                _InitTime = Now

                _Settings = New KsSvrDexSvrConfig(ConfigFile)

                StartServer = _Settings.ReadData

                If StartServer = True Then
                    _StopWork = False
                    MyBase.Start(_Settings.ServerIsBackgroundWork)
                End If
            Catch ex As Exception
                StartServer = False
                Exit Try
            End Try
        End Function

        ''' <summary>
        ''' Uses DexSvrConfig.txt next to the application. A missing file returns False without
        ''' creating settings.
        ''' </summary>
        Public Function StartServer() As Boolean Implements IKsSvrControl.StartServer
            Try
                StartServer = True

                _InitTime = Now

                ' BaseDirectory normally ends with a path separator, so plain concatenation gives
                ' a full path.
                Dim crntCnfFile As String = AppDomain.CurrentDomain.BaseDirectory & cCNFFILENAME
                Dim fi As New FileInfo(crntCnfFile)

                If fi.Exists = True Then
                    _Settings = New KsSvrDexSvrConfig(crntCnfFile)

                    StartServer = _Settings.ReadData

                    If StartServer = True Then
                        _StopWork = False
                        MyBase.Start(_Settings.ServerIsBackgroundWork)
                    End If
                Else
                    StartServer = False
                End If
            Catch ex As Exception
                StartServer = False
                Exit Try
            End Try
        End Function

        ''' <summary>
        ''' Sets the stop flag and optionally waits for the thread. When MaxStopTime is 0, the wait
        ''' uses the configured ServerShutDownTime, or 15 seconds if no settings are loaded. Any
        ''' other value gives the wait length as its absolute value, and a negative value skips the
        ''' wait.
        ''' </summary>
        Public Function StopServer(ByVal MaxStopTime As Integer) As Boolean Implements IKsSvrControl.StopServer
            ' Example: with settings giving 30, StopServer(0) waits up to 30 s, StopServer(10) up
            ' to 10 s, and StopServer(-10) does not wait and returns True at once.
            Dim MaxStopSecs As Integer = 15

            If Not _Settings Is Nothing Then
                MaxStopSecs = _Settings.ServerShutDownTime
            End If

            ' Once cleanup has cleared _Settings, a call with 0 falls back to the 15 second
            ' default.
            If MaxStopTime <> 0 Then
                MaxStopSecs = Math.Abs(MaxStopTime)
            End If

            _StopWork = True
            StopServer = True

            ' The result is the thread's completion state when the wait ends, so False means the
            ' thread was still running after MaxStopSecs.
            If MaxStopTime >= 0 Then
                Dim stopTime As Date = Now
                ' Polls the base thread's IsCompleted until it completes or MaxStopSecs have passed.
                Do While MyBase.IsCompleted = False And Now.Subtract(stopTime).TotalSeconds < MaxStopSecs
                    System.Threading.Thread.Sleep(200)
                Loop
                StopServer = MyBase.IsCompleted
            End If
        End Function

#End Region

#Region " Thread methods "

        ''' <summary>
        ''' Thread body in three phases: a start sequence that builds loggers, the loop worker,
        ''' broadcasters and listeners; the work loop; and a cleanup that always runs. Any exception
        ''' in the start sequence skips the loop, but the cleanup still runs.
        ''' </summary>
        Protected Overrides Sub DoWork()
            Dim proceedWork As Boolean = True

            Dim users As Dictionary(Of String, IKsDexUser) = Nothing

            Try
                ' Set first so the injection properties lock while the objects they guard are in
                ' use.
                _IsWorking = True

                ' One log wrapper per logger from the settings. The main wrapper also receives
                ' messages from every handler in this class.
                _MainLogWrp = New KsTcpSvrCommLogWrapper(_Settings.MainLogger)
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - started")
                _MainLogWrp.AddTraceEntryHTTP(ControlChars.NewLine & ControlChars.NewLine & "----------------------------------------------------------------------------------" & ControlChars.NewLine & "INITIALIZE DEX-SERVER " & GblValues.ServerVersDEX & ControlChars.NewLine & "----------------------------------------------------------------------------------" & ControlChars.NewLine & ControlChars.NewLine)

                _MainBrdCstLogWrp = New KsTcpSvrCommLogWrapper(_Settings.BrdCstLogger)
                _SvrLogWrp = New KsTcpSvrCommLogWrapper(_Settings.SvrControlLogger)
                _SvrBrdCstLogWrp = New KsTcpSvrCommLogWrapper(_Settings.SvrBrdCstLogger)

                ' An injected loop worker takes priority over the one from the settings. If
                ' neither exists, the start sequence fails.
                If _LoopWorker Is Nothing Then
                    _LoopWorker = _Settings.GetServerLoopWorker
                End If

                If _LoopWorker Is Nothing Then
                    Throw New ApplicationException("No Loopworker! Can't start work!")
                End If

                ' The loop worker gets the live connection dictionaries, not copies, so it sees
                ' connections as channels add them.
                _LoopWorker.ConfigObject = _Settings
                _LoopWorker.WorkConnections = _MainConnDict
                _LoopWorker.ControlConnections = _SvrCtrlConnDict

                ' A False result from SetConfigData aborts start-up through the catch block, and
                ' the listeners are never created.
                If _LoopWorker.SetConfigData = False Then
                    Throw New ApplicationException("Can't initialize Loopworker! Start work is impossible")
                End If

                ' Each broadcaster logs to its dedicated broadcast logger when one is configured,
                ' otherwise to the main logger. It is started before any listener exists.
                If _MainBroadCastEngine Is Nothing Then
                    _MainBroadCastEngine = _Settings.GetBroadCaster()
                End If

                If Not _MainBroadCastEngine Is Nothing Then
                    If Not _Settings.BrdCstLogger Is Nothing Then
                        _MainBroadCastEngine.Logger = _Settings.BrdCstLogger
                    Else
                        _MainBroadCastEngine.Logger = _Settings.MainLogger
                    End If
                    ' The main broadcaster sends over the work connections, and the server
                    ' broadcaster below sends over the control connections.
                    _MainBroadCastEngine.BroadCastConns = _MainConnDict
                    _MainBroadCastEngine.StartWork()
                End If

                If _ServerBroadCastEngine Is Nothing Then
                    _ServerBroadCastEngine = _Settings.GetServerBroadCaster
                End If

                If Not _ServerBroadCastEngine Is Nothing Then
                    If Not _Settings.SvrBrdCstLogger Is Nothing Then
                        _ServerBroadCastEngine.Logger = _Settings.SvrBrdCstLogger
                    Else
                        _ServerBroadCastEngine.Logger = _Settings.MainLogger
                    End If
                    _ServerBroadCastEngine.BroadCastConns = _SvrCtrlConnDict
                    _ServerBroadCastEngine.StartWork()
                End If

                ' Sleeps at least once for 200 ms, then keeps waiting while external code holds
                ' _WaitForExtern, up to 60 seconds in total.
                Dim prepareStartTime As Date = Now
                Do
                    Me.ThreadSleep(200)
                Loop While _WaitForExtern = True And Now.Subtract(prepareStartTime).TotalSeconds < 60

                If _WaitForExtern = True Then
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Start - Wait more then 60 seconds for external tasks. Waiting abborded")
                Else
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Start - Waited for external tasks " & Now.Subtract(prepareStartTime).TotalSeconds.ToString("0.00") & " seconds")
                End If

                ' Cleared even after a timeout, so the shutdown wait starts from False unless
                ' something sets the flag again.
                _WaitForExtern = False

                ' Listeners are created only after the external wait, so no client can connect
                ' until preparation is finished. Each one is bound to an IP and port from the
                ' settings.
                _MainListenerMainChannel = New KsSvrTcpListener_R02(cUSERLISTENER, IPAddress.Parse(_Settings.MainLocalIP), _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)
                ' A broadcast listener exists only when its connection parameters request
                ' DexOnlyConnWithBroadCast. The control listener and its broadcast listener exist
                ' only when SvrHasControlChannel is set.
                If _Settings.ConnParamsMain.DexOnlyConnWithBroadCast = True Then
                    _MainListenerBroadCastChannel = New KsSvrTcpListener_R02(cUSERBRDCSTLISTENER, IPAddress.Parse(_Settings.BrdCstLocalIP), _Settings.BrdCstLocalPort, _Settings.ServerThreadLogFileName, _MainBrdCstLogWrp)
                End If

                If _Settings.SvrHasControlChannel = True Then
                    _SvrCtrlListenerChannel = New KsSvrTcpListener_R02(cSERVERLISTENER, IPAddress.Parse(_Settings.SvrCtrlLocalIP), _Settings.SvrCtrlLocalPort, _Settings.ServerThreadLogFileName, _SvrLogWrp)
                    If _Settings.ConnParamsSvrCtrl.DexOnlyConnWithBroadCast = True Then
                        _SvrCtrlListenerBroadCast = New KsSvrTcpListener_R02(cSERVERBRDCSTLISTENER, IPAddress.Parse(_Settings.SvrBrdCstLocalIP), _Settings.SvrBrdCstLocalPort, _Settings.ServerThreadLogFileName, _SvrBrdCstLogWrp)
                    End If
                End If
            Catch ex As Exception
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Exception in startsequenz: " & ex.Message)
                proceedWork = False
            End Try

            ' The loop runs until StopServer sets _StopWork or the loop worker asks to exit. An
            ' exception that escapes an iteration ends the loop, and control goes to cleanup.
            If proceedWork = True Then
                Try
                    _MainLogWrp.AddTraceEntryHTTP(ControlChars.NewLine & ControlChars.NewLine & "----------------------------------------------------------------------------------" & ControlChars.NewLine & "START DEX-SERVER (5) -> " & GblValues.ServerVersDEX & ControlChars.NewLine & "----------------------------------------------------------------------------------" & ControlChars.NewLine & ControlChars.NewLine)

                    Do While _StopWork = False
                        ' Locks on the current dictionary instance while replacing the field.
                        ' Readers that lock the old instance therefore finish before the swap, but
                        ' the new instance is a different lock object.
                        If Not _Users Is Nothing Then
                            SyncLock _Users
                                _Users = _LoopWorker.GetUsers
                            End SyncLock
                        Else
                            _Users = _LoopWorker.GetUsers
                        End If

                        ' A False result ends the loop when the worker reports ExitLoop; an
                        ' exception without ExitLoop is logged and the loop goes on.
                        If _LoopWorker.LoopFunction = False Then
                            If Not _LoopWorker.LastException Is Nothing Then
                                If _LoopWorker.ExitLoop = True Then
                                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB LoopWorker-Excption. HAVE TO EXIT. Excption: " & _LoopWorker.LastException.Message)
                                    Exit Do
                                Else
                                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB LoopWorker-Excption. Excption: " & _LoopWorker.LastException.Message)
                                End If
                            Else
                                If _LoopWorker.ExitLoop = True Then
                                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB LoopWorker gives order to exit loop")
                                    Exit Do
                                End If
                            End If
                        End If

                        ' A listener that reports a loop error and was not told to stop is killed
                        ' and replaced by a new one with the same name, address, port and log
                        ' wrapper. The same check is repeated for each optional listener.
                        If _MainListenerMainChannel.HasLoopErr = True And _MainListenerMainChannel.StopListen = False Then
                            _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB Loop. MainListener-problem: " & _MainListenerMainChannel.LoopErrMsg)
                            _MainListenerMainChannel.Kill()
                            _MainListenerMainChannel = Nothing
                            _MainListenerMainChannel = New KsSvrTcpListener_R02(cUSERLISTENER, IPAddress.Parse(_Settings.MainLocalIP), _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)
                        End If

                        ' Optional listeners are checked only if they were created at start, so a
                        ' disabled channel never appears during the loop.
                        If Not _MainListenerBroadCastChannel Is Nothing Then
                            If _MainListenerBroadCastChannel.HasLoopErr = True And _MainListenerBroadCastChannel.StopListen = False Then
                                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB Loop. Main-Broadcast-Listener-problem: " & _MainListenerBroadCastChannel.LoopErrMsg)
                                _MainListenerBroadCastChannel.Kill()
                                _MainListenerBroadCastChannel = Nothing
                                _MainListenerBroadCastChannel = New KsSvrTcpListener_R02(cUSERBRDCSTLISTENER, IPAddress.Parse(_Settings.BrdCstLocalIP), _Settings.BrdCstLocalPort, _Settings.ServerThreadLogFileName, _MainBrdCstLogWrp)
                            End If
                        End If

                        If Not _SvrCtrlListenerChannel Is Nothing Then
                            If _SvrCtrlListenerChannel.HasLoopErr = True And _SvrCtrlListenerChannel.StopListen = False Then
                                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB Loop. Server-Control-Listener-problem: " & _SvrCtrlListenerChannel.LoopErrMsg)
                                _SvrCtrlListenerChannel.Kill()
                                _SvrCtrlListenerChannel = Nothing
                                _SvrCtrlListenerChannel = New KsSvrTcpListener_R02(cSERVERLISTENER, IPAddress.Parse(_Settings.SvrCtrlLocalIP), _Settings.SvrCtrlLocalPort, _Settings.ServerThreadLogFileName, _SvrLogWrp)
                            End If
                        End If

                        If Not _SvrCtrlListenerBroadCast Is Nothing Then
                            If _SvrCtrlListenerBroadCast.HasLoopErr = True And _SvrCtrlListenerBroadCast.StopListen = False Then
                                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB Loop. Server-Control-BroadcastListener-problem: " & _SvrCtrlListenerBroadCast.LoopErrMsg)
                                _SvrCtrlListenerBroadCast.Kill()
                                _SvrCtrlListenerBroadCast = Nothing
                                _SvrCtrlListenerBroadCast = New KsSvrTcpListener_R02(cSERVERBRDCSTLISTENER, IPAddress.Parse(_Settings.SvrBrdCstLocalIP), _Settings.SvrBrdCstLocalPort, _Settings.ServerThreadLogFileName, _SvrBrdCstLogWrp)
                            End If
                        End If

                        ' The pause between iterations comes from the settings. With 0 or a
                        ' negative value, the loop starts its next pass at once.
                        If _Settings.ServerLoopInterval > 0 Then
                            Me.ThreadSleep(_Settings.ServerLoopInterval)
                        End If
                    Loop
                Catch ex As Exception
                    _MainLogWrp.AddTraceEntryDex("ERROR IN MAJOR WORK LOOP!!!! ERROR: " & ex.Message)
                End Try
            End If

#Region " Cleanup "

            ' Cleanup order matters. Listeners stop first so no new client arrives, then
            ' broadcasters stop, then every known and pending connection gets its StopWork flag,
            ' and the loggers stop last.
            Try
                _MainLogWrp.AddTraceEntryHTTP(ControlChars.NewLine & ControlChars.NewLine & "----------------------------------------------------------------------------------" & ControlChars.NewLine & "START CLEAN UP DEX-SERVER " & GblValues.ServerVersDEX & ControlChars.NewLine & "----------------------------------------------------------------------------------" & ControlChars.NewLine & ControlChars.NewLine)

                ' The main broadcast listener is stopped before the main listener, and on the
                ' control side the same order is kept.
                If Not _MainListenerBroadCastChannel Is Nothing Then
                    _MainListenerBroadCastChannel.Stop()
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Main-Broadcast-Listener stopped")
                End If

                If Not _MainListenerMainChannel Is Nothing Then
                    _MainListenerMainChannel.Stop()
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Main-Control-Listener stopped")
                End If

                If Not _SvrCtrlListenerBroadCast Is Nothing Then
                    _SvrCtrlListenerBroadCast.Stop()
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Server-Broadcast-Listener stopped")
                End If

                If Not _SvrCtrlListenerChannel Is Nothing Then
                    _SvrCtrlListenerChannel.Stop()
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Server-Control-Listener stopped")
                End If

                If Not _MainBroadCastEngine Is Nothing Then
                    _MainBroadCastEngine.StopWork()
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Main-Broadcaster stopped")
                End If

                If Not _ServerBroadCastEngine Is Nothing Then
                    _ServerBroadCastEngine.StopWork()
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Server-Broadcaster stopped")
                End If

                ' Each dictionary is counted and signalled under its own lock. ConnCnt records how
                ' many entries were signalled for the log. The connections only get a flag here
                ' and are not waited for.
                Dim ConnCnt As Integer = 0
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Beginn stopping Main-Connections")
                If _MainConnDict.Count > 0 Then
                    SyncLock _MainConnDict
                        ConnCnt = _MainConnDict.Count

                        For Each crntConn As KsDexControlChannel In _MainConnDict.Values
                            crntConn.StopWork = True
                        Next
                    End SyncLock
                End If
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - " & ConnCnt.ToString & " Main-Connections stopped")

                ConnCnt = 0
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Beginn stopping Ctrl-Connections")
                If _SvrCtrlConnDict.Count > 0 Then
                    SyncLock _SvrCtrlConnDict
                        ConnCnt = _SvrCtrlConnDict.Count

                        For Each crntConn As KsDexControlChannel In _SvrCtrlConnDict.Values
                            crntConn.StopWork = True
                        Next
                    End SyncLock
                End If
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - " & ConnCnt.ToString & " Ctrl-Connections stopped")

                ConnCnt = 0
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Beginn stopping pending Main-BrdCst-Connections")
                If _BrdCstTmpDict.Count > 0 Then
                    SyncLock _BrdCstTmpDict
                        ConnCnt = _BrdCstTmpDict.Count

                        For Each crntConn As KsDexBroadCast In _BrdCstTmpDict.Values
                            crntConn.StopWork = True
                        Next
                    End SyncLock
                End If
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - " & ConnCnt.ToString & " pending Main-BrdCst-Connections stopped")

                ConnCnt = 0
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Beginn stopping pending Ctrl-BrdCst-Connections")
                If _SvrBrdCstTmpDict.Count > 0 Then
                    SyncLock _SvrBrdCstTmpDict
                        ConnCnt = _SvrBrdCstTmpDict.Count

                        For Each crntConn As KsDexBroadCast In _SvrBrdCstTmpDict.Values
                            crntConn.StopWork = True
                        Next
                    End SyncLock
                End If
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - " & ConnCnt.ToString & " pending Ctrl-BrdCst-Connections stopped")

                ' Only the main worker factory is disposed here, and only if it implements
                ' IDisposable. An exception from Dispose is logged, and cleanup goes on.
                If Not _MainConnWorkerFact Is Nothing Then
                    Try
                        If TypeOf (_MainConnWorkerFact) Is IDisposable Then
                            DirectCast(_MainConnWorkerFact, IDisposable).Dispose()
                            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - WORKERFACTORY DISPOSED!")
                        End If
                    Catch ex As Exception
                        _MainLogWrp.AddTraceEntryHTTP(KsSvrHelpers.GetErrMsgToLine(ex, "MAIN WORK SUB - DISPOSE WORKERFACTORY: "))
                    End Try
                End If

                ' Same pattern as the start-up wait, with a 20 second limit, so external tasks can
                ' finish before the loggers they may use are stopped.
                Dim stopStartTime As Date = Now
                Do
                    Me.ThreadSleep(200)
                Loop While _WaitForExtern = True And Now.Subtract(stopStartTime).TotalSeconds < 20

                If _WaitForExtern = True Then
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Stop - Wait more then 20 seconds for external tasks. Waiting abborded")
                Else
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Stop - Waited for external tasks " & Now.Subtract(stopStartTime).TotalSeconds.ToString("0.00") & " seconds")
                End If

                _WaitForExtern = False

                ' Stop(2) is applied to each optional logger that exists. The main logger is
                ' stopped last in the Finally block so it can record every step before then.
                If Not _Settings.BrdCstLogger Is Nothing Then
                    DirectCast(_Settings.BrdCstLogger, IKsSvrLogger).Stop(2)
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Main-Broadcast-Logger stopped")
                End If

                If Not _Settings.SvrBrdCstLogger Is Nothing Then
                    DirectCast(_Settings.SvrBrdCstLogger, IKsSvrLogger).Stop(2)
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Server-Broadcast-Logger stopped")
                End If

                If Not _Settings.SvrControlLogger Is Nothing Then
                    DirectCast(_Settings.SvrControlLogger, IKsSvrLogger).Stop(2)
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Server-Control-Logger stopped")
                End If
            Catch ex As Exception
                _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - Exception while cleanup ""Main Work Sub"". Reason: " & ex.Message)
            Finally
                ' Listener fields are cleared even if cleanup threw, so the WithEvents bindings
                ' are released and the handlers stop receiving events.
                _MainListenerMainChannel = Nothing
                _MainListenerBroadCastChannel = Nothing
                _SvrCtrlListenerChannel = Nothing
                _SvrCtrlListenerBroadCast = Nothing

                Try
                    _MainLogWrp.AddTraceEntryDex("MAIN WORK SUB - End Of Work!")

                    ' The main wrapper is disposed before its logger is stopped. Nothing is logged
                    ' through it after this point.
                    _MainLogWrp.Dispose()

                    DirectCast(_Settings.MainLogger, IKsSvrLogger).Stop(2)

                    ' Settings are released here, so a later StopServer or GetSpecialObject call
                    ' runs without loaded settings.
                    _Settings = Nothing

                Catch ex As Exception
                End Try

                ' Cleared last, so the injection properties unlock only after every resource above
                ' has been released.
                _IsWorking = False
            End Try

#End Region

        End Sub

        ''' <summary>
        ''' Logs listener exceptions to both the main and the broadcast wrapper. Events that arrive
        ''' during shutdown are ignored.
        ''' </summary>
        Private Sub _MainListenerBroadCastChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _MainListenerBroadCastChannel.CatchedException
            If _StopWork Then Exit Sub

            If Not e.Exception Is Nothing Then
                _MainLogWrp.AddTraceEntryDex("Main Broadcast Listener fires Exception-Event: " & e.Exception.Message)
                _MainBrdCstLogWrp.AddTraceEntryDex("Main Broadcast Listener fires Exception-Event: " & e.Exception.Message)
            Else
                _MainLogWrp.AddTraceEntryDex("Main Broadcast Listener fires Exception-Event: no execption-object given")
                _MainBrdCstLogWrp.AddTraceEntryDex("Main Broadcast Listener fires Exception-Event:  no execption-object given")
            End If
        End Sub

        ''' <summary>
        ''' Accepts a client on the main broadcast listener and starts a KsDexBroadCast connection
        ''' for it. Failures are logged, not rethrown, so the listener keeps running.
        ''' </summary>
        Private Sub _MainListenerBroadCastChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _MainListenerBroadCastChannel.NewClient
            Try
                ' A client IP already present among the pending broadcast connections is rejected
                ' with ReturnCode 111, and no connection object is created.
                If _BrdCstTmpDict.ContainsKey(e.ClientIP) = True Then
                    e.ReturnCode = 111
                    Exit Try
                End If

                ' The dedicated broadcast logger is used when configured, otherwise the main
                ' logger.
                Dim usedLogger As IKsDexLogger = _Settings.BrdCstLogger
                If usedLogger Is Nothing Then usedLogger = _Settings.MainLogger

                Dim newConn As KsDexBroadCast

                Try
                    ' The connection gets the pending dictionary in its constructor and the work
                    ' connection dictionary as ConnectionDict, so it can reach both. No worker is
                    ' passed.
                    newConn = New KsDexBroadCast(_Settings.ConnParamsMainBrdCst, e.NewClient, _BrdCstTmpDict, usedLogger, Nothing, _Settings.ServerThreadLogFileName, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)

                    newConn.ConnectionDict = _MainConnDict
                    newConn.X509Cert = _Settings.ConnSvrMainBrdCstX509

                    ' The counter is incremented before Start, so a connection that fails in Start
                    ' is still counted.
                    _TotalValues.BrdCst.NewConnection()
                    newConn.TotalValueHandler = _TotalValues.BrdCst
                    newConn.Start(True)
                Catch ex As Exception
                    _MainLogWrp.AddTraceEntryDex("Exception on ""MainListenerBroadCast_NewClient"": " & ex.Message)
                    Exit Try
                End Try
            Catch ex As Exception
                _MainLogWrp.AddTraceEntryDex("Outer exception on ""MainListenerBroadCast_NewClient"": " & ex.Message)
                Exit Try
            End Try
        End Sub

        ''' <summary>
        ''' Logs main listener exceptions to the main wrapper only. Events during shutdown are
        ''' ignored.
        ''' </summary>
        Private Sub _MainListenerMainChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _MainListenerMainChannel.CatchedException
            If _StopWork Then Exit Sub

            If Not e.Exception Is Nothing Then
                _MainLogWrp.AddTraceEntryDex("Main Listener fires Exception-Event: " & e.Exception.Message)
            Else
                _MainLogWrp.AddTraceEntryDex("Main Listener fires Exception-Event: no exception-object given")
            End If
        End Sub

        ''' <summary>
        ''' Accepts a client on the main listener: rejects a duplicate IP, resolves a worker, equips
        ''' it with the shared server objects, and starts a KsDexControlChannel in the work
        ''' connection dictionary.
        ''' </summary>
        Private Sub _MainListenerMainChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _MainListenerMainChannel.NewClient
            Try
                ' The duplicate check uses the client IP as the key, so a second connection from
                ' the same IP gets ReturnCode 111 while the first is still registered.
                If _MainConnDict.ContainsKey(e.ClientIP) = True Then
                    e.ReturnCode = 111
                    Exit Try
                End If

                Dim usedLogger As IKsDexLogger = _Settings.MainLogger

                Dim usedWorker As IKsDexWorker = Nothing

                ' Worker resolution order: the injected factory if one is set, otherwise the
                ' settings' worker object; if either gives Nothing, the settings' factory is
                ' called with an empty name.
                If Not _MainConnWorkerFact Is Nothing Then
                    Dim created As Boolean = False
                    usedWorker = _MainConnWorkerFact.CreateWorker(created)

                    If created = False Then
                        _MainLogWrp.AddTraceEntryDex("""MainChannelListener_NewClient"": Error while create worker form external factory")
                    End If
                Else
                    usedWorker = _Settings.GetNewWorkerObj
                End If

                If usedWorker Is Nothing Then
                    Dim created As Boolean = False
                    usedWorker = _Settings.GetNewWorkerFromFactory("", created)

                    If created = False Then
                        _MainLogWrp.AddTraceEntryDex("""MainChannelListener_NewClient"": Error in GetWorkerFromFactory")
                    End If
                End If

                ' When every source fails, the message is logged and the channel is still created
                ' below, with a Nothing worker.
                If usedWorker Is Nothing Then
                    _MainLogWrp.AddTraceEntryDex("""MainChannelListener_NewClient"": No worker created")
                Else
                    ' The worker receives the settings, the user admin object, the current user
                    ' dictionary and the main broadcaster.
                    With usedWorker
                        .Settings = _Settings
                        .UserAdminObj = _Settings.GetUserDataAdminObj

                        .UserList = _Users

                        .BroadCaster = _MainBroadCastEngine
                        ' Each SetAdditionalObjects call passes a GetSpecialObject result with the
                        ' same name used as its key, so the worker can reach the shared
                        ' dictionaries and loggers by name. SvrChildList is always Nothing.
                        .SetAdditionalObjects(GetSpecialObject("SvrChildList"), "SvrChildList")
                        .SetAdditionalObjects(GetSpecialObject("ConnCtrl"), "ConnCtrl")
                        .SetAdditionalObjects(GetSpecialObject("ConnMain"), "ConnMain")
                        .SetAdditionalObjects(GetSpecialObject("ConnPendCtrl"), "ConnPendCtrl")
                        .SetAdditionalObjects(GetSpecialObject("ConnPendMain"), "ConnPendMain")
                        .SetAdditionalObjects(GetSpecialObject("SvrCtrlLog"), "SvrCtrlLog")
                        .SetAdditionalObjects(GetSpecialObject("SvrBrdCstLog"), "SvrBrdCstLog")
                        .SetAdditionalObjects(GetSpecialObject("MainLog"), "MainLog")
                        .SetAdditionalObjects(GetSpecialObject("BrdCstLog"), "BrdCstLog")
                        .SetAdditionalObjects(GetSpecialObject("SvrSettObj"), "SvrSettObj")
                        .SetAdditionalObjects(GetSpecialObject("SvrUserAdmin"), "SvrUserAdmin")
                        .SetAdditionalObjects(GetSpecialObject("SvrUserList"), "SvrUserList")
                    End With
                End If

                ' Marks the new channel to stop when the configured maximum is reached. With a
                ' maximum of 50 and 50 open connections, stopWork is True; with a maximum of 0
                ' there is no limit.
                Dim stopWork As Boolean = False
                stopWork = (_Settings.MaxWorkConnections > 0 And _MainConnDict.Count >= _Settings.MaxWorkConnections)

                Try
                    Dim newConn As KsDexControlChannel

                    Dim newConn2 As KsDexControlChannel

                    ' The constructor overload chosen here decides whether the channel gets the
                    ' user dictionary. Only channels that require a logged-in user receive _Users.
                    If _Settings.ConnParamsMain.DexRequiresLoggedInUser = True Then
                        newConn = New KsDexControlChannel(_Settings.ConnParamsMain, e.NewClient, _MainConnDict, usedLogger, usedWorker, _Settings.ServerThreadLogFileName, stopWork, _Users, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                        newConn.X509Cert = _Settings.ConnSvrMainX509

                        _TotalValues.Main.NewConnection()
                        newConn.TotalValueHandler = _TotalValues.Main
                        newConn.Start(True)
                    Else
                        newConn2 = New KsDexControlChannel(_Settings.ConnParamsMain, e.NewClient, _MainConnDict, usedLogger, usedWorker, _Settings.ServerThreadLogFileName, stopWork, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                        newConn2.X509Cert = _Settings.ConnSvrMainX509

                        _TotalValues.Main.NewConnection()
                        newConn2.TotalValueHandler = _TotalValues.Main
                        newConn2.Start(True)
                    End If

                    ' RemoteEndPoint is read from the accepted TcpClient for the log. If this read
                    ' throws, the catch below logs it, but the channel has already started.
                    _MainLogWrp.AddTraceEntryDex("""MainChannelListener_NewClient"": New connection detected ->" & e.NewClient.Client.RemoteEndPoint.ToString)
                Catch ex As Exception
                    _MainLogWrp.AddTraceEntryDex("Exception on ""MainChannelListener_NewClient"": " & ex.Message)
                    Exit Try
                End Try
            Catch ex As Exception
                _MainLogWrp.AddTraceEntryDex("Outer exception on ""MainChannelListener_NewClient"": " & ex.Message)
                Exit Try
            End Try
        End Sub

        ''' <summary>
        ''' Logs exceptions from the control broadcast listener to the main and the control
        ''' broadcast wrappers. Events that arrive during shutdown are ignored.
        ''' </summary>
        Private Sub _SvrCtrlListenerBroadCast_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _SvrCtrlListenerBroadCast.CatchedException
            If _StopWork Then Exit Sub

            If Not e.Exception Is Nothing Then
                _MainLogWrp.AddTraceEntryDex("Server Broadcast Listener fires Exception-Event: " & e.Exception.Message)
                _SvrBrdCstLogWrp.AddTraceEntryDex("Server Broadcast Listener fires Exception-Event: " & e.Exception.Message)
            Else
                _MainLogWrp.AddTraceEntryDex("Server Broadcast Listener fires Exception-Event: no exception-object given")
                _SvrBrdCstLogWrp.AddTraceEntryDex("Server Broadcast Listener fires Exception-Event: no exception-object given")
            End If
        End Sub

        ''' <summary>
        ''' Control-side version of the main broadcast handler. It uses the control pending
        ''' dictionary, the control connections as ConnectionDict, the control broadcast parameters
        ''' and certificate, and the SvrCtrlBrdCst counter.
        ''' </summary>
        Private Sub _SvrCtrlListenerBroadCast_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _SvrCtrlListenerBroadCast.NewClient
            Try
                If _SvrBrdCstTmpDict.ContainsKey(e.ClientIP) = True Then
                    e.ReturnCode = 111
                    Exit Try
                End If

                ' Logger fallback chain: the control broadcast logger, then the control logger,
                ' then the main logger.
                Dim usedLogger As IKsDexLogger = _Settings.SvrBrdCstLogger

                If usedLogger Is Nothing Then
                    usedLogger = _Settings.SvrControlLogger

                    If usedLogger Is Nothing Then
                        usedLogger = _Settings.MainLogger
                    End If
                End If

                Dim newConn As KsDexBroadCast

                Try
                    newConn = New KsDexBroadCast(_Settings.ConnParamsSvrBrdCst, e.NewClient, _SvrBrdCstTmpDict, usedLogger, Nothing, _Settings.ServerThreadLogFileName, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)

                    newConn.ConnectionDict = _SvrCtrlConnDict
                    newConn.X509Cert = _Settings.ConnSvrSvrBrdCstX509

                    _TotalValues.SvrCtrlBrdCst.NewConnection()
                    newConn.TotalValueHandler = _TotalValues.SvrCtrlBrdCst
                    newConn.Start(True)
                Catch ex As Exception
                    _MainLogWrp.AddTraceEntryDex("Exception on ""Server-MainListenerBroadCast_NewClient"": " & ex.Message)
                    Exit Try
                End Try
            Catch ex As Exception
                _MainLogWrp.AddTraceEntryDex("Outer exception on ""Server-MainListenerBroadCast_NewClient"": " & ex.Message)
                Exit Try
            End Try
        End Sub

        ''' <summary>
        ''' Logs exceptions from the control listener to the main and the control wrappers. Events
        ''' that arrive during shutdown are ignored.
        ''' </summary>
        Private Sub _SvrCtrlListenerChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _SvrCtrlListenerChannel.CatchedException
            If _StopWork Then Exit Sub

            If Not e.Exception Is Nothing Then
                _MainLogWrp.AddTraceEntryDex("Server Listener fires Exception-Event: " & e.Exception.Message)
                _SvrLogWrp.AddTraceEntryDex("Server Listener fires Exception-Event: " & e.Exception.Message)
            Else
                _MainLogWrp.AddTraceEntryDex("Server Listener fires Exception-Event: no exception-object given")
                _SvrLogWrp.AddTraceEntryDex("Server Listener fires Exception-Event: no exception-object given")
            End If
        End Sub

        ''' <summary>
        ''' Control-side version of the main NewClient handler. Workers come from the server factory
        ''' or the settings' server worker sources and get the server broadcaster. Channels join the
        ''' control connection dictionary.
        ''' </summary>
        Private Sub _SvrCtrlListenerChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _SvrCtrlListenerChannel.NewClient
            Try
                If _SvrCtrlConnDict.ContainsKey(e.ClientIP) = True Then
                    e.ReturnCode = 111
                    Exit Try
                End If

                ' Uses the control logger if one is configured, otherwise the main logger.
                Dim usedLogger As IKsDexLogger = _Settings.SvrControlLogger

                If usedLogger Is Nothing Then usedLogger = _Settings.MainLogger

                Dim usedWorker As IKsDexWorker = Nothing

                ' Same resolution order as for work connections: the injected server factory, else
                ' the settings' server worker object; a Nothing result falls back to the settings'
                ' server factory.
                If Not _ServerConnWorkerFact Is Nothing Then
                    Dim created As Boolean = False
                    usedWorker = _ServerConnWorkerFact.CreateWorker(created)

                    If created = False Then
                        _MainLogWrp.AddTraceEntryDex("""ServerChannelListener_NewClient"": Error while create worker form external factory")
                    End If
                Else
                    usedWorker = _Settings.GetNewSvrWorkerObj
                End If

                If usedWorker Is Nothing Then
                    Dim created As Boolean = False
                    usedWorker = _Settings.GetNewSvrWrkFromFactory("", created)

                    If created = False Then
                        _MainLogWrp.AddTraceEntryDex("""ServerChannelListener_NewClient"": Error in GetWorkerFromFactory")
                    End If
                End If

                If usedWorker Is Nothing Then
                    _MainLogWrp.AddTraceEntryDex("""ServerChannelListener_NewClient"": No worker created")
                Else
                    With usedWorker
                        .Settings = _Settings
                        .UserAdminObj = _Settings.GetUserDataAdminObj

                        .UserList = _Users

                        .BroadCaster = _ServerBroadCastEngine
                        .SetAdditionalObjects(GetSpecialObject("SvrChildList"), "SvrChildList")
                        .SetAdditionalObjects(GetSpecialObject("ConnCtrl"), "ConnCtrl")
                        .SetAdditionalObjects(GetSpecialObject("ConnMain"), "ConnMain")
                        .SetAdditionalObjects(GetSpecialObject("ConnPendCtrl"), "ConnPendCtrl")
                        .SetAdditionalObjects(GetSpecialObject("ConnPendMain"), "ConnPendMain")
                        .SetAdditionalObjects(GetSpecialObject("SvrCtrlLog"), "SvrCtrlLog")
                        .SetAdditionalObjects(GetSpecialObject("SvrBrdCstLog"), "SvrBrdCstLog")
                        .SetAdditionalObjects(GetSpecialObject("MainLog"), "MainLog")
                        .SetAdditionalObjects(GetSpecialObject("BrdCstLog"), "BrdCstLog")
                        .SetAdditionalObjects(GetSpecialObject("SvrSettObj"), "SvrSettObj")
                        .SetAdditionalObjects(GetSpecialObject("SvrUserAdmin"), "SvrUserAdmin")
                        .SetAdditionalObjects(GetSpecialObject("SvrUserList"), "SvrUserList")
                    End With
                End If

                Dim stopWork As Boolean = False
                ' Limit check against MaxControlConnection. A value of 0 or below never marks the
                ' new control channel to stop.
                stopWork = (_Settings.MaxControlConnection > 0 And _SvrCtrlConnDict.Count >= _Settings.MaxControlConnection)

                Try
                    Dim newConn As KsDexControlChannel
                    Dim newConn2 As KsDexControlChannel

                    ' Reads the public Settings property, which returns the same _Settings object
                    ' the other lines use.
                    If Settings.ConnParamsSvrCtrl.DexRequiresLoggedInUser = True Then
                        newConn = New KsDexControlChannel(_Settings.ConnParamsSvrCtrl, e.NewClient, _SvrCtrlConnDict, usedLogger, usedWorker, _Settings.ServerThreadLogFileName, stopWork, _Users, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                        newConn.X509Cert = _Settings.ConnSvrSvrCtrlX509

                        _TotalValues.SvrCtrl.NewConnection()
                        newConn.TotalValueHandler = _TotalValues.SvrCtrl
                        newConn.Start(True)
                    Else
                        newConn2 = New KsDexControlChannel(_Settings.ConnParamsSvrCtrl, e.NewClient, _SvrCtrlConnDict, usedLogger, usedWorker, _Settings.ServerThreadLogFileName, stopWork, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                        newConn2.X509Cert = _Settings.ConnSvrSvrCtrlX509

                        _TotalValues.SvrCtrl.NewConnection()
                        newConn2.TotalValueHandler = _TotalValues.SvrCtrl
                        newConn2.Start(True)
                    End If

                    _MainLogWrp.AddTraceEntryDex("""ServerChannelListener_NewClient"": New connection detected ->" & e.NewClient.Client.RemoteEndPoint.ToString)
                Catch ex As Exception
                    _MainLogWrp.AddTraceEntryDex("Exception on ""ServerChannelListener_NewClient"": " & ex.Message)
                    Exit Try
                End Try
            Catch ex As Exception
                _MainLogWrp.AddTraceEntryDex("Outer exception on ""ServerChannelListener_NewClient"": " & ex.Message)
                Exit Try
            End Try
        End Sub

        ''' <summary>
        ''' Builds a text list of the UserIDs of all channels in the given dictionary, each preceded
        ''' by a semicolon. Example: two channels with UserIDs "a" and "b" give ";a;b". An empty
        ''' dictionary, Nothing, or retries that keep failing give an empty string.
        ''' </summary>
        Private Function GetCurrentUserList(ByVal CnnDict As Dictionary(Of String, KsDexControlChannel)) As String
            Dim retValue As String = String.Empty
            Try
                ' A Nothing dictionary returns an empty string without further work.
                If CnnDict Is Nothing Then Return String.Empty
                Dim cnt As Integer = 0
                ' Reads Count up to 5 times, sleeping 1 ms after each exception. Success sets i to
                ' -1, and five failures leave it at 0.
                Dim i As Integer = 5
                Do
                    Try
                        cnt = CnnDict.Count
                        i = -1
                    Catch ex As Exception
                        i -= 1
                        MyBase.ThreadSleep(1)
                    End Try
                Loop Until i <= 0

                ' Retries ran out without reading Count, so an empty list is returned.
                If i = 0 Then Return String.Empty

                If cnt = 0 Then Return String.Empty
                Dim tmpVal As System.Text.StringBuilder

                ' Copies the UserIDs under the dictionary lock, with up to 10 attempts. A fresh
                ' StringBuilder per attempt keeps a failed pass from leaving partial text.
                i = 10
                Do
                    Try
                        tmpVal = New System.Text.StringBuilder
                        SyncLock CnnDict
                            For Each crntItem As KsDexControlChannel In CnnDict.Values
                                ' The separator goes before each ID, so the result starts with a
                                ' semicolon and has no trailing one.
                                tmpVal.Append(";" & crntItem.UserID)
                            Next
                        End SyncLock
                        ' retValue is set only after a whole pass succeeds. If all 10 attempts
                        ' fail, it stays empty.
                        retValue = tmpVal.ToString()
                        i = -1
                    Catch ex As Exception
                        i -= 1
                        MyBase.ThreadSleep(1)
                    End Try
                Loop Until i <= 0
            Catch ex As Exception
                Return String.Empty
            End Try

            Return retValue
        End Function

#End Region

    End Class
End Namespace
