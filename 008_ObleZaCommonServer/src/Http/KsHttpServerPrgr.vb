' Runs an HTTP server on the worker thread of its base wrapper. A StartServer overload loads a
' KsSvrHttpSvrConfig and starts the thread. DoWork then starts the worker factory, waits for
' external tasks and opens the main TCP listener. It loops until _StopWork is set, replacing the
' watchdog when it fails, recycling the listener on watchdog idle errors, and closing or reopening
' the listener as netstat load triggers fire and clear. Each accepted client raises NewClient,
' which starts a KsHttpConnPrgr and prunes finished entries from _MainConnDict. StopServer raises
' the stop flag, and DoWork's cleanup then stops the watchdog, listener, factory, connections and
' loggers in that order.
Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading
Imports System.Security.Cryptography.X509Certificates
Imports System.Runtime.InteropServices


Namespace Http
''' <summary>
''' Implements IKsSvrControl on top of the thread wrapper base. Each StartServer overload calls
''' MyBase.Start only after the settings have been read, and DoWork overrides the base class's work
''' routine.
''' </summary>
Public Class KsHttpServerPrgr : Inherits KsSvrThreadWrapperBase
   Implements IKsSvrControl


#Region "CLASS - Members ----------------------------------------------------------------------"

   ''' <summary>
   ''' The parameterless StartServer looks for this file name in the application's base directory.
   ''' </summary>
   Private Const cCNFFILENAME As String = "HttpSvrConfig.txt"
   Private Const cHOSTFILENAME As String = "HttpSvrHosts.txt"
   ''' <summary>
   ''' The Protocol property reports this value.
   ''' </summary>
   Private Const cSERVERPROT As String = "HTTP/1.1"

   ''' <summary>
   ''' This name is passed to every KsSvrTcpListener_R02 that DoWork creates for the main channel,
   ''' both at start and on each restart.
   ''' </summary>
   Private Const cUSERLISTENER As String = "Main Work Listener"
   Private Const cUSERBRDCSTLISTENER As String = "Main BroadCast Listener"
   Private Const cSERVERLISTENER As String = "Server Control Listener"
   Private Const cSERVERBRDCSTLISTENER As String = "Server BroadCast Listener"

   ''' <summary>
   ''' Set at construction and reset by every StartServer call, whether or not the start succeeds.
   ''' InitializedAt reports it.
   ''' </summary>
   Private _InitTime As Date = Now
   ''' <summary>
   ''' The DoWork main loop, its pause loops and the NewClient registration wait all poll this flag.
   ''' StopServer sets it, and each StartServer clears it just before MyBase.Start.
   ''' </summary>
   Private _StopWork As Boolean = False

   ''' <summary>
   ''' NewClient hands this object to every connection worker it creates.
   ''' </summary>
   Protected _UserData As KsHttpUserCtrl = Nothing
   Protected _ServerID As String = String.Empty
   ''' <summary>
   ''' NewClient counts every new connection in its Main part. GetSpecialObject("SvrTotalValues")
   ''' returns MyClone of it rather than the field itself.
   ''' </summary>
   Protected _TotalValues As New KsTcpTotalValuesHandler()

   ''' <summary>
   ''' While this is True, DoWork waits up to 60 s after the factory starts and up to 20 s during
   ''' shutdown. It resets the flag to False after each wait, so a timed-out wait does not carry
   ''' over.
   ''' </summary>
   Protected _WaitForExtern As Boolean

   ''' <summary>
   ''' Keyed by the remote address string. NewClient passes the dictionary to each worker's
   ''' constructor and then waits briefly for the worker's key to appear. It rejects clients whose
   ''' ClientIP is already a key and prunes finished entries. DoWork's cleanup disposes and clears
   ''' all entries.
   ''' </summary>
   Protected _MainConnDict As New Dictionary(Of String, KsHttpConnPrgr)

   ''' <summary>
   ''' Both listener fields share the two event handlers below through their Handles clauses. Only
   ''' _MainListenerMainChannel2 is ever assigned a listener in this class.
   ''' </summary>
   Private WithEvents _MainListenerMainChannel As KsSvrTcpListener
   Private WithEvents _MainListenerMainChannel2 As KsSvrTcpListener_R02

   ''' <summary>
   ''' Must be set before DoWork runs. If it is Nothing, the start sequence throws, the main loop is
   ''' skipped and cleanup runs at once.
   ''' </summary>
   Protected _MainConnWorkerFact As IKsHttpWorkerPrgrFactory

   Protected _MainTaskHandler As KsProgressHandler

   ''' <summary>
   ''' Assigned by StartServer and set to Nothing in DoWork's Finally block. Members that read it
   ''' after the server stops, such as GetSpecialObject, depend on that.
   ''' </summary>
   Protected _Settings As KsSvrHttpSvrConfig
   Protected _MainLogWrp As KsTcpSvrCommLogWrapper
   Protected _SvrLogWrp As KsTcpSvrCommLogWrapper

   Protected _Hosts As New KsHttpHosts
   Protected _X509Cert As X509Certificate2 = Nothing

   ''' <summary>
   ''' True from the start of DoWork until the very end of its Finally block. It gates access to
   ''' MainConnWorkerFactory.
   ''' </summary>
   Private _IsWorking As Boolean = False

   Public Event ServerInfoMessage As KsSvrInfoMessageEventHandler Implements IKsSvrControl.ServerInfoMessage

#End Region '/CLASS - Members ---------------------------------------------------------------------------


#Region "ClassInit"

   Public Sub New()
      MyBase.New("Ks-HttpServer", "")
   End Sub

   Public Sub New(ByVal ThreadName As String)
      MyBase.New(ThreadName, "")
   End Sub

   Public Sub New(ByVal ThreadName As String, ByVal ThreadLogFileName As String)
      MyBase.New(ThreadName, ThreadLogFileName)
   End Sub

#End Region '/ClassInit---------------------------------------------------------------------------------------


#Region "ClassMisc-Properties"

   ''' <summary>
   ''' While the server is working, the getter returns Nothing and the setter silently ignores the
   ''' value. This keeps the factory from being swapped after DoWork has configured it.
   ''' </summary>
   Property MainConnWorkerFactory As IKsHttpWorkerPrgrFactory
      Get
         If _IsWorking = False Then Return _MainConnWorkerFact

         Return Nothing
      End Get
      Set(ByVal value As IKsHttpWorkerPrgrFactory)
         If _IsWorking = False Then _MainConnWorkerFact = value
      End Set
   End Property

   ReadOnly Property Settings As KsSvrHttpSvrConfig
      Get
         Return _Settings
      End Get
   End Property

   ReadOnly Property IsWorking() As Boolean
      Get
         Return _IsWorking
      End Get
   End Property

   ''' <summary>
   ''' Lets an outside component hold DoWork's start and stop sequences until it clears this flag or
   ''' the timeout expires.
   ''' </summary>
   Public Property WaitForExternProcess() As Boolean
      Get
         Return _WaitForExtern
      End Get
      Set(ByVal Value As Boolean)
         _WaitForExtern = Value
      End Set
   End Property

   Property MainTaskHandler() As KsProgressHandler
      Get
         Return _MainTaskHandler
      End Get
      Set(ByVal Value As KsProgressHandler)
         _MainTaskHandler = Value
      End Set
   End Property

#End Region '/ClassMisc-Properties ----------------------------------------------------------------------


#Region "Standard Server Interface"

   ''' <summary>
   ''' Delegates to the ByRef overload and discards the IsOk result.
   ''' </summary>
   Public Function GetSpecialObject(ByVal ObjId As String) As Object Implements IKsSvrControl.GetSpecialObject
      Return GetSpecialObject(ObjId, False)
   End Function

   ''' <summary>
   ''' The lookup ignores case because both ObjId and every label are lowercased, so "connmain" and
   ''' "ConnMain" match alike. Some known ids still return Nothing with IsOk True. Unknown ids
   ''' return Nothing with IsOk False. Any exception, for example a Nothing ObjId or a
   ''' settings-based id after _Settings has been cleared, also gives Nothing with IsOk False.
   ''' </summary>
   Public Function GetSpecialObject(ByVal ObjId As String, ByRef IsOk As Boolean) As Object Implements IKsSvrControl.GetSpecialObject
      Try
         IsOk = True

         Select Case ObjId.ToLower
            Case "SvrChildList".ToLower
               Return Nothing

            Case "ConnMain".ToLower
               ' Returns the live dictionary that the listener handlers and workers modify, not a
               ' snapshot.
               Return _MainConnDict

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

            Case "SvrCrntMainUsrLst".ToLower
               Return Nothing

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


   ''' <summary>
   ''' The count can include connections that are already finished, because entries are only pruned
   ''' when the next client arrives or at shutdown.
   ''' </summary>
   Public ReadOnly Property CurrentConnCount() As Integer Implements IKsSvrControl.CurrentConnCount
      Get
         Return _MainConnDict.Count
      End Get
   End Property

   ''' <summary>
   ''' The default implementation handles no control requests. Derived servers override it to answer
   ''' them.
   ''' </summary>
   Public Overridable Function HandleControlFunction1(ByVal Request As KsHttpRequest) As KsHttpResponse Implements IKsSvrControl.HandleControlFunction1
      Return Nothing
   End Function

   ''' <summary>
   ''' The default implementation reports failure through IsOk and returns Nothing.
   ''' </summary>
   Public Overridable Function HandleControlFunction2(ByVal InData As Object, ByRef IsOk As Boolean) As Object Implements IKsSvrControl.HandleControlFunction2
      IsOk = False
      Return Nothing
   End Function

   ReadOnly Property InitializedAt As Date Implements IKsSvrControl.InitializedAt
      Get
         Return _InitTime
      End Get
   End Property

   Property ServerID() As String Implements IKsSvrControl.ServerID
      Get
         Return _ServerID
      End Get
      Set(ByVal Value As String)
         ' Concatenating with String.Empty turns a Nothing value into an empty string, so the
         ' getter never returns Nothing.
         _ServerID = String.Empty & Value
      End Set
   End Property

   Property UserData() As KsHttpUserCtrl
      Get
         Return _UserData
      End Get
      Set(ByVal Value As KsHttpUserCtrl)
         _UserData = Value
      End Set
   End Property

   ''' <summary>
   ''' Returns True whatever MyBase.Stop does. It does not set _StopWork, so DoWork's loop is not
   ''' asked to end here.
   ''' </summary>
   Public Function KillServer() As Boolean Implements IKsSvrControl.KillServer
      MyBase.Stop()
      KillServer = True
   End Function

   ReadOnly Property Protocol As String Implements IKsSvrControl.Protocol
      Get
         Return cSERVERPROT
      End Get
   End Property

   ReadOnly Property ServerType As String Implements IKsSvrControl.ServerType
      Get
         Return String.Empty
      End Get
   End Property

   ''' <summary>
   ''' Accepts an already built config object. Only this overload copies the config's thread log
   ''' file name to the base class before starting.
   ''' </summary>
   Public Function StartServer(ByVal ConfigFileObj As Object) As Boolean Implements IKsSvrControl.StartServer
      Try
         StartServer = True
         _InitTime = Now

         If ConfigFileObj Is Nothing Then
            StartServer = False
            Exit Function
         End If

         ' Only a KsSvrHttpSvrConfig is accepted. The thread starts only if ReadData succeeds; any
         ' other type, or Nothing, returns False without starting.
         If TypeOf ConfigFileObj Is KsSvrHttpSvrConfig Then
            _Settings = ConfigFileObj
            ' When ReadData fails, the thread is not started and False is returned. _Settings
            ' still holds the object that was passed in.
            If _Settings.ReadData() Then
               MyBase.ThreadLogFileName = _Settings.ServerThreadLogFileName

               _StopWork = False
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
   ''' Builds the config from the given path. A failed ReadData or any exception returns False
   ''' without starting the thread.
   ''' </summary>
   Public Function StartServer(ByVal ConfigFile As String) As Boolean Implements IKsSvrControl.StartServer
      Try
         _InitTime = Now
         _Settings = New KsSvrHttpSvrConfig(ConfigFile)

         StartServer = _Settings.ReadData()

         If StartServer Then
            _StopWork = False
            MyBase.Start(_Settings.ServerIsBackgroundWork)
         End If

      Catch ex As Exception
         StartServer = False
      End Try
   End Function


   ''' <summary>
   ''' Uses the fixed config file next to the application. A missing file returns False before any
   ''' config object is created.
   ''' </summary>
   Public Function StartServer() As Boolean Implements IKsSvrControl.StartServer
      Try
         StartServer = True
         _InitTime = Now

         Dim ConfigFile As String = AppDomain.CurrentDomain.BaseDirectory & cCNFFILENAME
         Dim CFFleInfo As New FileInfo(ConfigFile)
         If CFFleInfo.Exists Then
            _Settings = New KsSvrHttpSvrConfig(ConfigFile)
            StartServer = _Settings.ReadData()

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
   ''' Picks the wait time from MaxStopTime, falling back to ServerShutDownTime, or to 15 s when
   ''' there are no settings. For example, 0 with a ServerShutDownTime of 30 waits up to 30 s, 10
   ''' waits up to 10 s, and -10 only raises the flag. The return value is the base thread's
   ''' IsCompleted at the moment the method returns.
   ''' </summary>
   Public Overloads Function StopServer(ByVal MaxStopTime As Integer) As Boolean Implements IKsSvrControl.StopServer
      Dim StoppWaitTime As Integer = 15
      If Not _Settings Is Nothing Then StoppWaitTime = _Settings.ServerShutDownTime

      If Not MaxStopTime = 0 Then StoppWaitTime = Math.Abs(MaxStopTime)

      ' DoWork's main loop and its wait loops poll this flag. StartServer clears it again.
      _StopWork = True

      ' A negative MaxStopTime only raises the stop flag and returns at once. Zero or positive
      ' blocks until the base thread reports completion or StoppWaitTime seconds have passed.
      If MaxStopTime >= 0 Then
         Dim BegOfStop As Date = Now
         Do Until MyBase.IsCompleted Or Now.Subtract(BegOfStop).TotalSeconds > StoppWaitTime
         Loop
      End If
      StopServer = MyBase.IsCompleted
   End Function

#End Region


#Region "MAIN WORK SUB"

   ''' <summary>
   ''' Runs on the server thread. The start sequence comes first, then the watchdog starts, then the
   ''' supervision loop runs while initialisation succeeded, and a cleanup that always ends in the
   ''' Finally block. Connections are not accepted here but in the listener's NewClient event.
   ''' </summary>
   Protected Overrides Sub DoWork()
      Dim i_IsInit As Boolean = True

      Dim _ConWatchDoc As KsConnWatchDoc = Nothing

      ' Passed as the count argument to every watchdog Start call in this method.
      Dim i_WDStartCount As Integer = 60

      ' The sleep time for watchdog restarts inside the loop. The first Start call passes the same
      ' 5000 as a literal.
      Dim i_WatchDocSleepTime As Integer = 5000


      Try
         _IsWorking = True

         _MainLogWrp = New KsTcpSvrCommLogWrapper(_Settings.MainLogger)
         _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - started")
         _MainLogWrp.AddTraceEntryHTTP(vbNewLine & vbNewLine & _
                                    "----------------------------------------------------------------------------------" & vbNewLine & _
                                    "INITIALIZE HTTP-PRGR-SERVER " & GblValues.ServerVersHTTP & vbNewLine & _
                                    "----------------------------------------------------------------------------------" & vbNewLine & vbNewLine)

         _MainLogWrp.AddTraceEntryHTTP("Initialize main watchdog (wuff wuff)")
         _ConWatchDoc = New KsConnWatchDoc(_MainLogWrp)

         _SvrLogWrp = New KsTcpSvrCommLogWrapper(_Settings.SvrControlLogger)


         '          *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *** 
         '          *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *** 
         '          *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *********** WORKER START *** 
         If _MainConnWorkerFact Is Nothing Then
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Start - No Workerfactory! Can't start working. Abort server!")
            Throw New System.InvalidOperationException("No workerfactory")
         End If

         ' Hands the factory the logger, task handler, a fixed limit of 100 workers and the
         ' settings before starting it.
         With _MainConnWorkerFact

            .Logger = _MainLogWrp

            .MainTaskHandler = _MainTaskHandler

            .MaxWorkerAllowed = 100
            .Settings = _Settings

            ' A factory that is already running is reused without a restart. If StartFactory
            ' returns False, the sequence goes on without waiting or throwing.
            If Not .ThreadIsRunning Then
               If .StartFactory(True) Then
                  Dim BgnOfFactoryWait As Date = Now
                  ' Polls every 200 ms. After 30 s without ThreadIsRunning, it throws so that the
                  ' main loop is skipped.
                  Do
                     ThreadSleep(200)
                  Loop Until (.ThreadIsRunning) Or (Now.Subtract(BgnOfFactoryWait).TotalSeconds > 30)

                  If .ThreadIsRunning Then
                     _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Start - Waited for external tasks " & Now.Subtract(BgnOfFactoryWait).TotalSeconds.ToString("0.00") & " seconds")
                  Else
                     _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Start - Wait more then 30 seconds for workerfactory-start. Waiting aborted. Stop Server")
                     Throw New System.InvalidOperationException("Workerfactory not started within 30 seconds")
                  End If
               End If
            End If
         End With

         ' The Do…Loop While form always sleeps at least one 200 ms round, even when
         ' _WaitForExtern is already False.
         Dim i_BegOfExtWait As Date = Now
         Do
            ThreadSleep(200)
         Loop While _WaitForExtern And (Now.Subtract(i_BegOfExtWait).TotalSeconds < 60)

         If _WaitForExtern Then
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Start - Wait more then 60 seconds for external tasks. Waiting abborded")
         Else
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Start - Waited for external tasks " & Now.Subtract(i_BegOfExtWait).TotalSeconds.ToString("0.00") & " seconds")
         End If

         _WaitForExtern = False


         '          -------------------------------------------------
         '          Start Main Listener
         '          -------------------------------------------------
         _MainListenerMainChannel2 = New KsSvrTcpListener_R02(cUSERLISTENER, IPAddress.Parse(_Settings.MainLocalIP), _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)

      Catch ex As Exception
         ' Any failure in the start sequence, including listener creation, is only logged. The
         ' watchdog start and the full cleanup still run, but the main loop does not.
         _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Exception in startsequenz: " & ex.Message)

         i_IsInit = False
      End Try
      '                --- START Watchdog
      _MainLogWrp.AddTraceEntryHTTP("Start watchdog")
      ' When Start fails, the watchdog is disposed and set to Nothing. The loop then skips
      ' watchdog handling until the netstat overload recovery creates a new one.
      If _ConWatchDoc.Start(_Settings.MainLocalIP, _Settings.MainLocalPort, _Settings.MainUseSSL, i_WDStartCount, 5000, "{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
         _MainLogWrp.AddTraceEntryHTTP("Watchdog started")
      Else
         _MainLogWrp.AddTraceEntryHTTP("Watchdog NOT started")

         _ConWatchDoc.Dispose()
         _ConWatchDoc = Nothing

         _MainLogWrp.AddTraceEntryHTTP("Watchdog DISPOSED")
      End If


      '                --- END START Watchdog

      If i_IsInit Then
         ' Records how far each pass has got, so that the loop's exception log can report a
         ' position code.
         Dim i_WhereIsWork As Integer = 0

         Try
            Dim BgnOfWtchProc As Date = Now

            Dim BeginOfLoop As Date = Now

            ' The trigger levels come from the registry through ReadLevelsOfRegistry. A failure is
            ' logged, but the loop still starts with this instance.
            Dim _NetstatTrig As New KsTcpNetStat

            If Not _NetstatTrig.ReadLevelsOfRegistry Then
               If _NetstatTrig.LastExecptionAvailable Then
                  _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead failed: [" & _NetstatTrig.LastExecption.GetType.Name & "] -> " & _NetstatTrig.LastExecption.Message)
               Else
                  _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead failed")
               End If
            Else
               _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead OK")
            End If

            _MainLogWrp.AddTraceEntryHTTP(vbNewLine & vbNewLine & _
                                   "----------------------------------------------------------------------------------" & vbNewLine & _
                                   "START HTTP-SERVER (5) -> " & GblValues.ServerVersHTTP & vbNewLine & _
                                   "----------------------------------------------------------------------------------" & vbNewLine & vbNewLine)

            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - TCP-Total: " & _NetstatTrig.TotalConnLowerTriggerLevel.ToString & " / " & _NetstatTrig.TotalConnUpperTriggerLevel.ToString & _
                                         ", TCP-TIME-WAIT: " & _NetstatTrig.TimeWaitConnLowerTriggerLevel.ToString & " / " & _NetstatTrig.TimeWaitConnUpperTriggerLevel.ToString)

            ' Each pass does three things: it supervises the watchdog, checks netstat load every 5
            ' s or more, and sleeps ServerLoopInterval.
            Do Until _StopWork
               i_WhereIsWork = 1
               i_WhereIsWork = 4

               ' With no watchdog, this block does nothing. A watchdog whose WorkState is Stopped
               ' is replaced. Otherwise its WdState decides the action.
               If Not _ConWatchDoc Is Nothing Then
                  If Not _ConWatchDoc.WorkState = KsConnWatchDoc.WatchDocState.Stopped Then
                     Select Case _ConWatchDoc.WdState
                        ' A watchdog in the Error state is disposed and a new one is started. If
                        ' the new one fails to start or throws, _ConWatchDoc is left as Nothing.
                        Case KsConnWatchDoc.WatchDocState.Error
                           Try
                              _ConWatchDoc.Dispose()
                              _ConWatchDoc = Nothing
                           Catch ex As Exception
                           End Try

                           Try
                              _MainLogWrp.AddTraceEntryHTTP("ReStart watchdog after ERRORstate")

                              _ConWatchDoc = New KsConnWatchDoc(_MainLogWrp)
                              If _ConWatchDoc.Start(_Settings.MainLocalIP, _Settings.MainLocalPort, _Settings.MainUseSSL, i_WDStartCount, _
                                              i_WatchDocSleepTime, "{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
                                 _MainLogWrp.AddTraceEntryHTTP("Watchdog restarted after ERRORstate")
                              Else
                                 _MainLogWrp.AddTraceEntryHTTP("Watchdog NOT restarted after ERRORstate")

                                 _ConWatchDoc.Dispose()
                                 _ConWatchDoc = Nothing

                                 _MainLogWrp.AddTraceEntryHTTP("Watchdog DISPOSED after ERRORstate")
                              End If
                           Catch ex As Exception
                              If Not _ConWatchDoc Is Nothing Then
                                 Try
                                    _ConWatchDoc.Dispose()
                                 Catch exx As Exception

                                 End Try
                              End If

                              _ConWatchDoc = Nothing
                           End Try

                        ' On an idle error, the watchdog is marked IsBreaked and the listener is
                        ' stopped, disposed and set to Nothing. After a pause of up to 5 s, a new
                        ' listener is created. After another pause, the watchdog is reset and
                        ' unbroken. Both pauses end early once _StopWork is set. If creating the
                        ' listener throws, the field stays Nothing and the netstat branch
                        ' recreates it later.
                        Case KsConnWatchDoc.WatchDocState.IdleError
                           Try
                              _ConWatchDoc.IsBreaked = True

                              _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER WILL BE STOPPED FOR RESTART! (Pos: Idle-Error)")

                              _MainListenerMainChannel2.Stop()

                              Try
                                 _MainListenerMainChannel2.Dispose()
                              Catch ex As Exception
                                 _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER DISPOSE-EXCEPTION (Pos: Idle-Error)-> " & ex.Message)
                              End Try

                              _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER STOPPED, BEGIN RESTART! (Pos: Idle-Error)")

                              _MainListenerMainChannel2 = Nothing

                              Dim BgnOfStp2 As Date = Now
                              Do
                                 Thread.Sleep(10)
                              Loop Until (Now.Subtract(BgnOfStp2).TotalSeconds > 5) Or _StopWork

                              Try
                                 _MainListenerMainChannel2 = New KsSvrTcpListener_R02(cUSERLISTENER, IPAddress.Parse(_Settings.MainLocalIP), _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)
                                 _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER RESTARTED! (Pos: Idle-Error)")

                                 BgnOfStp2 = Now
                                 Do
                                    Thread.Sleep(10)
                                 Loop Until (Now.Subtract(BgnOfStp2).TotalSeconds > 5) Or _StopWork

                                 _ConWatchDoc.Reset(False)

                                 _ConWatchDoc.IsBreaked = False
                              Catch ex As Exception
                                 _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER RESTART-EXCEPTION (Pos: Idle-Error)-> " & ex.Message)
                              End Try

                           Catch ex As Exception
                              _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER STOP-EXCEPTION (Pos: Idle-Error)-> " & ex.Message)
                           End Try

                        ' The healthy idle states need no action.
                        Case KsConnWatchDoc.WatchDocState.IdleOK, KsConnWatchDoc.WatchDocState.IdleOkWrongData
                        Case Else
                     End Select
                  Else
                     ' A stopped watchdog is replaced in the same way as one in the Error state.
                     Try
                        _ConWatchDoc.Dispose()
                        _ConWatchDoc = Nothing
                     Catch ex As Exception
                     End Try
                     Try
                        _MainLogWrp.AddTraceEntryHTTP("ReStart watchdog")

                        _ConWatchDoc = New KsConnWatchDoc(_MainLogWrp)
                        If _ConWatchDoc.Start(_Settings.MainLocalIP, _Settings.MainLocalPort, _Settings.MainUseSSL, i_WDStartCount, _
                                        i_WatchDocSleepTime, "{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
                           _MainLogWrp.AddTraceEntryHTTP("Watchdog restarted")
                        Else
                           _MainLogWrp.AddTraceEntryHTTP("Watchdog NOT restarted")

                           _ConWatchDoc.Dispose()
                           _ConWatchDoc = Nothing

                           _MainLogWrp.AddTraceEntryHTTP("Watchdog DISPOSED")
                        End If
                     Catch ex As Exception
                        If Not _ConWatchDoc Is Nothing Then
                           Try
                              _ConWatchDoc.Dispose()
                           Catch exx As Exception

                           End Try
                        End If

                        _ConWatchDoc = Nothing
                     End Try
                  End If
               End If

               ' Netstat runs only when more than 5 s have passed since BeginOfLoop, and both
               ' outcomes reset it. With a ServerLoopInterval of 1000 ms, that is roughly one
               ' check every sixth pass.
               If Now.Subtract(BeginOfLoop).TotalSeconds > 5 Then
                  i_WhereIsWork = 5
                  ' A failed check replaces the KsTcpNetStat instance and rereads its registry
                  ' levels. No listener action is taken in that pass.
                  If Not _NetstatTrig.CheckNetStatTrigger Then
                     i_WhereIsWork = 6

                     If _NetstatTrig.LastExecptionAvailable Then
                        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Netstat-ConCount failed: [" & _NetstatTrig.LastExecption.GetType.Name & "] -> " & _NetstatTrig.LastExecption.Message)
                     Else
                        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Netstat-ConCount failed")
                     End If

                     _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Restart Netstat")
                     _NetstatTrig = New KsTcpNetStat

                     If Not _NetstatTrig.ReadLevelsOfRegistry Then
                        If _NetstatTrig.LastExecptionAvailable Then
                           _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead failed: [" & _NetstatTrig.LastExecption.GetType.Name & "] -> " & _NetstatTrig.LastExecption.Message)
                        Else
                           _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead failed")
                        End If
                     Else
                        _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Netstat-RegRead OK")
                     End If

                     BeginOfLoop = Now
                  Else
                     ' While either trigger is active, the listener is stopped and disposed but
                     ' kept in the field. Later passes see IsDisposed and skip this block, so the
                     ' listener is closed only once per overload.
                     If _NetstatTrig.TotalConnectionTrigger Or _NetstatTrig.TimeWaitConnectionTrigger Then
                        i_WhereIsWork = 7
                        If Not _MainListenerMainChannel2 Is Nothing AndAlso Not _MainListenerMainChannel2.IsDisposed Then
                           If Not _ConWatchDoc Is Nothing Then
                              _ConWatchDoc.IsOverLoadBreak = True
                           End If

                           ' Reports the current counters against the upper trigger levels, so
                           ' that the log shows which limit caused the stop.
                           Dim s_LastStr As String = vbNewLine & vbNewLine & _
                                                     "MAIN WORK SUB [Loop] - Must stop listener caused by Tcp-Load. TOTAL_COUNT: " & _NetstatTrig.TotalConnTrigCounter.ToString & " of " & _NetstatTrig.TotalConnUpperTriggerLevel.ToString & _
                                                     ", TIME_WAIT: " & _NetstatTrig.TimeWaitConnectionTriggerCounter.ToString & " of " & _NetstatTrig.TimeWaitConnUpperTriggerLevel.ToString & vbNewLine & vbNewLine

                           _MainLogWrp.AddTraceEntryHTTP(s_LastStr)

                           Try
                              If Not _MainListenerMainChannel2 Is Nothing Then
                                 _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Will stop Main-Control-Listener")
                                 i_WhereIsWork = 8
                                 _MainListenerMainChannel2.Stop()
                                 i_WhereIsWork = 9
                                 _MainListenerMainChannel2.Dispose()
                                 i_WhereIsWork = 10
                                 i_WhereIsWork = 1001
                                 _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - Main-Control-Listener stopped")

                                 i_WhereIsWork = 1002
                              End If
                           Catch ex As Exception
                              ' The position code tells whether Stop or Dispose threw.
                              _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - MAIN-LISTENER STOP-EXCEPTION (Pos: " & i_WhereIsWork.ToString & ")-> " & ex.Message)
                           End Try
                        End If
                     Else
                        i_WhereIsWork = 1400
                        ' Only a listener disposed by the overload branch, or lost by a failed
                        ' idle-error restart, is recreated here; a running listener is left alone
                        ' once the load triggers clear.
                        If _MainListenerMainChannel2 Is Nothing OrElse _MainListenerMainChannel2.IsDisposed Then
                              Dim s_LastStr As String = "MAIN WORK SUB [Loop] - Can restart Mainlistener after Tcp-Overload. TOTAL_COUNT: " & _NetstatTrig.TotalConnTrigCounter.ToString & " of " & _NetstatTrig.TotalConnUpperTriggerLevel.ToString & _
                                                        ", TIME_WAIT: " & _NetstatTrig.TimeWaitConnectionTriggerCounter.ToString & " of " & _NetstatTrig.TimeWaitConnUpperTriggerLevel.ToString & " -> Totaltrigger: " & _NetstatTrig.TotalConnectionTrigger.ToString & _
                                                        ", TIME-WAIT-Trigger: " & _NetstatTrig.TimeWaitConnectionTrigger.ToString

                              _MainLogWrp.AddTraceEntryHTTP(s_LastStr)
                              Try
                                 i_WhereIsWork = 14
                                 ' After an overload, or after a failed idle-error restart, this
                                 ' rebuilds the listener. The existing watchdog is reset, or a new
                                 ' one is started if there is none.
                                 _MainListenerMainChannel2 = New KsSvrTcpListener_R02(cUSERLISTENER, IPAddress.Parse(_Settings.MainLocalIP), _
                                                                                 _Settings.MainLocalPort, _Settings.ServerThreadLogFileName, _MainLogWrp)

                                 If Not _ConWatchDoc Is Nothing Then
                                    _ConWatchDoc.Reset(False)
                                 Else
                                    Try
                                       _MainLogWrp.AddTraceEntryHTTP("Start watchdog after NETSTAT-Overload")

                                       _ConWatchDoc = New KsConnWatchDoc(_MainLogWrp)
                                       If _ConWatchDoc.Start(_Settings.MainLocalIP, _Settings.MainLocalPort, _Settings.MainUseSSL, i_WDStartCount, _
                                                       i_WatchDocSleepTime, "{3240C20D-8A1D-4302-902A-ED4EE79E5218}") Then
                                          _MainLogWrp.AddTraceEntryHTTP("Watchdog started after NETSTAT-Overload")
                                       Else
                                          _MainLogWrp.AddTraceEntryHTTP("Watchdog NOT started after NETSTAT-Overload")

                                          _ConWatchDoc.Dispose()
                                          _ConWatchDoc = Nothing

                                          _MainLogWrp.AddTraceEntryHTTP("Watchdog DISPOSED after NETSTAT-Overload")
                                       End If
                                    Catch ex As Exception
                                       _MainLogWrp.AddTraceEntryHTTP("START-ERROR Watchdog after NETSTAT-Overload: " & MakeExceptTree(ex))
                                       If Not _ConWatchDoc Is Nothing Then
                                          Try
                                             _ConWatchDoc.Dispose()
                                          Catch exx As Exception
                                             _MainLogWrp.AddTraceEntryHTTP("DISPOSE-ERROR Watchdog after NETSTAT-Overload: " & MakeExceptTree(exx))
                                          End Try
                                       End If

                                       _ConWatchDoc = Nothing
                                    End Try
                                 End If

                                 BgnOfWtchProc = Now
                              Catch ex As Exception
                                 _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB [Loop] - LISTENER RESTART-EXCEPTION -> " & ex.Message)
                              End Try
                        End If
                     End If

                     BeginOfLoop = Now
                  End If
               End If

               ' A ServerLoopInterval of zero or less runs the loop without any pause between
               ' passes.
               If _Settings.ServerLoopInterval > 0 Then ThreadSleep(_Settings.ServerLoopInterval)

            Loop

         Catch ex As Exception
            ' An exception that escapes a pass ends the loop for good. Cleanup then runs as if a
            ' stop had been requested.
            _MainLogWrp.AddTraceEntryHTTP("ERROR IN MAJOR WORK LOOP!!!! ERROR-POS: " & i_WhereIsWork.ToString & " ERROR: " & ex.Message)
         End Try
      End If

      ' Cleanup stops the watchdog, listener and factory, then connections, the external wait and
      ' two loggers. An exception skips the remaining steps straight to the Finally block.
      Try

         If Not _ConWatchDoc Is Nothing Then
            Try
               _ConWatchDoc.Stop()
               _ConWatchDoc.Dispose()
               _ConWatchDoc = Nothing
            Catch ex As Exception
            End Try
         End If

         If Not _MainListenerMainChannel2 Is Nothing Then
            _MainListenerMainChannel2.Stop()
            _MainListenerMainChannel2.Dispose()
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Main-Control-Listener stopped")
         End If

         If Not _MainConnWorkerFact Is Nothing Then
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Will stop factory (total: " & _MainConnWorkerFact.WorkerCountCurrent.ToString & _
                                       ", bussy: " & _MainConnWorkerFact.WorkerCountBussy.ToString & _
                                       ", free: " & _MainConnWorkerFact.WorkerCountFree.ToString)
            ' Gives the factory 10000 as its stop argument before any connections are torn down.
            _MainConnWorkerFact.StopFactory(10000)
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Workerfactoy stopped")
         End If

         Dim i_mainvar As Integer = 0

         _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Beginn stopping HTTP-Connections")

         ' Under a lock on the dictionary, every connection is first flagged StopWork and then
         ' disposed in a second pass, and finally all entries are removed.
         If _MainConnDict.Count > 0 Then
            SyncLock _MainConnDict
               i_mainvar = _MainConnDict.Count
               For Each act_con In _MainConnDict.Values
                  act_con.StopWork = True
               Next

               For Each act_con In _MainConnDict.Values
                  act_con.Dispose()
               Next

               _MainConnDict.Clear()
            End SyncLock
         End If

         _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - " & i_mainvar.ToString & " HTTP-Connections stopped")

         ' Waits up to 20 s for an external component to clear _WaitForExtern, polling every 200
         ' ms.
         Dim BgnOfExtWait As Date = Now
         Do
            ThreadSleep(200)
         Loop While _WaitForExtern And (Now.Subtract(BgnOfExtWait).TotalSeconds < 20)

         If _WaitForExtern Then
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Stop - Wait more then 20 seconds for external tasks. Waiting abborded")
         Else
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Stop - Waited for external tasks " & Now.Subtract(BgnOfExtWait).TotalSeconds.ToString("0.00") & " seconds")
         End If

         _WaitForExtern = False

         ' The broadcast and control loggers belong to the settings object, so they are stopped
         ' here before _Settings is released.
         If Not _Settings.SvrBrdCstLogger Is Nothing Then
            _Settings.SvrBrdCstLogger.Stop(2)
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Server-Broadcast-Logger stopped")
         End If

         If Not _Settings.SvrControlLogger Is Nothing Then
            _Settings.SvrControlLogger.Stop(2)
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Server-Control-Logger stopped")
         End If
      Catch ex As Exception
         _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - Exception while cleanup ""Main Work Sub"". Reason: " & ex.Message)
      Finally
         ' The main logger is stopped after its last entry has been written. _Settings is then
         ' cleared, so StopServer falls back to 15 s and GetSpecialObject's settings ids report
         ' IsOk False.
         _MainListenerMainChannel = Nothing

         Try
            _MainLogWrp.AddTraceEntryHTTP("MAIN WORK SUB - End Of Work!")

            _Settings.MainLogger.Stop(2)
            _Settings = Nothing
         Catch ex As Exception

         End Try

         ' Cleared last, so that MainConnWorkerFactory becomes writable again only after all
         ' teardown is done.
         _IsWorking = False
      End Try
   End Sub

#End Region


#Region "MainListenerEventHandler"

   ''' <summary>
   ''' Exceptions raised by the listener after a stop request are not logged.
   ''' </summary>
   Private Sub _MainListenerMainChannel_CatchedException(ByVal Sender As Object, ByRef e As KsSvrCatchedExceptionEventArgs) Handles _MainListenerMainChannel.CatchedException, _MainListenerMainChannel2.CatchedException
      If Not _StopWork Then
         Try
            _MainLogWrp.AddTraceEntryHTTP("Main Listener fires Exception-Event: " & e.Exception.Message)
         Catch exx As Exception
            _MainLogWrp.AddTraceEntryHTTP("Main Listener fires Exception-Event that courses exception: " & exx.Message)
         End Try
      End If
   End Sub

   ''' <summary>
   ''' A client whose ClientIP is already a key is refused with ReturnCode 111. Otherwise a
   ''' KsHttpConnPrgr is built and started. In both cases, stale entries are pruned afterwards.
   ''' </summary>
   Private Sub _MainListenerMainChannel_NewClient(ByVal Sender As Object, ByRef e As KsSvrListenerEventArgs) Handles _MainListenerMainChannel.NewClient, _MainListenerMainChannel2.NewClient
      Try
         If _MainConnDict.ContainsKey(e.ClientIP) Then
            e.ReturnCode = 111
         Else
            Dim FullClientIP As String = String.Empty
            Try
               FullClientIP = "[" & e.NewClient.Client.RemoteEndPoint.ToString & " -> " & e.NewClient.Client.LocalEndPoint.ToString & "] "
            Catch ex As Exception
               FullClientIP = "[Not available] "
            End Try

            Dim MainLg As IKsHttpLogger = _Settings.MainLogger

            ' MaxWorkConnections of 0 or less disables the limit. With 50 and 50 entries, the flag
            ' is True and goes to the worker, which is still created.
            Dim bl_maxConOvLd As Boolean = _Settings.MaxWorkConnections > 0 And _MainConnDict.Count >= _Settings.MaxWorkConnections

            Dim MainX509Cert As X509Certificate2 = Nothing
            If _Settings.MainUseSSL Then
               ' Reads the certificate up to three times, sleeping 5 ms after each read and
               ' logging any exceptions. A first-read success leaves tryCount at 2 with no
               ' warning. Needing a second read leaves 1, which triggers the warning. Three
               ' failures leave 0 and log the problem, and the worker then gets Nothing.
               Dim tryCount As Integer = 3

               Do
                  Try
                     tryCount -= 1
                     MainX509Cert = _Settings.ConnSvrMainX509

                     Threading.Thread.Sleep(5)
                  Catch ex As Exception
                     _MainLogWrp.AddTraceEntryHTTP(FullClientIP & "EXCEPTION on ""MainChannelListener_NewClient"" get Cert: " & MakeExceptTree(ex))
                  End Try

               Loop Until tryCount = 0 Or Not MainX509Cert Is Nothing

               If MainX509Cert Is Nothing Then _MainLogWrp.AddTraceEntryHTTP(FullClientIP & "PROBLEM!!! on ""MainChannelListener_NewClient"" get Cert: Can't get certificate")
               If tryCount < 2 Then _MainLogWrp.AddTraceEntryHTTP(FullClientIP & "WARNING on ""MainChannelListener_NewClient"" get Cert: More than one try needed")
            Else
               _MainLogWrp.AddTraceEntryHTTP(FullClientIP & "DEBUG on ""MainChannelListener_NewClient"" get Cert: No certificate needed")
            End If

            Dim mainAdressEP As String = String.Empty

            Try
               ' The worker receives the shared dictionary, the main logger, the overload flag and
               ' the streaming settings along with the accepted TcpClient.
               Dim newMainConnWorker = New KsHttpConnPrgr(False, _Settings.ConnParamsMain, e.NewClient, _MainConnDict, _
                                                          MainLg, _MainTaskHandler, _Settings.ServerThreadLogFileName, bl_maxConOvLd, _
                                                          _Settings.SvrConnsUseStreaming, _Settings.SvrConnsStreamingDir, _Settings.SvrConnsStreamerReopen)

               newMainConnWorker.X509Cert = MainX509Cert

               newMainConnWorker.UseSSL = _Settings.MainUseSSL

               newMainConnWorker.ConnCloseDelayTime = _Settings.ConnParamsMain.ConnCloseDelay
               newMainConnWorker.UserData = _UserData

               ' Stays empty if construction or setup threw, which skips the registration wait
               ' below.
               mainAdressEP = newMainConnWorker.RemAdressEP

               _TotalValues.Main.NewConnection()
               newMainConnWorker.TotalValueHandler = _TotalValues.Main

               newMainConnWorker.Start(True)

            Catch ex As Exception
               _MainLogWrp.AddTraceEntryHTTP("EXCEPTION on ""MainChannelListener_NewClient"": " & ex.Message)
            End Try

            ' Gives the started worker up to 100 ms to appear in the dictionary under its address,
            ' polling every millisecond, so that the prune below sees it.
            If Not String.IsNullOrEmpty(mainAdressEP) Then
               Try
                  Dim BegOfWait As Date = Now
                  Do
                     Thread.Sleep(1)
                  Loop Until (_MainConnDict.ContainsKey(mainAdressEP)) Or (Now.Subtract(BegOfWait).TotalMilliseconds > 100) Or _StopWork
               Catch ex As Exception

               End Try
            End If
         End If

         Dim delCount As Integer = 0
         Dim realDelCounter As Integer = 0

         ' An entry is disposed and removed if it is not connected, is completed, has a StoppedAt
         ' that is not yet in the past, or is older than GenMaxConnDuration seconds. With 300 s, a
         ' 301 s old connection goes. The entry matching e.ClientIP is kept. Keys are collected
         ' first, because removing from a Dictionary during For Each throws.
         Try
            SyncLock _MainConnDict.Values
               Dim deleteListe As New Microsoft.VisualBasic.Collection

               For Each act_con As KsHttpConnPrgr In _MainConnDict.Values
                  If CBool(Not act_con.Connected Or act_con.IsCompleted Or (Now.CompareTo(act_con.StoppedAt) <= 0)) Or Now.Subtract(act_con.InitializedAt).TotalSeconds > _Settings.ConnParamsMain.GenMaxConnDuration Then
                     If Not act_con.RemAdressEP = e.ClientIP Then
                        delCount += 1
                        act_con.Dispose()
                        deleteListe.Add(act_con.RemAdressEP)
                     End If
                  End If
               Next
               For Each act As String In deleteListe
                  _MainConnDict.Remove(act)
                  realDelCounter += 1
               Next
            End SyncLock
         Catch ex As Exception
            _MainLogWrp.AddTraceEntryHTTP("Excption on ""MainChannelListener_NewClient""-Delete-Loop: " & ex.Message)
         End Try

         _MainLogWrp.AddTraceEntryHTTP("""MainChannelListener_NewClient"" -> Found to delete: " & delCount.ToString & ", deleted: " & realDelCounter.ToString)
      Catch ex As Exception
         _MainLogWrp.AddTraceEntryHTTP("Outer excption on ""MainChannelListener_NewClient"": " & ex.Message)
      End Try
   End Sub

   ''' <summary>
   ''' Formats an exception and its inner chain as "[Type]-&gt;message", joined by " // ". An
   ''' IOException wrapping a SocketException yields two segments. A level that fails to format
   ''' returns String.Empty for itself.
   ''' </summary>
   Private Function MakeExceptTree(ByVal Excpt As Exception) As String
      Try
         Dim str1 As String = "[" & Excpt.GetType.ToString & "]->" & KsSvrHelpers.ExceptMsgToLineFormat(Excpt.Message)

         If Not Excpt.InnerException Is Nothing Then
            str1 &= " // " & MakeExceptTree(Excpt.InnerException)
         End If

         Return str1
      Catch ex As Exception
         Return String.Empty
      End Try
   End Function

#End Region '/MainListenerEventHandler ---------------------------------------------------------------------------------

End Class
End Namespace
