' Requests turnover report PDFs for personnel and vehicles from the gateway server and leaves the
' received document in prtResult for the caller. Every method follows the same path: check GetOK,
' raise a progress action event, call ResetClass, fill a parameter set from GetNewParams, send a
' command, then branch on the lower-cased ResultDataType of prtDataConn. A "PDF" answer is
' Base64-decoded into bytes. A "BLOB!PDF" answer, handled only by some of the methods ending in 2,
' is stored as received. A "QuavitoMsg" answer hands control to ShowQuavitoMsg, whose return value
' becomes the method's result. The two per-person account methods first fetch an account ID and
' then delegate to GetPdfOFAccount or GetPdfOFAccount2, and every method records exceptions in
' prtLastExcept and raises a closing action event in its Finally block.
#Region " Imports "

Imports IxnoRio.QuavitoGateWayAccess
Imports Weltenor
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc

Imports System.Text

#End Region

Partial Friend Class QuavitoGateWayAccess
	Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass


#Region " Personal-Umsatz-Listen "

       ''' <summary>
       ''' Sends the person ID to the GetAccountID command and parses an integer account ID from the
       ''' answer. If that ID is positive, it fetches the account's PDF through GetPdfOFAccount. The
       ''' result is then that call's result, False when no usable ID arrives, or ShowQuavitoMsg's
       ''' value when the server answers with a message.
       ''' </summary>
       Friend Function GetPdfOfLastAccountOfPers(ByVal PersID As Integer) As Boolean



           Try

               ' This check sits inside the Try, so the Finally block still raises the closing
               ' event even though no progress event was raised before this early False.
               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               ' -1 serves as the "no account" value, and only a value above zero at the check
               ' further down leads to a PDF request.
               Dim AccountID As Integer = -1

               ' This True is always overwritten by the send outcome a few lines down, or by False
               ' in the Catch.
               GetPdfOfLastAccountOfPers = True

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Lese Abrechnungsdaten zur Bearbeitung ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams
                   ' The parameter is added through the Dictionary view of TmxParameters under the
                   ' key "PersID", while the report methods use TmxParameters.Add. The DirectCast
                   ' throws if the object is not such a dictionary, and Dictionary.Add throws on a
                   ' key that is already present; both cases end in the Catch with False.
                   DirectCast(prtParams, System.Collections.Generic.Dictionary(Of String, Weltenor.Common.FktHdl.QuavitoParamItem)).Add("PersID", New Weltenor.Common.FktHdl.QuavitoParamItem("PersID", PersID, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
               End With

               ' A synchronous send; its Boolean outcome alone decides whether the answer in
               ' prtDataConn is parsed at all.
               If Me.prtDataConn.SendCommand("QuavitoFClt/1.0/Shifts/Accnt/Edit/GetAccountID", prtParams) Then

                   GetPdfOfLastAccountOfPers = True

               Else

                   GetPdfOfLastAccountOfPers = False

               End If

               ' The answer is read only when the command was sent successfully. Otherwise
               ' AccountID stays -1 and the method returns False.
               If GetPdfOfLastAccountOfPers Then

                   ' Both sides are lower-cased, so the type match ignores case:
                   ' "quavitodbaccresultbin" from the server still selects the BIN case.
                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "QuavitoDbAccResultBIN".ToLower

                           ' The binary answer form: Deserial rebuilds the result object from
                           ' ResultData, and an ID is taken only when RetCode is 1. For example,
                           ' DataStr "4711" gives AccountID 4711, while any other RetCode leaves
                           ' it at -1.
                           With QuavitoDbAccResult.Deserial(Me.prtDataConn.ResultData)

                               If .RetCode = 1 Then
                                   ' Integer.TryParse writes 0 on failure, so the explicit -1
                                   ' restores the "no account" value. Input such as "abc" or an
                                   ' empty DataStr therefore ends as -1 and fails the positive-ID
                                   ' test.
                                   If Not Integer.TryParse(.DataStr, AccountID) Then AccountID = -1
                               End If

                           End With

                       Case "QuavitoDbAccResultQuavitoTLV".ToLower

                           ' The TLV answer form arrives as Base64 text: it is decoded to bytes,
                           ' read as UTF-8 and handed to the QuavitoDbAccResult constructor.
                           ' Malformed Base64 throws a FormatException, which the Catch turns into
                           ' False.
                           With New QuavitoDbAccResult(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(Me.prtDataConn.ResultData)))

                               If .RetCode = 1 Then
                                   If Not Integer.TryParse(.DataStr, AccountID) Then AccountID = -1
                               End If

                           End With

                       Case "QuavitoMsg".ToLower

                           ' A server message ends the method at once with ShowQuavitoMsg's
                           ' result, so no account PDF is requested; the Finally event is still
                           ' raised.
                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else

                           ' An unknown answer type clears prtResult and forces the "no account"
                           ' value, which makes the method return False below.
                           Me.prtResult = Nothing
                           AccountID = -1

                   End Select

               End If

               ' Zero and negative IDs both lead to False. A positive ID hands the whole outcome
               ' to GetPdfOFAccount, including whatever that method leaves in prtResult.
               If AccountID > 0 Then

                   GetPdfOfLastAccountOfPers = Me.GetPdfOFAccount(AccountID)

               Else

                   GetPdfOfLastAccountOfPers = False

               End If

           Catch ex As Exception

               ' Exceptions do not propagate. The caller sees only False, while the exception
               ' itself is kept in prtLastExcept and prtResult is cleared so no partial data
               ' remains.
               GetPdfOfLastAccountOfPers = False

               Me.prtLastExcept = ex

               Me.prtResult = Nothing

           Finally

               ' The Boolean form of the action event is raised on every exit path, including the
               ' early Returns after GetOK and after a server message.
               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

       ''' <summary>
       ''' Same lookup, parameters and answer parsing as GetPdfOfLastAccountOfPers. The only
       ''' difference is that a positive account ID is passed to GetPdfOFAccount2 instead of
       ''' GetPdfOFAccount.
       ''' </summary>
       Friend Function GetPdfOfLastAccountOfPers2(ByVal PersID As Integer) As Boolean


           Try

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Dim AccountID As Integer = -1

               GetPdfOfLastAccountOfPers2 = True

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Lese Abrechnungsdaten zur Bearbeitung ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams
                   DirectCast(prtParams, System.Collections.Generic.Dictionary(Of String, Weltenor.Common.FktHdl.QuavitoParamItem)).Add("PersID", New Weltenor.Common.FktHdl.QuavitoParamItem("PersID", PersID, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
               End With

               ' Uses the same GetAccountID command as the first variant, so both variants resolve
               ' the same ID for the same person.
               If Me.prtDataConn.SendCommand("QuavitoFClt/1.0/Shifts/Accnt/Edit/GetAccountID", prtParams) Then

                   GetPdfOfLastAccountOfPers2 = True

               Else

                   GetPdfOfLastAccountOfPers2 = False

               End If

               If GetPdfOfLastAccountOfPers2 Then

                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "QuavitoDbAccResultBIN".ToLower

                           With QuavitoDbAccResult.Deserial(Me.prtDataConn.ResultData)

                               If .RetCode = 1 Then
                                   If Not Integer.TryParse(.DataStr, AccountID) Then AccountID = -1
                               End If

                           End With

                       Case "QuavitoDbAccResultQuavitoTLV".ToLower

                           With New QuavitoDbAccResult(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(Me.prtDataConn.ResultData)))

                               If .RetCode = 1 Then
                                   If Not Integer.TryParse(.DataStr, AccountID) Then AccountID = -1
                               End If

                           End With

                       Case "QuavitoMsg".ToLower

                           ' As in the first variant, a message answer skips the account PDF
                           ' request and returns ShowQuavitoMsg's value directly.
                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else

                           Me.prtResult = Nothing
                           AccountID = -1

                   End Select

               End If

               If AccountID > 0 Then

                   ' The result of this method is exactly the result of GetPdfOFAccount2 once a
                   ' positive ID was found.
                   GetPdfOfLastAccountOfPers2 = Me.GetPdfOFAccount2(AccountID)

               Else

                   GetPdfOfLastAccountOfPers2 = False

               End If

           Catch ex As Exception

               GetPdfOfLastAccountOfPers2 = False

               Me.prtLastExcept = ex

               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function


#End Region


#Region " Fahrzeuge "

#Region " Fahrzeug-Gesamtumsatz "

       ''' <summary>
       ''' Requests the vehicle total report for Month and VehicleList with a synchronous
       ''' SendCommand to the 0.6 endpoint. A "PDF" answer leaves decoded bytes in prtResult. An
       ''' unknown answer type clears prtResult but leaves the result True, so callers must check
       ''' prtResult for Nothing as well as the Boolean.
       ''' </summary>
       Friend Function GetPdfOFVehicleTotal(ByVal Month As Integer, ByVal VehicleList As String) As Boolean

           Try

               ' The result is seeded True before GetOK. Only a failed send, an exception or the
               ' message path changes it afterwards.
               GetPdfOFVehicleTotal = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Fahrzeug-Gesamtumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams

                   ' Month travels as Int32. The vehicle list is passed through unchanged as a
                   ' Blob parameter named "Vehicles", and its format is up to the caller and the
                   ' server.
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Vehicles", VehicleList, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Blob))

               End With

               If Me.prtDataConn.SendCommand("QuavitoFClt/0.6/Pdf/Report/VehicleTot", prtParams) Then


                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "PDF".ToLower
                           ' ResultData is Base64 text here; the decoded byte array becomes
                           ' prtResult. Invalid Base64 throws, and the Catch turns that into False
                           ' with prtResult cleared.
                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)

                       Case "QuavitoMsg".ToLower

                           ' A server message replaces the report. The method's result then comes
                           ' from ShowQuavitoMsg.
                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else
                           Me.prtResult = Nothing

                   End Select

               Else

                   ' A failed send yields False. The message box is shown only when _ShowMsgBox is
                   ' set, so silent callers rely on the Boolean alone.
                   GetPdfOFVehicleTotal = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               GetPdfOFVehicleTotal = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

       ''' <summary>
       ''' Same parameters as GetPdfOFVehicleTotal, but sent through SendProgressRequest to the 1.0
       ''' VehicleTot2 endpoint with a task label. This variant additionally accepts the "BLOB!PDF"
       ''' answer form.
       ''' </summary>
       Friend Function GetPdfOFVehicleTotal2(ByVal Month As Integer, ByVal VehicleList As String) As Boolean

           Try

               GetPdfOFVehicleTotal2 = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Fahrzeug-Gesamtumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams

                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Vehicles", VehicleList, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Blob))

               End With

               ' TaskID starts empty and is handed to SendProgressRequest, but this method does
               ' not read it again afterwards.
               Dim TaskID As String = String.Empty

               ' After SendProgressRequest returns True, the answer is read from prtDataConn
               ' exactly as on the synchronous SendCommand path.
               If Me.SendProgressRequest("QuavitoFClt/1.0/Pdf/Report/VehicleTot2", prtParams, "Abfrage Fahrzeug-Gesamtumsätze", TaskID) Then


                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "PDF".ToLower
                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)

                       ' The "BLOB!PDF" form is stored without Base64 decoding, so prtResult holds
                       ' the ResultData string here rather than a byte array. Only this case sets
                       ' _ResultDataType, copying the type string with the server's original
                       ' casing.
                       Case "BLOB!PDF".ToLower
                           Me.prtResult = Me.prtDataConn.ResultData
                           Me._ResultDataType = Me.prtDataConn.ResultDataType

                       Case "QuavitoMsg".ToLower

                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else
                           ' Any other type clears prtResult but keeps the method's True result.
                           Me.prtResult = Nothing

                   End Select

               Else

                   GetPdfOFVehicleTotal2 = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               GetPdfOFVehicleTotal2 = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

