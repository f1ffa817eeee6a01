' Keeps a pool of database server connections. Named context templates describe how to open
' connections. GetConnection builds a new connection from a template, subject to that template's
' connection limit, and registers it by its instance ID. A background reaper thread drops
' registered connections once they report themselves disposed. The statistics and info methods
' walk the registered connections under the dictionary lock and either return or serialize
' counters per server or per context, or per-connection info items. Public methods report failures
' through a fresh LastMessage instead of throwing. Stop and Dispose signal the reaper through a
' shared flag, wait for it to clear its thread reference, and abort it after a timeout.
Imports System.Runtime.CompilerServices
Imports ObleZa.Common20.Data.DB
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.Logging.Server

Namespace Data.DB
''' <summary>
''' Database connection pool-class.
''' </summary>
Public Class KsDbConnPool : Implements IDisposable

#Region "Structures"
	''' <summary>
	''' Structure for handling internal messagedata
	''' </summary>
	Public Structure KsDbConnPoolMessage
		''' <summary>
		''' Holds last error- or information-message
		''' </summary>
		''' <value>String</value>
		''' <returns>String</returns>
		Public Property Message() As String
			Get
				' Concatenating with String.Empty turns a Nothing field into an empty string, so
				' Message never returns Nothing. Surrounding whitespace is trimmed on both read
				' and write.
				Return (String.Empty & _Message).Trim()
			End Get
			Friend Set(ByVal value As String)
				_Message = (String.Empty & value).Trim()
				' Every setter marks NewData, and a freshly created message has NewData False.
				' After a pool call, NewData therefore tells whether that call recorded anything.
				_NewData = True
			End Set
		End Property
		Private _Message As String
		''' <summary>
		''' Holds the name of the sourcemethod the last errormessage occured or the last infomessage was sendet
		''' </summary>
		''' <value>String</value>
		''' <returns>String</returns>
		Public Property Source() As String
			Get
				Return (String.Empty & _Source).Trim()
			End Get
			Friend Set(ByVal value As String)
				_Source = (String.Empty & value).Trim()
				_NewData = True
			End Set
		End Property
		Private _Source As String
		''' <summary>
		''' Holds information if an exception has occured
		''' </summary>
		''' <value>Boolean</value>
		''' <returns>Boolean</returns>
		Public ReadOnly Property HasException() As Boolean
			Get
				' True only when an exception object was stored. Failures recorded as plain text,
				' such as the disposing message, leave it False, so callers must also check
				' Message.
				Return _Excpt IsNot Nothing
			End Get
		End Property
		''' <summary>
		''' Holds the last exceptionobject if available
		''' </summary>
		''' <value>Exception</value>
		''' <returns>Exception</returns>
		Public Property Exception() As Exception
			Get
				Return _Excpt
			End Get
			Friend Set(ByVal value As Exception)
				_Excpt = value
				_NewData = True
			End Set
		End Property
		Private _Excpt As Exception
		''' <summary>
		''' Checks if new data is available
		''' </summary>
		''' <value>Boolean</value>
		''' <returns>Boolean</returns>
		Public ReadOnly Property NewData() As Boolean
			Get
				Return _NewData
			End Get
		End Property
		Private _NewData As Boolean
		''' <summary>
		''' Sets the Messagetext
		''' </summary>
		''' <param name="Msg">Messagetext</param>
		Friend Sub SetData(ByVal Msg As String)
			Message = Msg
		End Sub
		''' <summary>
		''' Sets the Messagetext and the name of the Sourcemethod
		''' </summary>
		''' <param name="Msg">Messagetext</param>
		''' <param name="Source">Name of sourcemethod</param>
		Friend Sub SetData(ByVal Msg As String, ByVal Source As String)
			Message = Msg
			Me.Source = Source
		End Sub
		''' <summary>
		''' Sets the Sourcemethod and the exceptionobject
		''' </summary>
		''' <param name="Source">Name of sourcemethod</param>
		''' <param name="Excpt">Handled exception</param>
		Friend Sub SetData(ByVal Source As String, ByVal Excpt As Exception)
			' Pool methods that fail with an exception use this overload, passing their own method
			' name first. Message then stays empty on the new structure, and the text is only
			' inside the exception.
			Me.Source = Source
			Me.Exception = Excpt
		End Sub
		''' <summary>
		''' Sets the Messagetext, the Sourcemethod and the exceptionobject
		''' </summary>
		''' <param name="Msg">Messagetext</param>
		''' <param name="Source">Name of sourcemethod</param>
		''' <param name="Excpt">Handled exception</param>
		Friend Sub SetData(ByVal Msg As String, ByVal Source As String, ByVal Excpt As Exception)
			Message = Msg
			Me.Source = Source
			Me.Exception = Excpt
		End Sub
	End Structure
#End Region

	''' <summary>
	''' Reference to the reaper thread running DoWork. It is created by the constructors and by
	''' Start.
	''' </summary>
	Private _MyThread As Threading.Thread = Nothing
	''' <summary>
	''' Stop request shared with the reaper thread, which checks it inside its loops and exits when
	''' it is set. Start refuses to run while it is still set.
	''' </summary>
	Private _StopWork As Boolean = False
	''' <summary>
	''' Context templates keyed by context name. GetConnection only serves names present here.
	''' </summary>
	Private _TmplDict As New Dictionary(Of String, KsDbContextItem)()
	''' <summary>
	''' Connections handed out by GetConnection, keyed by their InstanceID. The reaper removes
	''' entries that report IsDisposed, and Dispose empties the dictionary. Every access here takes
	''' SyncLock on this dictionary.
	''' </summary>
	Private _ConnDict As New Dictionary(Of String, IKsDbServerConnection)()
	''' <summary>
	''' Value-type status of the latest public call. Each method assigns a new instance and then
	''' calls SetData on this field, so the changes land in the field itself and not in a copy.
	''' </summary>
	Private _LastMessage As KsDbConnPoolMessage
	Private _Logger As New KsSvrLogWrapper()

	''' <summary>
	''' Class constructor
	''' </summary>
	Public Sub New()
		' Registers a template built from a default KsDbContextItem under whatever Context that
		' new item carries. The reaper is started at once, so no Start call is needed after
		' construction.
		Dim T As New KsDbContextItem()
		_TmplDict.Add(T.Context, T)
		_MyThread = New Threading.Thread(New Threading.ThreadStart(AddressOf DoWork))
		_StopWork = False
		' A background thread does not keep the process alive when the foreground threads end.
		_MyThread.IsBackground = True
		_MyThread.Start()
	End Sub
	''' <summary>
	''' Class constructor
	''' </summary>
	''' <param name="LogEng">Loggerobject</param>
	Public Sub New(ByVal LogEng As KsSvrLoggerBase)
		' Same setup as the parameterless constructor, with the logger assigned first.
		_Logger.Logger = LogEng
		Dim T As New KsDbContextItem()
		_TmplDict.Add(T.Context, T)
		_MyThread = New Threading.Thread(New Threading.ThreadStart(AddressOf DoWork))
		_StopWork = False
		_MyThread.IsBackground = True
		_MyThread.Start()
	End Sub

	''' <summary>
	''' gets or sets the current loggerengine
	''' </summary>
	''' <value>KsSvrLoggerBase</value>
	''' <returns>KsSvrLoggerBase</returns>
	Public Property LogEngine() As KsSvrLoggerBase
		Get
			Return _Logger.Logger
		End Get
		Set(ByVal value As KsSvrLoggerBase)
			_Logger.Logger = value
		End Set
	End Property
	''' <summary>
	''' gets true if reaper is running
	''' </summary>
	''' <value>Boolean</value>
	''' <returns>Boolean</returns>
	Public ReadOnly Property IsWorking() As Boolean
		Get
			' True while the thread reference is set. It stays True during a pending Stop until
			' DoWork has ended.
			Return (_MyThread Is Nothing = False)
		End Get
	End Property
	''' <summary>
	''' gets classinstancedata
	''' </summary>
	''' <value>KsDbConnPoolMessage</value>
	''' <returns>KsDbConnPoolMessage</returns>
	Public ReadOnly Property LastMessage() As KsDbConnPoolMessage
		Get
			' Returns a copy of the structure, so later pool calls do not alter a message the
			' caller already holds.
			Return _LastMessage
		End Get
	End Property

	''' <summary>
	''' Adds a new contextitem template or updates the existing one
	''' </summary>
	''' <param name="Item">Contextitemobject</param>
	''' <returns>Boolean</returns>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Public Function AddContextItem(ByVal Item As KsDbContextItem) As Boolean
		Try
			' The function name holds True as the default result; each early Return False
			' overrides it.
			AddContextItem = True
			_LastMessage = New KsDbConnPoolMessage()
			' Every public method starts with this check. Once Dispose has begun, all calls fail
			' with this message instead of touching the dictionaries.
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.AddContextItem")
				Return False
			End If
			If Item Is Nothing Then
				_LastMessage.SetData("KsDbConnPool.AddContextItem", New ApplicationException("No valid context-item"))
				Return False
			End If
			If String.IsNullOrEmpty(Item.Context) Then
				_LastMessage.SetData("KsDbConnPool.AddContextItem", New ApplicationException("Empty contextname-property is not allowed!"))
				Return False
			End If
			' This lock on the dictionary comes on top of the instance-wide lock that
			' MethodImplOptions.Synchronized puts around the whole method.
			SyncLock _TmplDict
				' An update copies settings onto the stored template instead of replacing it, so
				' the stored object keeps its identity. ProgramName is copied only when the
				' incoming item reports that it has one.
				If _TmplDict.ContainsKey(Item.Context) Then
					Dim T = _TmplDict(Item.Context)
					T.DataBase = Item.DataBase
					T.PassWord = Item.PassWord
					T.ServerName = Item.ServerName
					T.ServerType = Item.ServerType
					T.CommandTimeOut = Item.CommandTimeOut
					T.UserName = Item.UserName
					If Item.HasProgramName Then T.ProgramName = Item.ProgramName
					T = Nothing
				Else
					' The caller's object itself becomes the template, so later changes the caller
					' makes to it are seen by the pool.
					_TmplDict.Add(Item.Context, Item)
				End If
			End SyncLock
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.AddContextItem", ex)
			Return False
		End Try
	End Function
	''' <summary>
	''' Adds a new contextitem template or updates the existing one
	''' </summary>
	''' <param name="Context">Contextname</param>
	''' <param name="ServerType">Dbservertype</param>
	''' <param name="ServerName">Name or ipaddress of dbserver</param>
	''' <param name="Database">Name of database</param>
	''' <returns>Boolean</returns>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Public Function AddContextItem(ByVal Context As String, _
											 ByVal ServerType As KsDbConnType, _
											 ByVal ServerName As String, _
											 ByVal DataBase As String) As Boolean
		Try
			AddContextItem = True
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.AddContextItem")
				Return False
			End If
			' Builds a template with only these four settings and delegates to the item overload.
			' That call starts its own fresh LastMessage, so any reported error comes from it.
			Dim T As New KsDbContextItem()
			T.Context = Context
			T.DataBase = DataBase
			T.ServerType = ServerType
			T.ServerName = ServerName
			Return AddContextItem(T)
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.AddContextItem", ex)
			Return False
		End Try
	End Function
	''' <summary>
	''' Removes a contextitem template
	''' </summary>
	''' <param name="Item">Contextitemobject</param>
	''' <returns>Boolean</returns>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Public Function RemoveContextItem(ByVal Item As KsDbContextItem) As Boolean
		Try
			RemoveContextItem = True
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.RemoveContextItem")
				Return False
			End If
			SyncLock _TmplDict
				' A Nothing item throws when Context is read, and the Catch turns that into False.
				' Removing a template leaves connections already created from it registered, but
				' GetConnection reports the context as unknown from then on.
				If _TmplDict.ContainsKey(Item.Context) Then
					_TmplDict.Remove(Item.Context)
				End If
			End SyncLock
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.RemoveContextItem", ex)
			Return False
		End Try
	End Function
	''' <summary>
	''' Removes a contextitem template
	''' </summary>
	''' <param name="Context">Contextname</param>
	''' <returns>Boolean</returns>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Public Function RemoveContextItem(ByVal Context As String) As Boolean
		Try
			RemoveContextItem = True
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.RemoveContextItem")
				Return False
			End If
			SyncLock _TmplDict
				' Removing a name that is not registered still returns True.
				If _TmplDict.ContainsKey(Context) Then
					_TmplDict.Remove(Context)
				End If
			End SyncLock
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.RemoveContextItem", ex)
			Return False
		End Try
	End Function

	''' <summary>
	''' Gets a new dbserverconnectionobject from the pool
	''' </summary>
	''' <param name="Context">Greated contextname</param>
	''' <returns>KsDbConnection</returns>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Public Function GetConnection(ByVal Context As String) As IKsDbServerConnection
		Dim Result As IKsDbServerConnection = Nothing
		Dim C As Integer
		Try
			_LastMessage = New KsDbConnPoolMessage()
			Result = Nothing
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.GetConnection")
				Return Nothing
			End If
			' The limit is checked against the connections of this context that are still
			' registered and neither disposed nor disposing, as counted by pvtCountConns.
			If _TmplDict.ContainsKey(Context) Then
				C = pvtCountConns(Context)
				If C < 0 Then
					_LastMessage.SetData("Unknown context (""" & Context & """)", "KsDbConnPool.GetConnection")
				ElseIf (_TmplDict(Context).MaxConnections <= C And _TmplDict(Context).MaxConnections > 0) Then
					_LastMessage.SetData("Max. number of connections of context """ & Context & """ reached (" & C.ToString() & ")", "KsDbConnPool.GetConnection")
				Else
					' The connection always comes from the template's NewConnection; this method
					' does not look in _ConnDict for an existing one.
					Result = _TmplDict(Context).NewConnection()
				End If
			Else
				_LastMessage.SetData("Unknown context (""" & Context & """)", "KsDbConnPool.GetConnection")
			End If
			' On failure, Result stays Nothing and the reason is in LastMessage. Only a successful
			' connection is registered, so it counts against the limit and appears in the
			' statistics.
			If Result Is Nothing Then
			Else
				SyncLock _ConnDict
					' If this InstanceID is already present, the existing entry is kept.
					If _ConnDict.ContainsKey(Result.InstanceID) = False Then
						_ConnDict.Add(Result.InstanceID, Result)
					End If
				End SyncLock
			End If
			Return Result
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.GetConnection", ex)
			Return Nothing
		End Try
	End Function
	''' <summary>
	''' Gets statistical data for the whole pool.
	''' </summary>
	''' <returns>KsDbConnPoolCounter</returns>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Public Function GetTotalValues() As KsDbConnPoolCounter
		Try
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.GetTotalValues")
				Return Nothing
			End If
			' One counter, named System.Total, over all registered connections. This includes
			' disposed connections the reaper has not yet removed.
			Dim Result As New KsDbConnPoolCounter("System.Total")
			Dim B As Boolean = False
			With Result
				SyncLock _ConnDict
					For Each T In _ConnDict.Values
						B = False
						.Total += 1
						' A connection counts as connected only when CheckConnection returns True
						' and B is True afterwards. B is reset before each call.
						If T.CheckConnection(B) Then If B Then .Connected += 1
						' The conditions are checked independently, so one connection can count as
						' both Disposing and InUse. The sub-counts therefore need not add up to
						' Total.
						If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
						If T.IsInUse Then .InUse += 1
					Next
				End SyncLock
				Return Result
			End With
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.GetTotalValues", ex)
			' A failure yields an empty total counter rather than Nothing. Nothing is returned
			' only while the pool is disposing.
			Dim Result As New KsDbConnPoolCounter("System.Total")
			Result.Total = 0
			Return Result
		End Try
	End Function
	''' <summary>
	''' Gets statistical data for the whole pool grouped by database server.
	''' </summary>
	''' <returns>Dictionary(Of String, KsDbConnPoolCounter)</returns>
	Public Function GetValuesByDbServer() As Dictionary(Of String, KsDbConnPoolCounter)
		Try
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.GetValuesByDbServer")
				Return Nothing
			End If
			' This method is not marked Synchronized, so only the _ConnDict lock orders it against
			' other calls. The result holds the System.Total entry plus one counter per DbServer
			' value.
			Dim Result As New Dictionary(Of String, KsDbConnPoolCounter)
			Dim Tot As New KsDbConnPoolCounter("System.Total")
			Dim C As KsDbConnPoolCounter
			Result.Add(Tot.Name, Tot)
			Dim B As Boolean = False
			SyncLock _ConnDict
				For Each T In _ConnDict.Values
					B = False
					With Tot
						.Total += 1
						' CheckConnection runs twice per connection: once for the total and once
						' for the connection's server group.
						If T.CheckConnection(B) Then If B Then .Connected += 1
						If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
						If T.IsInUse Then .InUse += 1
					End With
					' The first connection of a server creates its counter, and later ones add to
					' it. Example: three connections on server A and one on server B give
					' System.Total 4, A 3 and B 1.
					If Result.ContainsKey(T.DbServer) = False Then
						B = False
						C = New KsDbConnPoolCounter(T.DbServer)
						With C
							.Total += 1
							If T.CheckConnection(B) Then If B Then .Connected += 1
							If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
							If T.IsInUse Then .InUse += 1
						End With
						Result.Add(C.Name, C)
					Else
						C = Result(T.DbServer)
						With C
							B = False
							.Total += 1
							If T.CheckConnection(B) Then If B Then .Connected += 1
							If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
							If T.IsInUse Then .InUse += 1
						End With
					End If
				Next
			End SyncLock
			Return Result
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.GetValuesByDbServer", ex)
			Return New Dictionary(Of String, KsDbConnPoolCounter)
		End Try
	End Function
	''' <summary>
	''' Writes statistical data for the whole pool grouped by database server into a datastream.
	''' </summary>
	''' <param name="Stream">Datastream</param>
	''' <returns>Boolean</returns>
	Public Function GetValuesByDbServerBIN(ByRef Stream As IO.Stream) As Boolean
		Try
			_LastMessage = New KsDbConnPoolMessage()
			GetValuesByDbServerBIN = True
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.GetValuesByDbServerBIN")
				Return False
			End If
			If Stream Is Nothing Then
				_LastMessage.SetData("KsDbConnPool.GetValuesByDbServerBIN", New ApplicationException("No valid streamobject to write"))
				Return False
			End If
			Dim Dict As New Dictionary(Of String, KsDbConnPoolCounter)
			Dim Tot As New KsDbConnPoolCounter("System.Total")
			Dim C As KsDbConnPoolCounter
			Dim B As Boolean = False
			Dict.Add(Tot.Name, Tot)
			' Counters are gathered under the lock and written only after it is released, so
			' writing to the stream does not hold up the reaper.
			SyncLock _ConnDict
				For Each T In _ConnDict.Values
					With Tot
						.Total += 1
						If T.CheckConnection(B) Then If B Then .Connected += 1
						If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
						If T.IsInUse Then .InUse += 1
					End With
					If Dict.ContainsKey(T.DbServer) = False Then
						B = False
						C = New KsDbConnPoolCounter(T.DbServer)
						With C
							.Total += 1
							If T.CheckConnection(B) Then If B Then .Connected += 1
							If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
							If T.IsInUse Then .InUse += 1
						End With
						Dict.Add(C.Name, C)
					Else
						C = Dict(T.DbServer)
						With C
							.Total += 1
							B = False
							If T.CheckConnection(B) Then If B Then .Connected += 1
							If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
							If T.IsInUse Then .InUse += 1
						End With
					End If
				Next
			End SyncLock
			' Each counter writes itself through GetBytes, in dictionary order; the System.Total
			' entry was added first.
			For Each T In Dict.Values
				T.GetBytes(Stream)
			Next
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.GetValuesByDbServerBIN", ex)
			Return False
		End Try
	End Function
	''' <summary>
	''' Gets statistical data for the whole pool grouped by context strings.
	''' </summary>
	''' <returns>Dictionary(Of String, KsDbConnPoolCounter)</returns>
	Public Function GetValuesByContext() As Dictionary(Of String, KsDbConnPoolCounter)
		Try
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.GetValuesByContext")
				Return Nothing
			End If
			Dim Result As New Dictionary(Of String, KsDbConnPoolCounter)
			Dim Tot As New KsDbConnPoolCounter("System.Total")
			Dim C As KsDbConnPoolCounter
			Dim B As Boolean = False
			Result.Add(Tot.Name, Tot)
			SyncLock _ConnDict
				For Each T In _ConnDict.Values
					With Tot
						.Total += 1
						B = False
						If T.CheckConnection(B) Then If B Then .Connected += 1
						If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
						If T.IsInUse Then .InUse += 1
					End With
					' The grouping key is the connection's own Context. Connections whose template
					' was removed still get their own group.
					If Result.ContainsKey(T.Context) = False Then
						C = New KsDbConnPoolCounter(T.Context)
						With C
							.Total += 1
							B = False
							If T.CheckConnection(B) Then If B Then .Connected += 1
							If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
							If T.IsInUse Then .InUse += 1
						End With
						Result.Add(C.Name, C)
					Else
						C = Result(T.Context)
						With C
							.Total += 1
							B = False
							If T.CheckConnection(B) Then If B Then .Connected += 1
							If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
							If T.IsInUse Then .InUse += 1
						End With
					End If
				Next
			End SyncLock
			Return Result
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.GetValuesByContext", ex)
			Return New Dictionary(Of String, KsDbConnPoolCounter)
		End Try
	End Function
	''' <summary>
	''' Writes statistical data for the whole pool grouped by context strings into a datastream.
	''' </summary>
	''' <param name="Stream">Datastream</param>
	''' <returns>Boolean</returns>
	Public Function GetValuesByContextBIN(ByRef Stream As IO.Stream) As Boolean
		Try
			_LastMessage = New KsDbConnPoolMessage()
			GetValuesByContextBIN = True
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.GetValuesByContextBIN")
				Return False
			End If
			If Stream Is Nothing Then
				_LastMessage.SetData("KsDbConnPool.GetValuesByContextBIN", New ApplicationException("No valid streamobject to write"))
				Return False
			End If
			Dim Dict As New Dictionary(Of String, KsDbConnPoolCounter)
			Dim Tot As New KsDbConnPoolCounter("System.Total")
			Dim C As KsDbConnPoolCounter
			Dim B As Boolean = False
			Dict.Add(Tot.Name, Tot)
			SyncLock _ConnDict
				For Each T In _ConnDict.Values
					With Tot
						.Total += 1
						B = False
						If T.CheckConnection(B) Then If B Then .Connected += 1
						If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
						If T.IsInUse Then .InUse += 1
					End With
					' Same counting as GetValuesByContext; the collected counters are then written
					' to the stream instead of returned.
					If Dict.ContainsKey(T.Context) = False Then
						C = New KsDbConnPoolCounter(T.Context)
						With C
							.Total += 1
							B = False
							If T.CheckConnection(B) Then If B Then .Connected += 1
							If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
							If T.IsInUse Then .InUse += 1
						End With
						Dict.Add(C.Name, C)
					Else
						C = Dict(T.Context)
						With C
							.Total += 1
							B = False
							If T.CheckConnection(B) Then If B Then .Connected += 1
							If T.IsDisposed Or T.IsDisposing Then .Disposing += 1
							If T.IsInUse Then .InUse += 1
						End With
					End If
				Next
			End SyncLock
			For Each T In Dict.Values
				T.GetBytes(Stream)
			Next
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.GetValuesByContextBIN", ex)
			Return False
		End Try
	End Function
	''' <summary>
	''' Gets connectioninformations for all aktive connections in the pool.
	''' </summary>
	''' <returns>KsDbConnInfoItem</returns>
	Public Function GetConnInfos() As Dictionary(Of String, KsDbConnInfoItem)
		Try
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.GetConnInfos")
				Return Nothing
			End If
			SyncLock _ConnDict
				Dim Result As New Dictionary(Of String, KsDbConnInfoItem)()
				Dim Info As KsDbConnInfoItem = Nothing
				For Each T In _ConnDict.Values
					Info = T.GetInfoItem()
					' For a repeated InstanceID the first info item is kept, and connections that
					' return Nothing are skipped.
					If Info Is Nothing = False Then If Result.ContainsKey(Info.InstanceID) = False Then Result.Add(Info.InstanceID, Info)
				Next
				Return Result
			End SyncLock
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.GetConnInfos", ex)
			Return New Dictionary(Of String, KsDbConnInfoItem)()
		End Try
	End Function
	''' <summary>
	''' Writes connectioninformations for all aktive connections in the pool into a datastream.
	''' </summary>
	''' <param name="Stream">Datastream</param>
	''' <returns>Boolean</returns>
	Public Function GetConnInfosBIN(ByRef Stream As IO.Stream) As Boolean
		Try
			_LastMessage = New KsDbConnPoolMessage()
			GetConnInfosBIN = True
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.GetConnInfosBIN")
				Return False
			End If
			If Stream Is Nothing Then
				_LastMessage.SetData("KsDbConnPool.GetConnInfosBIN", New ApplicationException("No valid streamobject to write"))
				Return False
			End If
			Dim Result As New Dictionary(Of String, KsDbConnInfoItem)()
			SyncLock _ConnDict
				Dim Info As KsDbConnInfoItem = Nothing
				For Each T In _ConnDict.Values
					Info = T.GetInfoItem()
					' Each info item is written while the dictionary lock is still held, unlike
					' the counter methods, which write after releasing it.
					If Info Is Nothing = False Then Info.GetBytes(Stream)
				Next
			End SyncLock
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.GetConnInfosBIN", ex)
			Return False
		End Try
	End Function

	''' <summary>
	''' Startmethod
	''' </summary>
	''' <returns>Boolean</returns>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Public Function Start() As Boolean
		Try
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.Start")
				Return False
			End If
			' This flag is set while Stop or Dispose is waiting, and it stays set when an aborted
			' thread failed to end in time. In those cases Start refuses.
			If _StopWork Then
				_LastMessage.SetData("Thread handles stoprequest!", "KsDbConnPool.Start")
				Return False
			End If
			' The constructors already start the reaper, so a new thread is created here only
			' after a completed Stop.
			If IsWorking Then Return True
			_MyThread = New Threading.Thread(New Threading.ThreadStart(AddressOf DoWork))
			_MyThread.IsBackground = True
			_MyThread.Start()
			Return True
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.Start", ex)
			Return False
		End Try
	End Function
	''' <summary>
	''' Stopmethod
	''' </summary>
	''' <returns>Boolean</returns>
	<MethodImpl(MethodImplOptions.Synchronized)>
	Public Function [Stop]() As Boolean
		Try
			_LastMessage = New KsDbConnPoolMessage()
			If IsDisposed Or IsDisposing Then
				_LastMessage.SetData("Instance is disposing", "KsDbConnPool.Stop")
				Return False
			End If
			[Stop] = True
			' Polls every 10 ms for up to 1500 ms until DoWork's Finally has cleared _MyThread.
			' The instance lock from Synchronized is held during the whole wait, so other
			' Synchronized methods block meanwhile.
			Dim Start As DateTime = DateTime.UtcNow
			Dim Run As Boolean = False
			_StopWork = True
			Do
				Threading.Thread.Sleep(10)
				Run = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 1500
			Loop Until _MyThread Is Nothing Or Run

			' If the thread is still present after the timeout, it is aborted, followed by a
			' further wait of up to 500 ms.
			If (_MyThread Is Nothing = False) And Run Then
				_MyThread.Abort()
				Start = DateTime.UtcNow()
				Do
					Threading.Thread.Sleep(10)
					Run = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 500
				Loop Until _MyThread Is Nothing Or Run
				' _StopWork stays True while the thread still has not ended, which keeps Start
				' from creating a second reaper. The result is True only if the thread is gone.
				_StopWork = _MyThread Is Nothing = False
				Return _MyThread Is Nothing
			Else
				' Also reached when no thread was running, in which case the loop above exits
				' after its first 10 ms sleep.
				_StopWork = False
				Return _MyThread Is Nothing
			End If
		Catch ex As Exception
			_LastMessage.SetData("KsDbConnPool.Stop", ex)
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns -1 for a context without a template. Otherwise it returns the number of registered
	''' connections of that context that are neither disposed nor disposing.
	''' </summary>
	Private Function pvtCountConns(ByVal Context As String) As Integer
		Try
			pvtCountConns = -1
			If _TmplDict.ContainsKey(Context) Then
				pvtCountConns = 0
			Else
				Return -1
			End If
			SyncLock _ConnDict
				For Each T In _ConnDict.Values
					' String.Equals compares ordinally and case-sensitively, matching the
					' dictionary's default key comparison.
					If T.Context.Equals(Context) And Not (T.IsDisposed Or T.IsDisposing) Then
						pvtCountConns += 1
					End If
				Next
			End SyncLock
		Catch ex As Exception
			' On an exception the count is 0, which GetConnection treats as no live connections in
			' its limit check.
			Return 0
		End Try
	End Function

