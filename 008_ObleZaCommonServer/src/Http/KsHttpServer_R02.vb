' Runs an HTTP server on its own worker thread. StartServer loads a KsSvrHttpSvrConfig and starts
' the thread. DoWork then sets up the log wrappers, the loop worker, the host table and an
' optional broadcaster, opens a main listener, and opens control and broadcast listeners when
' configured. Listener NewClient events build connection objects and hand them the shared
' dictionaries (_MainConnDict, _SvrCtrlConnDict, _SvrBrdCstTmpDict), which the loop worker and
' broadcaster also receive. Each loop pass supervises a watchdog and a netstat counter that can
' tear down and rebuild listeners. StopServer sets _StopWork, which ends the loop so DoWork can
' stop listeners, connections and loggers and release the settings.
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports ObleZa.Common.Server.DEX
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Namespace Http
Public Class KsHttpServer_R02 : Inherits KsSvrThreadWrapperBase
  Implements IKsSvrControl

#Region "Constants"
  'Mainthread constants
  Private Const cCNFFILENAME As String = "HttpSvrConfig.txt"
  ''' <summary>
  ''' Fallback host file, also taken from the application base directory, used by DoWork when the
  ''' settings give an empty HostDataInfoFile.
  ''' </summary>
  Private Const cHOSTFILENAME As String = "HttpSvrHosts.txt"
  ''' <summary>
  ''' Reported by the Protocol property; it does not change how requests are parsed here.
  ''' </summary>
  Private Const cSERVERPROT As String = "HTTP/1.1"

  ''' <summary>
  ''' Listener names passed to each KsSvrTcpListener_R02 as DoWork creates it, both at startup and
  ''' whenever a listener is rebuilt after an overload or watchdog error.
  ''' </summary>
  Private Const cUSERLISTENER As String = "Main Work Listener"
  Private Const cUSERBRDCSTLISTENER As String = "Main BroadCast Listener"
  Private Const cSERVERLISTENER As String = "Server Control Listener"
  Private Const cSERVERBRDCSTLISTENER As String = "Server BroadCast Listener"
#End Region

#Region " Private Variables"
  ''' <summary>
  ''' Reset by every StartServer overload and reported through InitializedAt, so it holds the last
  ''' start attempt, including failed ones.
  ''' </summary>
  Private _InitTime As Date = Now
  ''' <summary>
  ''' Ends the DoWork loop when StopServer sets it. It also cuts short the 5-second pauses in the
  ''' listener rebuild and the 100 ms wait in the main NewClient handler, and it silences listener
  ''' exception logging during shutdown.
  ''' </summary>
  Private _StopWork As Boolean = False
#End Region