#End Region

#Region " Fahrzeug-Tagesumsatz "

       ''' <summary>
       ''' Requests the vehicle daily turnover report for Month alone, without a vehicle list. The
       ''' response handling matches GetPdfOFVehicleTotal: bytes on "PDF", ShowQuavitoMsg on a
       ''' message, and Nothing with a True result on anything else.
       ''' </summary>
       Friend Function GetPdfOFVehicleDayTurnOver(ByVal Month As Integer) As Boolean

           Try

               GetPdfOFVehicleDayTurnOver = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Fahrzeug-Tagesumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
               End With

               ' A synchronous send to the 0.6 VehicleDay endpoint; its failure path shows the
               ' message box only when _ShowMsgBox is set.
               If Me.prtDataConn.SendCommand("QuavitoFClt/0.6/Pdf/Report/VehicleDay", prtParams) Then

                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "PDF".ToLower
                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)

                       Case "QuavitoMsg".ToLower

                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else
                           Me.prtResult = Nothing

                   End Select

               Else

                   GetPdfOFVehicleDayTurnOver = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               GetPdfOFVehicleDayTurnOver = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

       ''' <summary>
       ''' The progress-request form of GetPdfOFVehicleDayTurnOver on the 1.0 VehicleDay2 endpoint.
       ''' It has no "BLOB!PDF" case, so such an answer lands in Case Else: prtResult becomes
       ''' Nothing while the result stays True.
       ''' </summary>
       Friend Function GetPdfOFVehicleDayTurnOver2(ByVal Month As Integer) As Boolean

           Try

               GetPdfOFVehicleDayTurnOver2 = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Fahrzeug-Tagesumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
               End With

               Dim TaskID As String = String.Empty

               ' The label passed here is separate from the progress text raised in the action
               ' event above.
               If Me.SendProgressRequest("QuavitoFClt/1.0/Pdf/Report/VehicleDay2", prtParams, "Abfrage Fahrzeug-Tagesumsätze", TaskID) Then

                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "PDF".ToLower
                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)

                       Case "QuavitoMsg".ToLower

                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else
                           Me.prtResult = Nothing

                   End Select

               Else

                   GetPdfOFVehicleDayTurnOver2 = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               GetPdfOFVehicleDayTurnOver2 = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