#Region "Thread"
	''' <summary>
	''' Reaper loop that removes connections reporting IsDisposed from _ConnDict until _StopWork is
	''' set. Any exception ends the thread, which then stays stopped until Start is called.
	''' </summary>
	Private Sub DoWork()
		Try
			Dim Remove As Boolean = False
			Dim Coll As New Collection
			Dim Key As String
			Do
				Remove = False
				SyncLock _ConnDict
					If _ConnDict.Count > 0 Then
						' IDs are collected first and removed after the enumeration, because
						' changing a Dictionary while enumerating its Values throws.
						For Each T In _ConnDict.Values
							If T.IsDisposed Then
								Coll.Add(T.InstanceID)
								Remove = True
							End If
							' Exit Try leaves at once; SyncLock releases the dictionary, and the
							' Finally still runs.
							If _StopWork Then Exit Try
						Next
						If Not _StopWork Then
							For Each Key In Coll
								_ConnDict.Remove(Key)
								If _StopWork Then Exit Try
							Next
						End If
					End If
				End SyncLock
				' Sleeps 50 ms only after a pass that found nothing to remove, so a burst of
				' disposals is drained on consecutive passes.
				If Not Remove And Not _StopWork Then Threading.Thread.Sleep(50)
				Coll.Clear()
			Loop Until _StopWork
		Catch ex As Exception
		Finally
			' This is the only signal Stop, Dispose and IsWorking rely on to see that the thread has
			' ended, also after an abort.
			_MyThread = Nothing
		End Try
	End Sub