#Region "Protected variables"
  'Mainthread
  Protected _ServerID As String = String.Empty
  ''' <summary>
  ''' Holds per-channel counters. Each new connection calls NewConnection on its channel part and
  ''' receives that part as its TotalValueHandler; GetSpecialObject hands out a clone so callers get
  ''' a snapshot.
  ''' </summary>
  Protected _TotalValues As New KsTcpTotalValuesHandler
  ''' <summary>
  ''' While True, DoWork waits up to 60 seconds before opening listeners and up to 20 seconds during
  ''' cleanup. DoWork resets it to False after each wait, so an outside process must set it again
  ''' for the second wait.
  ''' </summary>
  Protected _WaitForExtern As Boolean

  'Brdcast-temp
  Protected _SvrBrdCstTmpDict As New Dictionary(Of String, KsDexBroadCast)

  'Connections incoming
  Protected _MainConnDict As New Dictionary(Of String, KsHttpConnection)
  ''' <summary>
  ''' Handlers below also handle these older listener fields, but DoWork creates only the _R02
  ''' listeners; these fields are only set to Nothing during cleanup.
  ''' </summary>
  Private WithEvents _MainListenerMainChannel As KsSvrTcpListener

  'Controlconnections incoming
  Protected _SvrCtrlConnDict As New Dictionary(Of String, KsDexControlChannel)
  Private WithEvents _SvrCtrlListenerChannel As KsSvrTcpListener
  Private WithEvents _SvrCtrlListenerBroadCast As KsSvrTcpListener

  ''' <summary>
  ''' Because these are WithEvents fields, assigning a new listener instance detaches the handlers
  ''' from the old one and attaches them to the new one. This lets DoWork rebuild a listener without
  ''' rewiring NewClient or CatchedException by hand.
  ''' </summary>
  Private WithEvents _MainListenerMainChannel2 As KsSvrTcpListener_R02
  Private WithEvents _SvrCtrlListenerChannel2 As KsSvrTcpListener_R02
  Private WithEvents _SvrCtrlListenerBroadCast2 As KsSvrTcpListener_R02

  'Settings
  Protected _Settings As KsSvrHttpSvrConfig

  'Logger
  Protected _MainLogWrp As KsTcpSvrCommLogWrapper
  ''' <summary>
  ''' Wrappers for the control and broadcast loggers, handed to the matching listeners at creation;
  ''' the broadcast wrapper also receives broadcast listener exceptions.
  ''' </summary>
  Protected _SvrLogWrp As KsTcpSvrCommLogWrapper
  Protected _SvrBrdCstLogWrp As KsTcpSvrCommLogWrapper

  'Workerfactory
  Protected _MainConnWorkerFact As IKsHttpWorkerFactory

  'Broadcastengine
  Protected _ServerBroadCastEngine As IKsDexBroadCaster

  'Connectionworkerfactory
  Protected _ServerConnWorkerFact As IKsDexWorkerFactory

  'Lists of current connected users
  Protected _Users As Dictionary(Of String, IKsDexUser)
  ''' <summary>
  ''' If nothing is injected before start, DoWork asks the settings for one; if there is still none,
  ''' startup throws and the main loop never runs.
  ''' </summary>
  Protected _LoopWorker As IKsHttpServerLoopWorker = Nothing

  'Hosts
  Protected _Hosts As New KsHttpHosts

  'Certificate
  Protected _X509Cert As X509Certificate2 = Nothing

  ''' <summary>
  ''' True for the whole lifetime of DoWork. While it is True the factory and loop-worker properties
  ''' return Nothing and ignore assignments.
  ''' </summary>
  Private _IsWorking As Boolean = False

  ''' <summary>
  ''' Read from the "Main_Dex2OverHttp" setting at startup. When True, the main NewClient handler
  ''' replaces any worker that is not a KsHttpDex2SvrCltStdWorker.
  ''' </summary>
  Protected _IsDex2OverHTTP As Boolean = False

#End Region

#Region " Events"
  Public Event ServerInfoMessage As KsSvrInfoMessageEventHandler Implements IKsSvrControl.ServerInfoMessage

#End Region

#Region " Constructor"

  ''' <summary>
  ''' The default thread name is fixed and the log file name is empty; the object overload of
  ''' StartServer later sets the log file name from the settings.
  ''' </summary>
  Public Sub New()
    MyBase.New("Ks-HttpServer", "")
  End Sub

  Public Sub New(ByVal ThreadName As String)
    MyBase.New(ThreadName, "")
  End Sub

  Public Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String)
    MyBase.New(ThreadName, ThreadLogFileName)
  End Sub

#End Region

#Region " Properties"

  ''' <summary>
  ''' Readable and writable only while the server thread is not working, so the worker cannot be
  ''' swapped or fetched while the loop calls it. During a run the getter returns Nothing.
  ''' </summary>
  Public Property LoopWorker() As IKsHttpServerLoopWorker
    Get
      If Not _IsWorking Then Return _LoopWorker
      Return Nothing
    End Get
    Set(ByVal Value As IKsHttpServerLoopWorker)
      If Not _IsWorking Then _LoopWorker = Value
    End Set
  End Property

  ''' <summary>
  ''' Same gating as LoopWorker; the control-channel NewClient handler prefers this factory over the
  ''' workers from the settings.
  ''' </summary>
  Public Property ServerConnWorkerFactory() As IKsDexWorkerFactory
    Get
      If Not _IsWorking Then Return _ServerConnWorkerFact
      Return Nothing
    End Get
    Set(ByVal Value As IKsDexWorkerFactory)
      If Not _IsWorking Then _ServerConnWorkerFact = Value
    End Set
  End Property

  ''' <summary>
  ''' Same gating; when set, the main NewClient handler asks this factory for a worker, and DoWork
  ''' disposes it at shutdown when it implements IDisposable.
  ''' </summary>
  Public Property MainConnWorkerFactory() As IKsHttpWorkerFactory
    Get
      If Not _IsWorking Then Return _MainConnWorkerFact
      Return Nothing
    End Get
    Set(ByVal Value As IKsHttpWorkerFactory)
      If Not _IsWorking Then _MainConnWorkerFact = Value
    End Set
  End Property

  ''' <summary>
  ''' DoWork replaces this dictionary with a fresh one from the loop worker on every loop pass, so a
  ''' caller or worker holding an earlier reference keeps the older list.
  ''' </summary>
  Public ReadOnly Property Users() As Dictionary(Of String, IKsDexUser)
    Get
      Return _Users
    End Get
  End Property

  Public ReadOnly Property Settings() As KsSvrHttpSvrConfig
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
  ''' Lets outside code hold back listener startup or shutdown completion; see the two waits in
  ''' DoWork, which reset it afterwards.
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
  ''' Forwards to the two-argument overload; the success flag is discarded, so a known key whose
  ''' value is Nothing cannot be told apart from an unknown key.
  ''' </summary>
  Public Overloads Function GetSpecialObject(ByVal ObjId As String) As Object Implements IKsSvrControl.GetSpecialObject
    Return Me.GetSpecialObject(ObjId, Nothing)
  End Function

  ''' <summary>
  ''' Keys are matched case-insensitively by lower-casing both sides, so "CONNMAIN" and "ConnMain"
  ''' both reach _MainConnDict. Known keys return their object with IsOk True, even when that object
  ''' is Nothing; unknown keys return Nothing with IsOk False. Any exception, for example ObjId
  ''' being Nothing or _Settings already released after shutdown, also gives Nothing with IsOk
  ''' False.
  ''' </summary>
  Public Overloads Function GetSpecialObject(ByVal ObjId As String, ByRef IsOk As Boolean) As Object Implements IKsSvrControl.GetSpecialObject

    Try
      IsOk = True
      Select Case ObjId.ToLower
        Case "SvrChildList".ToLower
          Return Nothing
        Case "ConnCtrl".ToLower
          Return _SvrCtrlConnDict
        Case "ConnMain".ToLower
          Return _MainConnDict
        Case "ConnPendCtrl".ToLower
          Return _SvrBrdCstTmpDict
        Case "ConnPendMain".ToLower
          Return Nothing
        Case "SvrCtrlLog".ToLower
          Return _Settings.SvrControlLogger
        Case "SvrBrdCstLog".ToLower
          Return _Settings.SvrBrdCstLogger
        Case "MainLog".ToLower
          Return _Settings.MainLogger
        Case "BrdCstLog".ToLower
          Return Nothing
        Case "SvrHttpSetting".ToLower
          Return _Settings
        Case "SvrUserAdmin".ToLower
          Return _Settings.GetUserDataAdminObj
        Case "SvrUserList".ToLower
          Return _Users
        Case "SvrCrntCtrlUsrLst".ToLower
          ' Builds a string of the user IDs of the current control connections, each prefixed with
          ' ";".
          Return GetCurrentUserList(_SvrCtrlConnDict)
        Case "SvrCrntMainUsrLst".ToLower
          Return Nothing
        Case "SvrTotalValues".ToLower
          ' A clone, so the caller gets a snapshot that later connections do not change.
          Return _TotalValues.MyClone
        Case "SvrLogWrapper".ToLower
          Return _MainLogWrp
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
  ''' Counts only main HTTP connections; control and pending broadcast connections are not included.
  ''' </summary>
  Public ReadOnly Property CurrentConnCount() As Integer Implements IKsSvrControl.CurrentConnCount
    Get
      Return _MainConnDict.Count
    End Get
  End Property

#End Region

#Region "Protected Functions"

  ''' <summary>
  ''' Overridable hook that answers no request in this class; a subclass must override it to produce
  ''' a response.
  ''' </summary>
  Public Overridable Function HandleControlFunction1(ByVal Request As KsHttpRequest) As KsHttpResponse Implements IKsSvrControl.HandleControlFunction1
    Return Nothing
  End Function

  ''' <summary>
  ''' Base version reports failure through IsOk so callers can tell that no subclass handled the
  ''' data.
  ''' </summary>
  Public Overridable Function HandleControlFunction2(ByVal InData As Object, ByRef IsOk As Boolean) As Object Implements IKsSvrControl.HandleControlFunction2
    IsOk = False
    Return Nothing
  End Function

#End Region

#Region " IKsSvrControl Implementation"
  ReadOnly Property InitializedAt() As Date Implements IKsSvrControl.InitializedAt
    Get
      Return _InitTime
    End Get
  End Property

  Property ServerID() As String Implements IKsSvrControl.ServerID
    Get
      Return _ServerID
    End Get
    Set(ByVal Value As String)
      ' Concatenating with an empty string turns a Nothing value into "", so ServerID never
      ' returns Nothing.
      _ServerID = String.Empty & Value
    End Set
  End Property

  ''' <summary>
  ''' Calls the base thread Stop and reports True without checking whether the thread ended, unlike
  ''' StopServer, which waits and reports completion.
  ''' </summary>
  Public Function KillServer() As Boolean Implements IKsSvrControl.KillServer
    Call Me.Stop()
    KillServer = True
  End Function

  ReadOnly Property Protocol() As String Implements IKsSvrControl.Protocol
    Get
      Return cSERVERPROT
    End Get
  End Property


  ReadOnly Property ServerType() As String Implements IKsSvrControl.ServerType
    Get
      Return String.Empty
    End Get
  End Property

  ''' <summary>
  ''' Accepts only a KsSvrHttpSvrConfig; any other object or Nothing returns False without starting.
  ''' The thread log file name is copied before Start, so the base thread uses the configured file.
  ''' _StopWork is cleared first so that a flag left by an earlier StopServer does not end the new
  ''' loop at once.
  ''' </summary>
  Public Function StartServer(ByVal ConfigFileObj As Object) As Boolean Implements IKsSvrControl.StartServer

    Try
      StartServer = True
      _InitTime = Now
      If ConfigFileObj Is Nothing Then StartServer = False : Exit Function

      If TypeOf ConfigFileObj Is KsSvrHttpSvrConfig Then
        _Settings = DirectCast(ConfigFileObj, KsSvrHttpSvrConfig)
        If _Settings.ReadData Then
          MyBase.ThreadLogFileName = _Settings.ServerThreadLogFileName
          _StopWork = False
          Call Me.Start(_Settings.ServerIsBackgroundWork)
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
  ''' Builds the settings from the given file name; the thread starts only when ReadData succeeds,
  ''' and the result of ReadData is the return value.
  ''' </summary>
  Public Function StartServer(ByVal ConfigFile As String) As Boolean Implements IKsSvrControl.StartServer

    Try
      _InitTime = Now
      _Settings = New KsSvrHttpSvrConfig(ConfigFile)
      StartServer = _Settings.ReadData
      If StartServer Then
        _StopWork = False
        Call Me.Start(_Settings.ServerIsBackgroundWork)
      End If
    Catch ex As Exception
      StartServer = False
    End Try
  End Function

  ''' <summary>
  ''' Looks for cCNFFILENAME in the application base directory; a missing file returns False before
  ''' any settings object is created.
  ''' </summary>
  Public Function StartServer() As Boolean Implements IKsSvrControl.StartServer

    Try
      StartServer = True
      _InitTime = Now
      Dim CnfFile As String = System.AppDomain.CurrentDomain.BaseDirectory + cCNFFILENAME
      Dim fileData As New FileInfo(CnfFile)
      If fileData.Exists Then
        _Settings = New KsSvrHttpSvrConfig(CnfFile)
        StartServer = _Settings.ReadData
        If StartServer Then
          _StopWork = False
          Call Me.Start(_Settings.ServerIsBackgroundWork)
        End If
      Else
        StartServer = False
      End If
    Catch ex As Exception
      StartServer = False
    End Try
  End Function

  ''' <summary>
  ''' MaxStopTime 0 takes ServerShutDownTime from the settings, or 15 when there are no settings.
  ''' Any negative value returns without waiting. Zero or positive waits until the work thread
  ''' reports completion or that time has passed.
  ''' </summary>
  Public Function StopServer(ByVal MaxStopTime As Integer) As Boolean Implements IKsSvrControl.StopServer
    ' Default of 15 seconds, used only when no settings exist and MaxStopTime is 0.
    Dim MaxStpTime As Integer = 15
    Dim LastTime As Date

    If _Settings IsNot Nothing Then MaxStpTime = _Settings.ServerShutDownTime
    ' Example: with settings holding 30, MaxStopTime 0 waits up to 30 seconds, MaxStopTime 10
    ' waits up to 10, and MaxStopTime -1 sets 1 but skips the wait.
    If MaxStopTime <> 0 Then MaxStpTime = Math.Abs(MaxStopTime)
    _StopWork = True

    'If MaxStopTime = -1 then we don't wait until stop the server.
    If MaxStopTime >= 0 Then
      LastTime = Now
      ' A busy loop without sleeping that polls until the thread reports completion or the limit
      ' passes; the result is False when the time ran out first.
      Do Until Me.IsCompleted Or Now.Subtract(LastTime).TotalSeconds > MaxStpTime
      Loop
    End If
    StopServer = Me.IsCompleted

  End Function

#End Region

  ''' <summary>
  ''' The main thread body has three phases: startup, the supervision loop and cleanup. A startup
  ''' exception skips the loop, but cleanup always runs. The loop refreshes users, supervises the
  ''' watchdog, checks netstat counts at most every 5 seconds, calls the loop worker and sleeps.
  ''' </summary>
  Protected Overrides Sub DoWork()
    ' Stays True only when startup finishes without an exception; it then allows the main loop to
    ' run.
    Dim StartShutDown As Boolean = True
    Dim LastWorkWatchdog As KsConnWatchDoc = Nothing

    ' The same interval and timeout are passed to every watchdog Start call in this method.
    Dim WDMinimumIPGETInterval As Integer = 60
    Dim WDMinimumIPGETTimeOut As Integer = 5000

    Dim WorkingHostFile As String
    Dim StartupTime As Date
    Dim LoopPosition As Integer
    Dim ConnNETSTAT As Date
    Dim ConnNETSTAT_Force As Date
    Dim ConnStatNetStat As KsTcpNetStat
    Dim ConnCtrlNetStat_ErrorString As String
    Dim ConnCtrlNetStat_StateString As String
    ' Counts the connections signalled in each cleanup step, so the log can show how many were
    ' stopped.
    Dim ConnStopper As Integer
    Dim WaitOnExtern As Date

    Try
      ' Set first, so the factory and loop-worker properties lock while the thread runs.
      _IsWorking = True
      ' Created before any other step because the startup catch and all later code log through
      ' this wrapper.
      _MainLogWrp = New KsTcpSvrCommLogWrapper(_Settings.MainLogger)
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - started")
      _MainLogWrp.AddTraceEntryHTTP(String.Concat(ControlChars.CrLf,
             ControlChars.CrLf,
             "----------------------------------------------------------------------------------",
             ControlChars.CrLf,
             "INITIALIZE HTTP-SERVER ", GblValues.ServerVersHTTP, ControlChars.CrLf,
             "----------------------------------------------------------------------------------",
             ControlChars.CrLf, ControlChars.CrLf))

      _IsDex2OverHTTP = _Settings.FileHandler.GetBoolEntry("Main_Dex2OverHttp")
      If _IsDex2OverHTTP Then _MainLogWrp.AddTraceEntryHTTP("Server supports DEX-ZWO over HTTP")

      _MainLogWrp.AddTraceEntryHTTP("Initialize main watchdog (wuff wuff)")
      ' Created here but started only after the startup try block.
      LastWorkWatchdog = New KsConnWatchDoc(_MainLogWrp)

      _SvrLogWrp = New KsTcpSvrCommLogWrapper(_Settings.SvrControlLogger)
      _SvrBrdCstLogWrp = New KsTcpSvrCommLogWrapper(_Settings.SvrBrdCstLogger)

      'Must we and can we get a loopworker?
      If _LoopWorker Is Nothing Then _LoopWorker = _Settings.GetServerLoopWorker
      ' The throw lands in the startup catch, so StartShutDown becomes False and the loop is
      ' skipped.
      If _LoopWorker Is Nothing Then Throw New ApplicationException("No Loopworker! Can't start work!")

      'Give worker informations at least. Settings must be readed now
      _LoopWorker.ConfigObject = _Settings
      _LoopWorker.WorkConnections = _MainConnDict
      _LoopWorker.ControlConnections = _SvrCtrlConnDict

      If Not _LoopWorker.SetConfigData Then
        Throw New ApplicationException("Can't initialize Loopworker! Start work is impossible")
      End If

      'First we read the hostinfofile, if there is one
      WorkingHostFile = _Settings.HostDataInfoFile
      ' An empty setting falls back to the default file; a failed read is only logged, and StdPort
      ' is set only when the file was read.
      If WorkingHostFile.Length = 0 Then WorkingHostFile = System.AppDomain.CurrentDomain.BaseDirectory + cHOSTFILENAME
      If _Hosts.ReadData(WorkingHostFile, False) Then
        _Hosts.StdPort = _Settings.MainLocalPort
        _MainLogWrp.AddTraceEntryHTTP("Hostfile " + Chr(34) + WorkingHostFile + Chr(34) + " read")
      Else
        _MainLogWrp.AddTraceEntryHTTP("Couldn't read Hostfile. Hostfile was " + Chr(34) + WorkingHostFile + Chr(34))
      End If

      'Create a possible system broadcaster
      '####################################

      'If we have a local one, then use it, else we look at the settings for one
      If _ServerBroadCastEngine Is Nothing Then _ServerBroadCastEngine = _Settings.GetServerBroadCaster
      If Not _ServerBroadCastEngine Is Nothing Then
        If _Settings.SvrBrdCstLogger IsNot Nothing Then
          _ServerBroadCastEngine.Logger = _Settings.SvrBrdCstLogger
        Else
          'We use the Control-line, also
          _ServerBroadCastEngine.Logger = _Settings.SvrControlLogger
        End If

        _ServerBroadCastEngine.BroadCastConns = _SvrCtrlConnDict

        _ServerBroadCastEngine.StartWork()

      End If

      'We may wait on daler, if some plugins want to complete some work.
      '############################################
      StartupTime = Now
      ' Do...Loop While always sleeps at least 200 ms, then keeps waiting while the flag is set,
      ' for at most 60 seconds. Example: if the flag clears after 1.3 seconds, the next check
      ' after 1.4 seconds ends the wait and about 1.40 is logged.
      Do
        Me.ThreadSleep(200)
      Loop While _WaitForExtern And Now.Subtract(StartupTime).TotalSeconds < 60

      If _WaitForExtern Then
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Start - Wait more then 60 seconds for external tasks. Waiting abborded")
      Else
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Start - Waited for external tasks " & Now.Subtract(StartupTime).TotalSeconds.ToString("0.00") & " seconds")
      End If
      ' Cleared so that the shutdown wait starts from a clean state.
      _WaitForExtern = False

      'Okay, that was the last what we did before try to start Control-Listener incomming control connections-Listener
      'Lets start them...
      _MainListenerMainChannel2 = New KsSvrTcpListener_R02(cUSERLISTENER, IPAddress.Parse(_Settings.MainLocalIP),
                    _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)

      ' The main listener is always created; the control listener only when SvrHasControlChannel
      ' is set, and the broadcast listener only when that is set and DexOnlyConnWithBroadCast is
      ' True. IPAddress.Parse throws on a malformed address, which ends startup through the catch.
      If _Settings.SvrHasControlChannel Then
        'Create and start the main-listener for control-connects (main request listener)
        '##############################################################################
        _SvrCtrlListenerChannel2 = New KsSvrTcpListener_R02(cSERVERLISTENER, IPAddress.Parse(_Settings.SvrCtrlLocalIP),
                    _Settings.SvrCtrlLocalPort, _Settings.ServerThreadLogFileName, _SvrLogWrp)

        If _Settings.ConnParamsSvrCtrl.DexOnlyConnWithBroadCast Then
          'Create and start the broadcast-listener for control-connects (maybe a boadcast-listener)
          '##############################################################################
          _SvrCtrlListenerBroadCast2 = New KsSvrTcpListener_R02(cSERVERBRDCSTLISTENER, IPAddress.Parse(_Settings.SvrBrdCstLocalIP),
                       _Settings.SvrBrdCstLocalPort, _Settings.ServerThreadLogFileName, _SvrBrdCstLogWrp)
        End If

      End If

    Catch ex As Exception
      'Main-Listener couldnt be started, so we have no reason to work here.
      'Exit function, exit server and log caused exception, too.
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Exception in startsequence: " + ex.Message)
      ' Marks startup as failed so the loop is skipped and cleanup follows directly.
      StartShutDown = False
    End Try

    ' The watchdog start is attempted whether or not startup succeeded.
    _MainLogWrp.AddTraceEntryHTTP("Start watchdog")

    ' Given the main IP, port and SSL flag. When Start fails, the watchdog is disposed and set to
    ' Nothing; the loop then skips supervision until the netstat restart path creates a new one.
    If LastWorkWatchdog.Start(_Settings.MainLocalIP, _Settings.MainLocalPort, _Settings.MainUseSSL, WDMinimumIPGETInterval,
                              WDMinimumIPGETTimeOut, "{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
      _MainLogWrp.AddTraceEntryHTTP("Watchdog started")
    Else
      _MainLogWrp.AddTraceEntryHTTP("Watchdog NOT started")
      LastWorkWatchdog.Dispose()
      LastWorkWatchdog = Nothing
      _MainLogWrp.AddTraceEntryHTTP("Watchdog DISPOSED")
    End If

    ' On a failed startup everything down to the cleanup block is skipped.
    If StartShutDown Then
      LoopPosition = 0
      Try
        'NetStat (Connection control)
        ConnNETSTAT = Now
        ConnNETSTAT_Force = Now
        ' A failed registry read is only logged; the loop still runs with whatever trigger levels
        ' the object holds.
        ConnStatNetStat = New KsTcpNetStat

        If (Not ConnStatNetStat.ReadLevelsOfRegistry) Then
          If ConnStatNetStat.LastExecptionAvailable Then
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead failed: [" +
                      ConnStatNetStat.LastExecption.GetType.Name + "] -> " +
                      ConnStatNetStat.LastExecption.Message)
          Else
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead failed")
          End If
        Else
          _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead OK")
        End If

        'Write into log, where we are started, and with which versions
        _MainLogWrp.AddTraceEntryHTTP(String.Concat(ControlChars.CrLf,
               ControlChars.CrLf,
               "----------------------------------------------------------------------------------",
               ControlChars.CrLf,
               "START HTTP-SERVER (5) -> " + GblValues.ServerVersHTTP, ControlChars.CrLf,
               "----------------------------------------------------------------------------------",
               ControlChars.CrLf, ControlChars.CrLf))

        ' Logs the lower and upper trigger levels for total and TIME-WAIT connections that the
        ' overload check below compares against.
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - TCP-Total: " + ConnStatNetStat.TotalConnLowerTriggerLevel.ToString +
                " / " + ConnStatNetStat.TotalConnUpperTriggerLevel.ToString +
                ", TCP-TIME-WAIT: " + ConnStatNetStat.TimeWaitConnLowerTriggerLevel.ToString +
                " / " + ConnStatNetStat.TimeWaitConnUpperTriggerLevel.ToString)

        ' Each pass runs in this order: refresh the users, supervise the watchdog, check netstat
        ' (every 5 seconds or more), call LoopFunction, then sleep for ServerLoopInterval.
        While (Not _StopWork)

          LoopPosition = 1
          ' The lock is taken on the current instance while it is replaced. On the first pass
          ' _Users is Nothing, which cannot be locked, so it is assigned directly.
          If _Users IsNot Nothing Then
            SyncLock _Users
              LoopPosition = 2

              'Reload user list
              _Users = _LoopWorker.GetUsers
            End SyncLock
          Else
            LoopPosition = 3
            _Users = _LoopWorker.GetUsers
          End If

          ' LoopPosition values are progress markers; the outer catch logs the last one to locate
          ' where the loop failed.
          LoopPosition = 4
          If LastWorkWatchdog IsNot Nothing Then
            ' A Stopped watchdog is recreated in the Else branch. Otherwise WdState decides: Error
            ' recreates the watchdog, IdleError rebuilds the main listener, and IdleOK or
            ' IdleOkWrongData need nothing.
            If LastWorkWatchdog.WorkState <> KsConnWatchDoc.WatchDocState.Stopped Then
              Select Case LastWorkWatchdog.WdState
                Case KsConnWatchDoc.WatchDocState.Error
                  ' Dispose errors are ignored so that the replacement is still attempted.
                  Try
                    LastWorkWatchdog.Dispose()
                    LastWorkWatchdog = Nothing
                  Catch
                  End Try

                  'Restart watchdog
                  Try
                    _MainLogWrp.AddTraceEntryHTTP("ReStart watchdog after ERRORstate")
                    LastWorkWatchdog = New KsConnWatchDoc(_MainLogWrp)
                    If LastWorkWatchdog.Start(_Settings.MainLocalIP, _Settings.MainLocalPort, _Settings.MainUseSSL, WDMinimumIPGETInterval,
                              WDMinimumIPGETTimeOut, "{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
                      _MainLogWrp.AddTraceEntryHTTP("Watchdog restarted after ERRORstate")
                    Else
                      _MainLogWrp.AddTraceEntryHTTP("Watchdog NOT restarted after ERRORstate")
                      LastWorkWatchdog.Dispose()
                      LastWorkWatchdog = Nothing
                      _MainLogWrp.AddTraceEntryHTTP("Watchdog DISPOSED after ERRORstate")
                    End If
                  Catch ex As Exception
                    If LastWorkWatchdog IsNot Nothing Then
                      Try
                        LastWorkWatchdog.Dispose()
                      Catch ex2 As Exception
                      End Try
                    End If
                    LastWorkWatchdog = Nothing
                  End Try

                Case KsConnWatchDoc.WatchDocState.IdleError
                  'Try to reReadListener
                  Try
                    ' IsBreaked stays True during the rebuild and is cleared only after
                    ' Reset(False) succeeds; if the new listener throws, it remains True.
                    LastWorkWatchdog.IsBreaked = True
                    _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER WILL BE STOPPED FOR RESTART! (Pos: Idle-Error)")
                    _MainListenerMainChannel2.Stop()
                    Try
                      _MainListenerMainChannel2.Dispose()
                    Catch Ex As Exception
                      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER DISPOSE-EXCEPTION (Pos: Idle-Error)-> " + Ex.Message)
                    End Try
                    _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER STOPPED, BEGIN RESTART! (Pos: Idle-Error)")

                    _MainListenerMainChannel2 = Nothing

                    ' A pause of up to 5 seconds, polled every 10 ms, between disposing the old
                    ' listener and creating the new one on the same IP and port. It ends early on
                    ' _StopWork. During this pause and the one below, LoopFunction is not called.
                    Dim PrePointAt As Date = Now
                    Do
                      Thread.Sleep(10)
                    Loop Until Now.Subtract(PrePointAt).TotalSeconds > 5 Or _StopWork

                    Try
                      ' Assigning the WithEvents field attaches the NewClient and exception
                      ' handlers to the new instance.
                      _MainListenerMainChannel2 = New KsSvrTcpListener_R02(cUSERLISTENER, IPAddress.Parse(_Settings.MainLocalIP),
                               _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)
                      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER RESTARTED! (Pos: Idle-Error)")

                      ' A second pause of up to 5 seconds before the watchdog is reset.
                      PrePointAt = Now
                      Do
                        Thread.Sleep(10)
                      Loop Until Now.Subtract(PrePointAt).TotalSeconds > 5 Or _StopWork

                      LastWorkWatchdog.Reset(False)
                      LastWorkWatchdog.IsBreaked = False

                    Catch ex As Exception
                      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER RESTART-EXCEPTION (Pos: Idle-Error)-> " + ex.Message)
                    End Try
                  Catch Ex As Exception
                    _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER STOP-EXCEPTION (Pos: Idle-Error)-> " + Ex.Message)
                  End Try


                ' Both idle-OK states need no action.
                Case KsConnWatchDoc.WatchDocState.IdleOK, KsConnWatchDoc.WatchDocState.IdleOkWrongData
                  'That is ok, all is fine
              End Select
            Else
              'Lets try to start the watchdog
              Try
                LastWorkWatchdog.Dispose()
                LastWorkWatchdog = Nothing
              Catch
              End Try

              'Restart watchdog
              Try
                _MainLogWrp.AddTraceEntryHTTP("ReStart watchdog")
                LastWorkWatchdog = New KsConnWatchDoc(_MainLogWrp)
                If LastWorkWatchdog.Start(_Settings.MainLocalIP, _Settings.MainLocalPort, _Settings.MainUseSSL, WDMinimumIPGETInterval,
                              WDMinimumIPGETTimeOut, "{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
                  _MainLogWrp.AddTraceEntryHTTP("Watchdog restarted")
                Else
                  _MainLogWrp.AddTraceEntryHTTP("Watchdog NOT restarted")
                  LastWorkWatchdog.Dispose()
                  LastWorkWatchdog = Nothing
                  _MainLogWrp.AddTraceEntryHTTP("Watchdog DISPOSED")
                End If
              Catch ex As Exception
                If LastWorkWatchdog IsNot Nothing Then
                  Try
                    LastWorkWatchdog.Dispose()
                  Catch ex2 As Exception
                  End Try
                End If
                LastWorkWatchdog = Nothing
              End Try
            End If
          End If

          'Check, if we must update our values for netstatcontrol
          If Now.Subtract(ConnNETSTAT_Force).TotalSeconds > 5 Then
            LoopPosition = 5
            ' A False result means the count could not be taken. The netstat object is replaced
            ' and its registry levels are read again; trigger decisions wait for the next check.
            If Not ConnStatNetStat.CheckNetStatTrigger Then
              LoopPosition = 6
              If ConnStatNetStat.LastExecptionAvailable Then
                _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Netstat-ConCount failed: [" +
                      ConnStatNetStat.LastExecption.GetType.Name + "] -> " +
                      ConnStatNetStat.LastExecption.Message)
              Else
                _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Netstat-ConCount failed")
              End If

              'Restart Netstat
              _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Restart Netstat")
              ConnStatNetStat = New KsTcpNetStat

              If (Not ConnStatNetStat.ReadLevelsOfRegistry) Then
                If ConnStatNetStat.LastExecptionAvailable Then
                  _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead failed: [" +
                         ConnStatNetStat.LastExecption.GetType.Name + "] -> " +
                         ConnStatNetStat.LastExecption.Message)
                Else
                  _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead failed")
                End If
              Else
                _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead OK")
              End If

              'Rebuild timeref
              ConnNETSTAT_Force = Now
            Else
              ' Tells the worker factory whether either trigger is active, so workers created
              ' during an overload can react to it.
              If _MainConnWorkerFact IsNot Nothing Then
                _MainConnWorkerFact.OverLoadDetected = ConnStatNetStat.TotalConnectionTrigger Or
                        ConnStatNetStat.TimeWaitConnectionTrigger
              End If

              ' While either trigger is active, the main and control listeners are stopped, but
              ' only when the main listener exists and is not yet disposed, so repeated overloaded
              ' passes do nothing more.
              If ConnStatNetStat.TotalConnectionTrigger Or ConnStatNetStat.TimeWaitConnectionTrigger Then
                LoopPosition = 7
                If _MainListenerMainChannel2 IsNot Nothing AndAlso (Not _MainListenerMainChannel2.IsDisposed) Then
                  If LastWorkWatchdog IsNot Nothing Then
                    ' Flags the watchdog that the listener is down because of load.
                    LastWorkWatchdog.IsOverLoadBreak = True
                  End If

                  ConnCtrlNetStat_ErrorString = String.Concat(
                      ControlChars.CrLf, ControlChars.CrLf,
                      "MAIN WORK SUB [Loop] - Must stop listener caused by Tcp-Load. TOTAL_COUNT: ",
                      ConnStatNetStat.TotalConnTrigCounter.ToString,
                      " of ", ConnStatNetStat.TotalConnUpperTriggerLevel.ToString,
                      ", TIME_WAIT: ", ConnStatNetStat.TimeWaitConnectionTriggerCounter.ToString,
                      " of ", ConnStatNetStat.TimeWaitConnUpperTriggerLevel.ToString,
                      ControlChars.CrLf, ControlChars.CrLf)
                  _MainLogWrp.AddTraceEntryHTTP(ConnCtrlNetStat_ErrorString)

                  Try
                    If _MainListenerMainChannel2 IsNot Nothing Then
                      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Will stop Main-Control-Listener")
                      LoopPosition = 8
                      ' After Stop and Dispose the reference stays in place, and its IsDisposed
                      ' state is what lets the restart branch below run once both triggers clear.
                      _MainListenerMainChannel2.Stop()
                      LoopPosition = 9
                      _MainListenerMainChannel2.Dispose()
                      LoopPosition = 10
                      LoopPosition = 1001
                      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Main-Control-Listener stopped")
                      LoopPosition = 1002
                    End If
                  Catch Ex As Exception
                    _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER STOP-EXCEPTION (Pos: " + LoopPosition.ToString + ")-> " + Ex.Message)
                  End Try
                  Try
                    If _SvrCtrlListenerChannel2 IsNot Nothing Then
                      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Will stop Server-Control-Listener")
                      LoopPosition = 11
                      _SvrCtrlListenerChannel2.Stop()
                      LoopPosition = 12
                      _SvrCtrlListenerChannel2.Dispose()
                      LoopPosition = 13
                      LoopPosition = 1301
                      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Server-Control-Listener stopped")
                      LoopPosition = 1302
                    End If
                  Catch Ex As Exception
                    _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - SVR-CTRL-LISTENER STOP-EXCEPTION (Pos: " + LoopPosition.ToString + ")-> " + Ex.Message)
                  End Try

                End If
              Else
                ' Reached when both triggers are clear.
                LoopPosition = 1400
                ' A restart needs both triggers clear and a disposed or missing main listener. It recreates
                ' the main listener, and the control and broadcast listeners when configured. The
                ' watchdog is then reset, or created if none exists.
                If _MainListenerMainChannel2 Is Nothing OrElse _MainListenerMainChannel2.IsDisposed Then
                    ConnCtrlNetStat_StateString = String.Concat(
                                  "MAIN WORK SUB [Loop] - Can restart Mainlistener after Tcp-Overload. TOTAL_COUNT: ",
                                  ConnStatNetStat.TotalConnTrigCounter.ToString,
                                  " of ", ConnStatNetStat.TotalConnUpperTriggerLevel.ToString,
                                  ", TIME_WAIT: ", ConnStatNetStat.TimeWaitConnectionTriggerCounter.ToString,
                                  " of ", ConnStatNetStat.TimeWaitConnUpperTriggerLevel.ToString,
                                  " -> Totaltrigger: ",
                                  ConnStatNetStat.TotalConnectionTrigger.ToString,
                                  ", TIME-WAIT-Trigger: ",
                                  ConnStatNetStat.TimeWaitConnectionTrigger.ToString
                                  )
                    _MainLogWrp.AddTraceEntryHTTP(ConnCtrlNetStat_StateString)
                    Try
                      LoopPosition = 14
                      ' The new main listener is created first. If it throws, the watchdog,
                      ' control listeners and ConnNETSTAT are left unchanged and the restart is
                      ' tried again at the next check.
                      _MainListenerMainChannel2 = New KsSvrTcpListener_R02(cUSERLISTENER, IPAddress.Parse(_Settings.MainLocalIP),
                               _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)

                      ' An existing watchdog is only reset. This is the one place where a missing
                      ' watchdog, left Nothing by an earlier failed start, is created again.
                      If LastWorkWatchdog IsNot Nothing Then
                        LastWorkWatchdog.Reset(False)
                      Else
                        Try
                          _MainLogWrp.AddTraceEntryHTTP("Start watchdog after NETSTAT-Overload")
                          LastWorkWatchdog = New KsConnWatchDoc(_MainLogWrp)
                          If LastWorkWatchdog.Start(_Settings.MainLocalIP, _Settings.MainLocalPort, _Settings.MainUseSSL, WDMinimumIPGETInterval,
                                  WDMinimumIPGETTimeOut, "{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
                            _MainLogWrp.AddTraceEntryHTTP("Watchdog started after NETSTAT-Overload")
                          Else
                            _MainLogWrp.AddTraceEntryHTTP("Watchdog NOT started after NETSTAT-Overload")
                            LastWorkWatchdog.Dispose()
                            LastWorkWatchdog = Nothing
                            _MainLogWrp.AddTraceEntryHTTP("Watchdog DISPOSED after NETSTAT-Overload")
                          End If
                        Catch ex As Exception
                          _MainLogWrp.AddTraceEntryHTTP("START-ERROR Watchdog after NETSTAT-Overload: " + MakeExceptTree(ex))
                          If LastWorkWatchdog IsNot Nothing Then
                            Try
                              LastWorkWatchdog.Dispose()
                            Catch ex2 As Exception
                              _MainLogWrp.AddTraceEntryHTTP("DISPOSE-ERROR Watchdog after NETSTAT-Overload: " + MakeExceptTree(ex2))
                            End Try
                          End If
                          LastWorkWatchdog = Nothing
                        End Try
                      End If

                      'Has server an Control listener at all?
                      If _Settings.SvrHasControlChannel Then
                        'Reread server control listener
                        LoopPosition = 15
                        ' Control and broadcast listeners are rebuilt under the same settings
                        ' conditions as at startup.
                        _SvrCtrlListenerChannel2 = New KsSvrTcpListener_R02(cSERVERLISTENER, IPAddress.Parse(_Settings.SvrCtrlLocalIP),
                                     _Settings.SvrCtrlLocalPort, _Settings.ServerThreadLogFileName, _SvrLogWrp)
                        'Has server an Control broadcast channel at all?
                        LoopPosition = 16
                        If _Settings.ConnParamsSvrCtrl.DexOnlyConnWithBroadCast Then
                          'Reread server control broadcast listener
                          LoopPosition = 17
                          _SvrCtrlListenerBroadCast2 = New KsSvrTcpListener_R02(cSERVERBRDCSTLISTENER, IPAddress.Parse(_Settings.SvrBrdCstLocalIP),
                                 _Settings.SvrBrdCstLocalPort, _Settings.ServerThreadLogFileName, _SvrBrdCstLogWrp)
                        End If
                      End If

                      ' Records when the listeners were last rebuilt after an overload.
                      ConnNETSTAT = Now

                    Catch ex As Exception
                      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - LISTENER RESTART-EXCEPTION -> " + ex.Message)
                    End Try
                  End If
              End If
              ' Restarts the 5-second check interval after every successful count.
              ConnNETSTAT_Force = Now
            End If

          End If


          'Must we empty s special think?
          If Now.Subtract(ConnNETSTAT).TotalMinutes > 60 And Not (ConnStatNetStat.TotalConnectionTrigger Or ConnStatNetStat.TimeWaitConnectionTrigger) Then
          End If

          'Here we do our Work
          'Exit on occurence of pastexception, on default
          If Not _LoopWorker.LoopFunction Then
            ' A False result from LoopFunction ends the loop only when ExitLoop is True; a
            ' reported exception is logged either way. A True result continues without looking at
            ' ExitLoop.
            If _LoopWorker.LastException IsNot Nothing Then
              If _LoopWorker.ExitLoop Then
                _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB LoopWorker-Excption. HAVE TO EXIT. Excption: " + _LoopWorker.LastException.Message)
                Exit While
              Else
                _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB LoopWorker-Excption. Excption: " + _LoopWorker.LastException.Message)
              End If
            Else
              If _LoopWorker.ExitLoop Then
                _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB LoopWorker gives order to exit loop")
                Exit While
              End If
            End If
          End If

          'If we haven't stopped so far because of looptime, we must check
          If _Settings.ServerLoopInterval > 0 Then
            ' With an interval of 0 or less the loop runs again at once, without sleeping.
            Me.ThreadSleep(_Settings.ServerLoopInterval)
          End If

        End While
      Catch ex As Exception
        ' Any unhandled error ends the loop and leads into the same cleanup as a normal stop; the
        ' logged position shows how far the pass got.
        _MainLogWrp.AddTraceEntryHTTP("ERROR IN MAJOR WORK LOOP!!!! ERROR-POS: " + LoopPosition.ToString + " ERROR: " + ex.Message)
      End Try

    End If

    ' Cleanup order: watchdog, listeners, broadcaster, connections, worker factory, outside wait,
    ' sub-loggers, and finally the main logger and settings, which the earlier steps still need.
    Try
      _MainLogWrp.AddTraceEntryHTTP(String.Concat(ControlChars.CrLf,
               ControlChars.CrLf,
               "----------------------------------------------------------------------------------",
               ControlChars.CrLf,
               "START CLEAN UP HTTP-SERVER ", GblValues.ServerVersHTTP, ControlChars.CrLf,
               "----------------------------------------------------------------------------------",
               ControlChars.CrLf, ControlChars.CrLf))

      'Stopping watchdog
      '########################
      If (LastWorkWatchdog IsNot Nothing) Then
        ' Stop and dispose errors are ignored so that cleanup continues.
        Try
          LastWorkWatchdog.Stop()
          LastWorkWatchdog.Dispose()
          LastWorkWatchdog = Nothing
        Catch Ex As Exception
        End Try
      End If

      ' Stopping the listeners first keeps NewClient from adding connections while the
      ' dictionaries below are being emptied.
      If _MainListenerMainChannel2 IsNot Nothing Then
        _MainListenerMainChannel2.Stop()
        _MainListenerMainChannel2.Dispose()
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Main-Control-Listener stopped")
      End If

      If _SvrCtrlListenerBroadCast2 IsNot Nothing Then
        _SvrCtrlListenerBroadCast2.Stop()
        _SvrCtrlListenerBroadCast2.Dispose()
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Server-Broadcast-Listener stopped")
      End If
      If _SvrCtrlListenerChannel2 IsNot Nothing Then
        _SvrCtrlListenerChannel2.Stop()
        _SvrCtrlListenerChannel2.Dispose()
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Server-Control-Listener stopped")
      End If

      ' Stopped after the control listeners are gone but while the control connections are still
      ' flagged only.
      If _ServerBroadCastEngine IsNot Nothing Then
        _ServerBroadCastEngine.StopWork()
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Server-Broadcaster stopped")
      End If

      'Stopfromloop
      ConnStopper = 0
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Beginn stopping HTTP-Connections")
      ' Under the lock, main connections are all flagged to stop, then disposed, then removed; the
      ' count logged afterwards is taken before clearing.
      If _MainConnDict.Count > 0 Then
        SyncLock _MainConnDict
          ConnStopper = _MainConnDict.Count
          For Each HttpConn As KsHttpConnection In _MainConnDict.Values
            HttpConn.StopWork = True
          Next
          For Each HttpConn As KsHttpConnection In _MainConnDict.Values
            HttpConn.Dispose()
          Next
          _MainConnDict.Clear()
        End SyncLock
      End If
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - " + ConnStopper.ToString + " HTTP-Connections stopped")

      ConnStopper = 0
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Beginn stopping Ctrl-Connections")
      ' Control connections are only flagged to stop; they are neither disposed nor removed from
      ' the dictionary here.
      If _SvrCtrlConnDict.Count > 0 Then
        SyncLock _SvrCtrlConnDict
          ConnStopper = _SvrCtrlConnDict.Count
          For Each CtrlConn As KsDexControlChannel In _SvrCtrlConnDict.Values
            CtrlConn.StopWork = True
          Next
        End SyncLock
      End If
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - " + ConnStopper.ToString + " Ctrl-Connections stopped")

      ConnStopper = 0
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Beginn stopping pending Ctrl-BrdCst-Connections")
      ' Pending broadcast connections are treated like control connections: flagged only.
      If _SvrBrdCstTmpDict.Count > 0 Then
        SyncLock _SvrBrdCstTmpDict
          ConnStopper = _SvrBrdCstTmpDict.Count
          For Each BrdCstConn As KsDexBroadCast In _SvrBrdCstTmpDict.Values
            BrdCstConn.StopWork = True
          Next
        End SyncLock
      End If
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - " + ConnStopper.ToString + " pending Ctrl-BrdCst-Connections stopped")

      'Dispose Worker-Factory
      If _MainConnWorkerFact IsNot Nothing Then
        Try
          ' Only factories that implement IDisposable are disposed; a dispose error is logged and
          ' cleanup continues.
          If TypeOf _MainConnWorkerFact Is IDisposable Then
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - WILL DISPOSE WORKERFACTORY")
            CType(_MainConnWorkerFact, IDisposable).Dispose()
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - WORKERFACTORY DISPOSED!")
          Else
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - WORKERFACTORY NOT TO DISPOSE")
          End If
        Catch Ex As Exception
          _MainLogWrp.AddTraceEntryHTTP(KsSvrHelpers.GetErrMsgToLine(Ex, "MAIN WORK SUB - DISPOSE WORKERFACTORY: "))
        End Try
      End If

      'We may wait on daler, if some plugins want to complete some work.
      '############################################
      WaitOnExtern = Now
      ' Same pattern as the startup wait, but limited to 20 seconds and always sleeping at least
      ' 200 ms.
      Do
        Me.ThreadSleep(200)
      Loop While _WaitForExtern And Now.Subtract(WaitOnExtern).TotalSeconds < 20

      If _WaitForExtern Then
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Stop - Wait more then 20 seconds for external tasks. Waiting abborded")
      Else
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Stop - Waited for external tasks " & Now.Subtract(WaitOnExtern).TotalSeconds.ToString("0.00") & " seconds")
      End If
      _WaitForExtern = False

      'Stopping sublogger
      'Stopping Broadcast-Logger
      '#########################
      If _Settings.SvrBrdCstLogger IsNot Nothing Then
        ' The sub-loggers are stopped with an argument of 2 before the main logger, so their stop
        ' messages can still go to the main log.
        _Settings.SvrBrdCstLogger.Stop(2)
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Server-Broadcast-Logger stopped")
      End If

      'Stopping Svr-Control-Logger
      'Svr-Control-Logger would be stopped with max 2 seconds delay,
      'so we ca do it only at the end, without waiting
      '################################
      If _Settings.SvrControlLogger IsNot Nothing Then
        _Settings.SvrControlLogger.Stop(2)
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Server-Control-Logger stopped")
      End If

    Catch ex As Exception
      _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Exception while cleanup " + Chr(34) + "Main Work Sub" + Chr(34) + ". Reason: " + ex.Message)
    Finally
      ' Runs even when cleanup threw. The main log wrapper and logger go last because everything
      ' before logs through them. Afterwards _Settings is Nothing, so Settings returns Nothing and
      ' settings-based GetSpecialObject keys fail with IsOk False.
      _MainListenerMainChannel = Nothing
      _SvrCtrlListenerChannel = Nothing
      _SvrCtrlListenerBroadCast = Nothing
      Try
        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - End Of Work!")
        _MainLogWrp.Dispose()
        _Settings.MainLogger.Stop(2)
        _Settings.Dispose()
        _Settings = Nothing
      Catch ex As Exception
      End Try
      ' Cleared last, which makes the factory and loop-worker properties usable again for a later
      ' start.
      _IsWorking = False
    End Try

  End Sub

#Region " Start-OK"

  ''' <summary>
  ''' Exceptions are logged only while the server is not stopping; a failure while logging is itself
  ''' logged once more.
  ''' </summary>
  Private Sub _MainListenerMainChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _MainListenerMainChannel.CatchedException, _MainListenerMainChannel2.CatchedException

    If Not _StopWork Then
      Try
        _MainLogWrp.AddTraceEntryHTTP("Main Listener fires Exception-Event: " +
                  e.Exception.Message)
      Catch ex As Exception
        _MainLogWrp.AddTraceEntryHTTP("Main Listener fires Exception-Event that courses exception: " +
                  ex.Message)
      End Try
    End If

  End Sub

  ''' <summary>
  ''' Builds one HTTP connection per accepted client. It picks a worker, equips it, decides the
  ''' over-limit flag and certificate, and starts a KsHttpConnection that gets the shared main
  ''' dictionary. It then waits briefly for the entry to appear and, when ReturnCode is still 0,
  ''' sweeps finished or expired connections out of the dictionary.
  ''' </summary>
  Private Sub _MainListenerMainChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _MainListenerMainChannel.NewClient, _MainListenerMainChannel2.NewClient
    Dim DeleteCrash As Integer
    Dim DeleteCount As Integer

    Try
      'RemoteIP already exists in dictionary, then something in it is wrong.
      If _MainConnDict.ContainsKey(e.ClientIP) Then
        e.ReturnCode = 111
      End If

      Dim ResultWorker As Boolean
      Dim TmpLogStart As String = String.Empty
      Try
        ' A log prefix of remote and local endpoints; reading them can throw on a socket that is
        ' already closed, so a fixed text is used instead.
        TmpLogStart = String.Concat("[",
              e.NewClient.Client.RemoteEndPoint.ToString,
              " -> ",
              e.NewClient.Client.LocalEndPoint.ToString, "] ")
      Catch ex As Exception
        TmpLogStart = "[Not available] "
      End Try

      Dim TmpLogger As IKsHttpLogger = _Settings.MainLogger
      Dim TmpWorker As IKsHttpWorker = Nothing

      'Can someone else give me a worker-instance or must we take our own work?
      If _MainConnWorkerFact IsNot Nothing Then
        Dim TmpErrFlag As Boolean = False
        If _MainConnDict Is Nothing Then
          _MainConnWorkerFact.CrntConnCount = -1
        Else
          _MainConnWorkerFact.CrntConnCount = _MainConnDict.Count
        End If

        TmpWorker = _MainConnWorkerFact.CreateWorker(TmpErrFlag)
        If Not TmpErrFlag Then _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, Chr(34), "MainChannelListener_NewClient", Chr(34),
                                      ": Error while create worker form external factory"))
      Else
        TmpWorker = _Settings.GetNewWorkerObj
      End If

      If TmpWorker Is Nothing Then
        TmpWorker = _Settings.GetNewWorkerFromFactory("", ResultWorker)
        If Not ResultWorker Then _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, Chr(34), "MainChannelListener_NewClient", Chr(34),
                                      ": Error in GetWorkerFromFactory"))
      End If

      ' Without a worker the client is not wrapped at all, and the method ends before the sweep.
      If TmpWorker Is Nothing Then _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, Chr(34), "MainChannelListener_NewClient", Chr(34),
                                    ": No worker created")) : Exit Sub

      ' In DEX-2 mode, any worker of another type is replaced by a new standard DEX-2 worker,
      ' after a log entry naming the rejected type.
      If _IsDex2OverHTTP Then
        If Not TypeOf TmpWorker Is KsHttpDex2SvrCltStdWorker Then
          _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, Chr(34), "MainChannelListener_NewClient", Chr(34),
                                      ": DEX-2-Worker required, [", TmpWorker.GetType.Name, "] received. Set NEW STANDARD DEX2 - WORKER"))
          TmpWorker = New KsHttpDex2SvrCltStdWorker
        End If
      End If

      ' Each worker gets the user list reference current at this moment and its own clone of the
      ' host table, so changes made by one worker stay out of the shared _Hosts.
      With TmpWorker
        .Settings = _Settings
        .UserAdminObj = _Settings.GetUserDataAdminObj
        .UserList = _Users
        .HostDict = _Hosts.MyClone
        .WebBaseDir = _Settings.WebBaseDirectory
      End With

      ' A maximum of 0 or less means no limit. Example: with a maximum of 100 and 100 connections
      ' stored, the flag is True. The connection receives the flag; it is still created and
      ' started.
      Dim TooMuchConns As Boolean = ((_Settings.MaxWorkConnections > 0) And _MainConnDict.Count >= _Settings.MaxWorkConnections)
      Dim TmpX509Cert As X509Certificate2 = Nothing
      ' Reads the certificate up to three times, sleeping 5 ms after each try. A success on the
      ' first try leaves RndWait at 2; a later success adds a warning; three failures log a
      ' problem and the connection starts with no certificate.
      If _Settings.MainUseSSL Then
        Dim RndWait As Integer
        RndWait = 3
        Do
          Try
            RndWait -= 1
            TmpX509Cert = _Settings.ConnSvrMainX509
            Thread.Sleep(5)
          Catch ex As Exception
            _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, "EXCEPTION on ", Chr(34), "MainChannelListener_NewClient", Chr(34), " get Cert: ", MakeExceptTree(ex)))
          End Try
        Loop Until RndWait = 0 Or TmpX509Cert IsNot Nothing
        If TmpX509Cert Is Nothing Then
          _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, "PROBLEM!!! on ", Chr(34), "MainChannelListener_NewClient", Chr(34), " get Cert: ",
                       "Can't get certificate"))
        End If
        If RndWait < 2 Then
          _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, "WARNING on ", Chr(34), "MainChannelListener_NewClient", Chr(34), " get Cert: ",
                       "More than one try needed"))
        End If
      Else
        ' Without SSL, a debug line is written for every client.
        _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, "DEBUG on ", Chr(34), "MainChannelListener_NewClient", Chr(34), " get Cert: ",
                     "No certificate needed"))
      End If

      Dim ConnInDict As String = String.Empty
      Try
        ' Both branches build the same connection; only when a logged-in user is required does the
        ' constructor also get the user list.
        If _Settings.ConnParamsMain.DexRequiresLoggedInUser Then
          Dim NewConn As KsHttpConnection = New KsHttpConnection(False, _Settings.ConnParamsMain,
                                     e.NewClient, _MainConnDict, TmpLogger,
                                     TmpWorker, _Settings.ServerThreadLogFileName,
                                     TooMuchConns, _Users, _Settings.SvrConnsUseStreaming,
                                     _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
          With NewConn
            .X509Cert = TmpX509Cert
            .UseSSL = _Settings.MainUseSSL
            .ConnCloseDelayTime = _Settings.ConnParamsMain.ConnCloseDelay
            .UseNewConnCheck = _Settings.FileHandler.GetBoolEntry("MainChnl_UseNewConnCheck")

            ' The remote endpoint is kept as the dictionary key that the wait below looks for.
            ConnInDict = .RemAdressEP

            ' The counter is incremented before Start, so it includes connections that fail right
            ' after starting.
            _TotalValues.Main.NewConnection()
            .TotalValueHandler = _TotalValues.Main

            .Start(True)
          End With

        Else

          Dim NewConn As KsHttpConnection = New KsHttpConnection(False, _Settings.ConnParamsMain,
                                     e.NewClient, _MainConnDict, TmpLogger,
                                     TmpWorker, _Settings.ServerThreadLogFileName,
                                     TooMuchConns, _Settings.SvrConnsUseStreaming,
                                     _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
          With NewConn
            .X509Cert = TmpX509Cert
            .UseSSL = _Settings.MainUseSSL
            .ConnCloseDelayTime = _Settings.ConnParamsMain.ConnCloseDelay
            .UseNewConnCheck = _Settings.FileHandler.GetBoolEntry("MainChnl_UseNewConnCheck")

            ConnInDict = .RemAdressEP

            _TotalValues.Main.NewConnection()
            .TotalValueHandler = _TotalValues.Main
            If TmpWorker IsNot Nothing Then
              _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, "DEBUG on ", Chr(34), "MainChannelListener_NewClient", Chr(34),
                           " start connection with workertype [", TmpWorker.GetType.Name, "]"))
            Else
              _MainLogWrp.AddTraceEntryHTTP(String.Concat(TmpLogStart, "DEBUG on ", Chr(34), "MainChannelListener_NewClient", Chr(34),
                           " start connection with NO WORKER! PROBLEM!!!"))
            End If

            .Start(True)
          End With
        End If
      Catch ex As Exception
        _MainLogWrp.AddTraceEntryHTTP("EXCEPTION on " + Chr(34) + "MainChannelListener_NewClient" + Chr(34) + ": " + ex.Message)
      End Try

      'Lets try, give it 100 ms
      If Not String.IsNullOrEmpty(ConnInDict) Then
        Try
          Dim LastAdd As Date = Now
          Do
            Thread.Sleep(1)
          Loop While (Not _MainConnDict.ContainsKey(ConnInDict)) And Now.Subtract(LastAdd).TotalMilliseconds <= 100 And (Not _StopWork)
        Catch ex As Exception
        End Try
      End If


    Catch Ex As Exception
      _MainLogWrp.AddTraceEntryHTTP("Outer excption on " + Chr(34) + "MainChannelListener_NewClient" + Chr(34) + ": " + Ex.Message)
    End Try

    '###################################################################
    If e.ReturnCode = 0 Then

      'Must we delete connections?
      DeleteCrash = 0
      DeleteCount = 0
      Try
        SyncLock _MainConnDict.Values
          ' Keys are collected first and removed after the loop, because removing entries while
          ' enumerating Values would break the For Each.
          Dim ConnToDel As New Collection
          For Each KsConn As KsHttpConnection In _MainConnDict.Values
            If (Not KsConn.Connected) Or
                KsConn.IsCompleted Or
                (Now <= KsConn.StoppedAt) Or
                ((Now.Subtract(KsConn.InitializedAt).TotalSeconds >
                _Settings.ConnParamsMain.GenMaxConnDuration) And
                Not (KsConn.RemAdressEP = e.ClientIP)) Then
              ' The found and deleted counts are logged together; they differ when an exception
              ' interrupts the removal.
              DeleteCrash += 1
              KsConn.Dispose()
              ConnToDel.Add(KsConn.RemAdressEP)
            End If
          Next
          For Each tStr As String In ConnToDel
            _MainConnDict.Remove(tStr)
            DeleteCount += 1
          Next
        End SyncLock
      Catch Ex As Exception
        _MainLogWrp.AddTraceEntryHTTP("Excption on " + Chr(34) + "MainChannelListener_NewClient" + Chr(34) + "-Delete-Loop: " + Ex.Message)
      End Try

      _MainLogWrp.AddTraceEntryHTTP(String.Concat(Chr(34), "MainChannelListener_NewClient", Chr(34), " -> Found to delete: ", DeleteCrash.ToString, ", deleted: ", DeleteCount.ToString))

    End If
  End Sub
