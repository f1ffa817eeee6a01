' Loads a server configuration through a file handler and turns its entries into runtime objects:
' loggers for the main, server-control and server-broadcast channels, connection parameter sets,
' X.509 certificates, and assemblies from which worker, factory, broadcaster, loop and user-data
' objects are created on request. ReadData must run first; it fills the cached fields and, when
' auto-update is configured, starts a background thread that calls ReadData again whenever the
' settings file's write time changes. Many simple properties skip the cache and query the file
' handler's entries directly, so they follow the handler's most recent read. The Get functions
' catch their own exceptions and return Nothing instead of throwing. Dispose asks the background
' thread to stop and waits briefly for it.
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports ObleZa.Common.Server.DEX
Imports ObleZa.Common.Server.HTTP
Imports ObleZa.Common.Server.HTTPv2

''' <summary>
''' Holds both the parsed settings and the reload thread, so its fields are written by ReadData on
''' whichever thread calls it and read through the properties from any thread.
''' </summary>
Public Class KsSvrHttpSvrConfig
    Implements IDisposable


    ''' <summary>
    ''' Uses the file handler's parameterless constructor; nothing is read until ReadData is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _FileHandler = New KsSvrConfigFileHandler
    End Sub
    ''' <summary>
    ''' Passes the settings file path to the file handler; DoReadWork later checks the handler's
    ''' FilePathName for write-time changes.
    ''' </summary>
    Public Sub New(ByVal CnfFilePathName As String)
        MyBase.New()
        _FileHandler = New KsSvrConfigFileHandler(CnfFilePathName)
    End Sub

    ''' <summary>
    ''' True only after the last ReadData call ran through every section without an unhandled
    ''' exception; each call clears it first, so it is False while a read runs and after a failed
    ''' one.
    ''' </summary>
    Public ReadOnly Property DataLoaded() As Boolean
        Get
            Return _Loaded
        End Get
    End Property

    ''' <summary>
    ''' Source of every setting; created in the constructor and not reassigned in this class, so the
    ''' properties that query it directly always have a handler to call.
    ''' </summary>
    Private _FileHandler As KsSvrConfigFileHandler

    Private _SvrIsGateway As Boolean = False
    Private _Loaded As Boolean = False

    ''' <summary>
    ''' Certificates built in ReadData when the matching UseSSL entry is set; a channel with an
    ''' empty certificate-file entry is built from the main certificate's raw data, so _MainX509 is
    ''' loaded before the others.
    ''' </summary>
    Private _MainX509 As X509Certificate2 = Nothing
    Private _BrdCstX509 As X509Certificate2 = Nothing
    Private _SvrCtrlX509 As X509Certificate2 = Nothing
    Private _SvrBrdCstX509 As X509Certificate2 = Nothing

    ''' <summary>
    ''' Loggers are created on the first ReadData that needs them and then kept; later reads only
    ''' reassign their file names, formats, intervals and limits.
    ''' </summary>
    Private _MainLog As KsTcpSvrCommonLogger
    Private _BrdCstLog As KsTcpSvrCommonLogger
    Private _SvrCtrlLog As KsTcpSvrCommonLogger
    Private _SvrBrdCstLog As KsTcpSvrCommonLogger

    ''' <summary>
    ''' Assemblies loaded in ReadData from configured entries; the Get functions below create
    ''' instances from them by type name, so a Nothing here makes those functions fall back to a
    ''' standard object or return Nothing.
    ''' </summary>
    Private _WrkBrdCstAsm As Reflection.Assembly
    Private _SvrBrdCstAsm As Reflection.Assembly

    Private _SvrLoopAsm As Reflection.Assembly

    Private _UsrDataReaderAsm As Reflection.Assembly
    Private _UsrDataObjectAsm As Reflection.Assembly

    ''' <summary>
    ''' Streaming settings for server connections, copied from the file on each ReadData and exposed
    ''' unchanged except for the trailing backslash added by SvrConnsStreamingDir.
    ''' </summary>
    Private _SvrConns_UseStreaming As Boolean = False
    Private _SvrConns_StreamDir As String = String.Empty
    Private _SvrConns_StreamerReopen As Boolean = False

    ''' <summary>
    ''' Type name of the connection worker, taken from WorkerObject only when WorkerAssembly loads
    ''' successfully.
    ''' </summary>
    Private _WorkerObjName As String = String.Empty
    Private _WorkerAsm As Reflection.Assembly

    ''' <summary>
    ''' Factory object created in ReadData from the WorkerFactoryObj type name; the
    ''' GetNewWorkerFromFactory overloads delegate to it, and fall back to Nothing or the standard
    ''' worker when it is Nothing.
    ''' </summary>
    Private _WrkFactAsm As Reflection.Assembly
    Private _WrkFactObj As IKsHttpWorkerFactory

    ''' <summary>
    ''' Server-control worker type name, taken from SvrWrkObject only when SvrWrkAssembly loads.
    ''' </summary>
    Private _SvrWorkerObjName As String = String.Empty
    Private _SvrWorkerAsm As Reflection.Assembly

    Private _SvrWrkFactAsm As Reflection.Assembly
    Private _SvrWrkFactObj As IKsDexWorkerFactory

    ''' <summary>
    ''' Connection parameter sets filled field by field in ReadData and returned by the ConnParams
    ''' properties.
    ''' </summary>
    Private _MainConnParams As KsSvrConnParams
    Private _SvrCtrlConnParams As KsSvrConnParams
    Private _SvrBrdCstConnParams As KsSvrConnParams

    ''' <summary>
    ''' Part-data directory, read inside the main channel parameter block but kept in its own field.
    ''' </summary>
    Private _PartDataDir As String = String.Empty

    ''' <summary>
    ''' Background reload thread; DoReadWork sets it back to Nothing on exit, which is the signal
    ''' both ReadData and Dispose test.
    ''' </summary>
    Private _MyThread As Threading.Thread

    ''' <summary>
    ''' Set for the duration of ReadData; DoReadWork polls it to avoid starting a reload during a
    ''' read and waits up to 2 seconds for it to clear.
    ''' </summary>
    Private _ReadBussy As Boolean = False
    ''' <summary>
    ''' Reloaded from SettingAutoUpdate on every read; turning it off in the file ends the
    ''' DoReadWork loop after the reload that sees it.
    ''' </summary>
    Private _SettingAutoUpdte As Boolean = False
    ''' <summary>
    ''' Reload check interval in seconds, compared with elapsed TotalSeconds in DoReadWork; ReadData
    ''' replaces any value below 5 with 15.
    ''' </summary>
    Private _SettingUpdtInterv As Integer = 15
    ''' <summary>
    ''' Stop request for DoReadWork, set by Dispose and cleared by the thread as it exits.
    ''' </summary>
    Private _StopAutoUpdte As Boolean = False
    ''' <summary>
    ''' 1 January 1900 means no read has finished yet; ReadData overwrites it with the current time
    ''' after each attempt that got past the file handler.
    ''' </summary>
    Private _LastRead As DateTime = New DateTime(1900, 1, 1, 0, 0, 0)

    ''' <summary>
    ''' HTTP/2 worker and factory settings; when no assembly name is configured, ReadData points the
    ''' assembly fields at the executing assembly so type names are looked up in this library.
    ''' </summary>
    Private _Worker2ObjName As String = String.Empty
    Private _Worker2Asm As System.Reflection.Assembly
    Private _WrkFact2Asm As System.Reflection.Assembly
    Private _WrkFact2ObjName As String = String.Empty

    ''' <summary>
    ''' The Synchronized attribute locks on the instance for the whole call, so a second caller,
    ''' such as the reload thread, blocks until the first finishes instead of running alongside it.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)>
    Public Function ReadData() As Boolean
        ' Cleared first so DataLoaded reports False during the read and after any failure,
        ' including the early returns below.
        _Loaded = False
        ' Reentry guard; when set, the call returns False without touching any cached value.
        If _ReadBussy Then
            WriteLog("KsSvrHttpSvrConfig.ReadData: Function is used by another thread!")
            ReadData = False
            Exit Function
        End If

        ' Set before the file handler reads, so DoReadWork skips or waits for its check while this
        ' read runs.
        _ReadBussy = True

        ' The handler reads the settings file; if that fails, every cached object keeps its value
        ' from the previous read and LastRead is not updated.
        If _FileHandler.ReadData = False Then
            WriteLog("KsSvrHttpSvrConfig.ReadData: Filehandler returned ""FALSE""!")
            _ReadBussy = False
            Return False
        End If

        ' RetVal stays True unless an exception escapes to the outer Catch; failures inside the
        ' per-assembly and per-certificate Try blocks are traced or swallowed and do not change
        ' it.
        Dim RetVal As Boolean
        Try
            RetVal = True

            ' One thread log file name is shared by all channel loggers created below.
            Dim Fil As String = _FileHandler.GetStringEntry("ServerThreadLogFileName")
            Dim CreateNew As Boolean = False

            ' These three go through the FileHandler property, which returns the same _FileHandler
            ' object.
            _SettingAutoUpdte = FileHandler.GetBoolEntry("SettingAutoUpdate")
            _SettingUpdtInterv = FileHandler.GetInt32Entry("SettingUpdteInterv")
            ' Keeps the reload interval at 5 seconds or more: a configured 3 or 0 becomes 15,
            ' while 5 or 60 is kept as is.
            If _SettingUpdtInterv < 5 Then _SettingUpdtInterv = 15

            ' Cached here and returned by SvrIsGateway until the next read.
            _SvrIsGateway = FileHandler.GetBoolEntry("IsGateWayServer")

            ''' ****************************************************************************************
            ''' [1] LOADING MAIN-LOGGER
            ''' ****************************************************************************************
            CreateNew = False
            ' The main logger is built only once; on later reloads the existing instance is
            ' reconfigured in place, so objects that already hold it see the new settings.
            If _MainLog Is Nothing Then
                _MainLog = New KsTcpSvrCommonLogger("MainLogger", Fil)
                CreateNew = True
            End If
            With _MainLog
                .TraficLogFile = _FileHandler.GetStringEntry("Main_TraficLogFile")
                .DataLogFile = _FileHandler.GetStringEntry("Main_DataLogFile")
                .TraceLogFile = _FileHandler.GetStringEntry("Main_TraceLogFile")
                .UserLogFile = _FileHandler.GetStringEntry("Main_UserLogFile")
                .TimeMessureLogFile = _FileHandler.GetStringEntry("Main_TimeLogFile")
                .WriteInterval = _FileHandler.GetInt32Entry("Main_WriteInteval")
                .FileDateFormat = _FileHandler.GetStringEntry("Main_FileDateFormat")
                .EntryDateFormat = _FileHandler.GetStringEntry("Main_EntryDateFormat")
                .FileExtension = _FileHandler.GetStringEntry("Main_LogFileExtension")
                .NewDataLogInterval = _FileHandler.GetInt32Entry("Main_NewDataLogInterval")
                .NewTraceLogInterval = _FileHandler.GetInt32Entry("Main_NewTraceLogInterval")
                .NewTraficLogInterval = _FileHandler.GetInt32Entry("Main_NewTraficLogInterval")
                .NewUserLogInterval = _FileHandler.GetInt32Entry("Main_NewUserLogInterval")
                .NewTimeMessureLogInterval = _FileHandler.GetInt32Entry("Main_NewTimeLogInterval")
                .MaxTraceEntryLength = _FileHandler.GetInt32Entry("Main_MaxTraceEntryLength")
                .MaxTraficEntryLength = _FileHandler.GetInt32Entry("Main_MaxTraficEntryLength")
                .MaxDataEntryLength = _FileHandler.GetInt32Entry("Main_MaxDataEntryLength")
                .MaxUserEntryLength = _FileHandler.GetInt32Entry("Main_MaxUserEntryLength")
                ' The logger's server address comes from the Main_LocalIP entry of the same file,
                ' read through MainLocalIP.
                .ServerIP = MainLocalIP
                ' Start and the first trace run only for a logger created in this call, so a
                ' reload never restarts a running logger.
                If CreateNew Then
                    .Start(True)
                    .AddTraceEntry("CONFIG-INIT: Main Logger initialized")
                End If
            End With


            ''' ****************************************************************************************
            ''' [2] LOADING "SERVER-CONTROL-LOGGER ONLY IF USED
            ''' ****************************************************************************************
            CreateNew = False
            ' Optional logger: when SvrCtrl_HasLogger is false nothing is created or reconfigured,
            ' an instance from an earlier read stays as it was, and SvrControlLogger returns
            ' Nothing if none was ever created.
            If _FileHandler.GetBoolEntry("SvrCtrl_HasLogger") Then
                If _SvrCtrlLog Is Nothing Then
                    _SvrCtrlLog = New KsTcpSvrCommonLogger("SvrLogger", Fil)
                    CreateNew = True
                End If
                With _SvrCtrlLog
                    .TraficLogFile = _FileHandler.GetStringEntry("SvrCtrl_TraficLogFile")
                    .DataLogFile = _FileHandler.GetStringEntry("SvrCtrl_DataLogFile")
                    .TraceLogFile = _FileHandler.GetStringEntry("SvrCtrl_TraceLogFile")
                    .UserLogFile = _FileHandler.GetStringEntry("SvrCtrl_UserLogFile")
                    .TimeMessureLogFile = _FileHandler.GetStringEntry("SvrCtrl_TimeLogFile")
                    .WriteInterval = _FileHandler.GetInt32Entry("SvrCtrl_WriteInteval")
                    .FileDateFormat = _FileHandler.GetStringEntry("SvrCtrl_FileDateFormat")
                    .EntryDateFormat = _FileHandler.GetStringEntry("SvrCtrl_EntryDateFormat")
                    .FileExtension = _FileHandler.GetStringEntry("SvrCtrl_LogFileExtension")
                    .NewDataLogInterval = _FileHandler.GetInt32Entry("SvrCtrl_NewDataLogInterval")
                    .NewTraceLogInterval = _FileHandler.GetInt32Entry("SvrCtrl_NewTraceLogInterval")
                    .NewTraficLogInterval = _FileHandler.GetInt32Entry("SvrCtrl_NewTraficLogInterval")
                    .NewUserLogInterval = _FileHandler.GetInt32Entry("SvrCtrl_NewUserLogInterval")
                    .NewTimeMessureLogInterval = _FileHandler.GetInt32Entry("SvrCtrl_NewTimeLogInterval")
                    .MaxTraceEntryLength = _FileHandler.GetInt32Entry("SvrCtrl_MaxTraceEntryLength")
                    .MaxTraficEntryLength = _FileHandler.GetInt32Entry("SvrCtrl_MaxTraficEntryLength")
                    .MaxDataEntryLength = _FileHandler.GetInt32Entry("SvrCtrl_MaxDataEntryLength")
                    .MaxUserEntryLength = _FileHandler.GetInt32Entry("SvrCtrl_MaxUserEntryLength")
                    .ServerIP = MainLocalIP
                    If CreateNew Then
                        .Start(True)
                        .AddTraceEntry("CONFIG-INIT: Logger initialized")
                    End If
                End With
                ' Traces go to the main logger, which is why section 1 runs before this one.
                _MainLog.AddTraceEntry("CONFIG-INIT: Server-Control-Logger initialized")
            Else
                _MainLog.AddTraceEntry("CONFIG-INIT: NO Server-Control-Logger set")
            End If


            ''' ****************************************************************************************
            ''' [3] LOADING "SERVER-BROAD-CAST-LOGGER ONLY IF USED
            ''' ****************************************************************************************
            CreateNew = False
            ' Same pattern as the server-control logger, keyed by the SvrBrdCst_ prefix and
            ' exposed through SvrBrdCstLogger.
            If _FileHandler.GetBoolEntry("SvrBrdCst_HasLogger") Then
                If _SvrBrdCstLog Is Nothing Then
                    _SvrBrdCstLog = New KsTcpSvrCommonLogger("BrdCstSvrLogger", Fil)
                    CreateNew = True
                End If
                With _SvrBrdCstLog
                    .TraficLogFile = _FileHandler.GetStringEntry("SvrBrdCst_TraficLogFile")
                    .DataLogFile = _FileHandler.GetStringEntry("SvrBrdCst_DataLogFile")
                    .TraceLogFile = _FileHandler.GetStringEntry("SvrBrdCst_TraceLogFile")
                    .UserLogFile = _FileHandler.GetStringEntry("SvrBrdCst_UserLogFile")
                    .TimeMessureLogFile = _FileHandler.GetStringEntry("SvrBrdCst_TimeLogFile")
                    .WriteInterval = _FileHandler.GetInt32Entry("SvrBrdCst_WriteInteval")
                    .FileDateFormat = _FileHandler.GetStringEntry("SvrBrdCst_FileDateFormat")
                    .EntryDateFormat = _FileHandler.GetStringEntry("SvrBrdCst_EntryDateFormat")
                    .FileExtension = _FileHandler.GetStringEntry("SvrBrdCst_LogFileExtension")
                    .NewDataLogInterval = _FileHandler.GetInt32Entry("SvrBrdCst_NewDataLogInterval")
                    .NewTraceLogInterval = _FileHandler.GetInt32Entry("SvrBrdCst_NewTraceLogInterval")
                    .NewTraficLogInterval = _FileHandler.GetInt32Entry("SvrBrdCst_NewTraficLogInterval")
                    .NewUserLogInterval = _FileHandler.GetInt32Entry("SvrBrdCst_NewUserLogInterval")
                    .NewTimeMessureLogInterval = _FileHandler.GetInt32Entry("SvrBrdCst_NewTimeLogInterval")
                    .MaxTraceEntryLength = _FileHandler.GetInt32Entry("SvrBrdCst_MaxTraceEntryLength")
                    .MaxTraficEntryLength = _FileHandler.GetInt32Entry("SvrBrdCst_MaxTraficEntryLength")
                    .MaxDataEntryLength = _FileHandler.GetInt32Entry("SvrBrdCst_MaxDataEntryLength")
                    .MaxUserEntryLength = _FileHandler.GetInt32Entry("SvrBrdCst_MaxUserEntryLength")
                    .ServerIP = MainLocalIP
                    If CreateNew Then
                        .Start(True)
                        .AddTraceEntry("CONFIG-INIT: Logger initialized")
                    End If
                End With
                _MainLog.AddTraceEntry("CONFIG-INIT: SERVER-Broad-Cast-Logger initialized")
            Else
                _MainLog.AddTraceEntry("CONFIG-INIT: NO SERVER-Broad-Cast-Logger set")
            End If


            ' Read before the connection parameters; StreamerReopen goes through the FileHandler
            ' property, which returns the same handler.
            _SvrConns_UseStreaming = _FileHandler.GetBoolEntry("SvrConns_UseDataStream")
            _SvrConns_StreamDir = _FileHandler.GetStringEntry("SvrConns_DataStreamDir")
            _SvrConns_StreamerReopen = FileHandler.GetBoolEntry("SvrConns_StreamerReopen")

            ''' ****************************************************************************************
            ''' [4] LOADING MAIN-CONNECTION-PARAMETERS
            ''' ****************************************************************************************
            With _MainConnParams
                ' Each channel's parameters use the same field list under its own prefix
                ' (MainChnl_, SvrCtrlChnl_, SvrBrdCstChnl_), so adding a field means adding it to
                ' all three blocks.
                .FireDataInEvents = _FileHandler.GetBoolEntry("MainChnl_FireDataInEvents")
                .FireDataOutEvents = _FileHandler.GetBoolEntry("MainChnl_FireDataOutEvents")
                .FireWorkerEvents = _FileHandler.GetBoolEntry("MainChnl_FireWorkerEvents")
                .ConnCloseDelay = _FileHandler.GetInt32Entry("MainChnl_CloseDelayTime")
                .GenSleepTime = _FileHandler.GetInt32Entry("MainChnl_SleepTime")
                .GenMaxStopTime = _FileHandler.GetInt32Entry("MainChnl_StopTime")
                .GenActionTimeOut = _FileHandler.GetInt32Entry("MainChnl_ActionTimeOut")
                .GenMaxConnDuration = _FileHandler.GetInt32Entry("MainChnl_MaxConnDruation")
                .GenExternWorkerTimeOut = _FileHandler.GetInt32Entry("MainChnl_ExternWorkerTimeOut")
                .GenFireTraceEvents = _FileHandler.GetInt32Entry("MainChnl_FireTraceEvents")
                .DexAsyncMode = _FileHandler.GetInt32Entry("MainChnl_AsyncMode")
                .DexIsBroadCastChannel = _FileHandler.GetBoolEntry("MainChnl_IsBroadCastChannel")
                .DexOnlyConnWithBroadCast = _FileHandler.GetBoolEntry("MainChnl_OnlyConnWithBrdCst")
                .DexBroadCastOnlyWithUser = _FileHandler.GetBoolEntry("MainChnl_BroadCastOnlyWithUser")
                .DexAckHeartBeat = _FileHandler.GetBoolEntry("MainChnl_AckHeartBeat")
                .DexClientAnswerTimeOut = _FileHandler.GetInt32Entry("MainChnl_ClientAnswerTimeOut")
                .DexFireUserLogEvents = _FileHandler.GetBoolEntry("MainChnl_FireUserLogEvents")
                .DexLogDataIncomeHeartBeats = _FileHandler.GetBoolEntry("MainChnl_LogDataInHeartBeats")
                .DexLogDataOutgoHeartBeats = _FileHandler.GetBoolEntry("MainChnl_LogDataOutHeartBeats")
                .DexLogTraficIncomeHeartBeats = _FileHandler.GetBoolEntry("MainChnl_LogTraficInHeartBeats")
                .DexLogTraficOutgoHeartbeats = _FileHandler.GetBoolEntry("MainChnl_LogTraficOutHeartBeats")
                .DexRequiresLoggedInUser = _FileHandler.GetBoolEntry("MainChnl_RequiresLoggedInUser")
                .LogDataIncoming = _FileHandler.GetBoolEntry("MainChnl_LogDataIncoming")
                .LogDataOutgoing = _FileHandler.GetBoolEntry("MainChnl_LogDataOutgoing")
                ' Stored in _PartDataDir and returned by PartDataDirectory, not written into the
                ' connection parameters.
                _PartDataDir = _FileHandler.GetStringEntry("MainChnl_PartDataDir")
                .BlobAutoUseRec = _FileHandler.GetBoolEntry("MainChnl_UseBlobsRec")
                .BlobAutoUseSend = _FileHandler.GetBoolEntry("MainChnl_UseBlobsSend")
                .BlobSwitchLevelRec = _FileHandler.GetInt32Entry("MainChnl_BlobRecLevel")
                .BlobSwitchLevelSend = _FileHandler.GetInt32Entry("MainChnl_BlobSendLevel")

            End With
            _MainLog.AddTraceEntry("CONFIG-INIT: Main-connection parameters set")


            ''' ****************************************************************************************
            ''' [5] LOADING SERVER-CONTROL-CONNECTION-PARAMETERS 
            ''' ****************************************************************************************
            With _SvrCtrlConnParams
                .FireDataInEvents = _FileHandler.GetBoolEntry("SvrCtrlChnl_FireDataInEvents")
                .FireDataOutEvents = _FileHandler.GetBoolEntry("SvrCtrlChnl_FireDataOutEvents")
                .FireWorkerEvents = _FileHandler.GetBoolEntry("SvrCtrlChnl_FireWorkerEvents")
                .ConnCloseDelay = _FileHandler.GetInt32Entry("SvrCtrlChnl_CloseDelayTime")
                .GenSleepTime = _FileHandler.GetInt32Entry("SvrCtrlChnl_SleepTime")
                .GenMaxStopTime = _FileHandler.GetInt32Entry("SvrCtrlChnl_StopTime")
                .GenActionTimeOut = _FileHandler.GetInt32Entry("SvrCtrlChnl_ActionTimeOut")
                .GenMaxConnDuration = _FileHandler.GetInt32Entry("SvrCtrlChnl_MaxConnDruation")
                .GenExternWorkerTimeOut = _FileHandler.GetInt32Entry("SvrCtrlChnl_ExternWorkerTimeOut")
                .GenFireTraceEvents = _FileHandler.GetInt32Entry("SvrCtrlChnl_FireTraceEvents")
                .DexAsyncMode = _FileHandler.GetInt32Entry("SvrCtrlChnl_AsyncMode")
                .DexIsBroadCastChannel = _FileHandler.GetBoolEntry("SvrCtrlChnl_IsBroadCastChannel")
                .DexOnlyConnWithBroadCast = _FileHandler.GetBoolEntry("SvrCtrlChnl_OnlyConnWithBrdCst")
                .DexBroadCastOnlyWithUser = _FileHandler.GetBoolEntry("SvrCtrlChnl_BroadCastOnlyWithUser")
                .DexAckHeartBeat = _FileHandler.GetBoolEntry("SvrCtrlChnl_AckHeartBeat")
                .DexClientAnswerTimeOut = _FileHandler.GetInt32Entry("SvrCtrlChnl_ClientAnswerTimeOut")
                .DexFireUserLogEvents = _FileHandler.GetBoolEntry("SvrCtrlChnl_FireUserLogEvents")
                .DexLogDataIncomeHeartBeats = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogDataInHeartBeats")
                .DexLogDataOutgoHeartBeats = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogDataOutHeartBeats")
                .DexLogTraficIncomeHeartBeats = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogTraficInHeartBeats")
                .DexLogTraficOutgoHeartbeats = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogTraficOutHeartBeats")
                .DexRequiresLoggedInUser = _FileHandler.GetBoolEntry("SvrCtrlChnl_RequiresLoggedInUser")
                .LogDataIncoming = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogDataIncoming")
                .LogDataOutgoing = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogDataOutgoing")
                .BlobAutoUseRec = _FileHandler.GetBoolEntry("SvrCtrlChnl_UseBlobsRec")
                .BlobAutoUseSend = _FileHandler.GetBoolEntry("SvrCtrlChnl_UseBlobsSend")
                .BlobSwitchLevelRec = _FileHandler.GetInt32Entry("SvrCtrlChnl_BlobRecLevel")
                .BlobSwitchLevelSend = _FileHandler.GetInt32Entry("SvrCtrlChnl_BlobSendLevel")

            End With
            _MainLog.AddTraceEntry("CONFIG-INIT: Servercontrol-connection parameters set")


            ''' ****************************************************************************************
            ''' [6] LOADING SERVER-BROADCAST-CONNECTION-PARAMETERS
            ''' ****************************************************************************************
            With _SvrBrdCstConnParams
                .FireDataInEvents = _FileHandler.GetBoolEntry("SvrBrdCstChnl_FireDataInEvents")
                .FireDataOutEvents = _FileHandler.GetBoolEntry("SvrBrdCstChnl_FireDataOutEvents")
                .FireWorkerEvents = _FileHandler.GetBoolEntry("SvrBrdCstChnl_FireWorkerEvents")
                .ConnCloseDelay = _FileHandler.GetInt32Entry("SvrBrdCstChnl_CloseDelayTime")
                .GenSleepTime = _FileHandler.GetInt32Entry("SvrBrdCstChnl_SleepTime")
                .GenMaxStopTime = _FileHandler.GetInt32Entry("SvrBrdCstChnl_StopTime")
                .GenActionTimeOut = _FileHandler.GetInt32Entry("SvrBrdCstChnl_ActionTimeOut")
                .GenMaxConnDuration = _FileHandler.GetInt32Entry("SvrBrdCstChnl_MaxConnDruation")
                .GenExternWorkerTimeOut = _FileHandler.GetInt32Entry("SvrBrdCstChnl_ExternWorkerTimeOut")
                .GenFireTraceEvents = _FileHandler.GetInt32Entry("SvrBrdCstChnl_FireTraceEvents")
                .DexAsyncMode = _FileHandler.GetInt32Entry("SvrBrdCstChnl_AsyncMode")
                .DexIsBroadCastChannel = _FileHandler.GetBoolEntry("SvrBrdCstChnl_IsBroadCastChannel")
                .DexOnlyConnWithBroadCast = _FileHandler.GetBoolEntry("SvrBrdCstChnl_OnlyConnWithBrdCst")
                .DexBroadCastOnlyWithUser = _FileHandler.GetBoolEntry("SvrBrdCstChnl_BroadCastOnlyWithUser")
                .DexAckHeartBeat = _FileHandler.GetBoolEntry("SvrBrdCstChnl_AckHeartBeat")
                .DexClientAnswerTimeOut = _FileHandler.GetInt32Entry("SvrBrdCstChnl_ClientAnswerTimeOut")
                .DexFireUserLogEvents = _FileHandler.GetBoolEntry("SvrBrdCstChnl_FireUserLogEvents")
                .DexLogDataIncomeHeartBeats = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogDataInHeartBeats")
                .DexLogDataOutgoHeartBeats = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogDataOutHeartBeats")
                .DexLogTraficIncomeHeartBeats = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogTraficInHeartBeats")
                .DexLogTraficOutgoHeartbeats = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogTraficOutHeartBeats")
                .DexRequiresLoggedInUser = _FileHandler.GetBoolEntry("SvrBrdCstChnl_RequiresLoggedInUser")
                .LogDataIncoming = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogDataIncoming")
                .LogDataOutgoing = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogDataOutgoing")
                .BlobAutoUseRec = _FileHandler.GetBoolEntry("SvrBrdCstChnl_UseBlobsRec")
                .BlobAutoUseSend = _FileHandler.GetBoolEntry("SvrBrdCstChnl_UseBlobsSend")
                .BlobSwitchLevelRec = _FileHandler.GetInt32Entry("SvrBrdCstChnl_BlobRecLevel")
                .BlobSwitchLevelSend = _FileHandler.GetInt32Entry("SvrBrdCstChnl_BlobSendLevel")


            End With
            _MainLog.AddTraceEntry("CONFIG-INIT: Server-broadcast-connection parameters set")

            ''' ****************************************************************************************
            ''' [7] LOADING MAIN-LOCAL-CHANNEL-WORKER
            ''' ****************************************************************************************

            If _FileHandler.GetStringEntry("WorkerAssembly").Length > 0 Then
                ' Loaded only when WorkerAssembly is non-empty; with an empty entry, or when
                ' LoadFrom throws, the field keeps whatever an earlier read loaded and only a
                ' trace is written.
                Try
                    _WorkerAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("WorkerAssembly"))
                    _WorkerObjName = _FileHandler.GetStringEntry("WorkerObject")
                    _MainLog.AddTraceEntry("CONFIG-INIT: Worker-Assembly """ & _FileHandler.GetStringEntry("WorkerAssembly") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Connection-Worker-Assembly"": " & ex.Message)
                End Try
            End If

            ' The factory comes from its own assembly path (WorkerFactory) and type name
            ' (WorkerFactoryObj).
            If _FileHandler.GetStringEntry("WorkerFactory").Length > 0 Then
                Try
                    _WrkFactAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("WorkerFactory"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Worker-Factory-Assembly """ & _FileHandler.GetStringEntry("WorkerFactory") & """ loaded")
                    ' CreateInstance returns Nothing for an unknown type name, which leaves the
                    ' factory unset; an object whose type does not implement the factory interface
                    ' makes the assignment throw, and the Catch traces it.
                    _WrkFactObj = _WrkFactAsm.CreateInstance(_FileHandler.GetStringEntry("WorkerFactoryObj"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Worker-Factory-Object """ & _FileHandler.GetStringEntry("WorkerFactoryObj") & """ created")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Connection-Worker-Factory-Assembly"": " & ex.Message)
                End Try
            End If

            ' Server-control worker assembly; GetNewSvrWorkerObj creates instances from it by the
            ' SvrWrkObject name stored here.
            If _FileHandler.GetStringEntry("SvrWrkAssembly").Length > 0 Then
                Try
                    _SvrWorkerAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("SvrWrkAssembly"))
                    _SvrWorkerObjName = _FileHandler.GetStringEntry("SvrWrkObject")
                    _MainLog.AddTraceEntry("CONFIG-INIT: Server Worker-Assembly """ & _FileHandler.GetStringEntry("SvrWrkAssembly") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Server-Worker-Assembly"": " & ex.Message)
                End Try
            End If

            If _FileHandler.GetStringEntry("SvrWrkFactory").Length > 0 Then
                Try
                    _SvrWrkFactAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("SvrWrkFactory"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Server-Worker-Factory-Assembly """ & _FileHandler.GetStringEntry("SvrWrkFactory") & """ loaded")
                    ' Same rules as the connection-worker factory above, for the server-control
                    ' worker factory.
                    _SvrWrkFactObj = _SvrWrkFactAsm.CreateInstance(_FileHandler.GetStringEntry("SvrWrkFactoryObj"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Server-Worker-Factory-Object """ & _FileHandler.GetStringEntry("SvrWrkFactoryObj") & """ created")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Server-Worker-Factory-Assembly"": " & ex.Message)
                End Try
            End If

            ''' ****************************************************************************************
            ''' [8] LOADING BROADCAST- AND LOOP-WORKER ASSEMBLIES
            ''' ****************************************************************************************

            If _FileHandler.GetStringEntry("SvrBrdCstAssembly").Length > 0 Then
                ' Used by GetServerBroadCaster whenever SvrBrdCstObject is not "standard".
                Try
                    _SvrBrdCstAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("SvrBrdCstAssembly"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Server-Broadcast-Assembly """ & _FileHandler.GetStringEntry("SvrBrdCstAssembly") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Server-BraodCast-Assembly"": " & ex.Message)
                End Try
            End If

            If _FileHandler.GetStringEntry("BrdCstAssembly").Length > 0 Then
                Try
                    _WrkBrdCstAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("BrdCstAssembly"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Worker-Broadcast-Assembly """ & _FileHandler.GetStringEntry("BrdCstAssembly") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Worker-BraodCast-Assembly"": " & ex.Message)
                End Try
            End If

            ' Used by GetServerLoopWorker; without it that function returns the standard loop
            ' worker.
            If _FileHandler.GetStringEntry("SvrLoopAssembly").Length > 0 Then
                Try
                    _SvrLoopAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("SvrLoopAssembly"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Server-LoopWorker-Assembly """ & _FileHandler.GetStringEntry("SvrLoopAssembly") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Server-LoopWorker-Assembly"": " & ex.Message)
                End Try
            End If


            ''' ****************************************************************************************
            ''' [9] LOADING USER-DATAREADER ASSEMBLY
            ''' ****************************************************************************************
            If _FileHandler.GetStringEntry("UserDataReaderAssembly").Length > 0 Then
                ' GetUserDataReaderObj and GetUserDataAdminObj test this field to choose between a
                ' configured and a standard object.
                Try
                    _UsrDataReaderAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("UserDataReaderAssembly"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Userdata-Reader-Assembly """ & _FileHandler.GetStringEntry("UserDataReaderAssembly") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""UserReader-Assembly"": " & ex.Message)
                End Try
            End If

            ''' ****************************************************************************************
            ''' [10] LOADING USER-DATAADMIN ASSEMBLY
            ''' ****************************************************************************************
            If _FileHandler.GetStringEntry("UserDataAdminAssembly").Length > 0 Then
                ' Handed to reader and admin objects as UserObjAsm.
                Try
                    _UsrDataObjectAsm = System.Reflection.Assembly.LoadFrom(_FileHandler.GetStringEntry("UserDataAdminAssembly"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: UserdataAdmin-Object-Assembly """ & _FileHandler.GetStringEntry("UserDataAdminAssembly") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""UserDataAdmin-Assembly"": " & ex.Message)
                End Try
            End If

            ''' ****************************************************************************************
            ''' [11] LOADING WORKER-2-ASSEMBLY 
            ''' ****************************************************************************************
            If Not String.IsNullOrEmpty(_FileHandler.GetStringEntry("Worker2Assembly")) Then
                Try
                    ' Assembly.Load resolves an assembly name, not a file path as the LoadFrom
                    ' calls above do.
                    _Worker2Asm = System.Reflection.Assembly.Load(_FileHandler.GetStringEntry("Worker2Assembly"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Worker2-Assembly """ & _FileHandler.GetStringEntry("Worker2Assembly") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Worker2-Assembly"": " & ex.Message)
                End Try
            Else
                ' With no Worker2Assembly entry, GetHttp2Worker looks up Worker2Object in this
                ' library's own assembly.
                _Worker2Asm = Reflection.Assembly.GetExecutingAssembly()
            End If

            ''' ****************************************************************************************
            ''' [12] LOADING FACTORY-2-ASSEMBLY ONLY IF USED 
            ''' ****************************************************************************************
            If Not String.IsNullOrEmpty(_FileHandler.GetStringEntry("WorkerFactory2Asm")) Then
                Try
                    ' Also loaded by assembly name rather than by path.
                    _WrkFact2Asm = System.Reflection.Assembly.Load(_FileHandler.GetStringEntry("WorkerFactory2Asm"))
                    _MainLog.AddTraceEntry("CONFIG-INIT: Factory2-Assembly """ & _FileHandler.GetStringEntry("WorkerFactory2Asm") & """ loaded")
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Factory2-Assembly"": " & ex.Message)
                End Try
            Else
                ' Same fallback for the HTTP/2 factory type named by WorkerFactory2Obj.
                _WrkFact2Asm = Reflection.Assembly.GetExecutingAssembly()
            End If

            ''' ****************************************************************************************
            ''' [14] CREATE X.509 FOR "MAIN"
            ''' ****************************************************************************************
            If _FileHandler.GetBoolEntry("Main_UseSSL") Then
                ' When Main_UseSSL is false this block is skipped and _MainX509 keeps any
                ' certificate from an earlier read.
                Try
                    ' If the file or password is rejected, the exception is logged and the main
                    ' channel has no certificate.
                    _MainX509 = New X509Certificate2(_FileHandler.GetStringEntry("Main_CertFile"), _FileHandler.GetStringEntry("Main_CertPwd"))
                Catch ex As Exception
                    _MainLog.AddTraceEntry("CONFIG-INIT: Exception on creating ""Main-X509-Certificate"": " & ex.Message)
                    _MainX509 = Nothing
                End Try
            End If

            ''' ****************************************************************************************
            ''' [15] CREATE X.509 FOR "BROAD_CAST-CHANNEL"
            ''' ****************************************************************************************
            If _FileHandler.GetBoolEntry("BrdCst_UseSSL") Then
                Try
                    ' An empty certificate-file entry means the channel's certificate is built
                    ' from the main one.
                    If _FileHandler.GetStringEntry("BrdCst_CertFile").Length > 0 Then
                        _BrdCstX509 = New X509Certificate2(_FileHandler.GetStringEntry("BrdCst_CertFile"), _FileHandler.GetStringEntry("BrdCst_CertPwd"))
                    Else
                        ' Builds a new certificate from the main certificate's raw data; if no
                        ' main certificate is loaded, the access throws and the Catch leaves this
                        ' channel with Nothing.
                        _BrdCstX509 = New X509Certificate2(_MainX509.GetRawCertData)
                    End If
                Catch ex As Exception
                    ' Errors here are not traced; the channel simply ends up with no certificate.
                    _BrdCstX509 = Nothing
                End Try
            End If

            ''' ****************************************************************************************
            ''' [16] CREATE X.509 FOR SERVER "CONTROL-CHANNEL"
            ''' ****************************************************************************************
            If _FileHandler.GetBoolEntry("SvrCtrl_UseSSL") Then
                Try
                    If _FileHandler.GetStringEntry("SvrCtrl_CertFile").Length > 0 Then
                        _SvrCtrlX509 = New X509Certificate2(_FileHandler.GetStringEntry("SvrCtrl_CertFile"), _FileHandler.GetStringEntry("SvrCtrl_CertPwd"))
                    Else
                        ' Same fallback as the broadcast channel: the main certificate's raw data,
                        ' or Nothing if there is no main certificate.
                        _SvrCtrlX509 = New X509Certificate2(_MainX509.GetRawCertData)
                    End If
                Catch ex As Exception
                    _SvrCtrlX509 = Nothing
                End Try
            End If

            ''' ****************************************************************************************
            ''' [17] CREATE X.509 FOR SERVER "BROAD-CAST-CHANNEL"
            ''' ****************************************************************************************
            If _FileHandler.GetBoolEntry("SvrBrdCst_UseSSL") Then
                Try
                    If _FileHandler.GetStringEntry("SvrBrdCst_CertFile").Length > 0 Then
                        _SvrBrdCstX509 = New X509Certificate2(_FileHandler.GetStringEntry("SvrBrdCst_CertFile"), _FileHandler.GetStringEntry("SvrBrdCst_CertPwd"))
                    Else
                        ' Same fallback again, for the server-broadcast channel.
                        _SvrBrdCstX509 = New X509Certificate2(_MainX509.GetRawCertData)
                    End If
                Catch ex As Exception
                    _SvrBrdCstX509 = Nothing
                End Try
            End If


            ' At most one reload thread is started from here; when DoReadWork itself calls
            ' ReadData, _MyThread is still set, so no second thread appears.
            If _SettingAutoUpdte And (_MyThread Is Nothing) Then
                WriteLog("KsSvrHttpSvrConfig.ReadData: Try to start Read-Thread")
                _MyThread = New Threading.Thread(AddressOf DoReadWork)
                ' A background thread does not keep the process alive when the foreground threads
                ' end.
                _MyThread.IsBackground = True
                _MyThread.Start()
            End If
            ' Reached only if no section threw, so DataLoaded means the whole file was applied.
            _Loaded = True

        Catch ex As Exception
            ' An exception outside the inner Try blocks, for example from a logger setter or a
            ' parameter block, ends the read here; sections after the failing one keep their
            ' previous values.
            WriteLog(KsSvrHelpers.GetErrMsgToLine(ex, "KsSvrHttpSvrConfig.ReadData: "))
            RetVal = False
        End Try
        ' Updated after both success and a caught failure, but not on the early returns above.
        _LastRead = Now
        ' Cleared last so DoReadWork's wait loop sees the read as finished only after every field
        ' is written.
        _ReadBussy = False
        Return RetVal

    End Function

    ''' <summary>
    ''' Time of the last ReadData that got past the file handler, whether it succeeded or not; 1
    ''' January 1900 before that.
    ''' </summary>
    Public ReadOnly Property LastRead() As DateTime
        Get
            Return _LastRead
        End Get
    End Property

    ''' <summary>
    ''' Exposes the shared handler so callers can read entries the typed properties do not cover.
    ''' </summary>
    Public ReadOnly Property FileHandler() As KsSvrConfigFileHandler
        Get
            Return _FileHandler
        End Get
    End Property

    ''' <summary>
    ''' This and the following plain properties query the file handler on every access instead of
    ''' caching, so they follow the handler's last read even if ReadData threw while processing it.
    ''' </summary>
    Public ReadOnly Property ServerThreadLogFileName() As String
        Get
            Return _FileHandler.GetStringEntry("ServerThreadLogFileName")
        End Get
    End Property
    Public ReadOnly Property ServerLoopInterval() As Integer
        Get
            Return _FileHandler.GetInt32Entry("ServerLoopInterval")
        End Get
    End Property
    Public ReadOnly Property ServerShutDownTime() As Integer
        Get
            Return _FileHandler.GetInt32Entry("ServerShutDownTime")
        End Get
    End Property
    Public ReadOnly Property ServerIsBackgroundWork() As Boolean
        Get
            Return _FileHandler.GetBoolEntry("ServerIsBackgroundWork")
        End Get
    End Property

    ''' <summary>
    ''' Also sets each logger's ServerIP during ReadData.
    ''' </summary>
    Public ReadOnly Property MainLocalIP() As String
        Get
            Return _FileHandler.GetStringEntry("Main_LocalIP")
        End Get
    End Property
    Public ReadOnly Property MainLocalPort() As Integer
        Get
            Return _FileHandler.GetInt32Entry("Main_LocalPort")
        End Get
    End Property
    Public ReadOnly Property MainUseSSL() As Boolean
        Get
            Return _FileHandler.GetBoolEntry("Main_UseSSL")
        End Get
    End Property
    Public ReadOnly Property MainInternalCrypt() As String
        Get
            Return _FileHandler.GetStringEntry("Main_Internal_Crypt")
        End Get
    End Property

    Public ReadOnly Property BrdCstLocalIP() As String
        Get
            Return _FileHandler.GetStringEntry("BrdCst_LocalIP")
        End Get
    End Property

    Public ReadOnly Property BrdCstLocalPort() As Integer
        Get
            Return _FileHandler.GetInt32Entry("BrdCst_LocalPort")
        End Get
    End Property

    Public ReadOnly Property BrdCstUseSSL() As Boolean
        Get
            Return _FileHandler.GetBoolEntry("BrdCst_UseSSL")
        End Get
    End Property

    Public ReadOnly Property BrdCstInternalCrypt() As String
        Get
            Return _FileHandler.GetStringEntry("BrdCst_Interal_Crypt")
        End Get
    End Property
    Public ReadOnly Property SvrCtrlLocalIP() As String
        Get
            Return _FileHandler.GetStringEntry("svrCtrl_LocalIP")
        End Get
    End Property

    Public ReadOnly Property SvrCtrlLocalPort() As Integer
        Get
            Return _FileHandler.GetInt32Entry("SvrCtrl_LocalPort")
        End Get
    End Property

    Public ReadOnly Property SvrCtrlUseSSL() As Boolean
        Get
            Return _FileHandler.GetBoolEntry("SvrCtrl_UseSSL")
        End Get
    End Property
    Public ReadOnly Property SvrCtrlInternalCrypt() As String
        Get
            Return _FileHandler.GetStringEntry("SvrCtrl_Interal_Crypt")
        End Get
    End Property

    Public ReadOnly Property SvrBrdCstLocalIP() As String
        Get
            Return _FileHandler.GetStringEntry("SvrBrdCst_LocalIP")
        End Get
    End Property

    Public ReadOnly Property SvrBrdCstLocalPort() As Integer
        Get
            Return _FileHandler.GetInt32Entry("svrBrdCst_LocalPort")
        End Get
    End Property

    Public ReadOnly Property SvrBrdCstUseSSL() As Boolean
        Get
            Return _FileHandler.GetBoolEntry("SvrBrdCst_UseSSL")
        End Get
    End Property

    Public ReadOnly Property SvrBrdCstInternalCrypt() As String
        Get
            Return _FileHandler.GetStringEntry("SvrBrdCst_Interal_Crypt")
        End Get
    End Property


    Public ReadOnly Property MaxWorkConnections() As Integer
        Get
            Return _FileHandler.GetInt32Entry("MaxWorkConn")
        End Get
    End Property

    Public ReadOnly Property MaxControlConnection() As Integer
        Get
            Return _FileHandler.GetInt32Entry("MaxServerConn")
        End Get
    End Property
    Public ReadOnly Property IsControlServer() As Boolean
        Get
            Return _FileHandler.GetBoolEntry("IsCtrlSver")
        End Get
    End Property
    Public ReadOnly Property FireServerEvents() As Boolean
        Get
            Return _FileHandler.GetBoolEntry("FireEvents")
        End Get
    End Property
    Public ReadOnly Property SvrHasControlChannel() As Boolean
        Get
            Return _FileHandler.GetBoolEntry("HasCtrlChn")
        End Get
    End Property
    Public ReadOnly Property WebBaseDirectory() As String
        Get
            Return _FileHandler.GetStringEntry("HostBaseDirectory")
        End Get
    End Property
    Public ReadOnly Property HostDataInfoFile() As String
        Get
            Return _FileHandler.GetStringEntry("HostInfoFile")
        End Get
    End Property
    ''' <summary>
    ''' Cached at ReadData, unlike the neighbouring properties that query the handler directly.
    ''' </summary>
    Public ReadOnly Property PartDataDirectory() As String
        Get
            Return _PartDataDir
        End Get
    End Property
    Public ReadOnly Property SvrConnsUseStreaming() As Boolean
        Get
            Return _SvrConns_UseStreaming
        End Get
    End Property
    ''' <summary>
    ''' Guarantees a trailing backslash so callers can append a file name: "D:\Stream" becomes
    ''' "D:\Stream\", "D:\Stream\" is returned unchanged, and an empty value stays empty.
    ''' </summary>
    Public ReadOnly Property SvrConnsStreamingDir() As String
        Get
            If Not String.IsNullOrEmpty(_SvrConns_StreamDir) Then
                If Not _SvrConns_StreamDir.EndsWith("\") Then
                    Return _SvrConns_StreamDir & "\"
                Else
                    Return _SvrConns_StreamDir
                End If
            Else
                Return _SvrConns_StreamDir
            End If
        End Get
    End Property
    Public ReadOnly Property SvrConnsStreamerReopen() As Boolean
        Get
            Return _SvrConns_StreamerReopen
        End Get
    End Property

    Public ReadOnly Property SvrIsGateway() As Boolean
        Get
            Return _SvrIsGateway
        End Get
    End Property

    ''' <summary>
    ''' Returns a new reader on each call, with the UserDataBaseFile entry as its data source.
    ''' </summary>
    Public Function GetUserDataReaderObj() As IKsDexUserReaderObject
        Try
            ' Branches on whether the user-data reader assembly loaded during ReadData.
            If Not _UsrDataReaderAsm Is Nothing Then
                Dim ObjName As String = _FileHandler.GetStringEntry("UserDataReaderAssembly")
                Dim UsrReaderObj As IKsDexUserReaderObject = Nothing
                ' With the assembly loaded and a non-empty entry, the reader is created from that
                ' assembly and given the user-object assembly and UserDataObjectName; if the type
                ' is not found CreateInstance yields Nothing, the next assignment throws, and the
                ' function returns Nothing.
                If ObjName.Length > 0 Then
                    UsrReaderObj = _UsrDataReaderAsm.CreateInstance(_FileHandler.GetStringEntry("UserDataReaderAssembly"))
                    UsrReaderObj.UserObjAsm = _UsrDataObjectAsm
                    UsrReaderObj.UserObjName = _FileHandler.GetStringEntry("UserDataObjectName")
                Else
                    UsrReaderObj = New KsDexStdUserReaderObj
                End If
                UsrReaderObj.UserDataSource = _FileHandler.GetStringEntry("UserDataBaseFile")
                Return UsrReaderObj
            Else
                ' Without the assembly, the standard reader is used.
                Dim UsrReaderObj As IKsDexUserReaderObject = New KsDexStdUserReaderObj
                UsrReaderObj.UserDataSource = _FileHandler.GetStringEntry("UserDataBaseFile")
                Return UsrReaderObj
            End If
        Catch ex As Exception
            ' Any failure returns Nothing without tracing, so callers must check the result.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Built like the reader object, using the UserDataAdminAssembly and UserDataAdminObject
    ''' entries, with the standard admin object as fallback.
    ''' </summary>
    Public Function GetUserDataAdminObj() As IKsDexUserAdminObject
        Try
            ' The configured-object branch is taken only when the reader assembly loaded;
            ' otherwise the standard admin object is used.
            If Not _UsrDataReaderAsm Is Nothing Then
                Dim ObjName As String = _FileHandler.GetStringEntry("UserDataAdminAssembly")
                Dim UsrAdminObj As IKsDexUserAdminObject = Nothing
                If ObjName.Length > 0 Then
                    UsrAdminObj = _UsrDataReaderAsm.CreateInstance(_FileHandler.GetStringEntry("UserDataAdminAssembly"))
                    UsrAdminObj.UserObjAsm = _UsrDataObjectAsm
                    UsrAdminObj.UserObjName = _FileHandler.GetStringEntry("UserDataAdminObject")
                Else
                    UsrAdminObj = New KsDexStandardUserAdmin
                End If
                UsrAdminObj.UserDataSource = _FileHandler.GetStringEntry("UserDataBaseFile")
                Return UsrAdminObj
            Else
                Dim UsrAdminObj As IKsDexUserAdminObject = New KsDexStandardUserAdmin
                UsrAdminObj.UserDataSource = _FileHandler.GetStringEntry("UserDataBaseFile")
                Return UsrAdminObj
            End If
        Catch ex As Exception
            ' As with the reader, failures return Nothing without a trace.
            Return Nothing
        End Try
    End Function

    Public ReadOnly Property UserDataBaseFile() As String
        Get
            Return _FileHandler.GetStringEntry("UserDataBaseFile")
        End Get
    End Property
    Public ReadOnly Property UserDataUpdateInterval() As Integer
        Get
            Return _FileHandler.GetInt32Entry("UserDataUpdateInterval")
        End Get
    End Property

    Public ReadOnly Property ConnParamsMain() As KsSvrConnParams
        Get
            Return _MainConnParams
        End Get
    End Property
    Public ReadOnly Property ConnParamsSvrCtrl() As KsSvrConnParams
        Get
            Return _SvrCtrlConnParams
        End Get
    End Property
    Public ReadOnly Property ConnParamsSvrBrdCst() As KsSvrConnParams
        Get
            Return _SvrBrdCstConnParams
        End Get
    End Property
    ''' <summary>
    ''' Nothing until a ReadData has built the certificate, or when building it failed.
    ''' </summary>
    Public ReadOnly Property ConnSvrMainX509() As X509Certificate2
        Get
            Return _MainX509
        End Get
    End Property
    Public ReadOnly Property ConnSvrSvrCtrlX509() As X509Certificate2
        Get
            Return _SvrCtrlX509
        End Get
    End Property
    Public ReadOnly Property ConnSvrSvrBrdCstX509() As X509Certificate2
        Get
            Return _SvrBrdCstX509
        End Get
    End Property
    ''' <summary>
    ''' Exposed as IKsHttpLogger while the control and broadcast loggers are exposed as
    ''' IKsDexLogger; all three are KsTcpSvrCommonLogger instances, and the two optional ones are
    ''' Nothing when their HasLogger entry was never on.
    ''' </summary>
    Public ReadOnly Property MainLogger() As IKsHttpLogger
        Get
            Return _MainLog
        End Get
    End Property
    Public ReadOnly Property SvrControlLogger() As IKsDexLogger
        Get
            Return _SvrCtrlLog
        End Get
    End Property
    Public ReadOnly Property SvrBrdCstLogger() As IKsDexLogger
        Get
            Return _SvrBrdCstLog
        End Get
    End Property
    ''' <summary>
    ''' Builds a new broadcaster on each call and attaches a broadcast worker to it; returns Nothing
    ''' when the broadcaster itself cannot be created.
    ''' </summary>
    Public Function GetServerBroadCaster() As ObleZa.Common.Server.DEX.IKsDexBroadCaster
        Try
            Dim BrdCstObj As IKsDexBroadCaster = Nothing
            Try
                ' "standard" in any letter case selects the built-in broadcaster; any other name
                ' is looked up in the server-broadcast assembly.
                If _FileHandler.GetStringEntry("SvrBrdCstObject").ToLower = "standard" Then
                    BrdCstObj = New KsDexStdBroadCaster
                Else
                    ' If that assembly was not loaded, this throws and the inner Catch yields
                    ' Nothing.
                    BrdCstObj = _SvrBrdCstAsm.CreateInstance(_FileHandler.GetStringEntry("SvrBrdCstObject"))
                End If
            Catch ex As Exception
                BrdCstObj = Nothing
            End Try

            ' A worker is attached only when a broadcaster exists.
            If Not BrdCstObj Is Nothing Then
                Dim BrdCstWorker As IKsDexBroadCastWorker = Nothing
                Try
                    If _FileHandler.GetStringEntry("SvrBrdCstWorkerAsm").Length > 0 Then
                        ' Loads the worker assembly from the configured path on every call;
                        ' Assembly.LoadFile expects a fully qualified path, and any failure falls
                        ' back to the standard worker.
                        Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.LoadFile(_FileHandler.GetStringEntry("SvrBrdCstWorkerAsm"))
                        BrdCstWorker = asm.CreateInstance(_FileHandler.GetStringEntry("SvrBrdCstWorkerObj"))
                    Else
                        BrdCstWorker = New KsDexStdBroadCastWorker
                    End If
                Catch ex As Exception
                    BrdCstWorker = New KsDexStdBroadCastWorker
                End Try
                ' CreateInstance returns Nothing for an unknown type name; this covers that case,
                ' so an existing broadcaster always gets a worker.
                If BrdCstWorker Is Nothing Then
                    BrdCstWorker = New KsDexStdBroadCastWorker
                End If
                BrdCstObj.Worker = BrdCstWorker
            End If
            GetServerBroadCaster = BrdCstObj

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Creates a connection worker from the WorkerObject entry, using the loaded worker assembly
    ''' when there is one.
    ''' </summary>
    Public Function GetNewWorkerObj() As ObleZa.Common.Server.HTTP.IKsHttpWorker
        Try

            Dim wrkname As String = _FileHandler.GetStringEntry("WorkerObject")
            ' A blank or whitespace-only name means no worker is configured.
            If wrkname.Trim.Length = 0 Then
                GetNewWorkerObj = Nothing
                Exit Function
            End If

            ' With an assembly loaded, the name is always treated as a type name in it, even when
            ' it is "standard"; an unknown type yields Nothing.
            If Not _WorkerAsm Is Nothing Then
                GetNewWorkerObj = _WorkerAsm.CreateInstance(wrkname)
                Exit Function
            End If

            ' Without an assembly, only "standard" in any case is accepted: "Standard" gives the
            ' built-in worker and "MyWorker" gives Nothing.
            If wrkname.ToLower = "standard" Then

                Dim StdWorker As New KsHttpSvrClntStandardWorker()
                ' The standard worker receives this configuration object itself, so it reads
                ' settings through the same instance.
                StdWorker.Settings = Me
                GetNewWorkerObj = StdWorker
            Else
                GetNewWorkerObj = Nothing
            End If

        Catch ex As Exception
            ' Exceptions, including a created object that does not implement the worker interface,
            ' are traced and turned into Nothing.
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"": " & ex.Message)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same selection rules as GetNewWorkerObj for the server-control worker, with the standard
    ''' server-control worker as the built-in choice; that worker is given no settings object.
    ''' </summary>
    Public Function GetNewSvrWorkerObj() As ObleZa.Common.Server.DEX.IKsDexWorker
        Try
            Dim wrkname As String = _FileHandler.GetStringEntry("SvrWrkObject")
            If wrkname.Trim.Length = 0 Then
                GetNewSvrWorkerObj = Nothing
                Exit Function
            End If

            If Not _SvrWorkerAsm Is Nothing Then
                GetNewSvrWorkerObj = _SvrWorkerAsm.CreateInstance(wrkname)
                Exit Function
            End If

            If wrkname.ToLower = "standard" Then

                GetNewSvrWorkerObj = New KsDexSvrStdServerControlWorker
            Else
                GetNewSvrWorkerObj = Nothing
            End If
        Catch ex As Exception
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"": " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Falls back to the standard loop worker when no loop assembly is loaded or SvrLoopObject is
    ''' empty.
    ''' </summary>
    Public Function GetServerLoopWorker() As ObleZa.Common.Server.HTTP.IKsHttpServerLoopWorker
        Try
            If _SvrLoopAsm Is Nothing Then
                Return New KsHttpStdLoopWorker
            End If

            If _FileHandler.GetStringEntry("SvrLoopObject").Length = 0 Then
                Return New KsHttpStdLoopWorker
            End If
            ' An unknown type name returns Nothing here rather than the standard worker.
            Return _SvrLoopAsm.CreateInstance(_FileHandler.GetStringEntry("SvrLoopObject"))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Creates a new HTTP/2 factory on each call, by the WorkerFactory2Obj name.
    ''' </summary>
    Public Function GetHttp2Factory() As ObleZa.Common.Server.HTTPv2.IKsHttp2WorkerFactory
        Try
            ' Normally set, since ReadData substitutes the executing assembly when no name is
            ' configured; it is Nothing before ReadData has set it, or if the named assembly
            ' failed to load when no earlier value existed.
            If _WrkFact2Asm Is Nothing Then
                Return Nothing
            End If

            Dim fact2 As String = _FileHandler.GetStringEntry("WorkerFactory2Obj")
            ' The second argument makes the type-name lookup ignore case.
            GetHttp2Factory = _WrkFact2Asm.CreateInstance(fact2, True)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as GetHttp2Factory, for the HTTP/2 worker named by Worker2Object.
    ''' </summary>
    Public Function GetHttp2Worker() As ObleZa.Common.Server.HTTPv2.IKsHttp2Worker
        Try
            If _Worker2Asm Is Nothing Then
                Return Nothing
            End If

            Dim worker2 As String = _FileHandler.GetStringEntry("Worker2Object")
            GetHttp2Worker = _Worker2Asm.CreateInstance(worker2, True)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reload loop: about every 20 ms it checks whether _SettingUpdtInterv seconds have passed
    ''' since the last check, and if so reloads the file when its last write time differs from that
    ''' of the last successful reload.
    ''' </summary>
    Private Sub DoReadWork()
        ' Starts at 1900 so the first check after startup reloads an existing file, even if it is
        ' unchanged since the initial ReadData.
        Dim FileTime As DateTime = New DateTime(1900, 1, 1, 0, 0, 0)
        ' The first check comes one full interval after the thread starts; with an interval of 15
        ' it happens after about 15 seconds.
        Dim LastTime As DateTime = Now
        Dim tSpan As TimeSpan
        Dim CurTime As DateTime
        Try
            Do
                CurTime = Now
                tSpan = CurTime.Subtract(LastTime)
                ' The interval is read on each pass, so a reload that changes SettingUpdteInterv
                ' takes effect for the next check.
                If tSpan.TotalSeconds >= _SettingUpdtInterv Then
                    ' A check that finds a read in progress or a stop request is skipped, and the
                    ' next one comes a full interval later.
                    If (Not _ReadBussy) And (Not _StopAutoUpdte) Then
                        Dim StartWait As DateTime = Now
                        Dim HadTimeOut As Boolean = False
                        ' Waits while a read is in progress, sleeping 20 ms per pass; since the
                        ' outer test saw no read running, this usually ends after one pass.
                        Do
                            CurTime = Now
                            tSpan = CurTime.Subtract(StartWait)
                            ' More than 2 seconds of waiting counts as a timeout.
                            HadTimeOut = (tSpan.TotalSeconds > 2)
                            Threading.Thread.Sleep(20)
                        Loop While _ReadBussy AndAlso (Not _StopAutoUpdte) AndAlso Not HadTimeOut
                        ' On timeout this check is abandoned without reading; the next attempt
                        ' comes a full interval later.
                        If HadTimeOut Then
                            WriteLog("KsSvrHttpSvrConfig.DoReadWork: TIMEOUT - Can not read settings.")
                        ElseIf Not _StopAutoUpdte Then
                            If Not _FileHandler Is Nothing Then
                                ' The file path is taken from the handler on each check.
                                Dim fi As IO.FileInfo = New IO.FileInfo(_FileHandler.FilePathName)
                                If fi.Exists Then
                                    ' Any difference in write time triggers a reload, including a
                                    ' file replaced by an older copy.
                                    If Not DateTime.Compare(fi.LastWriteTime, FileTime) = 0 Then
                                        ' Calls ReadData on this thread; its Synchronized lock
                                        ' serializes the reload with any read started by another
                                        ' caller.
                                        If Not ReadData() Then
                                            WriteLog("KsSvrHttpSvrConfig.DoReadWork: ""ReadData""-function returns ""FALSE""")
                                        Else
                                            WriteLog("KsSvrHttpSvrConfig.DoReadWork: Last Settings read at " & Now.ToString("dd/MM/yyyy HH:mm:ss"))
                                            ' Recorded only after a successful read, so a failed
                                            ' reload is retried at the next interval even if the
                                            ' file is not touched again.
                                            FileTime = fi.LastWriteTime
                                        End If
                                    End If
                                Else
                                    ' A missing file is traced at each check and the thread keeps
                                    ' running.
                                    WriteLog("KsSvrHttpSvrConfig.DoReadWork: Settingsfile """ & _FileHandler.FilePathName & """ not existing!")
                                End If
                            End If
                        End If
                    End If
                    ' The interval restarts after every check, whatever its outcome.
                    LastTime = Now
                End If
                ' Keeps the loop from spinning; the exit test then ends it on a stop request or
                ' when a reload turned auto-update off.
                Threading.Thread.Sleep(20)
            Loop Until _StopAutoUpdte Or Not _SettingAutoUpdte
            ' Traced only for a stop request; when auto-update was switched off in the file, the
            ' loop ends without this message.
            If _StopAutoUpdte Then
                WriteLog("KsSvrHttpSvrConfig.DoReadWork: Thread is stopped normally")
            End If
        Catch ex As Threading.ThreadAbortException
            ' Raised when Dispose aborts the thread after its wait expires.
            WriteLog("KsSvrHttpSvrConfig.DoReadWork: Thread canceled by ""ThreadAbortException""")
        Catch ex As Exception
            WriteLog(KsSvrHelpers.GetErrMsgToLine(ex, "KsSvrHttpSvrConfig.DoReadWork: "))
        End Try
        ' Resets the stop flag and the thread field so a later ReadData with auto-update on can
        ' start a fresh thread.
        _StopAutoUpdte = False
        _MyThread = Nothing
        WriteLog("KsSvrHttpSvrConfig.DoReadWork: DoReadWork leaved!")
    End Sub
    ''' <summary>
    ''' Writes under the "SETTING" tag; does nothing before the main logger exists and swallows any
    ''' logging error, so it never disturbs the caller.
    ''' </summary>
    Private Sub WriteLog(ByVal Message As String)
        Try
            If Not _MainLog Is Nothing Then
                _MainLog.AddTraceEntryEX(Message, "SETTING")
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Factory-Functions"
    ''' <summary>
    ''' Creates a connection worker through the factory object from ReadData; Nothing when no
    ''' factory is set or when it throws.
    ''' </summary>
    Public Function GetNewWorkerFromFactory() As ObleZa.Common.Server.HTTP.IKsHttpWorker
        Try
            If _WrkFactObj Is Nothing Then
                Return Nothing
            Else
                Return _WrkFactObj.CreateWorker()
            End If
        Catch ex As Exception
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"" from Factory: " & ex.Message)

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' When no factory is set, IsOK is set to True and Nothing is returned, so the caller sees
    ''' success with no worker; otherwise the factory sets IsOK. On an exception this code leaves
    ''' IsOK untouched.
    ''' </summary>
    Public Function GetNewWorkerFromFactory(ByRef IsOK As Boolean) As ObleZa.Common.Server.HTTP.IKsHttpWorker
        Try
            If _WrkFactObj Is Nothing Then
                IsOK = True
                Return Nothing
            Else
                Return _WrkFactObj.CreateWorker(IsOK)
            End If
        Catch ex As Exception
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"" from Factory: " & ex.Message)

            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Without a factory, only the ID "standard" (any case) yields the built-in worker, which here
    ''' gets no settings object; with a factory, the ID is passed on unchanged. A Nothing ID makes
    ''' ToLower throw, which is traced and returns Nothing.
    ''' </summary>
    Public Function GetNewWorkerFromFactory(ByVal WorkerID As String) As ObleZa.Common.Server.HTTP.IKsHttpWorker
        Try
            If _WrkFactObj Is Nothing Then
                If WorkerID.ToLower.Equals("standard") Then
                    Return New KsHttpSvrClntStandardWorker
                Else
                    Return Nothing
                End If
            Else
                Return _WrkFactObj.CreateWorker(WorkerID)
            End If
        Catch ex As Exception

            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"", ID: """ & WorkerID & """ from Factory: " & ex.Message)


            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Combines the two previous rules: without a factory, IsOK becomes True and the ID decides
    ''' between the standard worker and Nothing.
    ''' </summary>
    Public Function GetNewWorkerFromFactory(ByVal WorkerID As String, ByRef IsOK As Boolean) As ObleZa.Common.Server.HTTP.IKsHttpWorker
        Try
            If _WrkFactObj Is Nothing Then
                IsOK = True
                If WorkerID.ToLower.Equals("standard") Then
                    Return New KsHttpSvrClntStandardWorker
                Else
                    Return Nothing
                End If
            Else
                Return _WrkFactObj.CreateWorker(WorkerID, IsOK)
            End If
        Catch ex As Exception
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"", ID: """ & WorkerID & """ from Factory: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Server-control counterpart of the connection-worker factory functions, using the factory
    ''' from SvrWrkFactory.
    ''' </summary>
    Public Function GetNewSvrWrkFromFactory() As ObleZa.Common.Server.DEX.IKsDexWorker
        Try
            If _SvrWrkFactObj Is Nothing Then
                Return Nothing
            Else
                Return _SvrWrkFactObj.CreateWorker()
            End If
        Catch ex As Exception
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"" from Factory: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same IsOK rule: True with Nothing when no factory is set.
    ''' </summary>
    Public Function GetNewSvrWrkFromFactory(ByRef IsOK As Boolean) As ObleZa.Common.Server.DEX.IKsDexWorker
        Try
            If _SvrWrkFactObj Is Nothing Then
                IsOK = True
                Return Nothing
            Else
                Return _SvrWrkFactObj.CreateWorker(IsOK)
            End If
        Catch ex As Exception
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"" from Factory: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Without a factory, "standard" in any case selects the standard server-control worker.
    ''' </summary>
    Public Function GetNewSvrWrkFromFactory(ByVal WorkerID As String) As ObleZa.Common.Server.DEX.IKsDexWorker
        Try
            If _SvrWrkFactObj Is Nothing Then
                If WorkerID.ToLower.Equals("standard") Then
                    Return New KsDexSvrStdServerControlWorker
                Else
                    Return Nothing
                End If
            Else
                Return _SvrWrkFactObj.CreateWorker(WorkerID)
            End If
        Catch ex As Exception
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"", ID: """ & WorkerID & """ from Factory: " & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same as the previous overload plus the IsOK rule.
    ''' </summary>
    Public Function GetNewSvrWrkFromFactory(ByVal WorkerID As String, ByRef IsOK As Boolean) As ObleZa.Common.Server.DEX.IKsDexWorker
        Try
            If _SvrWrkFactObj Is Nothing Then
                IsOK = True
                If WorkerID.ToLower.Equals("standard") Then
                    Return New KsDexSvrStdServerControlWorker
                Else
                    Return Nothing
                End If
            Else
                Return _SvrWrkFactObj.CreateWorker(WorkerID, IsOK)
            End If
        Catch ex As Exception
            _MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"", ID: """ & WorkerID & """ from Factory: " & ex.Message)
            Return Nothing
        End Try
    End Function
#End Region


#Region "IDisposable Support"
    ''' <summary>
    ''' Once set, later Dispose calls do nothing.
    ''' </summary>
    Private _disposedValue As Boolean = False ' So it can detect redundant calls

    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return _disposedValue
        End Get
    End Property

    ' This code added by Visual Basic to implement the Dispose() method properly.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Stopping the reload thread happens whether or not disposing is True.
        If Not Me._disposedValue Then
            If disposing Then
                ' Dispose other managed resources.
            End If
            If Not _MyThread Is Nothing Then
                Try
                    Dim StartWait As DateTime = Now
                    Dim HadTimeOut As Boolean = False
                    ' Asks DoReadWork to leave its loop; the thread clears _MyThread as it exits,
                    ' which ends the wait below.
                    _StopAutoUpdte = True

                    ' Busy-waits up to 500 ms; the thread sleeps 20 ms between checks, so it
                    ' normally exits well within that unless it is inside a long ReadData.
                    Do
                        Dim CurTime = Now
                        Dim tSpan = CurTime.Subtract(StartWait)
                        HadTimeOut = (tSpan.TotalMilliseconds > 500)
                    Loop While (Not _MyThread Is Nothing) AndAlso Not HadTimeOut
                    If Not _MyThread Is Nothing Then
                        ' Ends the thread if it has not exited in time; DoReadWork catches the
                        ' resulting ThreadAbortException, and any exception from Abort itself is
                        ' swallowed here.
                        _MyThread.Abort()
                    End If
                Catch ex As Exception

                End Try

            End If

            ' Free other resources that can be used by the methods of the object.
        End If
        ' Set even when the thread could not be stopped, so Dispose is not retried.
        Me._disposedValue = True
    End Sub


    ' Do not change or add Overridable to the code in this region.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change or add any code in here. Put cleanup code in
        ' Dispose(ByVal disposing As Boolean).
        Dispose(True)
        ' Clear any system resource pointer in object.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