#End Region

#Region " Fahrzeug-Einzelumsatz "

       ''' <summary>
       ''' Requests the per-vehicle turnover report for Month, sending VehicleData under the same
       ''' "Vehicles" parameter name and Blob type as the total report. Only "PDF" and message
       ''' answers produce a result, and any other type clears prtResult.
       ''' </summary>
       Friend Function GetPdfOFVehicleSingle(ByVal Month As Integer, ByVal VehicleData As String) As Boolean

           Try

               GetPdfOFVehicleSingle = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Fahrzeug-Einzelumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams

                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Vehicles", VehicleData, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Blob))

               End With

               ' Sent synchronously to the 0.6 VehicleSingle endpoint; a False here skips all
               ' answer parsing.
               If Me.prtDataConn.SendCommand("QuavitoFClt/0.6/Pdf/Report/VehicleSingle", prtParams) Then

                   Select Case Me.prtDataConn.ResultDataType.ToLower
                       Case "PDF".ToLower

                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)

                       Case "QuavitoMsg".ToLower

                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else

                           Me.prtResult = Nothing

                   End Select

               Else

                   GetPdfOFVehicleSingle = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               GetPdfOFVehicleSingle = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

       ''' <summary>
       ''' Same parameters as GetPdfOFVehicleSingle, sent through SendProgressRequest to the 1.0
       ''' VehicleSingle2 endpoint. This variant also accepts the "BLOB!PDF" form, which it stores
       ''' undecoded together with its type in _ResultDataType.
       ''' </summary>
       Friend Function GetPdfOFVehicleSingle2(ByVal Month As Integer, ByVal VehicleData As String) As Boolean

           Try

               GetPdfOFVehicleSingle2 = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Fahrzeug-Einzelumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams

                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Vehicles", VehicleData, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Blob))

               End With

               Dim TaskID As String = String.Empty

               If Me.SendProgressRequest("QuavitoFClt/1.0/Pdf/Report/VehicleSingle2", prtParams, "Abfrage Fahrzeug-Schichtumsätze", TaskID) Then

                   Select Case Me.prtDataConn.ResultDataType.ToLower
                       Case "PDF".ToLower

                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)

                       ' As in GetPdfOFVehicleTotal2, prtResult holds the raw ResultData string
                       ' here instead of decoded bytes.
                       Case "BLOB!PDF".ToLower
                           Me.prtResult = Me.prtDataConn.ResultData
                           Me._ResultDataType = Me.prtDataConn.ResultDataType

                       Case "QuavitoMsg".ToLower

                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else

                           Me.prtResult = Nothing

                   End Select

               Else

                   GetPdfOFVehicleSingle2 = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               GetPdfOFVehicleSingle2 = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

