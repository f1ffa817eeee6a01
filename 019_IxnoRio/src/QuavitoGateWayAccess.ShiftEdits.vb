' Sends shift commands and shift-list queries through the gateway connection and turns each reply
' into a Boolean, with any payload left in the shared prtResult field. The methods with a Try
' block follow one sequence: announce the action with RaiseEvent_Action, call ResetClass, confirm
' the connection with GetOK, build parameters from GetNewParams, send with prtDataConn.SendCommand
' or SendProgressRequest, then branch on the lower-cased prtDataConn.ResultDataType. A message
' reply is passed to ShowQuavitoMsg, whose return becomes the method's result. A caught exception
' is kept in prtLastExcept. The Finally block raises the completion event even after an early Exit
' Function.
Option Explicit On
Option Strict On
Option Infer Off

Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports ObleZa.Common.Data
Imports ObleZa.Common.Server.Data


Partial Friend Class QuavitoGateWayAccess
    Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass
    Implements IDisposable


    '
    Friend Function ShiftHasChanged(ByVal RowID As Integer, _
                                    ByVal RowHash As String, _
                                    ByVal DataTime As DateTime) As Boolean
        '
        Try
            '
            ShiftHasChanged = True
            ' The result starts as True. It turns False only when the connection check fails,
            ' the send fails or an exception is caught. A message reply sets it to whatever
            ' ShowQuavitoMsg returns.
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Prüfe auf geänderte Schichtdaten ..."))
            ' In the edit methods ResetClass runs before GetOK, so shared state is reset even when
            ' the connection check then fails.
            ResetClass()
            '
            If Not GetOK(True) Then
                ' HandleUnvalidReturn reports the failed check. Exit Function still runs the
                ' Finally block, so listeners get the completion event without a command having
                ' been sent.
                HandleUnvalidReturn()
                ShiftHasChanged = False
                Exit Function
            End If
            ' The row is identified by ID and DataTime together. RowHash lets the other side
            ' compare against the caller's copy of the row.
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                .Add(New QuavitoParamItem("ID", RowID, QuavitoParamDataTypes.Int32))
                .Add(New QuavitoParamItem("DataTime", DataTime, QuavitoParamDataTypes.DateTime))
                .Add(New QuavitoParamItem("RowHash", RowHash, QuavitoParamDataTypes.String))
            End With
            '
            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/HasChanged", Params) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        ' The reply is Base64 text: it is decoded to bytes, read as UTF-8 and the
                        ' resulting string is parsed by TmxDbAccResult. Here RetCode is not
                        ' checked, so the result is only stored in prtResult for the caller to
                        ' read.
                        prtResult = New Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                        '
                    Case "QuavitoMsg".ToLower
                        ShiftHasChanged = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                        ' An unrecognised reply type clears prtResult but leaves the return value
                        ' at its initial True.
                        prtResult = Nothing
                End Select
                '
            Else
                ShiftHasChanged = False
                ' _ShowMsgBox only decides whether the failure is also shown to the user. The
                ' return is False either way.
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            ShiftHasChanged = False
            ' The exception is kept in prtLastExcept for later inspection, and prtResult is
            ' cleared so that no half-built result survives.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    Friend Function ShiftClose(ByVal RowID As Integer, _
                               ByVal DataTime As DateTime) As Boolean
        '
        Try
            '
            ShiftClose = True
            ' ShiftClose uses the same send-and-branch pattern as ShiftHasChanged but judges
            ' success from the server's return code.
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Setze einen Schichtabschluß ..."))
            ResetClass()
            '
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                ShiftClose = False
                Exit Function
            End If
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                .Add(New QuavitoParamItem("ID", RowID, QuavitoParamDataTypes.Int32))
                .Add(New QuavitoParamItem("DataTime", DataTime, QuavitoParamDataTypes.DateTime))
                ' ShiftClosed is always sent as True, so this method can only close a shift and
                ' never reopen one.
                .Add(New QuavitoParamItem("ShiftClosed", True, QuavitoParamDataTypes.Boolean))
            End With
            '
            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Close", Params) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        prtResult = New Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                        ' Success means RetCode equals 0. For example, RetCode 0 gives True and
                        ' any other value, such as 1, gives False. A reply that cannot be decoded
                        ' throws and ends in the Catch block with False.
                        ShiftClose = (CType(prtResult, Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult).RetCode = 0)
                        '
                    Case "QuavitoMsg".ToLower
                        ' A message reply skips the RetCode check. The return comes from
                        ' ShowQuavitoMsg.
                        ShiftClose = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                        ' An unknown reply type clears prtResult, but ShiftClose keeps its initial
                        ' True.
                        prtResult = Nothing
                End Select
                '
            Else
                ' A failed send returns False without touching prtResult beyond what ResetClass
                ' did.
                ShiftClose = False
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            ShiftClose = False
            ' The exception is kept in prtLastExcept and the result is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    Friend Function ShiftLock(ByVal RowID As Integer,
                              ByVal DataTime As DateTime,
                              ByVal LockShift As Boolean) As Boolean
        '
        Try
            '
            ShiftLock = True
            ' Only the progress text depends on LockShift here. The flag reaches the server
            ' through FreeForEdit below.
            If LockShift Then
                RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Setze eine Bearbeitungssperre ..."))
            Else
                RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Hebe eine Bearbeitungssperre auf ..."))
            End If
            ResetClass()
            '
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                ShiftLock = False
                Exit Function
            End If
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                .Add(New QuavitoParamItem("ID", RowID, QuavitoParamDataTypes.Int32))
                .Add(New QuavitoParamItem("DataTime", DataTime, QuavitoParamDataTypes.DateTime))
                ' The flag is sent inverted. LockShift = True sends FreeForEdit = False, and
                ' LockShift = False sends FreeForEdit = True.
                .Add(New QuavitoParamItem("FreeForEdit", Not LockShift, QuavitoParamDataTypes.Boolean))
            End With
            '
            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/EditLock", Params) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        prtResult = New Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                        ' As in ShiftClose, only RetCode 0 counts as success, and the decoded
                        ' result stays in prtResult.
                        ShiftLock = (CType(prtResult, Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult).RetCode = 0)
                        '
                    Case "QuavitoMsg".ToLower
                        ShiftLock = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                        ' An unknown reply type clears prtResult while ShiftLock stays True.
                        prtResult = Nothing
                End Select
                '
            Else
                ShiftLock = False
                ' A failed send returns False. The message box appears only when _ShowMsgBox is
                ' set.
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            ShiftLock = False
            ' The exception is kept in prtLastExcept and the result is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    Friend Function ShiftEditPerson(ByVal RowID As Integer,
                                    ByVal DataTime As DateTime,
                                    ByVal PersID As Integer) As Boolean
        '
        Try
            '
            ShiftEditPerson = True
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Ändere das Schicht-Fahrpersonal ..."))
            ResetClass()
            '
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                ShiftEditPerson = False
                Exit Function
            End If
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                .Add(New QuavitoParamItem("ID", RowID, QuavitoParamDataTypes.Int32))
                .Add(New QuavitoParamItem("DataTime", DataTime, QuavitoParamDataTypes.DateTime))
                ' The person is sent under the key fkPersID, not under the parameter's own name.
                .Add(New QuavitoParamItem("fkPersID", PersID, QuavitoParamDataTypes.Int32))
            End With
            '
            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Edit/Pers", Params) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        prtResult = New Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                        ' The person change counts as done only when RetCode is 0.
                        ShiftEditPerson = (CType(prtResult, Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult).RetCode = 0)
                        '
                    Case "QuavitoMsg".ToLower
                        ShiftEditPerson = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                        ' An unknown reply type clears prtResult, but ShiftEditPerson keeps its
                        ' initial True.
                        prtResult = Nothing
                End Select
                '
            Else
                ShiftEditPerson = False
                ' A failed send returns False. The message box depends on _ShowMsgBox.
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            ShiftEditPerson = False
            ' The exception is kept in prtLastExcept and the result is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    Friend Function ShiftEditVehicle(ByVal RowID As Integer,
                                     ByVal DataTime As DateTime,
                                     ByVal VehicleID As Integer) As Boolean
        '
        Try
            '
            ShiftEditVehicle = True
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Ändere das Schicht-Fahrzeug ..."))
            ResetClass()
            '
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                ShiftEditVehicle = False
                Exit Function
            End If
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                .Add(New QuavitoParamItem("ID", RowID, QuavitoParamDataTypes.Int32))
                .Add(New QuavitoParamItem("DataTime", DataTime, QuavitoParamDataTypes.DateTime))
                ' The vehicle is sent under the key fkTaxiID.
                .Add(New QuavitoParamItem("fkTaxiID", VehicleID, QuavitoParamDataTypes.Int32))
            End With
            '
            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Edit/Vehicle", Params) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        prtResult = New Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                        ' The vehicle change counts as done only when RetCode is 0.
                        ShiftEditVehicle = (CType(prtResult, Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult).RetCode = 0)
                        '
                    Case "QuavitoMsg".ToLower
                        ShiftEditVehicle = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                        ' An unknown reply type clears prtResult, but ShiftEditVehicle keeps its
                        ' initial True.
                        prtResult = Nothing
                End Select
                '
            Else
                ShiftEditVehicle = False
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            ShiftEditVehicle = False
            ' The exception is kept in prtLastExcept and the result is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    Friend Function ShiftEditType(ByVal RowID As Integer,
                                  ByVal DataTime As DateTime,
                                  ByVal Werkst As Boolean,
                                  ByVal TmWechsel As Boolean) As Boolean
        '
        Try
            '
            ShiftEditType = True
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Ändere die Schichtart ..."))
            ResetClass()
            '
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                ShiftEditType = False
                Exit Function
            End If
            ' The command path below is the same one ShiftEditVehicle uses. No fkTaxiID is sent,
            ' but Werkst, TmWechsel and a TypeChange flag are.
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                .Add(New QuavitoParamItem("ID", RowID, QuavitoParamDataTypes.Int32))
                .Add(New QuavitoParamItem("DataTime", DataTime, QuavitoParamDataTypes.DateTime))
                .Add(New QuavitoParamItem("Werkst", Werkst, QuavitoParamDataTypes.Boolean))
                .Add(New QuavitoParamItem("TmWechsel", TmWechsel, QuavitoParamDataTypes.Boolean))
                ' TypeChange is always True for this call. Both Booleans are sent as given,
                ' including when both are False.
                .Add(New QuavitoParamItem("TypeChange", True, QuavitoParamDataTypes.Boolean))
            End With
            '
            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Edit/Vehicle", Params) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        prtResult = New Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                        ' The type change counts as done only when RetCode is 0.
                        ShiftEditType = (CType(prtResult, Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult).RetCode = 0)
                        '
                    Case "QuavitoMsg".ToLower
                        ShiftEditType = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                        ' An unknown reply type clears prtResult, but ShiftEditType keeps its
                        ' initial True.
                        prtResult = Nothing
                End Select
                '
            Else
                ShiftEditType = False
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            ShiftEditType = False
            ' The exception is kept in prtLastExcept and the result is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    Friend Function ShiftEditCorrExt(ByVal RowID As Integer,
                                     ByVal DataTime As DateTime,
                                     ByVal CorrData As String,
                                     ByVal KorrDataFmt As String) As Boolean
        '
        Return False
        '
    End Function
    '
    Friend Function GetShiftsForAccounting(ByVal Month As Integer,
                                           ByVal fkTaxiID As Integer,
                                           ByVal fkPersID As Integer) As Boolean
        '
        Try
            '
            GetShiftsForAccounting = True
            ' In the list methods GetOK runs before the start event and before ResetClass. A
            ' failed check therefore exits with only the completion event from Finally and leaves
            ' earlier shared state untouched.
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                GetShiftsForAccounting = False
                Exit Function
            End If
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Abrechnungs-Schichtliste..."))
            ' ResetClass runs only after the connection has been confirmed.
            ResetClass()
            '
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                ' The keyed Add overload is used here, so each item is registered under its own
                ' name as well as carrying it. All three filters are sent even when zero.
                .Add("Month", New QuavitoParamItem("Month", Month, QuavitoParamDataTypes.Int32))
                .Add("fkTaxiID", New QuavitoParamItem("fkTaxiID", fkTaxiID, QuavitoParamDataTypes.Int32))
                .Add("fkPersID", New QuavitoParamItem("fkPersID", fkPersID, QuavitoParamDataTypes.Int32))
            End With
            '
            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Lists/AccountData", Params) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoShftAccItmListBin".ToLower
                        ' The binary list is deserialised directly from the ResultData string.
                        ' Both TLV reply variants are accepted but yield no object: the method
                        ' returns True with prtResult set to Nothing.
                        prtResult = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountList.Deserial(prtDataConn.ResultData)
                        '
                    Case "QuavitoShftAccItmListTlv".ToLower, "QuavitoShftAccItmListQuavitoTlv".ToLower
                        '
                        prtResult = Nothing
                        '
                    Case "QuavitoMsg".ToLower
                        ' A message reply returns whatever ShowQuavitoMsg gives and skips any list
                        ' handling.
                        GetShiftsForAccounting = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                End Select
                '
            Else
                GetShiftsForAccounting = False
                ' The return value is set to False after a failed send.
                ' Callers must not treat True alone as proof that a list arrived.
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            GetShiftsForAccounting = False
            ' The exception is kept in prtLastExcept and any partly built list is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    Friend Function GetShiftsForAccntgExt01(ByVal Month As Integer,
                                            ByVal fkTaxiID As Integer,
                                            ByVal fkPersID As Integer) As Boolean
        '
        Try
            '
            GetShiftsForAccntgExt01 = True
            ' The check comes before ResetClass, as in GetShiftsForAccounting.
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                GetShiftsForAccntgExt01 = False
                Exit Function
            End If
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Abrechnungs-Schichtliste..."))
            ResetClass()
            '
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                ' The parameters match GetShiftsForAccounting, and only the command path differs.
                ' Callers switching between the two methods need not change their inputs.
                .Add("Month", New QuavitoParamItem("Month", Month, QuavitoParamDataTypes.Int32))
                .Add("fkTaxiID", New QuavitoParamItem("fkTaxiID", fkTaxiID, QuavitoParamDataTypes.Int32))
                .Add("fkPersID", New QuavitoParamItem("fkPersID", fkPersID, QuavitoParamDataTypes.Int32))
            End With
            '
            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Lists/AccountDataExt01", Params) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoShftAccItmListBin".ToLower
                        ' The reply type names and their handling are the same as in
                        ' GetShiftsForAccounting, so both commands fill prtResult with the same
                        ' list type.
                        prtResult = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountList.Deserial(prtDataConn.ResultData)
                        '
                    Case "QuavitoShftAccItmListTlv".ToLower, "QuavitoShftAccItmListQuavitoTlv".ToLower
                        '
                        prtResult = Nothing
                        '
                    Case "QuavitoMsg".ToLower
                        ' A message reply returns the result of ShowQuavitoMsg.
                        GetShiftsForAccntgExt01 = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                End Select
                '
            Else
                GetShiftsForAccntgExt01 = False
                ' The return value is set to False after a failed send. The optional message
                ' box also shows the failure.
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            GetShiftsForAccntgExt01 = False
            ' The exception is kept in prtLastExcept and the result is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    Friend Function GetShiftsForAccntgExt01v2(ByVal Month As Integer,
                                              ByVal fkTaxiID As Integer,
                                              ByVal fkPersID As Integer) As Boolean
        '
        Try
            '
            GetShiftsForAccntgExt01v2 = True
            ' The connection is confirmed before any event or reset.
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                GetShiftsForAccntgExt01v2 = False
                Exit Function
            End If
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Abrechnungs-Schichtliste..."))
            ResetClass()
            '
            Dim Params As QuavitoParameters = GetNewParams()
            With Params
                ' The filters are the same three as in the other accounting queries.
                .Add("Month", New QuavitoParamItem("Month", Month, QuavitoParamDataTypes.Int32))
                .Add("fkTaxiID", New QuavitoParamItem("fkTaxiID", fkTaxiID, QuavitoParamDataTypes.Int32))
                .Add("fkPersID", New QuavitoParamItem("fkPersID", fkPersID, QuavitoParamDataTypes.Int32))
            End With
            '
            Dim TaskID As String = String.Empty
            ' This variant goes through SendProgressRequest instead of SendCommand, with a caption
            ' for the progress display and TaskID starting empty. The reply is then read from
            ' prtDataConn exactly as after SendCommand.
            If SendProgressRequest("QuavitoFClt/1.0/Shifts/Lists/AccountDataExt01v2", Params,
                                   "Abfrage offene Schichten", TaskID) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "QuavitoShftAccItmListBin".ToLower
                        ' The result data is deserialised into the same list type as the other
                        ' accounting queries.
                        Dim DtaFile As String = prtDataConn.ResultData
                        prtResult = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftAccountList.Deserial(DtaFile)
                    '
                    Case "QuavitoShftAccItmListTlv".ToLower, "QuavitoShftAccItmListQuavitoTlv".ToLower
                        '
                        prtResult = Nothing
                        '
                    Case "QuavitoMsg".ToLower
                        ' A message reply returns the result of ShowQuavitoMsg.
                        GetShiftsForAccntgExt01v2 = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                End Select
                '
            Else
                GetShiftsForAccntgExt01v2 = False
                ' The return value is set to False after a failed request. The optional
                ' message box also shows the failure.
                If _ShowMsgBox Then ShowMsgBox()
            End If
            '
        Catch ex As Exception
            '
            GetShiftsForAccntgExt01v2 = False
            ' The exception is kept in prtLastExcept and the result is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
    ' Schichtdaten zur Bearbeitung (Für Fahrer)
    Friend Function GetShiftToRepair(ByVal ShiftID As Integer) As Boolean
        '
        Try
            '
            If Not GetOK(True) Then
                ' The return value is assigned only after this check, so the failure path sets
                ' False explicitly.
                HandleUnvalidReturn()
                GetShiftToRepair = False
                Exit Function
            End If
            ' The return starts as True once the connection is confirmed. Later failures or
            ' exceptions turn it to False.
            GetShiftToRepair = True
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Schichtdaten ..."))
            ' The reset follows the start event, as in the accounting queries.
            ResetClass()
            '
            Dim Params As QuavitoParameters = GetNewParams()
            ' ShiftID is the only parameter. Unlike the edit methods, no DataTime is sent.
            Params.Add(New QuavitoParamItem("ShiftID", ShiftID, QuavitoParamDataTypes.Int32))
            '
            Dim TaskID As String = String.Empty
            ' This method uses a progress request with a caption, like GetShiftsForAccntgExt01v2.
            If SendProgressRequest("QuavitoFClt/1.0/Shifts/Shift/GetShiftToRepair",
                                   Params, "Abfrage Schichtdaten",
                                   TaskID) Then
                '
                Select Case prtDataConn.ResultDataType.ToLower
                    '
                    Case "BLOB!QuavitoSelItmLstBIN".ToLower
                        ' A BLOB reply is loaded into a KsDataRowSet from ResultData. Only this
                        ' reply type yields a row.
                        Dim DtaSet As New KsDataRowSet
                        If DtaSet.FromDataFile(prtDataConn.ResultData) Then
                            Try
                                ' The row is read with index 1. If that access throws, the inner
                                ' Catch sets prtResult to Nothing while the method still returns
                                ' True.
                                prtResult = DtaSet.Row(1)
                            Catch ex As Exception
                                prtResult = Nothing
                            End Try
                        End If
                        ' BlobDelete runs whether FromDataFile succeeded or not. When loading
                        ' fails, prtResult is not assigned in this branch.
                        BlobDelete(prtDataConn.ResultData)
                        '
                    Case "QuavitoMsg".ToLower
                        ' A message reply returns the result of ShowQuavitoMsg.
                        GetShiftToRepair = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function
                        '
                    Case Else
                        ' An unknown reply type clears prtResult while the return stays True.
                        prtResult = Nothing
                End Select
                '
            Else
                GetShiftToRepair = False
                ' Unlike the other methods, a failed request goes to HandleUnvalidReturn rather
                ' than the optional message box.
                HandleUnvalidReturn()
            End If
            '
        Catch ex As Exception
            '
            GetShiftToRepair = False
            ' The exception is kept in prtLastExcept and any loaded row is discarded.
            prtLastExcept = ex
            prtResult = Nothing
            '
        Finally
            '
            RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
            '
        End Try
        '
    End Function
    '
End Class