#End Region

#Region " Controllchannel-Listener"

  ''' <summary>
  ''' Broadcast listener exceptions go to both the main log and the broadcast log, unless the server
  ''' is stopping.
  ''' </summary>
  Private Sub _SvrCtrlListenerBroadCast_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _SvrCtrlListenerBroadCast.CatchedException, _SvrCtrlListenerBroadCast2.CatchedException

    If Not _StopWork Then
      Try
        _MainLogWrp.AddTraceEntryHTTP("Server Broadcast Listener fires Exception-Event: " +
                  e.Exception.Message)
        _SvrBrdCstLogWrp.AddTraceEntryHTTP("Server Broadcast Listener fires Exception-Event: " +
                  e.Exception.Message)
      Catch ex As Exception
        _MainLogWrp.AddTraceEntryHTTP("Server Broadcast Listener fires Exception-Event that courses exception: " +
                  ex.Message)
      End Try
    End If

  End Sub

  ''' <summary>
  ''' Unlike the main handler, a duplicate client IP here sets 111 and returns before any object is
  ''' built. The new KsDexBroadCast gets no worker, registers through the pending dictionary, and is
  ''' also given the control connection dictionary.
  ''' </summary>
  Private Sub _SvrCtrlListenerBroadCast_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _SvrCtrlListenerBroadCast.NewClient, _SvrCtrlListenerBroadCast2.NewClient
    Dim Logger As IKsDexLogger
    Try

      'RemoteIP already exists in dictionary, then something in it is wrong.
      If _SvrBrdCstTmpDict.ContainsKey(e.ClientIP) Then
        e.ReturnCode = 111
        Exit Sub
      End If

      ' The broadcast logger is used when present; otherwise the control logger.
      If _Settings.SvrBrdCstLogger Is Nothing Then
        If _Settings.SvrControlLogger Is Nothing Then
          Logger = _Settings.SvrControlLogger
        Else
          Logger = _Settings.SvrControlLogger
        End If
      Else
        Logger = _Settings.SvrBrdCstLogger
      End If

      Try
        Dim NewControlChannel As New KsDexBroadCast(_Settings.ConnParamsSvrBrdCst,
                      e.NewClient, _SvrBrdCstTmpDict, Logger,
                      Nothing, _Settings.ServerThreadLogFileName, _Settings.SvrConnsUseStreaming,
                      _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
        With NewControlChannel
          .ConnectionDict = _SvrCtrlConnDict
          ' The broadcast channel takes its own certificate from the settings and counts toward
          ' the SvrCtrlBrdCst totals before it starts.
          .X509Cert = _Settings.ConnSvrSvrBrdCstX509
          _TotalValues.SvrCtrlBrdCst.NewConnection()
          .TotalValueHandler = _TotalValues.SvrCtrlBrdCst
          .Start(True)
        End With
      Catch ex As Exception
        _MainLogWrp.AddTraceEntryHTTP("Excption on " + Chr(34) + "Server-MainListenerBroadCast_NewClient" + Chr(34) + ": " + ex.Message)
      End Try

    Catch Ex As Exception
      _MainLogWrp.AddTraceEntryHTTP("Outer excption on " + Chr(34) + "Server-MainListenerBroadCast_NewClient" + Chr(34) + ": " + Ex.Message)
    End Try

  End Sub


  Private Sub _SvrCtrlListenerChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _SvrCtrlListenerChannel.CatchedException, _SvrCtrlListenerChannel2.CatchedException

  End Sub

  ''' <summary>
  ''' Builds one DEX control channel per client: the duplicate IP check, the worker chain (external
  ''' factory, then settings worker, then settings factory), worker setup, the over-limit flag, then
  ''' a KsDexControlChannel with or without the user list.
  ''' </summary>
  Private Sub _SvrCtrlListenerChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _SvrCtrlListenerChannel.NewClient, _SvrCtrlListenerChannel2.NewClient
    Dim ResultWorker As Boolean
    Dim Logger As IKsDexLogger
    Dim TmpWorker As IKsDexWorker

    Try
      'RemoteIP already exists in dictionary, then something in it is wrong.
      If _SvrCtrlConnDict.ContainsKey(e.ClientIP) Then
        e.ReturnCode = 111
        Exit Sub
      End If

      If _Settings.SvrControlLogger Is Nothing Then
        Logger = _Settings.SvrControlLogger
      Else
        Logger = _Settings.SvrControlLogger
      End If

      TmpWorker = Nothing

      'Can someone else give me a worker-instance or must we take our own work?
      If _ServerConnWorkerFact IsNot Nothing Then
        Dim TmpErrFlag As Boolean = False
        TmpWorker = _ServerConnWorkerFact.CreateWorker(TmpErrFlag)
        If Not TmpErrFlag Then _MainLogWrp.AddTraceEntryHTTP(Chr(34) + "ServerChannelListener_NewClient" + Chr(34) +
                     ": Error while create worker form external factory")
      Else
        TmpWorker = _Settings.GetNewSvrWorkerObj
      End If

      If TmpWorker Is Nothing Then
        TmpWorker = _Settings.GetNewSvrWrkFromFactory("", ResultWorker)
        If Not ResultWorker Then _MainLogWrp.AddTraceEntryHTTP(Chr(34) + "ServerChannelListener_NewClient" + Chr(34) +
                     ": Error in GetWorkerFromFactory")
      End If

      ' A missing worker is only logged; the channel below is still created with a Nothing worker.
      If TmpWorker Is Nothing Then
        _MainLogWrp.AddTraceEntryHTTP(Chr(34) + "ServerChannelListener_NewClient" + Chr(34) +
                   ": No worker created")
      Else
        With TmpWorker
          .UserAdminObj = _Settings.GetUserDataAdminObj
          .UserList = _Users
          .BroadCaster = _ServerBroadCastEngine
          ' Each object is handed over with the key GetSpecialObject uses for it. Keys that
          ' GetSpecialObject answers with Nothing pass Nothing, so the worker must accept missing
          ' entries.
          .SetAdditionalObjects(_Settings, "SvrHttpSetting")
          .SetAdditionalObjects(Me.GetSpecialObject("SvrChildList"), "SvrChildList")
          .SetAdditionalObjects(Me.GetSpecialObject("ConnCtrl"), "ConnCtrl")
          .SetAdditionalObjects(Me.GetSpecialObject("ConnMain"), "ConnMain")
          .SetAdditionalObjects(Me.GetSpecialObject("ConnPendCtrl"), "ConnPendCtrl")
          .SetAdditionalObjects(Me.GetSpecialObject("ConnPendMain"), "ConnPendMain")
          .SetAdditionalObjects(Me.GetSpecialObject("SvrCtrlLog"), "SvrCtrlLog")
          .SetAdditionalObjects(Me.GetSpecialObject("SvrBrdCstLog"), "SvrBrdCstLog")
          .SetAdditionalObjects(Me.GetSpecialObject("MainLog"), "MainLog")
          .SetAdditionalObjects(Me.GetSpecialObject("BrdCstLog"), "BrdCstLog")
          .SetAdditionalObjects(Me.GetSpecialObject("SvrSettObj"), "SvrSettObj")
          .SetAdditionalObjects(Me.GetSpecialObject("SvrUserAdmin"), "SvrUserAdmin")
          .SetAdditionalObjects(Me.GetSpecialObject("SvrUserList"), "SvrUserList")
        End With
      End If

      ' Same rule as the main channel: a maximum of 0 or less disables the limit, and the flag
      ' goes to the channel rather than refusing the client.
      Dim TooMuchConns As Boolean = ((_Settings.MaxControlConnection > 0) And
             _SvrCtrlConnDict.Count >= _Settings.MaxControlConnection)

      'Create new Channelobject
      Try
        ' The two branches differ only in whether the user list is passed to the constructor.
        If Settings.ConnParamsSvrCtrl.DexRequiresLoggedInUser Then
          Dim NewControlChannel As New KsDexControlChannel(_Settings.ConnParamsSvrCtrl,
                              e.NewClient, _SvrCtrlConnDict, Logger,
                              TmpWorker, _Settings.ServerThreadLogFileName,
                              TooMuchConns, _Users, _Settings.SvrConnsUseStreaming,
                              _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
          With NewControlChannel
            .X509Cert = _Settings.ConnSvrSvrCtrlX509
            _TotalValues.SvrCtrl.NewConnection()
            .TotalValueHandler = _TotalValues.SvrCtrl
            .Start(True)
          End With
        Else
          Dim NewControlChannel As New KsDexControlChannel(_Settings.ConnParamsSvrCtrl,
                              e.NewClient, _SvrCtrlConnDict, Logger,
                              TmpWorker, _Settings.ServerThreadLogFileName,
                              TooMuchConns, _Settings.SvrConnsUseStreaming,
                              _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)
          With NewControlChannel
            .X509Cert = _Settings.ConnSvrSvrCtrlX509
            _TotalValues.SvrCtrl.NewConnection()
            .TotalValueHandler = _TotalValues.SvrCtrl
            .Start(True)
          End With
        End If
      Catch ex As Exception
        _MainLogWrp.AddTraceEntryHTTP("Excption on " + Chr(34) + "ServerChannelListener_NewClient" + Chr(34) + ": " + ex.Message)
      End Try

    Catch Ex As Exception
      _MainLogWrp.AddTraceEntryHTTP("Outer excption on " + Chr(34) + "ServerChannelListener_NewClient" + Chr(34) + ": " + Ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Returns the user IDs of all given control channels, each prefixed with ";". Example: two
  ''' channels with users "a" and "b" give ";a;b". A Nothing dictionary, an empty one, or a count
  ''' that cannot be read gives "".
  ''' </summary>
  Private Function GetCurrentUserList(ByVal CnnDict As Dictionary(Of String, KsDexControlChannel)) As String
    Dim Result As String = String.Empty
    Dim CheckCount As Integer
    Dim ValStateSafe As Integer

    Try
      If CnnDict Is Nothing Then
        Result = String.Empty
      Else
        'Try to read the Listvalue and give it anyway
        '############################################
        'READ RemCtrlConnDict COUNT
        '#####################################
        CheckCount = 0
        ' Up to five attempts to read the count, 1 ms apart; -1 marks success and 0 means every
        ' attempt failed.
        ValStateSafe = 5 '5 tries
        Do
          Try
            CheckCount = CnnDict.Count
            ValStateSafe = -1
          Catch Ex As Exception
            ValStateSafe -= 1
            ThreadSleep(1)
          End Try
        Loop While ValStateSafe > 0

        If ValStateSafe = 0 Then
          Result = String.Empty
        Else
          If CheckCount = 0 Then
            Result = String.Empty
          Else
            'Lets read all connections and the envolved users...
            ValStateSafe = 10 '10 tries
            Do
              Try
                Dim TmpStr As New Text.StringBuilder
                SyncLock CnnDict
                  For Each CtrlConn As KsDexControlChannel In CnnDict.Values
                    TmpStr.Append(";" + CtrlConn.UserID)
                  Next
                End SyncLock
                Result = TmpStr.ToString
                ValStateSafe = -1
              Catch Ex As Exception
                ValStateSafe -= 1
                ThreadSleep(1)
              End Try
            Loop While ValStateSafe > 0

          End If
        End If
      End If
    Catch ex As Exception
      Result = String.Empty
    End Try
    Return Result
  End Function

#End Region

  ''' <summary>
  ''' Flattens an exception chain into one line as "[Type]-&gt;message // [InnerType]-&gt;message",
  ''' recursing through InnerException. An error while formatting any level gives an empty string
  ''' for that level.
  ''' </summary>
  Private Function MakeExceptTree(ByVal Excpt As Exception) As String
    Dim Result As String

    Try
      Result = "[" + Excpt.GetType.ToString + "]->" + KsSvrHelpers.ExceptMsgToLineFormat(Excpt.Message)
      If Excpt.InnerException IsNot Nothing Then Result += " // " + MakeExceptTree(Excpt.InnerException)
      Return Result
    Catch ex As Exception
      Return String.Empty
    End Try

  End Function

End Class
End Namespace
