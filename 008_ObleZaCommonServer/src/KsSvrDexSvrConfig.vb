' Reads the server configuration through a KsSvrConfigFileHandler and turns its entries into ready
' objects: loggers, per-channel connection parameters, X509 certificates, dynamically loaded
' assemblies, and factories that create workers and broadcasters. ReadData must run first and
' succeed. It builds the main logger before anything else, because every later step writes trace
' entries to it. It also fills the fields that the logger, parameter, certificate and Get* members
' return. Most simple properties instead query the file handler on every call, so they follow the
' handler's current data, while the fields change only when ReadData runs again.
Imports ObleZa.Common.Server.DEX
Imports System.Reflection
Imports System.Security
Imports System.Security.Cryptography.X509Certificates


''' <summary>
''' Holds one configuration snapshot for four channels: main, broadcast, server control and server
''' broadcast. Each channel has its own logger, connection parameters and optional certificate, and
''' all four follow the same entry-key prefixes.
''' </summary>
Public Class KsSvrDexSvrConfig
	Implements IDisposable

	''' <summary>
	''' Single source of all configuration entries. The properties read through it live, and
	''' ReadData copies values from it into the fields below.
	''' </summary>
	Private _FileHandler As KsSvrConfigFileHandler

	' Handling-Vars
	Private _Loaded As Boolean = False

	' Certificate
	Private _MainX509 As X509Certificate2 = Nothing
	''' <summary>
	''' Channel certificates stay Nothing unless ReadData finds the matching *_UseSSL entry true and
	''' loading succeeds. The three non-main ones can be copied from _MainX509 when their own
	''' certificate file entry is empty.
	''' </summary>
	Private _BrdCstX509 As X509Certificate2 = Nothing
	Private _SvrCtrlX509 As X509Certificate2 = Nothing
	Private _SvrBrdCstX509 As X509Certificate2 = Nothing

	' Logger
	Private _MainLog As KsTcpSvrCommonLogger
	''' <summary>
	''' Optional channel loggers, created only when the matching *_HasLogger entry is true.
	''' Otherwise they stay Nothing and the logger properties return Nothing.
	''' </summary>
	Private _BrdCstLog As KsTcpSvrCommonLogger
	Private _SvrCtrlLog As KsTcpSvrCommonLogger
	Private _SvrBrdCstLog As KsTcpSvrCommonLogger

	' Assembly
	Private _WrkBrdCstAsm As Assembly
	''' <summary>
	''' Assemblies loaded with Assembly.LoadFrom during ReadData. A field stays Nothing when its
	''' path entry is empty or loading threw, and the factory methods below then fall back to
	''' standard types or return Nothing.
	''' </summary>
	Private _SvrBrdCstAsm As Assembly
	Private _SvrLoopAsm As Assembly
	Private _UsrDataReaderAsm As Assembly
	Private _UsrDataObjectAsm As Assembly

	' Uses Streaming
	Private _SvrConns_UseStreaming As Boolean = False
	''' <summary>
	''' Streaming settings are copied once by ReadData, so later changes in the file handler are not
	''' seen until ReadData runs again.
	''' </summary>
	Private _SvrConns_StreamDir As String = String.Empty
	Private _SvrConns_StreamerReopen As Boolean = False

	' Dex-Worker
	Private _WorkerObjName As String = String.Empty
	''' <summary>
	''' Set together with _WorkerObjName only when the assembly loads. GetNewWorkerObj re-reads the
	''' object name from the handler instead of using this name field.
	''' </summary>
	Private _WorkerAsm As Assembly

	''' <summary>
	''' The factory object is created right after its assembly loads, in the same Try. If the
	''' assembly loads but CreateInstance fails, the assembly field is set while the factory stays
	''' Nothing.
	''' </summary>
	Private _WrkFactAsm As Assembly
	Private _WrkFactObj As IKsDexWorkerFactory

	''' <summary>
	''' Server-control counterparts of the connection worker fields, filled from the SvrWrk*
	''' entries.
	''' </summary>
	Private _SvrWorkerObjName As String = String.Empty
	Private _SvrWorkerAsm As Assembly

	''' <summary>
	''' Server-control worker factory. GetNewSvrWrkFromFactory returns Nothing, or a standard worker
	''' for the ID "standard", while this is Nothing.
	''' </summary>
	Private _SvrWrkFactAsm As Assembly
	Private _SvrWrkFactObj As IKsDexWorkerFactory

	' Connection-Parameters
	Private _MainConnParams As KsSvrConnParams
	''' <summary>
	''' Filled member by member in ReadData from the *Chnl_ entry groups, one group per channel, and
	''' exposed by the ConnParams* properties.
	''' </summary>
	Private _BrdCstConnParams As KsSvrConnParams
	Private _SvrCtrlConnParams As KsSvrConnParams
	Private _SvrBrdCstConnParams As KsSvrConnParams

	''' <summary>
	''' Uses the file handler's own default constructor, so the file location is decided by
	''' KsSvrConfigFileHandler.
	''' </summary>
	Public Sub New()
		_FileHandler = New KsSvrConfigFileHandler
	End Sub

	''' <summary>
	''' Passes the given path to the file handler. Nothing is read until ReadData is called.
	''' </summary>
	Public Sub New(ByVal CnfFilePathName As String)
		_FileHandler = New KsSvrConfigFileHandler(CnfFilePathName)
	End Sub

	''' <summary>
	''' True only after the last ReadData call ran to the end without an exception escaping. Each
	''' call resets it to False first.
	''' </summary>
	Public ReadOnly Property DataLoaded() As Boolean
		Get
			Return _Loaded
		End Get
	End Property

	''' <summary>
	''' Loads the file and builds all loggers, parameters, assemblies and certificates in a fixed
	''' order. It returns False if the file cannot be read or any step throws outside its own Try.
	''' Failures in assembly or certificate loading are caught locally: assembly failures are
	''' logged, certificate failures leave the certificate Nothing, and neither stops the method
	''' from returning True.
	''' </summary>
	Public Function ReadData() As Boolean
		' Cleared first so that a failed or interrupted reload is never reported as loaded, even
		' if an earlier call succeeded.
		Me._Loaded = False
		' If the file cannot be read, all previously built fields keep their old values; only the
		' loaded flag changes.
		If Not _FileHandler.ReadData() Then
			Return False
		End If
		Try
			' This one file name is handed to all four loggers as their second constructor
			' argument. The per-type file names are set separately afterwards.
			Dim LogFile As String = _FileHandler.GetStringEntry("ServerThreadLogFileName")
			' Stp 1: set the loger
			' first the Server-Main-Logger
			Me._MainLog = New KsTcpSvrCommonLogger("MainLogger", LogFile)
			' The main logger must exist and be started before any other step, because every later
			' step, including the conditional loggers, writes trace entries to _MainLog.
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

				' MainLocalIP reads Main_LocalIP live from the handler. All four loggers get the
				' main channel's IP, not their own channel's.
				.ServerIP = Me.MainLocalIP
				' Started only after every property is assigned, so the logger begins with its
				' full settings. The trace entry on the next line relies on the logger having been
				' started.
				.Start(True)
				' eintrag in den logger
				.AddTraceEntry("CONFIG-INIT: Main Logger initialized")
			End With
			' Broadcast-Logger
			If _FileHandler.GetBoolEntry("BrdCst_HasLogger") Then
				' Same setup as the main logger but with the BrdCst_ key prefix. When
				' BrdCst_HasLogger is false, _BrdCstLog keeps whatever it held before: Nothing on
				' a first load, or an earlier logger on a reload.
				Me._BrdCstLog = New KsTcpSvrCommonLogger("BrdCstMainLogger", LogFile)
				With _BrdCstLog
					.TraficLogFile = _FileHandler.GetStringEntry("BrdCst_TraficLogFile")
					.DataLogFile = _FileHandler.GetStringEntry("BrdCst_DataLogFile")
					.TraceLogFile = _FileHandler.GetStringEntry("BrdCst_TraceLogFile")
					.UserLogFile = _FileHandler.GetStringEntry("BrdCst_UserLogFile")
					.TimeMessureLogFile = _FileHandler.GetStringEntry("BrdCst_TimeLogFile")
					.WriteInterval = _FileHandler.GetInt32Entry("BrdCst_WriteInteval")
					.FileDateFormat = _FileHandler.GetStringEntry("BrdCst_FileDateFormat")
					.EntryDateFormat = _FileHandler.GetStringEntry("BrdCst_EntryDateFormat")
					.FileExtension = _FileHandler.GetStringEntry("BrdCst_LogFileExtension")

					.NewDataLogInterval = _FileHandler.GetInt32Entry("BrdCst_NewDataLogInterval")
					.NewTraceLogInterval = _FileHandler.GetInt32Entry("BrdCst_NewTraceLogInterval")
					.NewTraficLogInterval = _FileHandler.GetInt32Entry("BrdCst_NewTraficLogInterval")
					.NewUserLogInterval = _FileHandler.GetInt32Entry("BrdCst_NewUserLogInterval")
					.NewTimeMessureLogInterval = _FileHandler.GetInt32Entry("BrdCst_NewTimeLogInterval")

					.MaxTraceEntryLength = _FileHandler.GetInt32Entry("BrdCst_MaxTraceEntryLength")
					.MaxTraficEntryLength = _FileHandler.GetInt32Entry("BrdCst_MaxTraficEntryLength")
					.MaxDataEntryLength = _FileHandler.GetInt32Entry("BrdCst_MaxDataEntryLength")
					.MaxUserEntryLength = _FileHandler.GetInt32Entry("BrdCst_MaxUserEntryLength")

					.ServerIP = Me.MainLocalIP
					.Start(True)
					' eintrag in den logger
					.AddTraceEntry("CONFIG-INIT: Logger initialized")
				End With
				' eintrag in den logger
				_MainLog.AddTraceEntry("CONFIG-INIT: Broad-Cast-Logger initialized")
			Else
				' eintrag in den logger
				_MainLog.AddTraceEntry("CONFIG-INIT: NO Broad-Cast-Logger set")
			End If
			' Servercontrol-Logger
			If _FileHandler.GetBoolEntry("SvrCtrl_HasLogger") Then
				' Server-control logger, set up from the SvrCtrl_ keys in the same way. Its
				' outcome is recorded in the main logger, not in its own.
				Me._SvrCtrlLog = New KsTcpSvrCommonLogger("SvrLogger", LogFile)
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

					.ServerIP = Me.MainLocalIP
					.Start(True)
					' eintrag in den logger
					.AddTraceEntry("CONFIG-INIT: Logger initialized")
				End With
				' eintrag in den logger
				_MainLog.AddTraceEntry("CONFIG-INIT: Server-Control-Logger initialized")
			Else
				' eintrag in den logger
				_MainLog.AddTraceEntry("CONFIG-INIT: NO Server-Control-Logger set")
			End If
			' Server-Broadcast-Logger
			If _FileHandler.GetBoolEntry("SvrBrdCst_HasLogger") Then
				' Server-broadcast logger from the SvrBrdCst_ keys. As with the others, it is
				' created only when its HasLogger flag is true.
				Me._SvrBrdCstLog = New KsTcpSvrCommonLogger("BrdCstSvrLogger", LogFile)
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

					.ServerIP = Me.MainLocalIP
					.Start(True)
					' eintrag in den logger
					.AddTraceEntry("CONFIG-INIT: Logger initialized")
				End With
				' eintrag in den logger
				_MainLog.AddTraceEntry("CONFIG-INIT: SERVER-Broad-Cast-Logger initialized")
			Else
				' eintrag in den logger
				_MainLog.AddTraceEntry("CONFIG-INIT: NO SERVER-Broad-Cast-Logger set")
			End If

			' Snapshot of the streaming entries. The three properties further down return these
			' copies rather than querying the handler.
			_SvrConns_UseStreaming = _FileHandler.GetBoolEntry("SvrConns_UseDataStream")
			_SvrConns_StreamDir = _FileHandler.GetStringEntry("SvrConns_DataStreamDir")
			' Reads through the public FileHandler property, which returns the same _FileHandler
			' instance.
			_SvrConns_StreamerReopen = FileHandler.GetBoolEntry("SvrConns_StreamerReopen")

			' logging
			' main-channel
			_MainConnParams.FireDataInEvents = _FileHandler.GetBoolEntry("MainChnl_FireDataInEvents")
			' Main channel parameters. Flags come from GetBoolEntry and times or modes from
			' GetInt32Entry, each from a MainChnl_ key. The key names are used exactly as spelled
			' here, so a config file must carry the same spelling.
			_MainConnParams.FireDataOutEvents = _FileHandler.GetBoolEntry("MainChnl_FireDataOutEvents")
			_MainConnParams.FireWorkerEvents = _FileHandler.GetBoolEntry("MainChnl_FireWorkerEvents")
			_MainConnParams.GenSleepTime = _FileHandler.GetInt32Entry("MainChnl_SleepTime")
			_MainConnParams.GenMaxStopTime = _FileHandler.GetInt32Entry("MainChnl_StopTime")
			_MainConnParams.GenActionTimeOut = _FileHandler.GetInt32Entry("MainChnl_ActionTimeOut")
			_MainConnParams.GenMaxConnDuration = _FileHandler.GetInt32Entry("MainChnl_MaxConnDruation")
			_MainConnParams.GenExternWorkerTimeOut = _FileHandler.GetInt32Entry("MainChnl_ExternWorkerTimeOut")
			_MainConnParams.GenFireTraceEvents = _FileHandler.GetInt32Entry("MainChnl_FireTraceEvents")

			_MainConnParams.DexAsyncMode = _FileHandler.GetInt32Entry("MainChnl_AsyncMode")
			_MainConnParams.DexIsBroadCastChannel = _FileHandler.GetBoolEntry("MainChnl_IsBroadCastChannel")
			_MainConnParams.DexOnlyConnWithBroadCast = _FileHandler.GetBoolEntry("MainChnl_OnlyConnWithBrdCst")
			_MainConnParams.DexBroadCastOnlyWithUser = _FileHandler.GetBoolEntry("MainChnl_BroadCastOnlyWithUser")
			_MainConnParams.DexAckHeartBeat = _FileHandler.GetBoolEntry("MainChnl_AckHeartBeat")
			_MainConnParams.DexClientAnswerTimeOut = _FileHandler.GetInt32Entry("MainChnl_ClientAnswerTimeOut")
			_MainConnParams.DexFireUserLogEvents = _FileHandler.GetBoolEntry("MainChnl_FireUserLogEvents")
			_MainConnParams.DexLogDataIncomeHeartBeats = _FileHandler.GetBoolEntry("MainChnl_LogDataInHeartBeats")
			_MainConnParams.DexLogDataOutgoHeartBeats = _FileHandler.GetBoolEntry("MainChnl_LogDataOutHeartBeats")
			_MainConnParams.DexLogTraficIncomeHeartBeats = _FileHandler.GetBoolEntry("MainChnl_LogTraficInHeartBeats")
			_MainConnParams.DexLogTraficOutgoHeartbeats = _FileHandler.GetBoolEntry("MainChnl_LogTraficOutHeartBeats")
			_MainConnParams.DexRequiresLoggedInUser = _FileHandler.GetBoolEntry("MainChnl_RequiresLoggedInUser")
			' Server-Logging
			_MainConnParams.LogDataIncoming = _FileHandler.GetBoolEntry("MainChnl_LogDataIncoming")
			_MainConnParams.LogDataOutgoing = _FileHandler.GetBoolEntry("MainChnl_LogDataOutgoing")
			' eintrag in den logger
			_MainLog.AddTraceEntry("CONFIG-INIT: Main-connection parameters set")

			' broadcast-channel
			_BrdCstConnParams.FireDataInEvents = _FileHandler.GetBoolEntry("BrdCstChnl_FireDataInEvents")
			' Broadcast channel parameters, the same set of members as the main channel but read
			' from BrdCstChnl_ keys.
			_BrdCstConnParams.FireDataOutEvents = _FileHandler.GetBoolEntry("BrdCstChnl_FireDataOutEvents")
			_BrdCstConnParams.FireWorkerEvents = _FileHandler.GetBoolEntry("BrdCstChnl_FireWorkerEvents")
			_BrdCstConnParams.GenSleepTime = _FileHandler.GetInt32Entry("BrdCstChnl_SleepTime")
			_BrdCstConnParams.GenMaxStopTime = _FileHandler.GetInt32Entry("BrdCstChnl_StopTime")
			_BrdCstConnParams.GenActionTimeOut = _FileHandler.GetInt32Entry("BrdCstChnl_ActionTimeOut")
			_BrdCstConnParams.GenMaxConnDuration = _FileHandler.GetInt32Entry("BrdCstChnl_MaxConnDruation")
			_BrdCstConnParams.GenExternWorkerTimeOut = _FileHandler.GetInt32Entry("BrdCstChnl_ExternWorkerTimeOut")
			_BrdCstConnParams.GenFireTraceEvents = _FileHandler.GetInt32Entry("BrdCstChnl_FireTraceEvents")

			_BrdCstConnParams.DexAsyncMode = _FileHandler.GetInt32Entry("BrdCstChnl_AsyncMode")
			_BrdCstConnParams.DexIsBroadCastChannel = _FileHandler.GetBoolEntry("BrdCstChnl_IsBroadCastChannel")
			_BrdCstConnParams.DexOnlyConnWithBroadCast = _FileHandler.GetBoolEntry("BrdCstChnl_OnlyConnWithBrdCst")
			_BrdCstConnParams.DexBroadCastOnlyWithUser = _FileHandler.GetBoolEntry("BrdCstChnl_BroadCastOnlyWithUser")
			_BrdCstConnParams.DexAckHeartBeat = _FileHandler.GetBoolEntry("BrdCstChnl_AckHeartBeat")
			_BrdCstConnParams.DexClientAnswerTimeOut = _FileHandler.GetInt32Entry("BrdCstChnl_ClientAnswerTimeOut")
			_BrdCstConnParams.DexFireUserLogEvents = _FileHandler.GetBoolEntry("BrdCstChnl_FireUserLogEvents")
			_BrdCstConnParams.DexLogDataIncomeHeartBeats = _FileHandler.GetBoolEntry("BrdCstChnl_LogDataInHeartBeats")
			_BrdCstConnParams.DexLogDataOutgoHeartBeats = _FileHandler.GetBoolEntry("BrdCstChnl_LogDataOutHeartBeats")
			_BrdCstConnParams.DexLogTraficIncomeHeartBeats = _FileHandler.GetBoolEntry("BrdCstChnl_LogTraficInHeartBeats")
			_BrdCstConnParams.DexLogTraficOutgoHeartbeats = _FileHandler.GetBoolEntry("BrdCstChnl_LogTraficOutHeartBeats")
			_BrdCstConnParams.DexRequiresLoggedInUser = _FileHandler.GetBoolEntry("BrdCstChnl_RequiresLoggedInUser")
			' Server-Logging
			_BrdCstConnParams.LogDataIncoming = _FileHandler.GetBoolEntry("BrdCstChnl_LogDataIncoming")
			_BrdCstConnParams.LogDataOutgoing = _FileHandler.GetBoolEntry("BrdCstChnl_LogDataOutgoing")
			' eintrag in den logger
			_MainLog.AddTraceEntry("CONFIG-INIT: Broadcast-connection parameters set")

			' servercontrol-channel
			_SvrCtrlConnParams.FireDataInEvents = _FileHandler.GetBoolEntry("SvrCtrlChnl_FireDataInEvents")
			' Server-control channel parameters from SvrCtrlChnl_ keys, in the same member order.
			_SvrCtrlConnParams.FireDataOutEvents = _FileHandler.GetBoolEntry("SvrCtrlChnl_FireDataOutEvents")
			_SvrCtrlConnParams.FireWorkerEvents = _FileHandler.GetBoolEntry("SvrCtrlChnl_FireWorkerEvents")
			_SvrCtrlConnParams.GenSleepTime = _FileHandler.GetInt32Entry("SvrCtrlChnl_SleepTime")
			_SvrCtrlConnParams.GenMaxStopTime = _FileHandler.GetInt32Entry("SvrCtrlChnl_StopTime")
			_SvrCtrlConnParams.GenActionTimeOut = _FileHandler.GetInt32Entry("SvrCtrlChnl_ActionTimeOut")
			_SvrCtrlConnParams.GenMaxConnDuration = _FileHandler.GetInt32Entry("SvrCtrlChnl_MaxConnDruation")
			_SvrCtrlConnParams.GenExternWorkerTimeOut = _FileHandler.GetInt32Entry("SvrCtrlChnl_ExternWorkerTimeOut")
			_SvrCtrlConnParams.GenFireTraceEvents = _FileHandler.GetInt32Entry("SvrCtrlChnl_FireTraceEvents")

			_SvrCtrlConnParams.DexAsyncMode = _FileHandler.GetInt32Entry("SvrCtrlChnl_AsyncMode")
			_SvrCtrlConnParams.DexIsBroadCastChannel = _FileHandler.GetBoolEntry("SvrCtrlChnl_IsBroadCastChannel")
			_SvrCtrlConnParams.DexOnlyConnWithBroadCast = _FileHandler.GetBoolEntry("SvrCtrlChnl_OnlyConnWithBrdCst")
			_SvrCtrlConnParams.DexBroadCastOnlyWithUser = _FileHandler.GetBoolEntry("SvrCtrlChnl_BroadCastOnlyWithUser")
			_SvrCtrlConnParams.DexAckHeartBeat = _FileHandler.GetBoolEntry("SvrCtrlChnl_AckHeartBeat")
			_SvrCtrlConnParams.DexClientAnswerTimeOut = _FileHandler.GetInt32Entry("SvrCtrlChnl_ClientAnswerTimeOut")
			_SvrCtrlConnParams.DexFireUserLogEvents = _FileHandler.GetBoolEntry("SvrCtrlChnl_FireUserLogEvents")
			_SvrCtrlConnParams.DexLogDataIncomeHeartBeats = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogDataInHeartBeats")
			_SvrCtrlConnParams.DexLogDataOutgoHeartBeats = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogDataOutHeartBeats")
			_SvrCtrlConnParams.DexLogTraficIncomeHeartBeats = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogTraficInHeartBeats")
			_SvrCtrlConnParams.DexLogTraficOutgoHeartbeats = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogTraficOutHeartBeats")
			_SvrCtrlConnParams.DexRequiresLoggedInUser = _FileHandler.GetBoolEntry("SvrCtrlChnl_RequiresLoggedInUser")
			' Server-Logging
			_SvrCtrlConnParams.LogDataIncoming = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogDataIncoming")
			_SvrCtrlConnParams.LogDataOutgoing = _FileHandler.GetBoolEntry("SvrCtrlChnl_LogDataOutgoing")
			' eintrag in den logger
			_MainLog.AddTraceEntry("CONFIG-INIT: Servercontrol-connection parameters set")

			' servercontrol-broadcast-channel
			_SvrBrdCstConnParams.FireDataInEvents = _FileHandler.GetBoolEntry("SvrBrdCstChnl_FireDataInEvents")
			' Server-broadcast channel parameters from SvrBrdCstChnl_ keys. After this block all
			' four parameter sets are filled and the optional assemblies are loaded.
			_SvrBrdCstConnParams.FireDataOutEvents = _FileHandler.GetBoolEntry("SvrBrdCstChnl_FireDataOutEvents")
			_SvrBrdCstConnParams.FireWorkerEvents = _FileHandler.GetBoolEntry("SvrBrdCstChnl_FireWorkerEvents")
			_SvrBrdCstConnParams.GenSleepTime = _FileHandler.GetInt32Entry("SvrBrdCstChnl_SleepTime")
			_SvrBrdCstConnParams.GenMaxStopTime = _FileHandler.GetInt32Entry("SvrBrdCstChnl_StopTime")
			_SvrBrdCstConnParams.GenActionTimeOut = _FileHandler.GetInt32Entry("SvrBrdCstChnl_ActionTimeOut")
			_SvrBrdCstConnParams.GenMaxConnDuration = _FileHandler.GetInt32Entry("SvrBrdCstChnl_MaxConnDruation")
			_SvrBrdCstConnParams.GenExternWorkerTimeOut = _FileHandler.GetInt32Entry("SvrBrdCstChnl_ExternWorkerTimeOut")
			_SvrBrdCstConnParams.GenFireTraceEvents = _FileHandler.GetInt32Entry("SvrBrdCstChnl_FireTraceEvents")

			_SvrBrdCstConnParams.DexAsyncMode = _FileHandler.GetInt32Entry("SvrBrdCstChnl_AsyncMode")
			_SvrBrdCstConnParams.DexIsBroadCastChannel = _FileHandler.GetBoolEntry("SvrBrdCstChnl_IsBroadCastChannel")
			_SvrBrdCstConnParams.DexOnlyConnWithBroadCast = _FileHandler.GetBoolEntry("SvrBrdCstChnl_OnlyConnWithBrdCst")
			_SvrBrdCstConnParams.DexBroadCastOnlyWithUser = _FileHandler.GetBoolEntry("SvrBrdCstChnl_BroadCastOnlyWithUser")
			_SvrBrdCstConnParams.DexAckHeartBeat = _FileHandler.GetBoolEntry("SvrBrdCstChnl_AckHeartBeat")
			_SvrBrdCstConnParams.DexClientAnswerTimeOut = _FileHandler.GetInt32Entry("SvrBrdCstChnl_ClientAnswerTimeOut")
			_SvrBrdCstConnParams.DexFireUserLogEvents = _FileHandler.GetBoolEntry("SvrBrdCstChnl_FireUserLogEvents")
			_SvrBrdCstConnParams.DexLogDataIncomeHeartBeats = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogDataInHeartBeats")
			_SvrBrdCstConnParams.DexLogDataOutgoHeartBeats = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogDataOutHeartBeats")
			_SvrBrdCstConnParams.DexLogTraficIncomeHeartBeats = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogTraficInHeartBeats")
			_SvrBrdCstConnParams.DexLogTraficOutgoHeartbeats = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogTraficOutHeartBeats")
			_SvrBrdCstConnParams.DexRequiresLoggedInUser = _FileHandler.GetBoolEntry("SvrBrdCstChnl_RequiresLoggedInUser")
			' Server-Logging
			_SvrBrdCstConnParams.LogDataIncoming = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogDataIncoming")
			_SvrBrdCstConnParams.LogDataOutgoing = _FileHandler.GetBoolEntry("SvrBrdCstChnl_LogDataOutgoing")
			_MainLog.AddTraceEntry("CONFIG-INIT: Server-broadcast-connection parameters set")
			' Each optional assembly is loaded only when its path entry is non-empty. An empty
			' entry leaves the field as it was, so the matching Get* method uses its fallback.
			If _FileHandler.GetStringEntry("WorkerAssembly").Length > 0 Then
				' Connection-Worker-Assembly
				Try
					' A failed load is only logged. _WorkerObjName is assigned after the load, so
					' it is left unchanged when LoadFrom throws.
					Me._WorkerAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("WorkerAssembly"))
					Me._WorkerObjName = _FileHandler.GetStringEntry("WorkerObject")
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Worker-Assembly """ & _FileHandler.GetStringEntry("WorkerAssembly") & """ loaded")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Connection-Worker-Assembly"": " & ex.Message)
				End Try
			End If

			' The worker factory needs two entries: WorkerFactory gives the assembly path and
			' WorkerFactoryObj the type name. Both are needed for GetNewWorkerFromFactory to use a
			' factory.
			If _FileHandler.GetStringEntry("WorkerFactory").Length > 0 Then
				' Connection-Worker-Factory-Assembly
				Try
					Me._WrkFactAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("WorkerFactory"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Worker-Factory-Assembly """ & _FileHandler.GetStringEntry("WorkerFactory") & """ loaded")
					' CreateInstance returns an Object that is assigned straight to the interface
					' field. A type that is not found gives Nothing, and a type that does not
					' implement IKsDexWorkerFactory throws and is caught below.
					Me._WrkFactObj = _WrkFactAsm.CreateInstance(_FileHandler.GetStringEntry("WorkerFactoryObj"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Worker-Factory-Object """ & _FileHandler.GetStringEntry("WorkerFactoryObj") & """ created")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Connection-Worker-Factory-Assembly"": " & ex.Message)
				End Try
			End If
			' Server-control worker assembly and object name, handled like WorkerAssembly above.
			If _FileHandler.GetStringEntry("SvrWrkAssembly").Length > 0 Then
				' Connection-Worker-Assembly
				Try
					Me._SvrWorkerAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("SvrWrkAssembly"))
					Me._SvrWorkerObjName = _FileHandler.GetStringEntry("SvrWrkObject")
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Server Worker-Assembly """ & _FileHandler.GetStringEntry("SvrWrkAssembly") & """ loaded")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Server-Worker-Assembly"": " & ex.Message)
				End Try
			End If

			If _FileHandler.GetStringEntry("SvrWrkFactory").Length > 0 Then
				' Connection-Worker-Factory-Assembly
				Try
					Me._SvrWrkFactAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("SvrWrkFactory"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Server-Worker-Factory-Assembly """ & _FileHandler.GetStringEntry("SvrWrkFactory") & """ loaded")
					' Server worker factory instance, created from the SvrWrkFactoryObj type name
					' inside the just-loaded assembly.
					Me._SvrWrkFactObj = _SvrWrkFactAsm.CreateInstance(_FileHandler.GetStringEntry("SvrWrkFactoryObj"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Server-Worker-Factory-Object """ & _FileHandler.GetStringEntry("SvrWrkFactoryObj") & """ created")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Server-Worker-Factory-Assembly"": " & ex.Message)
				End Try
			End If

			' Server-BroadCast-Worker-Assembly
			If _FileHandler.GetStringEntry("SvrBrdCstAssembly").Length > 0 Then
				' The broadcast, loop and user-data assemblies are loaded here, but their objects
				' are created only later, on demand, by the Get* methods.
				Try
					Me._SvrBrdCstAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("SvrBrdCstAssembly"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Server-Broadcast-Assembly """ & _FileHandler.GetStringEntry("SvrBrdCstAssembly") & """ loaded")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Server-BraodCast-Assembly"": " & ex.Message)
				End Try
			End If

			' Worker-BroadCast-Assembly
			If _FileHandler.GetStringEntry("BrdCstAssembly").Length > 0 Then
				Try
					Me._WrkBrdCstAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("BrdCstAssembly"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Worker-Broadcast-Assembly """ & _FileHandler.GetStringEntry("BrdCstAssembly") & """ loaded")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Worker-BraodCast-Assembly"": " & ex.Message)
				End Try
			End If

			' Server-Loop-Assembly
			If _FileHandler.GetStringEntry("SvrLoopAssembly").Length > 0 Then
				Try
					Me._SvrLoopAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("SvrLoopAssembly"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Server-LoopWorker-Assembly """ & _FileHandler.GetStringEntry("SvrLoopAssembly") & """ loaded")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""Server-LoopWorker-Assembly"": " & ex.Message)
				End Try
			End If

			' Userdata-Reader-Assembly
			If _FileHandler.GetStringEntry("UserDataReaderAssembly").Length > 0 Then
				Try
					Me._UsrDataReaderAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("UserDataReaderAssembly"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Userdata-Reader-Assembly """ & _FileHandler.GetStringEntry("UserDataReaderAssembly") & """ loaded")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""UserReader-Assembly"": " & ex.Message)
				End Try
			End If

			' Userdata-AdmiN-Assembly
			If _FileHandler.GetStringEntry("UserDataAdminAssembly").Length > 0 Then
				Try
					Me._UsrDataObjectAsm = Assembly.LoadFrom(_FileHandler.GetStringEntry("UserDataAdminAssembly"))
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: UserdataAdmin-Object-Assembly """ & _FileHandler.GetStringEntry("UserDataAdminAssembly") & """ loaded")
				Catch ex As Exception
					' eintrag in den logger
					_MainLog.AddTraceEntry("CONFIG-INIT: Exception on initializing ""UserDataAdmin-Assembly"": " & ex.Message)
				End Try
			End If

			' Certificates
			If _FileHandler.GetBoolEntry("Main_UseSSL") Then
				Try
					' Loads the main certificate from the file with its password. Any failure,
					' such as a wrong password or a missing file, is swallowed and leaves
					' _MainX509 Nothing.
					_MainX509 = New X509Certificate2(_FileHandler.GetStringEntry("Main_CertFile"), _FileHandler.GetStringEntry("Main_CertPwd"))
				Catch ex As Exception
					_MainX509 = Nothing
				End Try
			End If
			If _FileHandler.GetBoolEntry("BrdCst_UseSSL") Then
				Try
					' A non-empty certificate file entry gives the channel its own certificate. An
					' empty entry makes it reuse the main certificate's data.
					If FileHandler.GetStringEntry("BrdCst_CertFile").Length > 0 Then
						_BrdCstX509 = New X509Certificate2(_FileHandler.GetStringEntry("BrdCst_CertFile"), _FileHandler.GetStringEntry("BrdCst_CertPwd"))
					Else
						' Copies the main certificate's raw data. If the main certificate is
						' Nothing, for example because Main_UseSSL is false, this throws and the
						' catch sets the channel certificate to Nothing.
						_BrdCstX509 = New X509Certificate2(_MainX509.GetRawCertData)
					End If
				Catch ex As Exception
					_BrdCstX509 = Nothing
				End Try
			End If
			If _FileHandler.GetBoolEntry("SvrCtrl_UseSSL") Then
				Try
					If FileHandler.GetStringEntry("SvrCtrl_CertFile").Length > 0 Then
						_SvrCtrlX509 = New X509Certificate2(_FileHandler.GetStringEntry("SvrCtrl_CertFile"), _FileHandler.GetStringEntry("SvrCtrl_CertPwd"))
					Else
						_SvrCtrlX509 = New X509Certificate2(_MainX509.GetRawCertData)
					End If
				Catch ex As Exception
					_SvrCtrlX509 = Nothing
				End Try
			End If
			If _FileHandler.GetBoolEntry("SvrBrdCst_UseSSL") Then
				Try
					If FileHandler.GetStringEntry("SvrBrdCst_CertFile").Length > 0 Then
						_SvrBrdCstX509 = New X509Certificate2(_FileHandler.GetStringEntry("SvrBrdCst_CertFile"), _FileHandler.GetStringEntry("SvrBrdCst_CertPwd"))
					Else
						_SvrBrdCstX509 = New X509Certificate2(_MainX509.GetRawCertData)
					End If
				Catch ex As Exception
					_SvrBrdCstX509 = Nothing
				End Try
			End If
			' Reached only when nothing above threw outside an inner Try, so DataLoaded becomes
			' True just here.
			Me._Loaded = True
		Catch ex As Exception
			' Loggers already started before the failure stay in their fields, while DataLoaded
			' stays False.
			Return False
		End Try

		Return True
	End Function

	''' <summary>
	''' Gives callers direct access to the same handler, for entries that have no dedicated
	''' property.
	''' </summary>
	Public ReadOnly Property FileHandler() As KsSvrConfigFileHandler
		Get
			Return _FileHandler
		End Get
	End Property

	''' <summary>
	''' Reads the file handler on every call rather than a cached value, like the other entry-backed
	''' properties below.
	''' </summary>
	Public ReadOnly Property ServerThreadLogFileName() As String
		Get
			Return _FileHandler.GetStringEntry("ServerThreadLogFileName")
		End Get
	End Property

	''' <summary>
	''' Integer entries come straight from GetInt32Entry. No range check is done here.
	''' </summary>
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

	''' <summary>
	''' Boolean entry, passed through unchanged from the file handler.
	''' </summary>
	Public ReadOnly Property ServerIsBackgroundWork() As Boolean
		Get
			Return _FileHandler.GetBoolEntry("ServerIsBackgroundWork")
		End Get
	End Property

	' Haupt-Channel-Linstener-Parameter
	Public ReadOnly Property MainLocalIP() As String
		Get
			' Besides listener setup, ReadData uses this value as ServerIP for every logger.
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

	''' <summary>
	''' The key here is Main_Internal_Crypt, while the other three channels read a key spelled
	''' *_Interal_Crypt.
	''' </summary>
	Public ReadOnly Property MainInternalCrypt() As String
		Get
			Return _FileHandler.GetStringEntry("Main_Internal_Crypt")
		End Get
	End Property

	' Broadcast-Channel-Linstener-Parameter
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
			' Reads the key BrdCst_Interal_Crypt exactly as spelled.
			Return _FileHandler.GetStringEntry("BrdCst_Interal_Crypt")
		End Get
	End Property

	' Servercontrol-Channel-Linstener-Parameter
	Public ReadOnly Property SvrCtrlLocalIP() As String
		Get
			' Reads the key svrCtrl_LocalIP as spelled, with a lower-case first letter, unlike the
			' other SvrCtrl_ keys.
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
	' Broadcast-Channel-Linstener-Parameter
	Public ReadOnly Property SvrBrdCstLocalIP() As String
		Get
			Return _FileHandler.GetStringEntry("SvrBrdCst_LocalIP")
		End Get
	End Property

	Public ReadOnly Property SvrBrdCstLocalPort() As Integer
		Get
			' Reads the key svrBrdCst_LocalPort as spelled.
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

	' Server-Parameter
	' Maximale Anzahl von Work-Connections
	Public ReadOnly Property MaxWorkConnections() As Integer
		Get
			' Read from MaxWorkConn and returned without validation.
			Return _FileHandler.GetInt32Entry("MaxWorkConn")
		End Get
	End Property

	' Maximale Anzahl von Control-Connections
	Public ReadOnly Property MaxControlConnection() As Integer
		Get
			Return _FileHandler.GetInt32Entry("MaxServerConn")
		End Get
	End Property

	' IsControlServer
	Public ReadOnly Property IsControlServer() As Boolean
		Get
			' Read from the key IsCtrlSver.
			Return _FileHandler.GetBoolEntry("IsCtrlSver")
		End Get
	End Property

	' Does Server fire Events
	Public ReadOnly Property FireServerEvents() As Boolean
		Get
			Return _FileHandler.GetBoolEntry("FireEvents")
		End Get
	End Property

	' Server hass Control-Channel
	Public ReadOnly Property SvrHasControlChannel() As Boolean
		Get
			Return _FileHandler.GetBoolEntry("HasCtrlChn")
		End Get
	End Property

	' Uses Streaming
	Public ReadOnly Property SvrConnsUseStreaming() As Boolean
		Get
			' Cached value set by ReadData; it stays False before the first successful read of
			' that entry.
			Return _SvrConns_UseStreaming
		End Get
	End Property

	' Streaming DataDirectory
	Public ReadOnly Property SvrConnsStreamingDir() As String
		Get
			' Makes sure a non-empty directory ends with a backslash so callers can append a file
			' name directly. For example, "D:\stream" becomes "D:\stream\", while "D:\stream\" is
			' returned unchanged.
			If Not String.IsNullOrEmpty(_SvrConns_StreamDir) Then
				If Not _SvrConns_StreamDir.EndsWith("\") Then
					Return _SvrConns_StreamDir & "\"
				Else
					Return _SvrConns_StreamDir
				End If
			Else
				' Null or empty values are returned unchanged, so no backslash is ever added to an
				' empty path.
				Return _SvrConns_StreamDir
			End If
		End Get
	End Property

	' Streaming ReopenFiles
	Public ReadOnly Property SvrConnsStreamerReopen() As Boolean
		Get
			' Cached by ReadData from SvrConns_StreamerReopen.
			Return _SvrConns_StreamerReopen
		End Get
	End Property

	''' <summary>
	''' Returns a user reader. It is built from the loaded reader assembly when that assembly and
	''' its entry exist, and otherwise it is a KsDexStdUserReaderObj. In every case UserDataSource
	''' is set from UserDataBaseFile. Any exception, including a failed cast of the created object,
	''' gives Nothing.
	''' </summary>
	Public Function GetUserDataReaderObj() As IKsDexUserReaderObject
		Try
			' The reader assembly field is set only when ReadData loaded UserDataReaderAssembly
			' successfully.
			If Not _UsrDataReaderAsm Is Nothing Then
				Dim UserReader As IKsDexUserReaderObject = Nothing
				If _FileHandler.GetStringEntry("UserDataReaderAssembly").Length > 0 Then
					' The type name passed to CreateInstance is the value of the
					' UserDataReaderAssembly entry. The user data object assembly and
					' UserDataObjectName are then handed to the reader.
					UserReader = _UsrDataReaderAsm.CreateInstance(_FileHandler.GetStringEntry("UserDataReaderAssembly"))
					' Objektassembly
					UserReader.UserObjAsm = _UsrDataObjectAsm
					' Datenobjekt-Name
					UserReader.UserObjName = _FileHandler.GetStringEntry("UserDataObjectName")
				Else
					' Standard reader when the assembly is loaded but its entry is now empty.
					UserReader = New KsDexStdUserReaderObj()
				End If
				' UserDataBase
				UserReader.UserDataSource = _FileHandler.GetStringEntry("UserDataBaseFile")
				Return UserReader
			Else
				' No reader assembly loaded, so the standard reader is used with only the data
				' source set.
				Dim UserReader As New KsDexStdUserReaderObj()
				' UserDataBase
				UserReader.UserDataSource = _FileHandler.GetStringEntry("UserDataBaseFile")
				Return UserReader
			End If
		Catch ex As Exception
			' Returning Nothing means the caller must check the result. The exception itself is
			' not logged here.
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Builds the user admin object in the same way as the reader above. It always casts the result
	''' to IKsDexUserReaderObject to set its properties, so the created type must implement both
	''' interfaces or the cast fails and Nothing is returned.
	''' </summary>
	Public Function GetUserDataAdminObj() As IKsDexUserAdminObject
		Try
			' The choice depends on the reader assembly field, and the admin type is also created
			' from that reader assembly.
			If Not _UsrDataReaderAsm Is Nothing Then
				Dim UserAdmin As IKsDexUserAdminObject = Nothing
				If _FileHandler.GetStringEntry("UserDataAdminAssembly").Length > 0 Then
					' The type name comes from the UserDataAdminAssembly entry, and the object
					' name from UserDataAdminObject.
					UserAdmin = _UsrDataReaderAsm.CreateInstance(_FileHandler.GetStringEntry("UserDataAdminAssembly"))
					' Objektassembly
					CType(UserAdmin, IKsDexUserReaderObject).UserObjAsm = _UsrDataObjectAsm
					' Datenobjekt-Name
					CType(UserAdmin, IKsDexUserReaderObject).UserObjName = _FileHandler.GetStringEntry("UserDataAdminObject")
				Else
					' Standard admin object when the reader assembly is loaded but no admin entry
					' is set.
					UserAdmin = New KsDexStandardUserAdmin()
				End If
				' UserDataBase
				CType(UserAdmin, IKsDexUserReaderObject).UserDataSource = _FileHandler.GetStringEntry("UserDataBaseFile")
				Return UserAdmin
			Else
				' Fallback when no reader assembly is loaded. The cast on the next lines requires
				' KsDexStandardUserAdmin to implement IKsDexUserReaderObject.
				Dim UserAdmin As New KsDexStandardUserAdmin()
				' UserDataBase
				CType(UserAdmin, IKsDexUserReaderObject).UserDataSource = _FileHandler.GetStringEntry("UserDataBaseFile")
				Return UserAdmin
			End If
		Catch ex As Exception
			' Any failure while creating, casting or configuring the object ends here without
			' logging.
			Return Nothing
		End Try
	End Function
	' Userdatabase
	Public ReadOnly Property UserDataBaseFile() As String
		Get
			' Same entry that the two user object factories above use as UserDataSource.
			Return _FileHandler.GetStringEntry("UserDataBaseFile")
		End Get
	End Property

	Public ReadOnly Property UserDataUpdateInterval() As Integer
		Get
			' Read live from UserDataUpdateInterval.
			Return _FileHandler.GetInt32Entry("UserDataUpdateInterval")
		End Get
	End Property


	' Logging

	Public ReadOnly Property ConnParamsMain() As KsSvrConnParams
		Get
			' Returns the parameter set filled by ReadData. Before ReadData it holds the defaults
			' of KsSvrConnParams.
			Return _MainConnParams
		End Get
	End Property

	Public ReadOnly Property ConnParamsMainBrdCst() As KsSvrConnParams
		Get
			Return _BrdCstConnParams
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

	' zertifikate
	Public ReadOnly Property ConnSvrMainX509() As X509Certificate2
		Get
			' Nothing when SSL is off for the main channel, ReadData has not run, or loading
			' failed.
			Return _MainX509
		End Get
	End Property

	Public ReadOnly Property ConnSvrMainBrdCstX509() As X509Certificate2
		Get
			' Either the broadcast channel's own certificate or a copy of the main certificate
			' data, depending on BrdCst_CertFile.
			Return _BrdCstX509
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

#Region "Dex"	' Logging
	' Logger

	Public ReadOnly Property MainLogger() As IKsDexLogger
		Get
			' Exposed through the IKsDexLogger interface. It is Nothing until ReadData has run.
			Return _MainLog
		End Get
	End Property
	Public ReadOnly Property BrdCstLogger() As IKsDexLogger
		Get
			' Nothing when BrdCst_HasLogger was false on the first load.
			Return _BrdCstLog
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

	' BroadCast

	' Standard-BroadCaster
	Public Function GetBroadCaster() As IKsDexBroadCaster
		' Builds a broadcaster and always attaches a worker when the broadcaster exists. The outer
		' Try returns Nothing for anything thrown outside the inner blocks, such as assigning
		' Worker.
		Try
			Dim Caster As IKsDexBroadCaster = Nothing
			Try
				' The word "standard" is matched case-insensitively, so "Standard" or "STANDARD"
				' also select the built-in broadcaster.
				If _FileHandler.GetStringEntry("BrdCstObject").ToLower.Equals("standard") Then
					Caster = New KsDexStdBroadCaster
				Else
					' If the broadcast assembly was not loaded, this call throws and is caught, so
					' the method returns Nothing instead of a broadcaster.
					Caster = _WrkBrdCstAsm.CreateInstance(_FileHandler.GetStringEntry("BrdCstObject"))
				End If
			Catch ex As Exception
				Caster = Nothing
			End Try
			' No worker is attached when the broadcaster could not be created, and Nothing is
			' returned.
			If Not Caster Is Nothing Then
				' Worker
				Dim BrdCstWorker As IKsDexBroadCastWorker = Nothing
				Try
					' A custom worker assembly is loaded with Assembly.LoadFile on every call,
					' rather than once during ReadData.
					If _FileHandler.GetStringEntry("BrdCstWorkerAsm").Length > 0 Then
						Dim WrkAsm As Assembly = System.Reflection.Assembly.LoadFile(_FileHandler.GetStringEntry("BrdCstWorkerAsm"))
						BrdCstWorker = WrkAsm.CreateInstance(_FileHandler.GetStringEntry("BrdCstWorkerObject"))
					Else
						' Standard
						BrdCstWorker = New KsDexStdBroadCastWorker
					End If
				Catch ex As Exception
					' Any load or creation failure falls back to the standard worker instead of
					' failing the whole broadcaster.
					BrdCstWorker = New KsDexStdBroadCastWorker
				End Try
				' Worker setzen
				If BrdCstWorker Is Nothing Then
					' CreateInstance returns Nothing for an unknown type name, and that case also
					' falls back to the standard worker.
					BrdCstWorker = New KsDexStdBroadCastWorker
				End If
				' After this point the broadcaster always has a non-Nothing worker.
				Caster.Worker = BrdCstWorker
			End If
			Return Caster
		Catch ex As Exception
			Return Nothing
		End Try
	End Function
	''' <summary>
	''' Server-broadcast version of GetBroadCaster, with the same standard and fallback rules. It
	''' uses the SvrBrdCst* entries and the server-broadcast assembly.
	''' </summary>
	Public Function GetServerBroadCaster() As IKsDexBroadCaster
		Try
			Dim Caster As IKsDexBroadCaster = Nothing
			Try
				If _FileHandler.GetStringEntry("SvrBrdCstObject").ToLower.Equals("standard") Then
					Caster = New KsDexStdBroadCaster
				Else
					' Requires _SvrBrdCstAsm; when it is Nothing this throws, the catch clears
					' Caster, and the method returns Nothing.
					Caster = _SvrBrdCstAsm.CreateInstance(_FileHandler.GetStringEntry("SvrBrdCstObject"))
				End If
			Catch ex As Exception
				Caster = Nothing
			End Try
			If Not Caster Is Nothing Then
				' Worker
				Dim BrdCstWorker As IKsDexBroadCastWorker = Nothing
				Try
					If _FileHandler.GetStringEntry("SvrBrdCstWorkerAsm").Length > 0 Then
						' The worker type name key here is SvrBrdCstWorkerObj.
						Dim WrkAsm As Assembly = System.Reflection.Assembly.LoadFile(_FileHandler.GetStringEntry("SvrBrdCstWorkerAsm"))
						BrdCstWorker = WrkAsm.CreateInstance(_FileHandler.GetStringEntry("SvrBrdCstWorkerObj"))
					Else
						' Standard
						BrdCstWorker = New KsDexStdBroadCastWorker
					End If
				Catch ex As Exception
					BrdCstWorker = New KsDexStdBroadCastWorker
				End Try
				' Worker setzen
				If BrdCstWorker Is Nothing Then
					BrdCstWorker = New KsDexStdBroadCastWorker
				End If
				Caster.Worker = BrdCstWorker
			End If
			Return Caster
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	'Worker
	Public Function GetNewWorkerObj() As IKsDexWorker
		' Creates a new connection worker on each call. A loaded worker assembly takes precedence
		' over the "standard" keyword.
		Try
			Dim svrcObjName As String = _FileHandler.GetStringEntry("WorkerObject")
			' A blank or whitespace-only WorkerObject entry means that no worker is configured.
			If svrcObjName.Trim.Length = 0 Then
				Return Nothing
			End If
			' Worker
			If _WorkerAsm IsNot Nothing Then
				' When the worker assembly is loaded, even the name "standard" is looked up in
				' that assembly. If the type is not found there, the result is Nothing.
				Return _WorkerAsm.CreateInstance(svrcObjName)
			End If
			' The built-in worker is used only when no worker assembly is loaded. Any other name
			' then gives Nothing.
			If svrcObjName.ToLower.Equals("standard") Then
				Return New KsDexSvrClntStandardWorker()
			Else
				Return Nothing
			End If
		Catch ex As Exception
			' Uses _MainLog, so it relies on ReadData having created the main logger.
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"": " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Server-control version of GetNewWorkerObj. It reads SvrWrkObject and uses
	''' KsDexSvrStdServerControlWorker as the built-in type.
	''' </summary>
	Public Function GetNewSvrWorkerObj() As IKsDexWorker
		Try
			Dim svrcObjName As String = _FileHandler.GetStringEntry("SvrWrkObject")
			If svrcObjName.Trim.Length = 0 Then
				Return Nothing
			End If
			' The server worker assembly, when loaded, decides the type even for the name
			' "standard".
			If _SvrWorkerAsm IsNot Nothing Then
				Return _SvrWorkerAsm.CreateInstance(svrcObjName)
			End If
			If svrcObjName.ToLower.Equals("standard") Then
				Return New KsDexSvrStdServerControlWorker()
			Else
				Return Nothing
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"": " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Returns a server loop worker, using the standard one when no loop assembly is loaded or no
	''' SvrLoopObject name is set.
	''' </summary>
	Public Function GetServerLoopWorker() As IKsDexServerLoopWorker
		Try
			If _SvrLoopAsm Is Nothing Then
				Return New KsDexLoopWorkerStandard
			ElseIf _FileHandler.GetStringEntry("SvrLoopObject").Length = 0 Then
				Return New KsDexLoopWorkerStandard
			Else
				' An unknown type name gives Nothing here, not the standard worker.
				Return _SvrLoopAsm.CreateInstance(_FileHandler.GetStringEntry("SvrLoopObject"))
			End If
		Catch ex As Exception
			' Failures are not logged, unlike in the worker methods above.
			Return Nothing
		End Try
	End Function
	'Factory
	Public Function GetNewWorkerFromFactory() As IKsDexWorker
		' Delegates to the connection worker factory built in ReadData. Without a factory it
		' returns Nothing, with no fallback to a standard worker.
		Try
			If _WrkFactObj Is Nothing Then
				Return Nothing
			Else
				Return _WrkFactObj.CreateWorker()
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"" from Factory: " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' IsOK is set to True when no factory exists and is otherwise filled by the factory. When an
	''' exception is caught, IsOK keeps whatever value it had at that moment.
	''' </summary>
	Public Function GetNewWorkerFromFactory(ByRef IsOK As Boolean) As IKsDexWorker
		Try
			If _WrkFactObj Is Nothing Then
				IsOK = True
				Return Nothing
			Else
				Return _WrkFactObj.CreateWorker(IsOK)
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"" from Factory: " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Without a factory, only the ID "standard" (any case) produces a worker. A Nothing WorkerID
	''' makes ToLower throw, which is caught and logged.
	''' </summary>
	Public Function GetNewWorkerFromFactory(ByVal WorkerID As String) As IKsDexWorker
		Try
			If _WrkFactObj Is Nothing Then
				If WorkerID.ToLower.Equals("standard") Then
					Return New KsDexSvrClntStandardWorker()
				Else
					Return Nothing
				End If
			Else
				Return _WrkFactObj.CreateWorker(WorkerID)
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"", ID: """ & WorkerID & """ from Factory: " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Combines both variants: IsOK is True when no factory exists, and "standard" gives the
	''' built-in connection worker. Otherwise the factory decides both the worker and IsOK.
	''' </summary>
	Public Function GetNewWorkerFromFactory(ByVal WorkerID As String, ByRef IsOK As Boolean) As IKsDexWorker
		Try
			If _WrkFactObj Is Nothing Then
				IsOK = True
				If WorkerID.ToLower.Equals("standard") Then
					Return New KsDexSvrClntStandardWorker()
				Else
					Return Nothing
				End If
			Else
				Return _WrkFactObj.CreateWorker(WorkerID, IsOK)
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Connection-Worker-Object"", ID: """ & WorkerID & """ from Factory: " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Server-control counterpart of GetNewWorkerFromFactory, backed by the SvrWrkFactory entries.
	''' </summary>
	Public Function GetNewSvrWrkFromFactory() As IKsDexWorker
		Try
			If _SvrWrkFactObj Is Nothing Then
				Return Nothing
			Else
				Return _SvrWrkFactObj.CreateWorker()
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"" from Factory: " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' As with the connection version, IsOK is True when no server factory is configured.
	''' </summary>
	Public Function GetNewSvrWrkFromFactory(ByRef IsOK As Boolean) As IKsDexWorker
		Try
			If _SvrWrkFactObj Is Nothing Then
				IsOK = True
				Return Nothing
			Else
				Return _SvrWrkFactObj.CreateWorker(IsOK)
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"" from Factory: " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Without a server factory, the ID "standard" gives KsDexSvrStdServerControlWorker and any
	''' other ID gives Nothing.
	''' </summary>
	Public Function GetNewSvrWrkFromFactory(ByVal WorkerID As String) As IKsDexWorker
		Try
			If _SvrWrkFactObj Is Nothing Then
				If WorkerID.ToLower.Equals("standard") Then
					Return New KsDexSvrStdServerControlWorker()
				Else
					Return Nothing
				End If
			Else
				Return _SvrWrkFactObj.CreateWorker(WorkerID)
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"", ID: """ & WorkerID & """ from Factory: " & ex.Message)
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' Server-control overload with both ID and status. The fallback rules match the connection
	''' worker overload with the same parameters.
	''' </summary>
	Public Function GetNewSvrWrkFromFactory(ByVal WorkerID As String, ByRef IsOK As Boolean) As IKsDexWorker
		Try
			If _SvrWrkFactObj Is Nothing Then
				IsOK = True
				If WorkerID.ToLower.Equals("standard") Then
					Return New KsDexSvrStdServerControlWorker()
				Else
					Return Nothing
				End If
			Else
				Return _SvrWrkFactObj.CreateWorker(WorkerID, IsOK)
			End If
		Catch ex As Exception
			Me._MainLog.AddTraceEntry("CONFIG-HANDLING: Exception on creating new ""Server-Worker-Object"", ID: """ & WorkerID & """ from Factory: " & ex.Message)
			Return Nothing
		End Try
	End Function
#End Region

	' to detect redundant calls
	Private _disposedValue As Boolean = False
	''' <summary>
	''' Becomes True after the first Dispose call and is never reset.
	''' </summary>
	Public ReadOnly Property IsDisposed() As Boolean
		Get
			Return _disposedValue
		End Get
	End Property

	' This code added by Visual Basic to correctly implement the disposable pattern.
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		' The flag guards against repeated disposal, but the flag itself is set again on every
		' call.
		If Not Me._disposedValue Then
			If disposing Then
			End If
		End If
		Me._disposedValue = True
	End Sub

#Region " IDisposable Support "
	''' <summary>
	''' Public entry point of IDisposable. It runs the managed-disposal branch and then tells the
	''' garbage collector that no finalization is needed.
	''' </summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose

		' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub

#End Region
End Class