#End Region

#End Region

#Region " Personal "

#Region " PersonalGesamtumsatz "

       ''' <summary>
       ''' Requests the personnel total report for Month, sending PersonalList as a Blob under
       ''' "Personal". The response handling follows the vehicle reports: bytes on "PDF",
       ''' ShowQuavitoMsg on a message, Nothing with a True result otherwise.
       ''' </summary>
       Friend Function GetPdfOFPersonalTotal(ByVal Month As Integer, ByVal PersonalList As String) As Boolean

           Try

               GetPdfOFPersonalTotal = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Personal-Gesamtumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams

                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Personal", PersonalList, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Blob))

               End With

               ' A synchronous send to the 0.6 PersonalTot endpoint.
               If Me.prtDataConn.SendCommand("QuavitoFClt/0.6/Pdf/Report/PersonalTot", prtParams) Then

                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "PDF".ToLower
                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)

                       Case "QuavitoMsg".ToLower

                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else
                           Me.prtResult = Nothing

                   End Select

               Else

                   GetPdfOFPersonalTotal = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               GetPdfOFPersonalTotal = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

       ''' <summary>
       ''' Sends the same parameters with SendCommand to the same 0.6 PersonalTot endpoint as
       ''' GetPdfOFPersonalTotal. Unlike that method, it also accepts the "BLOB!PDF" answer and
       ''' stores it undecoded, with its type in _ResultDataType.
       ''' </summary>
       Friend Function GetPdfOFPersonalTotal2(ByVal Month As Integer, ByVal PersonalList As String) As Boolean

           Try

               GetPdfOFPersonalTotal2 = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Personal-Gesamtumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams

                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Personal", PersonalList, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Blob))

               End With

               If Me.prtDataConn.SendCommand("QuavitoFClt/0.6/Pdf/Report/PersonalTot", prtParams) Then

                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "PDF".ToLower
                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)


                       ' In this case prtResult is the raw ResultData string, not bytes, and
                       ' _ResultDataType keeps the server's casing of the type.
                       Case "BLOB!PDF".ToLower
                           Me.prtResult = Me.prtDataConn.ResultData
                           Me._ResultDataType = Me.prtDataConn.ResultDataType

                       Case "QuavitoMsg".ToLower

                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else

                           Me.prtResult = Nothing

                   End Select

               Else

                   GetPdfOFPersonalTotal2 = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               GetPdfOFPersonalTotal2 = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function