#End Region

#Region "IDiosposable Support"
	''' <summary>
	''' _IsDisposing is set when Dispose starts and is never cleared, so IsDisposing stays True
	''' after disposal as well.
	''' </summary>
	Private _disposedValue As Boolean = False
	Private _IsDisposing As Boolean = False

	''' <summary>
	''' Gets True if instance was disposed, false on else
	''' </summary>
	''' <value>Boolean</value>
	''' <returns>Boolean</returns>
	Public ReadOnly Property IsDisposed() As Boolean
		Get
			Return _disposedValue
		End Get
	End Property
	''' <summary>
	''' Gets True if instance is currently disposing
	''' </summary>
	''' <value>Boolean</value>
	''' <returns>Boolean</returns>
	Public ReadOnly Property IsDisposing() As Boolean
		Get
			Return _IsDisposing
		End Get
	End Property

	' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
	Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
		' Only the first call does any work; later calls just set the flag again.
		If Not Me._disposedValue Then
			' Set before anything else, so concurrent public calls start failing with the
			' disposing message.
			_IsDisposing = True
			Dim Start As DateTime = DateTime.UtcNow
			Dim Run As Boolean = False
			' Same stop sequence as Stop, but every exception, including one from Abort, is
			' swallowed so the connections are still disposed.
			_StopWork = True
			Try
				Do
					Threading.Thread.Sleep(10)
					Run = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 1500
				Loop Until _MyThread Is Nothing Or Run

				If (_MyThread Is Nothing = False) And Run Then
					_MyThread.Abort()
					Start = DateTime.UtcNow()
					Do
						Threading.Thread.Sleep(10)
						Run = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 500
					Loop Until _MyThread Is Nothing Or Run
				End If
			Catch ex As Exception
			End Try
			Dim Item As IKsDbServerConnection
			Dim Keys As New Collection
			Start = DateTime.UtcNow
			' Each pass asks every connection not yet disposing to dispose itself, removes those
			' that now report IsDisposed, and retries every 2 ms for up to 3000 ms. Connections
			' still not disposed after that remain in the dictionary.
			SyncLock _ConnDict
				Do
					For Each Item In _ConnDict.Values
						If Item.IsDisposing = False Then Item.DisposeMe()
						If Item.IsDisposed Then Keys.Add(Item.InstanceID)
					Next
					For Each T As String In Keys
						_ConnDict.Remove(T)
					Next
					Threading.Thread.Sleep(2)
					Run = DateTime.UtcNow.Subtract(Start).TotalMilliseconds > 3000
					Keys.Clear()
				Loop Until _ConnDict.Count = 0 Or Run
			End SyncLock
		End If
		' Marked disposed even when the thread or some connections did not finish within the
		' timeouts.
		Me._disposedValue = True
	End Sub

	''' <summary>
	''' Freigabemethode für das Objekt
	''' </summary>
	Public Overloads Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

End Class
End Namespace
