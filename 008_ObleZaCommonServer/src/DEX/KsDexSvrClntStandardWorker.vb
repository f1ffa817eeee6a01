Namespace DEX
''' <summary>Dex Klasse </summary>
''' 
''' <remarks>
''' 	finname					: KsDexSvrClntStandardWorker.vb
''' 	Dateibeschreibung		:
''' 	Library:				:Server.DEX
''' Beschreibung:
''' 
''' </remarks>
Public Class KsDexSvrClntStandardWorker

	Implements IKsDexWorker

	Protected Const NewLine As String = "<LF>"

	''' <summary>ConnectionNotify-Event </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public Event ConnectionNotify As KsSvrWorkerEventHandler Implements IKsDexWorker.ConnectionNotify

	''' <summary>ServerNotify-Event </summary>
	''' 
	''' <remarks></remarks>
	Public Event ServerNotify As KsSvrWorkerEventHandler Implements IKsDexWorker.ServerNotify

	''' <summary> Readonly-Property CanClone </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public ReadOnly Property CanClone As Boolean Implements IKsDexWorker.CanClone
		Get
			' MyClone returns Nothing, so callers must check this before cloning.
			Return False
		End Get
	End Property

	Private _LastExcept As Exception = Nothing

	Private _IsAsync As Boolean = False
	''' <summary>
	''' Liefert einen richtigen Beispielrückgabeverarbeitung
	''' </summary>
	''' <param name="Request"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Function HandleRequest(ByVal Request As KsDexRequest) As KsDexResponse Implements IKsDexWorker.HandleRequest
		' Reset on every call, so HasException and LastException describe only the most recent
		' request.
		_LastExcept = Nothing
		Dim Response As KsDexResponse = Nothing
		' Stays "Unknown" when the failure happens before the request ID is copied, so such error
		' responses cannot be matched to their request by ID.
		Dim RID As String = "Unknown"
		Try
			Response = ExtendedRequestHandle(Request)
			' A subclass that handles a command itself must return a non-zero ReturnCode;
			' otherwise its response is discarded and rebuilt here by the standard handling.
			If Response.ReturnCode = 0 Then	'Zurück durchgereichtes Worker Ergebnis unverändert übernehmen - 0 ist ein Sonderfall: Standardbehandlung.
				RID = Request.RequestID
				Response = New KsDexResponse
				Response.RequestID = RID
				' Success code for the standard commands unless a case below replaces it.
				Response.ReturnCode = 1
				Select Case Request.Command
					Case "dex_echo"
						' The echo returns the whole request in its transfer form, not just its
						' data.
						Response.DataIso8859 = Request.ToTransferString
						Response.DataType = "ddt_req"
					Case "dex_commandlist"
						Response.DataUnicode = _CommandList
						Response.DataType = "ddt_req"
					Case "dex_broadcast"
						' Without a broadcaster set by the server, a broadcast request is answered
						' with 113.
						If _BroadCaster Is Nothing Then
							Response.ReturnCode = 113
						Else
							' A rejected broadcast gives 106; accepted broadcasts keep code 1.
							If _BroadCaster.AddRequest(Request) = False Then
								Response.ReturnCode = 106
							End If
						End If
					' Commands that neither the subclass nor the standard list handle are answered
					' with 400.
					Case Else
						Response.ReturnCode = 400  'bad request
				End Select
			End If
			' The status text is looked up only when the handler left the message empty, so a
			' message set by a subclass is kept.
			If Response.ReturnMessage.Length = 0 Then
				Response.ReturnMessage = KsDexHelpers.GetDexStatusMsg(Response.ReturnCode)
			End If
		Catch ex As Exception
			' Any failure, including one thrown by ExtendedRequestHandle, becomes a 105 response
			' rather than propagating to the server.
			_LastExcept = ex
			Response = New KsDexResponse
			With Response
				.ReturnCode = 105
				.ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
				.RequestID = RID
				' Error responses carry the exception text as Unicode data, tagged "ddt_errdesc"
				' so clients can tell it from normal data.
				.DataType = "ddt_errdesc"
				.DataUnicode = ex.Message
			End With
		End Try
		Return Response
	End Function

	''' <summary> 
	''' 	veraltetes Property HasException
	''' </summary>
	'''
	''' <remarks>
	''' </remarks>
	Public ReadOnly Property HasException As Boolean Implements IKsDexWorker.HasException
		Get
			Return Not _LastExcept Is Nothing
		End Get
	End Property

	''' <summary>setzen/Lesen eines asynchronen Status </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public Property IsAsysnc As Boolean Implements IKsDexWorker.IsAsysnc
		Get
			Return _IsAsync
		End Get
		Set(ByVal value As Boolean)
			' Do nothing
		End Set
	End Property

	''' <summary>Letzte Exception </summary>
	''' 
	''' <remarks>
	'''     Kann ein OBjekt vom Typ KsDexExcept enthalten
	''' </remarks>
	Public ReadOnly Property LastException As Exception Implements IKsDexWorker.LastException
		Get
			Return _LastExcept
		End Get
	End Property

	''' <summary>Logger für den Serverbetrieb </summary>
	''' 
	''' <remarks>
	'''     Klasse muss der Interfacedefinition IKsDexLogger entsprechen..
	''' </remarks>
	Public WriteOnly Property Logger As IKsDexLogger Implements IKsDexWorker.Logger
		Set(ByVal value As IKsDexLogger)
			' Do nothing
		End Set
	End Property

	''' <summary>Erzeugt eine Copy dieser Worker-Instanz </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public Function MyClone() As IKsDexWorker Implements IKsDexWorker.MyClone
		Return Nothing
	End Function

	''' <summary>Hashtable für die Rückgabe bei Asyncronen Result-Abfaragen </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public ReadOnly Property ResultDict As System.Collections.Generic.Dictionary(Of String, KsDexResponse) Implements IKsDexWorker.ResultDict
		Get
			Return Nothing
		End Get
	End Property

	''' <summary>Rückgabeliste für die Results für bestimmte Worker </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public ReadOnly Property ResultQueue As System.Collections.Generic.Queue(Of KsDexResponse) Implements IKsDexWorker.ResultQueue
		Get
			Return Nothing
		End Get
	End Property

	''' <summary>Soll die Arbeitssyncronisation über eine Results-Queue erfolgen?</summary>
	''' 
	''' <remarks></remarks>
	Public Property UseResultQueue As Boolean Implements IKsDexWorker.UseResultQueue
		Get
			' Nothing converted to Boolean is False, so this always reports False and ignores
			' assignments.
			Return Nothing
		End Get
		Set(ByVal value As Boolean)
		End Set
	End Property

	''' <summary>setzen/Lesen ob der Worker asynchron mit eigenem Taskbuffer arbeiten soll</summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public Property UseTaskQueue As Boolean Implements IKsDexWorker.UseTaskQueue
		Get
			Return Nothing
		End Get
		Set(ByVal value As Boolean)
		End Set
	End Property

	''' <summary>Hashtable für die Eingabeparameter bei Asyncronen Worker-Tasks </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public WriteOnly Property WorkerTaskDict As System.Collections.Generic.Dictionary(Of String, KsDexRequest) Implements IKsDexWorker.WorkerTaskDict
		Set(ByVal value As System.Collections.Generic.Dictionary(Of String, KsDexRequest))
		End Set
	End Property

	''' <summary>Queue für bestimmte Worker: Enthält die "Noch-Abzuarbeitenden" Tasks.</summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public WriteOnly Property WorkerTaskQueue As System.Collections.Generic.Queue(Of KsDexRequest) Implements IKsDexWorker.WorkerTaskQueue
		Set(ByVal value As System.Collections.Generic.Queue(Of KsDexRequest))
		End Set
	End Property

	Protected _BroadCaster As IKsDexBroadCaster
	Public WriteOnly Property BroadCaster As IKsDexBroadCaster Implements IKsDexWorker.BroadCaster
		Set(ByVal value As IKsDexBroadCaster)
			_BroadCaster = value
		End Set
	End Property
	''' <summary>Setzt Zusatzobjecte welche vom Server initiiert wurden</summary>
	''' <param name="AddObj"></param>
	''' <param name="ObjID"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function SetAdditionalObjects(ByVal AddObj As Object, ByVal ObjID As String) As Boolean Implements IKsDexWorker.SetAdditionalObjects
		' Nothing converted to Boolean gives False for every object passed in.
		Return Nothing
	End Function

	''' <summary>User-Liste des Servers </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public WriteOnly Property UserList As System.Collections.Generic.Dictionary(Of String, IKsDexUser) Implements IKsDexWorker.UserList
		Set(ByVal value As System.Collections.Generic.Dictionary(Of String, IKsDexUser))
			_UserList = value
		End Set
	End Property
	''' <summary>User-Admin-Liste des Servers </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public WriteOnly Property UserAdminObj As IKsDexUserAdminObject Implements IKsDexWorker.UserAdminObj
		Set(ByVal value As IKsDexUserAdminObject)
			_UserAdmin = value
		End Set
	End Property


	''' <summary>Ermöglicht einen gezielten Zugriff auf die Server-Konfiguration</summary>
	''' 
	''' <remarks>
	''' </remarks>
	Public WriteOnly Property Settings As KsSvrDexSvrConfig _
	Implements IKsDexWorker.Settings
		Set(ByVal value As KsSvrDexSvrConfig)
			_Settings = value
		End Set
	End Property


	Protected _UserList As Generic.Dictionary(Of String, IKsDexUser)
	Protected _UserAdmin As IKsDexUserAdminObject

	Protected _Logger As KsTcpSvrCommLogWrapper = New KsTcpSvrCommLogWrapper

	Protected _Settings As KsSvrDexSvrConfig

	''' <summary>enthält die Liste der standardmässig verfügbaren Kommandos </summary>
	''' 
	''' <remarks>
	''' </remarks>
	Protected _CommandList As String = String.Empty

	''' <summary>
	''' Override to add commands; leaving ReturnCode at 0 hands the request on to the standard
	''' handling in HandleRequest.
	''' </summary>
	Protected Overloads Overridable Function ExtendedRequestHandle(ByVal Request As KsDexRequest) As KsDexResponse
		Dim RID As String = "Unknown"
		Dim Response As New KsDexResponse
		RID = Request.RequestID
		Response = New KsDexResponse
		Response.RequestID = RID
		Return Response
	End Function

	Public Sub New()
		' Subclasses that add commands should append them here with the same CRLF separator so
		' that dex_commandlist reports them.
		_CommandList = "dex_echo" & vbCrLf _
			& "dex_commandlist" & vbCrLf _
			& "dex_broadcast"
	End Sub

End Class
End Namespace