#End Region

#Region " Personal-Einzelumsatz "

       ''' <summary>
       ''' Requests the per-person turnover report for Month, sending PersonalData as a Blob under
       ''' "Personal" to the 0.6 PersonalSingle endpoint. Only "PDF" answers fill prtResult with
       ''' decoded bytes, and a message answer returns ShowQuavitoMsg's value.
       ''' </summary>
       Friend Function GetPdfOFPersonalSingle(ByVal Month As Integer, ByVal PersonalData As String) As Boolean

           Try

               GetPdfOFPersonalSingle = True

               If Not Me.GetOK(True) Then Me.HandleUnvalidReturn() : Return False

               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden der Personal-Einzelumsätze ..."))

               Me.ResetClass()

               Dim prtParams As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
               With prtParams

                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Int32))
                   .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("Personal", PersonalData, Weltenor.Common.FktHdl.QuavitoParamDataTypes.Blob))

               End With

               If Me.prtDataConn.SendCommand("QuavitoFClt/0.6/Pdf/Report/PersonalSingle", prtParams) Then

                   Select Case Me.prtDataConn.ResultDataType.ToLower

                       Case "PDF".ToLower
                           Me.prtResult = System.Convert.FromBase64String(Me.prtDataConn.ResultData)

                       Case "QuavitoMsg".ToLower

                           Return Me.ShowQuavitoMsg(Me.prtDataConn.ResultData)

                       Case Else
                           ' Any other answer type clears prtResult while the method still returns
                           ' True.
                           Me.prtResult = Nothing

                   End Select

               Else

                   GetPdfOFPersonalSingle = False

                   If Me._ShowMsgBox Then Me.ShowMsgBox()

               End If

           Catch ex As Exception

               ' As in every method here, the exception is kept in prtLastExcept instead of being
               ' rethrown, and prtResult is cleared.
               GetPdfOFPersonalSingle = False
               Me.prtLastExcept = ex
               Me.prtResult = Nothing

           Finally

               ' Raised on every exit path, including the early return after a failed GetOK check.
               Me.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

           End Try

       End Function

#End Region

#End Region

   End Class
