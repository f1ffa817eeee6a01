' Runs a TCP server speaking the "DEX 1.0" protocol on a worker thread taken from
' KsSvrThreadWrapperBase. StartServer loads and checks a KsSvrDexSvrConfig, then starts the
' thread. DoWork wires up the loop worker and broadcasters, opens up to four listeners and runs a
' polling loop until _StopWork is set or the loop worker asks to exit, then tears everything down.
' The listeners' NewClient events create KsDexControlChannel or KsDexBroadCast objects that are
' handed the shared connection dictionaries, which the loop worker, the broadcasters and each
' connection's worker also get by reference. Injected collaborators must be set before the thread
' starts, because their properties are locked while _IsWorking is True.
Imports System.Threading
Imports ObleZa.Common
Imports ObleZa.Common.Server.Helper

Namespace DEX
''' <summary>
''' Server controller: the IKsSvrControl members are called from other threads, while DoWork and the
''' listener event handlers run on the server and listener threads and share the dictionaries and
''' fields below.
''' </summary>
Public Class KsDexServer
    Inherits KsSvrThreadWrapperBase
    Implements IKsSvrControl


#Region "Members"

    ''' <summary>
    ''' Only the parameterless StartServer uses this name, appending it to the application base
    ''' directory.
    ''' </summary>
    Private Const cCNFFILENAME As String = "DexSvrConfig.txt"
    ''' <summary>
    ''' Returned by Protocol; it is the only protocol identifier this class reports.
    ''' </summary>
    Private Const cSERVERPROT As String = "DEX 1.0"
    ''' <summary>
    ''' These four names are given to KsSvrTcpListener when DoWork creates a listener, and again
    ''' when the work loop recreates one after a loop error.
    ''' </summary>
    Private Const cUSERLISTENER As String = "Main Work Listener"
    Private Const cUSERBRDCSTLISTENER As String = "Main BroadCast Listener"
    Private Const cSERVERLISTENER As String = "Server Control Listener"
    Private Const cSERVERBRDCSTLISTENER As String = "Server BroadCast Listener"
    ''' <summary>
    ''' Reset to Now by every StartServer overload, so InitializedAt reports the latest start
    ''' attempt, including attempts that fail.
    ''' </summary>
    Private _InitTime As DateTime = Now
    ''' <summary>
    ''' Set True by StopServer and cleared by each successful StartServer. DoWork polls it once per
    ''' loop pass, and the CatchedException handlers return early while it is True.
    ''' </summary>
    Private _StopWork As Boolean = False
    Protected _ServerID As String = String.Empty
    ''' <summary>
    ''' Pending main-channel broadcast connections. The dictionary is passed into each
    ''' KsDexBroadCast constructor, checked by client IP in the NewClient handler to refuse
    ''' duplicates, and flagged with StopWork during shutdown.
    ''' </summary>
    Protected _BrdCstTmpDict As Dictionary(Of String, KsDexBroadCast) = New Dictionary(Of String, KsDexBroadCast)
    ''' <summary>
    ''' Pending broadcast connections for the server-control channel; it is handled the same way as
    ''' _BrdCstTmpDict, by the control-side handlers.
    ''' </summary>
    Protected _SvrBrdCstTmpDict As Dictionary(Of String, KsDexBroadCast) = New Dictionary(Of String, KsDexBroadCast)
    ''' <summary>
    ''' Active main connections. This one dictionary instance is shared by reference with the loop
    ''' worker, the main broadcaster, every main KsDexControlChannel and every main KsDexBroadCast.
    ''' CurrentConnCount and the MaxWorkConnections check both read it.
    ''' </summary>
    Protected _MainConnDict As Dictionary(Of String, KsDexControlChannel) = New Dictionary(Of String, KsDexControlChannel)
    ''' <summary>
    ''' Declared WithEvents, so assigning a new listener to the field moves the Handles bindings
    ''' from the old object to the new one; the work loop relies on this when it replaces a failed
    ''' listener.
    ''' </summary>
    Private WithEvents _MainListenerMainChannel As KsSvrTcpListener
    Private WithEvents _MainListenerBroadCastChannel As KsSvrTcpListener
    ''' <summary>
    ''' Active server-control connections, shared the same way as _MainConnDict but with the
    ''' control-side listener, broadcaster and loop worker.
    ''' </summary>
    Protected _SvrCtrlConnDict As Dictionary(Of String, KsDexControlChannel) = New Dictionary(Of String, KsDexControlChannel)
    Private WithEvents _SvrCtrlListenerChannel As KsSvrTcpListener
    Private WithEvents _SvrCtrlListenerBroadCast As KsSvrTcpListener
    ''' <summary>
    ''' Code outside this class sets this True to hold DoWork. DoWork sleeps in 200 ms steps while
    ''' it is True, for at most 60 seconds at startup and 20 seconds at shutdown, then clears it in
    ''' both phases.
    ''' </summary>
    Protected _WaitForExtern As Boolean = False ' One Loop wait for external tasks
    Protected _Settings As KsSvrDexSvrConfig
    ''' <summary>
    ''' The four wrappers are created at the start of DoWork around the matching settings loggers;
    ''' _MainLogWrp receives nearly every trace entry, including the event handlers' messages.
    ''' </summary>
    Protected _MainLogWrp As KsTcpSvrCommLogWrapper
    Protected _MainBrdCstLogWrp As KsTcpSvrCommLogWrapper
    Protected _SvrLogWrp As KsTcpSvrCommLogWrapper
    Protected _SvrBrdCstLogWrp As KsTcpSvrCommLogWrapper
    ''' <summary>
    ''' Optional injected broadcaster for the main channel. If it is Nothing when DoWork starts, it
    ''' is filled from _Settings.GetBroadCaster, and cleanup does not reset it.
    ''' </summary>
    Protected _MainBroadCastEngine As IKsDexBroadCaster
    ''' <summary>
    ''' When this is Nothing, each new main client gets its worker from the settings object instead.
    ''' </summary>
    Protected _MainConnWorkerFact As IKsDexWorkerFactory
    Protected _ServerBroadCastEngine As IKsDexBroadCaster
    Protected _ServerConnWorkerFact As IKsDexWorkerFactory
    ''' <summary>
    ''' Stays Nothing until the first pass of the work loop; after that it is reassigned on every
    ''' pass to whatever _LoopWorker.GetUsers returns.
    ''' </summary>
    Protected _Users As Dictionary(Of String, IKsDexUser)
    ''' <summary>
    ''' Optional injected loop worker. DoWork falls back to _Settings.GetServerLoopWorker and
    ''' refuses to run if both are Nothing.
    ''' </summary>
    Protected _LoopWorker As IKsDexServerLoopWorker = Nothing
    ''' <summary>
    ''' True from the first step of DoWork until the end of its cleanup; the injection properties
    ''' read it to lock themselves.
    ''' </summary>
    Private _IsWorking As Boolean = False

#End Region

    ''' <summary>
    ''' Default thread name "Ks-Server" and an empty thread log file name; StartServer(Object) later
    ''' replaces the log name from the settings.
    ''' </summary>
    Public Sub New()
        MyBase.New("Ks-Server", "")
    End Sub

    Public Sub New(ByVal ThreadName As String)
        MyBase.New(ThreadName, "")
    End Sub

    Public Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String)
        MyBase.New(ThreadName, ThreadLogFileName)
    End Sub

    Public Event ServerInfoMessage As KsSvrInfoMessageEventHandler Implements IKsSvrControl.ServerInfoMessage

    ''' <summary>
    ''' While the server is working the setter is ignored and the getter returns Nothing, so reading
    ''' this after start does not show the active worker. The next four properties follow the same
    ''' rule.
    ''' </summary>
    Public Property LoopWorker() As IKsDexServerLoopWorker
        Set(ByVal value As IKsDexServerLoopWorker)
            If Not _IsWorking Then
                _LoopWorker = value
            End If
        End Set
        Get
            If Not _IsWorking Then
                Return _LoopWorker
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' When left Nothing, DoWork asks the settings for a broadcaster and stores it here, so a later
    ''' restart keeps using that instance.
    ''' </summary>
    Public Property MainBroadCastEngine() As IKsDexBroadCaster
        Set(ByVal value As IKsDexBroadCaster)
            If Not _IsWorking Then
                _MainBroadCastEngine = value
            End If
        End Set
        Get
            If Not _IsWorking Then
                Return _MainBroadCastEngine
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' When left Nothing, DoWork fills it from _Settings.GetServerBroadCaster and binds it to the
    ''' control connection dictionary.
    ''' </summary>
    Public Property ServerBroadCastEngine() As IKsDexBroadCaster
        Set(ByVal value As IKsDexBroadCaster)
            If Not _IsWorking Then
                _ServerBroadCastEngine = value
            End If
        End Set
        Get
            If Not _IsWorking Then
                Return _ServerBroadCastEngine
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Factory asked first for a worker on every new main connection; if it is Nothing, the
    ''' settings object supplies the worker.
    ''' </summary>
    Public Property MainConnWorkerFactory() As IKsDexWorkerFactory
        Set(ByVal value As IKsDexWorkerFactory)
            If Not _IsWorking Then
                _MainConnWorkerFact = value
            End If
        End Set
        Get
            If Not _IsWorking Then
                Return _MainConnWorkerFact
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Control-channel counterpart of MainConnWorkerFactory; its fallback is
    ''' _Settings.GetNewSvrWorkerObj.
    ''' </summary>
    Public Property ServerConnWorkerFactory() As IKsDexWorkerFactory
        Set(ByVal value As IKsDexWorkerFactory)
            If Not _IsWorking Then
                _ServerConnWorkerFact = value
            End If
        End Set
        Get
            If Not _IsWorking Then
                Return _ServerConnWorkerFact
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the dictionary reference held at the moment of the call; the work loop replaces
    ''' _Users on every pass, so a caller keeps the object it got, not later ones.
    ''' </summary>
    Public ReadOnly Property Users() As Dictionary(Of String, IKsDexUser)
        Get
            Return _Users
        End Get
    End Property

    ''' <summary>
    ''' Becomes Nothing once DoWork finishes its cleanup.
    ''' </summary>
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
    ''' Can be changed at any time; it only has an effect while DoWork is in its startup or shutdown
    ''' wait.
    ''' </summary>
    Public Property WaitForExternProcess() As Boolean
        Get
            Return _WaitForExtern
        End Get
        Set(ByVal value As Boolean)
            _WaitForExtern = value
        End Set
    End Property

    ''' <summary>
    ''' Convenience overload; the success flag is passed in and thrown away, so callers cannot tell
    ''' a failed lookup from a Nothing result.
    ''' </summary>
    Public Function GetSpecialObject(ByVal ObjId As String) As Object Implements IKsSvrControl.GetSpecialObject
        Return GetSpecialObject(ObjId, Nothing)
    End Function

    ''' <summary>
    ''' Keys are matched case-insensitively by lowering both sides, so "connmain" and "ConnMain"
    ''' return the same dictionary. Unknown keys and any exception set IsOk to False and return
    ''' Nothing.
    ''' </summary>
    Public Function GetSpecialObject(ByVal ObjId As String, ByRef IsOk As Boolean) As Object Implements IKsSvrControl.GetSpecialObject
        Try
            IsOk = True
            Select Case ObjId.ToLower
                ' A known key that returns Nothing while IsOk stays True.
                Case "SvrChildList".ToLower
                    Return Nothing
                Case "ConnCtrl".ToLower
                    Return _SvrCtrlConnDict
                Case "ConnMain".ToLower
                    Return _MainConnDict
                Case "ConnPendCtrl".ToLower
                    Return _SvrBrdCstTmpDict
                Case "ConnPendMain".ToLower
                    Return _BrdCstTmpDict
                ' The logger keys read through _Settings, which is Nothing before the first start
                ' and after a run ends. The resulting exception is caught below and reported
                ' through IsOk = False.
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
                ' These two keys build a fresh ";"-joined string of user IDs on each call instead
                ' of returning a live object.
                Case "SvrCrntCtrlUsrLst".ToLower
                    Return GetCurrentUserList(_SvrCtrlConnDict)
                Case "SvrCrntMainUsrLst".ToLower
                    Return GetCurrentUserList(_MainConnDict)
                Case Else
                    IsOk = False
                    Return Nothing
            End Select
        Catch ex As Exception
            IsOk = False
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Counts only main-channel connections; control connections are not included.
    ''' </summary>
    Public ReadOnly Property CurrentConnCount() As Integer Implements IKsSvrControl.CurrentConnCount
        Get
            Return _MainConnDict.Count
        End Get
    End Property

    ''' <summary>
    ''' Overridable hooks for derived servers; the base versions do no work and return Nothing.
    ''' </summary>
    Public Overridable Function HandleControlFunction1(ByVal Request As KsDexRequest) As KsDexResponse Implements IKsSvrControl.HandleControlFunction1
        Return Nothing
    End Function

    Public Overridable Function HandleControlFunction2(ByVal InData As IKsDexCommDataInterf) As IKsDexCommDataInterf Implements IKsSvrControl.HandleControlFunction2
        Return Nothing
    End Function

    ''' <summary>
    ''' The base version also reports failure through IsOk.
    ''' </summary>
    Public Overridable Function HandleControlFunction3(ByVal InData As Object, ByRef IsOk As Boolean) As Object Implements IKsSvrControl.HandleControlFunction3
        IsOk = False
        Return Nothing
    End Function

    Public ReadOnly Property InitializedAt() As DateTime Implements IKsSvrControl.InitializedAt
        Get
            Return _InitTime
        End Get
    End Property

    Public Property ServerID() As String Implements IKsSvrControl.ServerID
        Get
            Return _ServerID
        End Get
        Set(ByVal value As String)
            ' VB string concatenation treats Nothing as an empty string, so ServerID is never
            ' Nothing even when Nothing is assigned.
            _ServerID = String.Empty + value
        End Set
    End Property

    ''' <summary>
    ''' Only calls the base Stop and always returns True. Unlike StopServer, it does not set
    ''' _StopWork.
    ''' </summary>
    Public Function KillServer() As Boolean Implements IKsSvrControl.KillServer
        MyBase.Stop()
        KillServer = True
    End Function

    Public ReadOnly Property Protocol() As String Implements IKsSvrControl.Protocol
        Get
            Return cSERVERPROT
        End Get
    End Property

    ''' <summary>
    ''' Always an empty string in this class.
    ''' </summary>
    Public ReadOnly Property ServerType() As String Implements IKsSvrControl.ServerType
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' Starts from a config object passed in by the caller. It returns False for Nothing, for an
    ''' object of any other type, when ReadData fails, or on any exception, and starts the thread
    ''' only when every check passes.
    ''' </summary>
    Public Function StartServer(ByVal ConfigFileObj As Object) As Boolean Implements IKsSvrControl.StartServer
        Try
            StartServer = True
            _InitTime = Now
            If ConfigFileObj Is Nothing Then
                StartServer = False
                Exit Function
            End If
            If TypeOf ConfigFileObj Is KsSvrDexSvrConfig Then
                _Settings = CType(ConfigFileObj, KsSvrDexSvrConfig)
                If _Settings.ReadData Then
                    ' This overload also gives the configured thread log file name to the base
                    ' class before starting the thread.
                    MyBase.ThreadLogFileName = _Settings.ServerThreadLogFileName
                    _StopWork = False
                    ' _StopWork is cleared just before the start so that a stop left over from a
                    ' previous run does not end the new DoWork loop at once.
                    MyBase.Start(_Settings.ServerIsBackgroundWork)
                Else
                    StartServer = False
                    Exit Function
                End If
            Else
                StartServer = False
                Exit Function
            End If
        Catch ex As Exception
            StartServer = False
        End Try
    End Function

    ''' <summary>
    ''' Builds the config object from a file path. ReadData decides both the return value and
    ''' whether the thread is started.
    ''' </summary>
    Public Function StartServer(ByVal ConfigFile As String) As Boolean Implements IKsSvrControl.StartServer
        Try
            _InitTime = Now
            _Settings = New KsSvrDexSvrConfig(ConfigFile)
            StartServer = _Settings.ReadData
            If StartServer Then
                _StopWork = False
                MyBase.Start(_Settings.ServerIsBackgroundWork)
            End If
        Catch ex As Exception
            StartServer = False
        End Try
    End Function

    ''' <summary>
    ''' Looks for the config file in the application base directory. A missing file returns False
    ''' without creating a settings object, so _Settings keeps its previous value.
    ''' </summary>
    Public Function StartServer() As Boolean Implements IKsSvrControl.StartServer
        Try
            StartServer = True
            _InitTime = Now
            Dim ConfigFile As String = AppDomain.CurrentDomain.BaseDirectory & cCNFFILENAME
            Dim File As New IO.FileInfo(ConfigFile)
            If File.Exists Then
                _Settings = New KsSvrDexSvrConfig(ConfigFile)
                StartServer = _Settings.ReadData
                If StartServer Then
                    _StopWork = False
                    MyBase.Start(_Settings.ServerIsBackgroundWork)
                End If
            Else
                StartServer = False
            End If
        Catch ex As Exception
            StartServer = False
        End Try
    End Function

    ''' <summary>
    ''' Works out the wait limit: 15 seconds by default, replaced by ServerShutDownTime when
    ''' settings exist, then by the absolute value of a nonzero argument. For example, MaxStopTime =
    ''' 0 with ServerShutDownTime = 30 waits up to 30 s, and MaxStopTime = 5 waits up to 5 s.
    ''' </summary>
    Public Function StopServer(ByVal MaxStopTime As Integer) As Boolean Implements IKsSvrControl.StopServer
        Dim MyStopTime As Integer = 15
        If Not _Settings Is Nothing Then
            MyStopTime = _Settings.ServerShutDownTime
        End If
        If MaxStopTime <> 0 Then
            MyStopTime = Math.Abs(MaxStopTime)
        End If
        _StopWork = True
        StopServer = True
        ' A negative MaxStopTime only signals the stop and returns True at once, without waiting
        ' for the thread.
        If MaxStopTime >= 0 Then
            Dim NowTime As DateTime = Now
            ' Polls IsCompleted in a tight loop with no sleep until the thread ends or the limit
            ' passes.
            Do While Not MyBase.IsCompleted
                If Now.Subtract(NowTime).TotalSeconds >= MyStopTime Then Exit Do
            Loop
            ' The result is whether the thread actually completed within the limit, not whether
            ' the stop was requested.
            StopServer = MyBase.IsCompleted
        End If
    End Function

    ''' <summary>
    ''' Thread body in three phases. Startup wires collaborators and opens listeners; the loop runs
    ''' only if startup succeeded; cleanup always runs, even after a startup failure, and always
    ''' ends by clearing _IsWorking.
    ''' </summary>
    Protected Overrides Sub DoWork()

        Dim RetVal As Boolean = True
        Dim ConnectionDaten As Dictionary(Of String, IKsDexUser) = Nothing

        ' Start to initialize all connections and broadcaster 
        Try
            ' Set first so that the injection properties lock before any collaborator is read or
            ' filled in.
            _IsWorking = True
            _MainLogWrp = New KsTcpSvrCommLogWrapper(_Settings.MainLogger)
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - started")
            _MainBrdCstLogWrp = New KsTcpSvrCommLogWrapper(_Settings.BrdCstLogger)
            _SvrLogWrp = New KsTcpSvrCommLogWrapper(_Settings.SvrControlLogger)
            _SvrBrdCstLogWrp = New KsTcpSvrCommLogWrapper(_Settings.SvrBrdCstLogger)
            ' An injected loop worker wins; otherwise the settings supply one, and a missing
            ' worker aborts startup by throwing into the catch below.
            If _LoopWorker Is Nothing Then _LoopWorker = _Settings.GetServerLoopWorker()
            If _LoopWorker Is Nothing Then Throw New ApplicationException("No Loopworker! Can't start work!")
            ' The loop worker gets the live connection dictionaries by reference, so it sees
            ' connections added later by the listener handlers.
            _LoopWorker.ConfigObject = _Settings
            _LoopWorker.WorkConnections = _MainConnDict
            _LoopWorker.ControlConnections = _SvrCtrlConnDict
            ' A False result from SetConfigData aborts startup just as a missing worker does.
            If Not _LoopWorker.SetConfigData() Then Throw New ApplicationException("Can't initialize Loopworker! Start work is impossible")
            ' The broadcaster logs to BrdCstLogger when one is configured and to MainLogger
            ' otherwise; it is bound to _MainConnDict before StartWork.
            If _MainBroadCastEngine Is Nothing Then _MainBroadCastEngine = _Settings.GetBroadCaster
            If Not _MainBroadCastEngine Is Nothing Then
                If Not _Settings.BrdCstLogger Is Nothing Then
                    _MainBroadCastEngine.Logger = _Settings.BrdCstLogger
                Else
                    _MainBroadCastEngine.Logger = _Settings.MainLogger
                End If
                _MainBroadCastEngine.BroadCastConns = _MainConnDict
                _MainBroadCastEngine.StartWork()
            End If
            ' Same pattern for the control side: SvrBrdCstLogger falls back to MainLogger, and the
            ' engine is bound to _SvrCtrlConnDict.
            If _ServerBroadCastEngine Is Nothing Then _ServerBroadCastEngine = _Settings.GetServerBroadCaster
            If Not _ServerBroadCastEngine Is Nothing Then
                If Not _Settings.SvrBrdCstLogger Is Nothing Then
                    _ServerBroadCastEngine.Logger = _Settings.SvrBrdCstLogger
                Else
                    _ServerBroadCastEngine.Logger = _Settings.MainLogger
                End If
                _ServerBroadCastEngine.BroadCastConns = _SvrCtrlConnDict
                _ServerBroadCastEngine.StartWork()
            End If

            'Stamp for external processes 
            Dim StartTime As DateTime = Now
            ' The body runs before the condition is tested, so startup always pauses at least 200
            ' ms. For example, if the flag is cleared after 1.1 s, the loop ends after the sixth
            ' sleep, at about 1.2 s.
            Do
                ThreadSleep(200)
            Loop While _WaitForExtern And Now.Subtract(StartTime).TotalSeconds < 60
            If _WaitForExtern Then
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Start - Wait more then 60 seconds for external tasks. Waiting abborded")
            Else
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Start - Waited for external tasks " & Now.Subtract(StartTime).TotalSeconds.ToString("0.00") & " seconds")
            End If
            ' Cleared in both outcomes so that the shutdown wait starts from a known state.
            _WaitForExtern = False

            'Generate Listener
            _MainListenerMainChannel = New KsSvrTcpListener(cUSERLISTENER, Net.IPAddress.Parse(_Settings.MainLocalIP), _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)
            ' The main listener is always created. The main broadcast listener is created only
            ' when DexOnlyConnWithBroadCast is set, the control listener only when
            ' SvrHasControlChannel is set, and its broadcast listener only inside that case. An IP
            ' string that fails to parse throws into the catch below.
            If _Settings.ConnParamsMain.DexOnlyConnWithBroadCast Then
                _MainListenerBroadCastChannel = New KsSvrTcpListener(cUSERBRDCSTLISTENER, Net.IPAddress.Parse(_Settings.BrdCstLocalIP), _Settings.BrdCstLocalPort, _Settings.ServerThreadLogFileName, _MainBrdCstLogWrp)
            End If
            If _Settings.SvrHasControlChannel Then
                _SvrCtrlListenerChannel = New KsSvrTcpListener(cSERVERLISTENER, Net.IPAddress.Parse(_Settings.SvrCtrlLocalIP), _Settings.SvrCtrlLocalPort, _Settings.ServerThreadLogFileName, _SvrLogWrp)
                If _Settings.ConnParamsSvrCtrl.DexOnlyConnWithBroadCast Then
                    _SvrCtrlListenerBroadCast = New KsSvrTcpListener(cSERVERBRDCSTLISTENER, Net.IPAddress.Parse(_Settings.SvrBrdCstLocalIP), _Settings.SvrBrdCstLocalPort, _Settings.ServerThreadLogFileName, _SvrBrdCstLogWrp)
                End If
            End If
        Catch ex As Exception
            ' Any startup exception leaves RetVal False, which skips the work loop but still runs
            ' the full cleanup.
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Exception in startsequenz: " & ex.Message)
            RetVal = False
        End Try

        ' The loop runs until StopServer sets _StopWork, the loop worker orders an exit, or an
        ' exception escapes a pass.
        If RetVal Then
            Try

                Do While Not _StopWork
                    'Test if Datalist need to be updated   ///////////
                    If Not _Users Is Nothing Then
                        ' The lock is taken on the dictionary currently held, then the field is
                        ' pointed at whatever GetUsers returns. On the first pass there is no
                        ' dictionary yet, so the assignment is made without a lock.
                        SyncLock _Users
                            _Users = _LoopWorker.GetUsers
                        End SyncLock
                    Else
                        _Users = _LoopWorker.GetUsers
                    End If
                    ' DO loop work!!!!!!
                    If Not _LoopWorker.LoopFunction Then
                        ' A False result from LoopFunction is checked as follows: with an
                        ' exception set, the loop exits only if ExitLoop is also True and
                        ' otherwise logs and continues; without an exception, ExitLoop alone
                        ' decides, and a plain False with no exit request is ignored.
                        If Not _LoopWorker.LastException Is Nothing Then
                            If _LoopWorker.ExitLoop Then
                                _Settings.MainLogger.AddTraceEntry("MAIN WORK SUB LoopWorker-Excption. HAVE TO EXIT. Excption: " & _LoopWorker.LastException.Message)
                                Exit Do
                            Else
                                _Settings.MainLogger.AddTraceEntry("MAIN WORK SUB LoopWorker-Excption. Excption: " & _LoopWorker.LastException.Message)
                            End If
                        Else
                            If _LoopWorker.ExitLoop Then
                                _Settings.MainLogger.AddTraceEntry("MAIN WORK SUB LoopWorker gives order to exit loop")
                                Exit Do
                            End If
                        End If
                    End If
                    'Test if listeners are alive ///////////////////////////////////
                    If _MainListenerMainChannel.HasLoopErr And Not _MainListenerMainChannel.StopListen Then
                        ' Watchdog: a listener that reports a loop error and was not deliberately
                        ' stopped is killed and replaced with one on the same endpoint and log
                        ' wrapper. Because the field is WithEvents, the new instance's NewClient
                        ' and CatchedException events reach the same handlers.
                        _Settings.MainLogger.AddTraceEntry("MAIN WORK SUB Loop. MainListener-problem: " & _MainListenerMainChannel.LoopErrMsg)
                        _MainListenerMainChannel.Kill()
                        _MainListenerMainChannel = Nothing
                        _MainListenerMainChannel = New KsSvrTcpListener(cUSERLISTENER, Net.IPAddress.Parse(_Settings.MainLocalIP), _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)   ' New generate a new Listener
                    End If
                    ' The optional listeners are checked only if startup created them; a Nothing
                    ' field means that channel is disabled for this run.
                    If Not _MainListenerBroadCastChannel Is Nothing Then
                        If _MainListenerBroadCastChannel.HasLoopErr And Not _MainListenerBroadCastChannel.StopListen Then
                            _Settings.MainLogger.AddTraceEntry("MAIN WORK SUB Loop. Main-Broadcast-Listener-problem: " & _MainListenerBroadCastChannel.LoopErrMsg)
                            _MainListenerBroadCastChannel.Kill()
                            _MainListenerBroadCastChannel = Nothing
                            _MainListenerBroadCastChannel = New KsSvrTcpListener(cUSERBRDCSTLISTENER, Net.IPAddress.Parse(_Settings.BrdCstLocalIP), _Settings.BrdCstLocalPort, _Settings.ServerThreadLogFileName, _MainBrdCstLogWrp)   ' New generate a new Listener
                        End If
                    End If
                    If Not _SvrCtrlListenerChannel Is Nothing Then
                        If _SvrCtrlListenerChannel.HasLoopErr And Not _SvrCtrlListenerChannel.StopListen Then
                            _Settings.MainLogger.AddTraceEntry("MAIN WORK SUB Loop. Server-Control-Listener-problem: " & _SvrCtrlListenerChannel.LoopErrMsg)
                            _SvrCtrlListenerChannel.Kill()
                            _SvrCtrlListenerChannel = Nothing
                            _SvrCtrlListenerChannel = New KsSvrTcpListener(cSERVERLISTENER, Net.IPAddress.Parse(_Settings.SvrCtrlLocalIP), _Settings.SvrCtrlLocalPort, _Settings.ServerThreadLogFileName, _SvrLogWrp)
                        End If
                    End If
                    If Not _SvrCtrlListenerBroadCast Is Nothing Then
                        If _SvrCtrlListenerBroadCast.HasLoopErr And Not _SvrCtrlListenerBroadCast.StopListen Then
                            _Settings.MainLogger.AddTraceEntry("MAIN WORK SUB Loop. Server-Control-BroadcastListener-problem: " & _SvrCtrlListenerBroadCast.LoopErrMsg)
                            _SvrCtrlListenerBroadCast.Kill()
                            _SvrCtrlListenerBroadCast = Nothing
                            _SvrCtrlListenerBroadCast = New KsSvrTcpListener(cSERVERBRDCSTLISTENER, Net.IPAddress.Parse(_Settings.SvrBrdCstLocalIP), _Settings.SvrBrdCstLocalPort, _Settings.ServerThreadLogFileName, _SvrBrdCstLogWrp)
                        End If
                    End If

                    ' An interval of zero or less makes the loop run its passes back to back
                    ' without sleeping.
                    If _Settings.ServerLoopInterval > 0 Then
                        ThreadSleep(_Settings.ServerLoopInterval)
                    End If
                Loop
            Catch ex As Exception
                ' An exception escaping a pass ends the loop for good; control falls through to
                ' the cleanup, not back into the loop.
                _Settings.MainLogger.AddTraceEntry("ERROR IN MAJOR WORK LOOP!!!! ERROR: " & ex.Message)
            End Try
        End If

        'Stop all work process
        Try
            ' Listeners are stopped first so that no new client arrives while the broadcasters and
            ' connections are being shut down.
            If Not _MainListenerBroadCastChannel Is Nothing Then
                _MainListenerBroadCastChannel.Stop()
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Main-Broadcast-Listener stopped")
            End If
            If Not _MainListenerMainChannel Is Nothing Then
                _MainListenerMainChannel.Stop()
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Main-Control-Listener stopped")
            End If
            If Not _SvrCtrlListenerBroadCast Is Nothing Then
                _SvrCtrlListenerBroadCast.Stop()
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Server-Broadcast-Listener stopped")
            End If
            If Not _SvrCtrlListenerChannel Is Nothing Then
                _SvrCtrlListenerChannel.Stop()
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Server-Control-Listener stopped")
            End If

            ' Broadcast engines are stopped after the listeners and before the connections are
            ' flagged.
            If Not _MainBroadCastEngine Is Nothing Then
                _MainBroadCastEngine.StopWork()
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Main-Broadcaster stopped")
            End If
            If Not _ServerBroadCastEngine Is Nothing Then
                _ServerBroadCastEngine.StopWork()
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Server-Broadcaster stopped")
            End If

            'Stop connections all writing work !!!
            Dim count As Integer = 0
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Beginn stopping Main-Connections")
            ' Each connection only gets its StopWork flag set; nothing here waits for it to end or
            ' removes it from the dictionary. The count is taken inside the lock for the log line,
            ' and stays 0 when the dictionary was already empty.
            If _MainConnDict.Count > 0 Then
                SyncLock _MainConnDict
                    count = _MainConnDict.Count
                    For Each Item As KsDexControlChannel In _MainConnDict.Values
                        Item.StopWork = True
                    Next
                End SyncLock
            End If
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - " & count.ToString & " Main-Connections stopped")

            count = 0
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Beginn stopping Ctrl-Connections")
            If _SvrCtrlConnDict.Count > 0 Then
                SyncLock _SvrCtrlConnDict
                    count = _SvrCtrlConnDict.Count
                    For Each Item As KsDexControlChannel In _SvrCtrlConnDict.Values
                        Item.StopWork = True
                    Next
                End SyncLock
            End If
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - " & count.ToString & " Ctrl-Connections stopped")

            count = 0
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Beginn stopping pending Main-BrdCst-Connections")
            ' Pending broadcast connections that never became full connections are flagged the
            ' same way.
            If _BrdCstTmpDict.Count > 0 Then
                SyncLock _BrdCstTmpDict
                    count = _BrdCstTmpDict.Count
                    For Each Item As KsDexBroadCast In _BrdCstTmpDict.Values
                        Item.StopWork = True
                    Next
                End SyncLock
            End If
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - " & count.ToString & " pending Main-BrdCst-Connections stopped")

            count = 0
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Beginn stopping pending Ctrl-BrdCst-Connections")
            If _SvrBrdCstTmpDict.Count > 0 Then
                SyncLock _SvrBrdCstTmpDict
                    count = _SvrBrdCstTmpDict.Count
                    For Each Item As KsDexBroadCast In _SvrBrdCstTmpDict.Values
                        Item.StopWork = True
                    Next
                End SyncLock
            End If
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - " & count.ToString & " pending Ctrl-BrdCst-Connections stopped")

            'Stamp for external processes 
            Dim StartTime As DateTime = Now
            ' Second wait for outside tasks, now capped at 20 seconds and again lasting at least
            ' 200 ms.
            Do
                ThreadSleep(200)
            Loop While _WaitForExtern And Now.Subtract(StartTime).TotalSeconds < 20
            If _WaitForExtern Then
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Stop - Wait more then 20 seconds for external tasks. Waiting abborded")
            Else
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Stop - Waited for external tasks " & Now.Subtract(StartTime).TotalSeconds.ToString("0.00") & " seconds")
            End If
            _WaitForExtern = False

            ' Side loggers are stopped with an argument of 2. MainLogger is left running until the
            ' finally block so that the remaining _MainLogWrp entries can still be written.
            If Not _Settings.BrdCstLogger Is Nothing Then
                _Settings.BrdCstLogger.Stop(2)
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Main-Broadcast-Logger stopped")
            End If
            If Not _Settings.SvrBrdCstLogger Is Nothing Then
                _Settings.SvrBrdCstLogger.Stop(2)
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Server-Broadcast-Logger stopped")
            End If
            If Not _Settings.SvrControlLogger Is Nothing Then
                _Settings.SvrControlLogger.Stop(2)
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Server-Control-Logger stopped")
            End If
        Catch ex As Exception
            _MainLogWrp.AddTraceEntry("MAIN WORK SUB - Exception while cleanup ""Main Work Sub"". Reason: " & ex.Message)
        Finally
            ' Clearing the WithEvents fields detaches the handlers from the old listeners, so a
            ' later start builds fresh ones.
            _MainListenerMainChannel = Nothing
            _MainListenerBroadCastChannel = Nothing
            _SvrCtrlListenerChannel = Nothing
            _SvrCtrlListenerBroadCast = Nothing
            ' The final trace entry is written before MainLogger is stopped. _Settings is then
            ' released, and any error here is swallowed so that _IsWorking is still reset.
            Try
                _MainLogWrp.AddTraceEntry("MAIN WORK SUB - End Of Work!")
                _Settings.MainLogger.Stop(2)
                _Settings = Nothing
            Catch ex As Exception

            End Try
            ' Cleared last; from here the injection properties accept and return values again.
            _IsWorking = False
        End Try
    End Sub

    ''' <summary>
    ''' Logs listener exceptions to both the main and main-broadcast wrappers, and stays silent once
    ''' a stop has been requested.
    ''' </summary>
    Private Sub _MainListenerBroadCastChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _MainListenerBroadCastChannel.CatchedException
        If _StopWork Then Exit Sub
        If Not e.Exception Is Nothing Then
            _MainLogWrp.AddTraceEntry("Main Broadcast Listener fires Exception-Event: " & e.Exception.Message)
            _MainBrdCstLogWrp.AddTraceEntry("Main Broadcast Listener fires Exception-Event: " & e.Exception.Message)
        Else
            _MainLogWrp.AddTraceEntry("Main Broadcast Listener fires Exception-Event: no execption-object given")
            _MainBrdCstLogWrp.AddTraceEntry("Main Broadcast Listener fires Exception-Event:  no execption-object given")
        End If
    End Sub

    ''' <summary>
    ''' Creates a pending broadcast connection for a client accepted on the main broadcast listener.
    ''' </summary>
    Private Sub _MainListenerBroadCastChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _MainListenerBroadCastChannel.NewClient
        Try
            ' A client IP already present among the pending broadcasts gets ReturnCode 111, and no
            ' connection object is created.
            If _BrdCstTmpDict.ContainsKey(e.ClientIP) Then
                e.ReturnCode = 111
                Exit Sub
            End If

            ' Uses BrdCstLogger, or MainLogger when none is configured.
            Dim tmpLogger As IKsDexLogger = _Settings.BrdCstLogger
            If tmpLogger Is Nothing Then tmpLogger = _Settings.MainLogger
            Dim tmpConnection As KsDexBroadCast
            Try
                ' The pending dictionary is passed to the constructor, while ConnectionDict points
                ' at the active main connections. No worker is supplied, and Start(True) runs the
                ' connection on its own thread.
                tmpConnection = New KsDexBroadCast(_Settings.ConnParamsMainBrdCst, e.NewClient, _BrdCstTmpDict, tmpLogger, Nothing, _Settings.ServerThreadLogFileName, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                tmpConnection.ConnectionDict = _MainConnDict
                tmpConnection.Start(True)
            Catch ex As Exception
                _MainLogWrp.AddTraceEntry("Exception on ""MainListenerBroadCast_NewClient"": " & ex.Message)
            End Try
        Catch ex As Exception
            _MainLogWrp.AddTraceEntry("Outer exception on ""MainListenerBroadCast_NewClient"": " & ex.Message)
        End Try
    End Sub

    Private Sub _MainListenerMainChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _MainListenerMainChannel.CatchedException
        If _StopWork Then Exit Sub
        If Not e.Exception Is Nothing Then
            _MainLogWrp.AddTraceEntry("Main Listener fires Exception-Event: " & e.Exception.Message)
        Else
            _MainLogWrp.AddTraceEntry("Main Listener fires Exception-Event: no exception-object given")
        End If
    End Sub

    ''' <summary>
    ''' Builds a main-channel connection for a newly accepted client: it picks a worker, fills it
    ''' with shared objects, works out the overflow flag and starts a KsDexControlChannel.
    ''' </summary>
    Private Sub _MainListenerMainChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _MainListenerMainChannel.NewClient
        Try
            ' A client IP already present in the main connections gets ReturnCode 111 and is not
            ' connected.
            If _MainConnDict.ContainsKey(e.ClientIP) Then
                e.ReturnCode = 111
                Exit Sub
            End If

            Dim tmpLogger As IKsDexLogger = _Settings.MainLogger
            Dim tmpWorker As IKsDexWorker = Nothing
            Dim IsOk As Boolean = False
            ' Worker selection: first the injected factory, otherwise _Settings.GetNewWorkerObj.
            ' If either returns Nothing, GetNewWorkerFromFactory with an empty name is tried as a
            ' last step, and each failure is logged.
            If Not _MainConnWorkerFact Is Nothing Then
                Dim RetVal As Boolean = False
                tmpWorker = _MainConnWorkerFact.CreateWorker(RetVal)
                If Not RetVal Then
                    _MainLogWrp.AddTraceEntry("""MainChannelListener_NewClient"": Error while create worker form external factory")
                End If
            Else
                tmpWorker = _Settings.GetNewWorkerObj
            End If
            If tmpWorker Is Nothing Then
                tmpWorker = _Settings.GetNewWorkerFromFactory("", IsOk)
                If Not IsOk Then _MainLogWrp.AddTraceEntry("""MainChannelListener_NewClient"": Error in GetWorkerFromFactory")
            End If
            ' Without a worker, the connection is still created below and given a Nothing worker.
            If tmpWorker Is Nothing Then
                _MainLogWrp.AddTraceEntry("""MainChannelListener_NewClient"": No worker created")
            Else
                ' UserList receives the _Users reference held right now; later reassignments by
                ' the work loop do not reach this worker through it.
                With tmpWorker
                    .Settings = _Settings
                    .UserAdminObj = _Settings.GetUserDataAdminObj
                    .UserList = _Users
                    .BroadCaster = _MainBroadCastEngine
                    ' Each call looks up its object at this moment. The dictionaries stay live
                    ' because they are shared by reference, and the ";"-joined user-list keys are
                    ' not passed.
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

            ' The limit applies only when MaxWorkConnections is positive: with a limit of 10 and
            ' 10 active connections, Overflow is True; a limit of 0 never overflows. The flag is
            ' passed to the channel, and the client is still accepted here.
            Dim Overflow As Boolean = (_Settings.MaxWorkConnections > 0 And _MainConnDict.Count >= _Settings.MaxWorkConnections)

            Try
                ' When the channel requires a logged-in user, the constructor overload that also
                ' takes the user dictionary is used.
                If _Settings.ConnParamsMain.DexRequiresLoggedInUser Then
                    Dim tmpCnnct As KsDexControlChannel = New KsDexControlChannel(_Settings.ConnParamsMain, e.NewClient, _MainConnDict, tmpLogger, tmpWorker, _Settings.ServerThreadLogFileName, Overflow, _Users, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                    tmpCnnct.Start(True)
                Else
                    Dim tmpCnnct As KsDexControlChannel = New KsDexControlChannel(_Settings.ConnParamsMain, e.NewClient, _MainConnDict, tmpLogger, tmpWorker, _Settings.ServerThreadLogFileName, Overflow, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                    tmpCnnct.Start(True)
                End If
                ' Logged only after Start returned without throwing; an exception skips this line
                ' and is logged below instead.
                _MainLogWrp.AddTraceEntry("""MainChannelListener_NewClient"": New connection detected ->" & e.NewClient.Client.RemoteEndPoint.ToString)
            Catch ex As Exception
                _MainLogWrp.AddTraceEntry("Exception on ""MainChannelListener_NewClient"": " & ex.Message)
            End Try
        Catch ex As Exception
            _MainLogWrp.AddTraceEntry("Outer exception on ""MainChannelListener_NewClient"": " & ex.Message)
        End Try
    End Sub

    Private Sub _SvrCtrlListenerBroadCast_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _SvrCtrlListenerBroadCast.CatchedException
        If _StopWork Then Exit Sub
        If Not e.Exception Is Nothing Then
            _MainLogWrp.AddTraceEntry("Server Broadcast Listener fires Exception-Event: " & e.Exception.Message)
            _SvrBrdCstLogWrp.AddTraceEntry("Server Broadcast Listener fires Exception-Event: " & e.Exception.Message)
        Else
            _MainLogWrp.AddTraceEntry("Server Broadcast Listener fires Exception-Event: no exception-object given")
            _SvrBrdCstLogWrp.AddTraceEntry("Server Broadcast Listener fires Exception-Event: no exception-object given")
        End If
    End Sub

    ''' <summary>
    ''' Control-side counterpart of the main broadcast handler, with its own pending dictionary and
    ''' connection parameters.
    ''' </summary>
    Private Sub _SvrCtrlListenerBroadCast_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _SvrCtrlListenerBroadCast.NewClient
        Try
            If _SvrBrdCstTmpDict.ContainsKey(e.ClientIP) Then
                e.ReturnCode = 111
                Exit Sub
            End If

            ' Logger chain: SvrBrdCstLogger, then SvrControlLogger, then MainLogger.
            Dim tmpLogger As IKsDexLogger = _Settings.SvrBrdCstLogger
            If tmpLogger Is Nothing Then
                tmpLogger = _Settings.SvrControlLogger
                If tmpLogger Is Nothing Then tmpLogger = _Settings.MainLogger
            End If
            Dim tmpConnection As KsDexBroadCast
            Try
                tmpConnection = New KsDexBroadCast(_Settings.ConnParamsSvrBrdCst, e.NewClient, _SvrBrdCstTmpDict, tmpLogger, Nothing, _Settings.ServerThreadLogFileName, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                ' Broadcast connections on this side point at the control connections, not the
                ' main ones.
                tmpConnection.ConnectionDict = _SvrCtrlConnDict
                tmpConnection.Start(True)
            Catch ex As Exception
                _MainLogWrp.AddTraceEntry("Exception on ""Server-MainListenerBroadCast_NewClient"": " & ex.Message)
            End Try
        Catch ex As Exception
            _MainLogWrp.AddTraceEntry("Outer exception on ""Server-MainListenerBroadCast_NewClient"": " & ex.Message)
        End Try
    End Sub

    Private Sub _SvrCtrlListenerChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _SvrCtrlListenerChannel.CatchedException
        If _StopWork Then Exit Sub
        If Not e.Exception Is Nothing Then
            _MainLogWrp.AddTraceEntry("Server Listener fires Exception-Event: " & e.Exception.Message)
            _SvrLogWrp.AddTraceEntry("Server Listener fires Exception-Event: " & e.Exception.Message)
        Else
            _MainLogWrp.AddTraceEntry("Server Listener fires Exception-Event: no exception-object given")
            _SvrLogWrp.AddTraceEntry("Server Listener fires Exception-Event: no exception-object given")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the main-channel handler, using the control factory, the settings' server-worker
    ''' methods, the server broadcaster and the control connection limit.
    ''' </summary>
    Private Sub _SvrCtrlListenerChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _SvrCtrlListenerChannel.NewClient
        Try
            If _SvrCtrlConnDict.ContainsKey(e.ClientIP) Then
                e.ReturnCode = 111
                Exit Sub
            End If

            Dim tmpLogger As IKsDexLogger = _Settings.SvrControlLogger
            If tmpLogger Is Nothing Then tmpLogger = _Settings.MainLogger
            Dim tmpWorker As IKsDexWorker = Nothing
            Dim IsOk As Boolean = False
            If Not _ServerConnWorkerFact Is Nothing Then
                Dim RetVal As Boolean = False
                tmpWorker = _ServerConnWorkerFact.CreateWorker(RetVal)
                If Not RetVal Then
                    _MainLogWrp.AddTraceEntry("""ServerChannelListener_NewClient"": Error while create worker form external factory")
                End If
            Else
                ' Fallback when no control factory is injected; GetNewSvrWrkFromFactory below is
                ' the last step if this returns Nothing.
                tmpWorker = _Settings.GetNewSvrWorkerObj
            End If
            If tmpWorker Is Nothing Then
                tmpWorker = _Settings.GetNewSvrWrkFromFactory("", IsOk)
                If Not IsOk Then _MainLogWrp.AddTraceEntry("""ServerChannelListener_NewClient"": Error in GetWorkerFromFactory")
            End If
            If tmpWorker Is Nothing Then
                _MainLogWrp.AddTraceEntry("""ServerChannelListener_NewClient"": No worker created")
            Else
                With tmpWorker
                    .Settings = _Settings
                    .UserAdminObj = _Settings.GetUserDataAdminObj
                    .UserList = _Users
                    ' Control workers broadcast through the server engine, while main workers use
                    ' the main engine.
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

            ' Uses MaxControlConnection against the control dictionary; a limit of 0 or less
            ' disables the overflow flag.
            Dim Overflow As Boolean = (_Settings.MaxControlConnection > 0 And _SvrCtrlConnDict.Count >= _Settings.MaxControlConnection)

            Try
                ' The login requirement is read from the control connection parameters through the
                ' Settings property.
                If Settings.ConnParamsSvrCtrl.DexRequiresLoggedInUser Then
                    Dim tmpCnnct As KsDexControlChannel = New KsDexControlChannel(_Settings.ConnParamsSvrCtrl, e.NewClient, _SvrCtrlConnDict, tmpLogger, tmpWorker, _Settings.ServerThreadLogFileName, Overflow, _Users, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                    tmpCnnct.Start(True)
                Else
                    Dim tmpCnnct As KsDexControlChannel = New KsDexControlChannel(_Settings.ConnParamsSvrCtrl, e.NewClient, _SvrCtrlConnDict, tmpLogger, tmpWorker, _Settings.ServerThreadLogFileName, Overflow, _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
                    tmpCnnct.Start(True)
                End If
                _MainLogWrp.AddTraceEntry("""ServerChannelListener_NewClient"": New connection detected ->" & e.NewClient.Client.RemoteEndPoint.ToString)
            Catch ex As Exception
                _MainLogWrp.AddTraceEntry("Exception on ""ServerChannelListener_NewClient"": " & ex.Message)
            End Try
        Catch ex As Exception
            _MainLogWrp.AddTraceEntry("Outer exception on ""ServerChannelListener_NewClient"": " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a string with ";" before each connection's UserID; for two connections with IDs "A"
    ''' and "B" the result is ";A;B". It returns an empty string for Nothing, for an empty
    ''' dictionary or when all retries fail.
    ''' </summary>
    Private Function GetCurrentUserList(ByVal CnnDict As Dictionary(Of String, KsDexControlChannel)) As String
        GetCurrentUserList = String.Empty
        Try
            If CnnDict Is Nothing Then
                Return String.Empty
            End If

            Dim Count As Integer = 0
            ' Reading Count is retried up to 5 times with a 1 ms sleep. Success sets Tries to -1
            ' to end the loop, and after five failures Tries reaches 0.
            Dim Tries As Integer = 5
            Do
                Try
                    Count = CnnDict.Count
                    Tries = -1
                Catch ex As Exception
                    Tries -= 1
                    ThreadSleep(1)
                End Try
            Loop While Tries > 0
            ' Tries is exactly 0 only when every attempt to read Count failed.
            If Tries = 0 Then
                Return String.Empty
            End If

            'Statische Abfrage
            If Count = 0 Then
                ' Checked from the Count read without a lock; connections added after that read
                ' are not seen here.
                Return String.Empty
            End If

            'Versuche Liste zu generieren
            Tries = 10
            ' Building the list is retried up to 10 times. If all attempts fail, the function
            ' keeps the empty string assigned at its start.
            Do
                Try
                    Dim tmpSB As New Text.StringBuilder
                    ' Iterated under a lock on the dictionary itself, the same object that
                    ' DoWork's cleanup locks when flagging connections.
                    SyncLock CnnDict
                        For Each item As KsDexControlChannel In CnnDict.Values
                            'Abgleich UserId
                            tmpSB.Append(";" & item.UserID)
                        Next
                    End SyncLock
                    ' The result is stored before Tries ends the loop, so a later failure cannot
                    ' leave a partial string.
                    GetCurrentUserList = tmpSB.ToString
                    Tries = -1
                Catch ex As Exception
                    Tries -= 1
                    ThreadSleep(1)
                End Try
            Loop While Tries > 0
        Catch ex As Exception
            ' Any other exception yields an empty string instead of propagating to
            ' GetSpecialObject's callers.
            Return String.Empty
        End Try
    End Function

End Class
End Namespace
