' Sends vehicle, Tim-unit, web-access and empty-kilometre requests over the shared gateway
' connection and decodes each reply into a result object. Each function runs the same steps: a
' GetOK(True) check, a start Action event and ResetClass, then a fresh parameter set. That set is
' sent either straight through prtDataConn.SendCommand or via SendProgressRequest, and the code
' then branches on the reply's ResultDataType. The decoded object goes to prtResult and any
' exception to prtLastExcept, so callers read those members after the call. The Boolean result
' says whether the call went through; a server message makes it whatever ShowQuavitoMsg returns.
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.DataAcc.DataTransportClasses.Vehicles
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.DataAcc.DataTransportClasses.Licences
Imports Weltenor.Common.DataAcc.DataTransportClasses.Config
Imports Weltenor.Server.Clients
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.TimMonitoring

Partial Friend Class QuavitoGateWayAccess
	Inherits QuavitoGatewayAccessBaseClass
	Implements IDisposable


	'Schreiben der Web-Zugangsdaten
	Friend Function SetWebAccData(ByVal PersID As Integer, ByVal UserName As String, ByVal UserPwd As String, ByVal PwdChange As Boolean, _
				  ByVal PwdUpTo As Date, ByVal PwdIsHash As Boolean, ByVal PwdIsNew As Boolean, ByVal BenLock As Boolean) As Boolean
		' The function returns True unless the GetOK check, the send or the decoding fails. A
		' reply type that matches no case leaves prtResult untouched since ResetClass, and the
		' function still returns True.
		Try
			SetWebAccData = True
			' Here the start event comes before the GetOK check, so an early False return is still
			' bracketed by this event and the closing event in Finally.
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Schreibe Zugangsdaten ..."))
			ResetClass()
			If Not GetOK(True) Then
				HandleUnvalidReturn()
				Return False
			End If
			Dim NewParams As QuavitoParameters = GetNewParams()
			With NewParams
				' Each parameter is keyed by its server name and carries an explicit wire type, so
				' PersID goes as a 4-byte integer and PwdUpTo as a date-time.
				.Add("fkPersID", New QuavitoParamItem("fkPersID", PersID, QuavitoParamDataTypes.is4ByteInteger))
				.Add("BenName", New QuavitoParamItem("BenName", UserName, QuavitoParamDataTypes.isString))
				.Add("BenPwd", New QuavitoParamItem("BenPwd", UserPwd, QuavitoParamDataTypes.isString))
				.Add("PwdChge", New QuavitoParamItem("PwdChge", PwdChange, QuavitoParamDataTypes.isBoolean))
				.Add("PwdUpTo", New QuavitoParamItem("PwdUpTo", PwdUpTo, QuavitoParamDataTypes.isDateTime))
				.Add("PwdIsHash", New QuavitoParamItem("PwdIsHash", PwdIsHash, QuavitoParamDataTypes.isBoolean))
				.Add("PwdIsNew", New QuavitoParamItem("PwdIsNew", PwdIsNew, QuavitoParamDataTypes.isBoolean))
				.Add("BenLock", New QuavitoParamItem("BenLock", BenLock, QuavitoParamDataTypes.isBoolean))
			End With
			' TaskID starts empty and is handed to SendProgressRequest; nothing in this function
			' reads it afterwards.
			Dim TaskID As String = String.Empty
			If SendProgressRequest("QuavitoFClt/1.0/Personal/AppAcc/SetAccData", NewParams, "Schreibe Zugangsdaten", TaskID) Then
				' Both sides are lowered before comparing, so the match ignores case: "QUAVITOMSG"
				' and "quavitomsg" both reach the message case.
				Select Case prtDataConn.ResultDataType.ToLower
					Case "BLOB!InitData".ToLower
						Dim ResTab As New KsDataRowSet
						' The reply names a data file. Only a successful load stores the row set;
						' otherwise prtResult is not set and the function still returns True.
						If ResTab.FromDataFile(prtDataConn.ResultData) Then
							prtResult = ResTab
						End If
					Case "QuavitoMsg".ToLower
						' A server message replaces the result; its outcome is what
						' ShowQuavitoMsg returns.
						SetWebAccData = ShowQuavitoMsg(prtDataConn.ResultData)
				End Select
			Else
				SetWebAccData = False
				' A failed send shows a message box only when _ShowMsgBox is set; the exception
				' path below never shows one.
				If _ShowMsgBox Then ShowMsgBox()
			End If
		Catch ex As Exception
			' Any exception, including one thrown while decoding, ends as False, with the
			' exception kept in prtLastExcept and the result cleared.
			SetWebAccData = False
			prtLastExcept = ex
			prtResult = Nothing
		Finally
			' The closing event is built from True and runs on every exit, including the early
			' Return False and exceptions.
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
		End Try
	End Function

	'Abruf der Fahrzeug-Liste für Listeneinträge
	Friend Function GetFzgList(ByVal SortMode As QuavitoFzgSortMode, ByVal ShowDeleted As Boolean) As Boolean
		Try
			GetFzgList = True
			' Unlike SetWebAccData, the check comes before the start event, so a failed check
			' raises only the closing event in Finally.
			If Not GetOK(True) Then
				HandleUnvalidReturn()
				Return False
			End If
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Fahrzeugliste..."))
			ResetClass()
			Dim NewParams As QuavitoParameters = GetNewParams()
			With NewParams
				.Add("ShowDeleted", New QuavitoParamItem("ShowDeleted", ShowDeleted, QuavitoParamDataTypes.isBoolean))
				' The enum is converted with CInt so that it fits the 4-byte integer wire type.
				.Add("SortMode", New QuavitoParamItem("SortMode", CInt(SortMode), QuavitoParamDataTypes.is4ByteInteger))
			End With
			' Version-0.6 endpoints are sent straight through prtDataConn.SendCommand, without a
			' task ID or progress text.
			If prtDataConn.SendCommand("QuavitoFClt/0.6/Vehicle/Lists/VehicleList", NewParams) Then
				Select Case prtDataConn.ResultDataType.ToLower
					Case "QuavitoSelItmLstBIN".ToLower
						' The binary list form is deserialised into a
						' QuavitoSelectionItemCollection. The TLV form below sets prtResult to
						' Nothing while the function still returns True.
						prtResult = QuavitoSelectionItemCollection.Deserial(prtDataConn.ResultData)
					Case "QuavitoSelItmLstTLV".ToLower
						prtResult = Nothing
					Case "QuavitoMsg".ToLower
						GetFzgList = ShowQuavitoMsg(prtDataConn.ResultData)
				End Select
			Else
				GetFzgList = False
				If _ShowMsgBox Then ShowMsgBox()
			End If
		Catch ex As Exception
			GetFzgList = False
			prtLastExcept = ex
			prtResult = Nothing
		Finally
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
		End Try
	End Function

	'Liest die Vehicle-Info zur Bearbeitung
	Friend Function GetFzgData(ByVal FzgID As Integer) As Boolean
		Try
			GetFzgData = True
			If Not GetOK(True) Then
				HandleUnvalidReturn()
				Return False
			End If
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Laden von Fahrzeugdaten ..."))
			ResetClass()
			Dim NewParams As QuavitoParameters = GetNewParams()
			With NewParams
				.Add("FzgID", New QuavitoParamItem("FzgID", FzgID, QuavitoParamDataTypes.is4ByteInteger))
			End With
			' This call uses the same direct 0.6 send as the lists and expects a single vehicle
			' record rather than a selection list.
			If prtDataConn.SendCommand("QuavitoFClt/0.6/Vehicle/Vehicle/Read", NewParams) Then
				Select Case prtDataConn.ResultDataType.ToLower
					Case "VehicleInfoItemBIN".ToLower
						' Binary vehicle info becomes a QuavitoVehicleInfoItem. For the TLV form
						' the caller gets True with no object.
						prtResult = QuavitoVehicleInfoItem.Deserial(prtDataConn.ResultData)
					Case "VehicleInfoItemTLV".ToLower
						prtResult = Nothing
					Case "QuavitoMsg".ToLower
						GetFzgData = ShowQuavitoMsg(prtDataConn.ResultData)
				End Select
			Else
				' As in the list calls, a failed send makes the function return False.
				GetFzgData = False
				If _ShowMsgBox Then ShowMsgBox()
			End If
		Catch ex As Exception
			GetFzgData = False
			prtLastExcept = ex
			prtResult = Nothing
		Finally
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
		End Try
	End Function

	'Abruf der Tim-Liste
	Friend Function GetTimList() As Boolean
		Try
			GetTimList = True
			If Not GetOK(True) Then
				HandleUnvalidReturn()
				Return False
			End If
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Liste der Tim-Einheiten ..."))
			ResetClass()
			Dim NewParams As QuavitoParameters = GetNewParams()
			With NewParams
				' ShowDeleted is fixed to False, so this list never asks for deleted units.
				.Add("ShowDeleted", New QuavitoParamItem("ShowDeleted", False, QuavitoParamDataTypes.isBoolean))
			End With
			If prtDataConn.SendCommand("QuavitoFClt/0.6/Vehicle/Lists/TimList", NewParams) Then
				Select Case prtDataConn.ResultDataType.ToLower
					Case "QuavitoSelItmLstBIN".ToLower
						prtResult = QuavitoSelectionItemCollection.Deserial(prtDataConn.ResultData)
					Case "QuavitoSelItmLstTLV".ToLower
						prtResult = Nothing
					Case "QuavitoMsg".ToLower
						GetTimList = ShowQuavitoMsg(prtDataConn.ResultData)
				End Select
			Else
				GetTimList = False
				If _ShowMsgBox Then ShowMsgBox()
			End If
		Catch ex As Exception
			GetTimList = False
			prtLastExcept = ex
			prtResult = Nothing
		Finally
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
		End Try
	End Function

	'Holt Events des Tim ab
	Friend Function GetTimEvtData(ByVal TimID As Integer, ByVal MinEvtPercent As Integer, ByVal MinRecPercent As Integer) As Boolean
		Try
			GetTimEvtData = True
			If Not GetOK(True) Then
				HandleUnvalidReturn()
				Return False
			End If
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Liste der Tim-Einheiten ..."))
			ResetClass()
			Dim NewParams As QuavitoParameters = GetNewParams()
			With NewParams
				' These items are added without a separate key. MinRecPercent goes in before
				' MinEvtPercent, the reverse of the argument order.
				.Add(New QuavitoParamItem("TimID", TimID, QuavitoParamDataTypes.is4ByteInteger))
				.Add(New QuavitoParamItem("MinRecPercent", MinRecPercent, QuavitoParamDataTypes.is4ByteInteger))
				.Add(New QuavitoParamItem("MinEvtPercent", MinEvtPercent, QuavitoParamDataTypes.is4ByteInteger))
			End With
			If prtDataConn.SendCommand("QuavitoFClt/0.6/Vehicle/Monitor/GetLastTimEvents", NewParams) Then
				' Two-stage decoding. The reply is first unwrapped into a QuavitoDbAccResult,
				' and its own DataType then selects how DataStr becomes the monitor
				' collection.
				Dim DbResult As QuavitoDbAccResult = Nothing
				Select Case prtDataConn.ResultDataType.ToLower
					Case "QuavitoDbAccResultBIN".ToLower
						DbResult = GetDbResBin(prtDataConn.ResultData)
					Case "QuavitoDbAccResultQuavitoTLV".ToLower
						DbResult = GetDbResQuavitoTlv(prtDataConn.ResultData)
					Case "QuavitoMsg".ToLower
						' Returning from inside Try still runs Finally, so the closing event fires
						' for a server message too.
						Return ShowQuavitoMsg(prtDataConn.ResultData)
					' Any other envelope type yields no DbResult. That clears prtResult below,
					' while the function returns True.
					Case Else
						DbResult = Nothing
				End Select
				If DbResult Is Nothing Then
					prtResult = Nothing
				Else
					' An inner DataType matching neither case leaves prtResult untouched.
					Select Case DbResult.DataType.ToLower
						Case "QuavitoTimMonitorItemColBIN".ToLower
							prtResult = QuavitoTimMonitorItemCol.Deserial(DbResult.DataStr)
						Case "QuavitoTimMonitorItemColQuavitoTLV".ToLower
							' The TLV form is built by the collection's constructor from DataStr,
							' and the binary form by Deserial.
							prtResult = New QuavitoTimMonitorItemCol(DbResult.DataStr)
					End Select
				End If
			Else
				GetTimEvtData = False
				If _ShowMsgBox Then ShowMsgBox()
			End If
		Catch ex As Exception
			GetTimEvtData = False
			prtLastExcept = ex
			prtResult = Nothing
		Finally
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
		End Try
	End Function

	'Holt die Leerkilometer der Schicht von Schichtzettel zu Schichtzettel
	Friend Function GetFzgEmptyKmBtwnShifts(ByVal Fzg As String, ByVal Start As Date, ByVal Ende As Date, ByVal MinDiff As Decimal, ByVal AsPdf As Boolean) As Boolean
		Try
			GetFzgEmptyKmBtwnShifts = True
			If Not GetOK(True) Then
				HandleUnvalidReturn()
				Return False
			End If
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Prüfen der Zwischenschicht-Kilomenter ..."))
			ResetClass()
			Dim NewParams As QuavitoParameters = GetNewParams()
			With NewParams
				.Add(New QuavitoParamItem("Fzg", Fzg, QuavitoParamDataTypes.isShortString))
				.Add(New QuavitoParamItem("Start", Start, QuavitoParamDataTypes.isDateTime))
				.Add(New QuavitoParamItem("Ende", Ende, QuavitoParamDataTypes.isDateTime))
				' MinDiff travels under the name Diff, whereas the in-shift check sends its
				' threshold as MinKm.
				.Add(New QuavitoParamItem("Diff", MinDiff, QuavitoParamDataTypes.isDecimal))
				.Add(New QuavitoParamItem("AsPdf", AsPdf, QuavitoParamDataTypes.isBoolean))
			End With
			Dim TaskID As String = String.Empty
			If SendProgressRequest("QuavitoFClt/1.0/Vehicle/Check/KmBtwnShifts", NewParams, "Abfrage Fahrzeug-Schichtzettel", TaskID) Then
				Dim DispDataSet As New KsDataRowSet
				Dim NewCurr As String = prtDataConn.ResultDataType.ToLower
				Select Case prtDataConn.ResultDataType.ToLower
					Case "KsRowSet".ToLower
						' The row set is parsed from the inline ResultData. If parsing fails,
						' prtResult is not set and the function still returns True.
						If DispDataSet.FromDataLine(prtDataConn.ResultData, True, False) Then   'ist gewrapped wegen Fehleranfälligkeit gültiger Zugangsdaten
							Dim CurShiftZH As QuavitoShiftEmptyKmBtwnShiftsData = Nothing
							Dim GetList As New ArrayList
							' Rows are 1-based. Rows whose FromKsData returns False are skipped:
							' with RowCount 3 and row 2 rejected, prtResult is an ArrayList of two
							' items, and RowCount 0 gives an empty list.
							For ZhCnt As Integer = 1 To DispDataSet.RowCount
								CurShiftZH = New QuavitoShiftEmptyKmBtwnShiftsData
								If CurShiftZH.FromKsData(DispDataSet.Row(ZhCnt)) Then
									GetList.Add(CurShiftZH)
								End If
							Next
							prtResult = GetList
						End If
					Case "PDF".ToLower
						' The inline PDF arrives as Base64 and is stored as a byte array.
						' Malformed Base64 throws and ends in the Catch block with False.
						prtResult = System.Convert.FromBase64String(prtDataConn.ResultData)
					Case "BLOB!PDF".ToLower
						' For a blob PDF, prtResult keeps ResultData as it came, and
						' _ResultDataType records the reply type so the caller can tell this form
						' from the byte array.
						prtResult = prtDataConn.ResultData
						_ResultDataType = prtDataConn.ResultDataType
					Case "BLOB!KsRowSet".ToLower
						If DispDataSet.FromDataFile(prtDataConn.ResultData) Then
							' The blob is deleted only after a successful load. If FromDataFile
							' fails, the blob is neither deleted nor turned into a result.
							BlobDelete(prtDataConn.ResultData)
							Dim CurShiftZH As QuavitoShiftEmptyKmBtwnShiftsData = Nothing
							Dim GetList As New ArrayList
							For Zh02Cnt As Integer = 1 To DispDataSet.RowCount
								CurShiftZH = New QuavitoShiftEmptyKmBtwnShiftsData
								If CurShiftZH.FromKsData(DispDataSet.Row(Zh02Cnt)) Then
									GetList.Add(CurShiftZH)
								End If
							Next
							prtResult = GetList
						End If
					Case "QuavitoMsg".ToLower
						GetFzgEmptyKmBtwnShifts = ShowQuavitoMsg(prtDataConn.ResultData)
				End Select
			Else
				GetFzgEmptyKmBtwnShifts = False
				If _ShowMsgBox Then ShowMsgBox()
			End If
		Catch ex As Exception
			GetFzgEmptyKmBtwnShifts = False
			prtLastExcept = ex
			prtResult = Nothing
		Finally
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
		End Try
	End Function

	'Prüft die Leerkilometer der Fahrten zwischen zwei Zeitpunkten
	Friend Function GetFzgEmptyKmInShifts(ByVal Fzg As String, ByVal Start As Date, ByVal Ende As Date, ByVal MinKm As Decimal, ByVal AsPdf As Boolean) As Boolean
		Try
			GetFzgEmptyKmInShifts = True
			If Not GetOK(True) Then
				HandleUnvalidReturn()
				Return False
			End If
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Prüfen der Fahrt-Leerkilomenter ..."))
			ResetClass()
			Dim NewParams As QuavitoParameters = GetNewParams()
			With NewParams
				' Fzg is sent as a short string, as in the between-shifts check.
				.Add(New QuavitoParamItem("Fzg", Fzg, QuavitoParamDataTypes.isShortString))
				.Add(New QuavitoParamItem("Start", Start, QuavitoParamDataTypes.isDateTime))
				.Add(New QuavitoParamItem("Ende", Ende, QuavitoParamDataTypes.isDateTime))
				.Add(New QuavitoParamItem("MinKm", MinKm, QuavitoParamDataTypes.isDecimal))
				.Add(New QuavitoParamItem("AsPdf", AsPdf, QuavitoParamDataTypes.isBoolean))
			End With
			Dim TaskID As String = String.Empty
			If SendProgressRequest("QuavitoFClt/1.0/Vehicle/Check/KmInShifts", NewParams, "Abfrage Fahrzeug-Schichtzettel", TaskID) Then
				Dim DispDataSet As New KsDataRowSet
				Dim NewCurr As String = prtDataConn.ResultDataType.ToLower
				Select Case prtDataConn.ResultDataType.ToLower
					Case "KsRowSet".ToLower
						' Same decoding as the between-shifts check, but each row becomes a
						' QuavitoTripEmptyKmData.
						If DispDataSet.FromDataLine(prtDataConn.ResultData, True, False) Then   'ist gewrapped wegen Fehleranfälligkeit gültiger Zugangsdaten
							Dim CurShiftZH As QuavitoTripEmptyKmData = Nothing
							Dim GetList As New ArrayList
							For ZhCnt As Integer = 1 To DispDataSet.RowCount
								CurShiftZH = New QuavitoTripEmptyKmData
								If CurShiftZH.FromKsData(DispDataSet.Row(ZhCnt)) Then
									GetList.Add(CurShiftZH)
								End If
							Next
							prtResult = GetList
						End If
					Case "PDF".ToLower
						' PDF handling matches the between-shifts check: Base64 becomes a byte
						' array, while a blob PDF is passed through with _ResultDataType recorded.
						prtResult = System.Convert.FromBase64String(prtDataConn.ResultData)
					Case "BLOB!PDF".ToLower
						prtResult = prtDataConn.ResultData
						_ResultDataType = prtDataConn.ResultDataType
					Case "BLOB!KsRowSet".ToLower
						If DispDataSet.FromDataFile(prtDataConn.ResultData) Then
							' As in the between-shifts check, the blob is removed only once its
							' rows have been loaded.
							BlobDelete(prtDataConn.ResultData)
							Dim CurShiftZH As QuavitoTripEmptyKmData = Nothing
							Dim GetList As New ArrayList
							For Zh02Cnt As Integer = 1 To DispDataSet.RowCount
								CurShiftZH = New QuavitoTripEmptyKmData
								If CurShiftZH.FromKsData(DispDataSet.Row(Zh02Cnt)) Then
									GetList.Add(CurShiftZH)
								End If
							Next
							prtResult = GetList
						End If
					Case "QuavitoMsg".ToLower
						GetFzgEmptyKmInShifts = ShowQuavitoMsg(prtDataConn.ResultData)
				End Select
			Else
				GetFzgEmptyKmInShifts = False
				If _ShowMsgBox Then ShowMsgBox()
			End If
		Catch ex As Exception
			GetFzgEmptyKmInShifts = False
			prtLastExcept = ex
			prtResult = Nothing
		Finally
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
		End Try

	End Function


	'Liest Nachrichtenlisten
	Friend Function GetFzgMsgLists() As Boolean
		' The parameterless overload sends -1 for both the Tim ID and the vehicle ID.
		Return GetFzgMsgLists(-1, -1)
	End Function

	'Liest Nachrichtenlisten
	Friend Function GetFzgMsgLists(ByVal TimID As Integer, ByVal FzgId As Integer) As Boolean
		Try
			If Not GetOK(True) Then
				HandleUnvalidReturn()
				Return False
			End If
			' The True default is set only after the check passes and before the start event.
			GetFzgMsgLists = True
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Fahrzeugnachrichten ..."))
			ResetClass()
			Dim NewParams As QuavitoParameters = GetNewParams()
			With NewParams
				' FzgID is added before TimID, the reverse of the argument order.
				.Add(New QuavitoParamItem("FzgID", FzgId, QuavitoParamDataTypes.is4ByteInteger))
				.Add(New QuavitoParamItem("TimID", TimID, QuavitoParamDataTypes.is4ByteInteger))
			End With
			Dim TaskID As String = String.Empty
			If SendProgressRequest("QuavitoFClt/1.0/Vehicle/Lists/Messages", NewParams, "Abfrage Fzg-Nachrichten", TaskID) Then
				Select Case prtDataConn.ResultDataType.ToLower
					Case "BLOB!QuavitoSelItmLstBIN".ToLower
						Dim CurrData As New KsMultiRowSetHandler
						' The blob is loaded into a KsMultiRowSetHandler. A failed load leaves
						' prtResult unset while the function still returns True.
						If CurrData.FromDataFile(prtDataConn.ResultData) Then
							prtResult = CurrData
						End If
						' Unlike the kilometre checks, the blob is deleted whether or not the load
						' succeeded.
						BlobDelete(prtDataConn.ResultData)
					Case "QuavitoMsg".ToLower
						GetFzgMsgLists = ShowQuavitoMsg(prtDataConn.ResultData)
					Case Else
						' Any reply type other than this blob or a server message clears
						' prtResult, and the function still returns True.
						prtResult = Nothing
				End Select
			Else
				GetFzgMsgLists = False
				' A failed send here goes through HandleUnvalidReturn instead of the _ShowMsgBox
				' message box used by the other functions.
				HandleUnvalidReturn()
			End If
		Catch ex As Exception
			GetFzgMsgLists = False
			prtLastExcept = ex
			prtResult = Nothing
		Finally
			RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
		End Try
	End Function


End Class
