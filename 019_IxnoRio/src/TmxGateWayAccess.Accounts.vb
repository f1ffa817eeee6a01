' Sends shift, accounting, password and personnel changes and queries to the server through the
' gateway's data connection, with every method following the same sequence. Each one checks
' GetOK(True), raises a start action event, calls ResetClass, builds a fresh parameter set with
' GetNewParams and sends either directly through prtDataConn.SendCommand or through
' SendProgressRequest. It then branches on the lowercased ResultDataType. Decoded payloads are
' left in prtResult for the caller to read after the call, and caught exceptions go to
' prtLastExcept. Every Finally block raises a closing action event built with True, even when
' GetOK failed and no start event was raised.
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.FktHdl
Imports Weltenor.Server.Clients

Partial Class QuavitoGateWayAccess
    Inherits TmxGatewayAccessBaseClass
    Implements IDisposable

    ''' <summary>
    ''' Sends one repair record as Base64 text through a progress request and reports True only when
    ''' the server answers with a TmxOk payload that decodes to "ok".
    ''' </summary>
    Friend Function SetShiftRepairData(ByVal RepData As DataTransportClasses.ShiftTripMovement.TmxShiftRepairItem) As Boolean
        Try
            ' The function value starts as True, but every path of this method ends in an explicit
            ' Return or in the Catch, which sets False, so True is only ever returned by the TmxOk
            ' case.
            SetShiftRepairData = True

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            Dim DataStr As String = RepData.ToDataString
            ' The serialized record is turned into UTF-8 bytes and then Base64, so it can travel
            ' as a plain string parameter; for example "ab" is sent as "YWI=".
            DataStr = Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(DataStr))

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Schreibe Schichtdaten auf den Server ..."))
            ResetClass()

            Dim Params As TmxParameters
            Params = GetNewParams()

            Params.Add("WriteData", New TmxParamItem("WriteData", DataStr, TmxParamDataTypes.TmxPStr01))

            Dim TaskID As String = String.Empty

            If SendProgressRequest("TmxFClt/1.0/Shifts/Shift/SetShiftRepairData", Params, "Schreibe Reparaturdaten", TaskID) Then
                Dim RetItem As String = prtDataConn.ResultDataType.ToLower
                ' Both sides are lowercased, so the type match ignores case; "TMXOK" from the
                ' server still hits the first case.
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxOk".ToLower
                        Dim ASCI As New Text.ASCIIEncoding
                        ' The payload is Base64 decoded as ASCII and compared without case, so
                        ' "T0s=" decodes to "OK" and yields True, while any other text yields
                        ' False.
                        Dim Result As String = ASCI.GetString(Convert.FromBase64String(prtDataConn.ResultData))
                        Return Result.ToLower.Equals("ok")

                    Case "TmxMsg".ToLower
                        ' The server message is shown, but this method returns False whatever
                        ' ShowTmxMsg returns.
                        ShowTmxMsg(prtDataConn.ResultData)
                        Return False

                    Case Else
                        prtResult = Nothing
                        Return False
                End Select
            Else
                SetShiftRepairData = False
                ' The _ShowMsgBox flag only decides whether the dialog appears; the method returns
                ' False either way.
                If _ShowMsgBox Then ShowMsgBox()
            End If

            ' Only the failed-request branch reaches this line, because every case of the Select
            ' above returns.
            Return False
        Catch ex As Exception
            ' No Return is used here, so the False assigned to the function name is what the
            ' caller gets after Finally has run.
            SetShiftRepairData = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
    ''' <summary>
    ''' Changes a shift's driver by sending both IDs as Int32 parameters through a progress request;
    ''' the response is judged exactly like SetShiftRepairData, with True only for a TmxOk payload
    ''' that decodes to "ok".
    ''' </summary>
    Friend Function SetShiftNewDriver(ByVal ShiftID As Integer, ByVal NewDriverID As Integer) As Boolean
        Try
            SetShiftNewDriver = True

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If


            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Schreibe Daten auf den Server ..."))
            ResetClass()

            Dim Params As TmxParameters
            Params = GetNewParams()

            Params.Add("ShiftID", New TmxParamItem("ShiftID", ShiftID, TmxParamDataTypes.TmxPInt32))
            Params.Add("NewDriverID", New TmxParamItem("NewDriverID", NewDriverID, TmxParamDataTypes.TmxPInt32))

            Dim TaskID As String = String.Empty

            If SendProgressRequest("TmxFClt/1.0/Shifts/Shift/SetShiftChangeDriver", Params, "Schreibe Fahrerdaten", TaskID) Then
                Dim RetItem As String = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxOk".ToLower
                        Dim ASCI As New Text.ASCIIEncoding
                        Dim Result As String = ASCI.GetString(Convert.FromBase64String(prtDataConn.ResultData))
                        Return Result.ToLower.Equals("ok")

                    Case "TmxMsg".ToLower
                        ShowTmxMsg(prtDataConn.ResultData)
                        Return False

                    Case Else
                        prtResult = Nothing
                        Return False
                End Select
            Else
                SetShiftNewDriver = False
                If _ShowMsgBox Then ShowMsgBox()
            End If

            Return False
        Catch ex As Exception
            SetShiftNewDriver = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
    ''' <summary>
    ''' Writes an accounting item through a direct SendCommand call; the send result alone sets the
    ''' return value, and the response type is inspected afterwards whether or not the send
    ''' succeeded.
    ''' </summary>
    Friend Function AccntWrite(ByVal AccntItem As DataTransportClasses.ShiftTripMovement.TmxAccountItem) As Boolean
        Try
            AccntWrite = True

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Schreibe Abrechnungsdaten auf den Server ..."))
            ResetClass()


            Dim Params As TmxParameters
            Params = GetNewParams()

            ' MyCloneStrB64 supplies the item already as a Base64 string, so no encoding step is
            ' done here.
            Params.Add("WriteData", New TmxParamItem("WriteData", AccntItem.MyCloneStrB64(), TmxParamDataTypes.TmxPStr01))
            Params.Add("DataType", New TmxParamItem("DataType", 0, TmxParamDataTypes.TmxPInt32))

            If prtDataConn.SendCommand("TmxFClt/0.6/Shifts/Accnt/Edit/Account", Params) Then
                AccntWrite = True
            Else
                AccntWrite = False
            End If


            ' Types other than the two listed leave the return value from the send untouched and
            ' do not assign prtResult here.
            Select Case prtDataConn.ResultDataType.ToLower
                Case "TmxDbAccResultTmxTLV".ToLower
                    'Hat funktioniert
                    Try
                        ' This inner Try keeps a malformed result payload from reaching the outer
                        ' Catch, so a failed decode only clears prtResult and does not turn a
                        ' successful send into False.
                        prtResult = New DataTransportClasses.Misc.TmxDbAccResult(New Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                    Catch ex As Exception
                        prtResult = Nothing
                    End Try

                Case "TmxMsg".ToLower
                    ' A server message replaces the send result with whatever ShowTmxMsg returns.
                    Return ShowTmxMsg(prtDataConn.ResultData)
            End Select


        Catch ex As Exception
            AccntWrite = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
    ''' <summary>
    ''' Sends the same Base64 item and DataType parameter as AccntWrite, but through a progress
    ''' request, and judges success like SetShiftRepairData, by a TmxOk payload equal to "ok".
    ''' </summary>
    Friend Function AccntWrite2(ByVal AccntItem As DataTransportClasses.ShiftTripMovement.TmxAccountItem) As Boolean
        Try
            AccntWrite2 = True

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Schreibe Abrechnungsdaten auf den Server ..."))
            ResetClass()


            Dim Params As TmxParameters
            Params = GetNewParams()

            Params.Add("WriteData", New TmxParamItem("WriteData", AccntItem.MyCloneStrB64(), TmxParamDataTypes.TmxPStr01))
            Params.Add("DataType", New TmxParamItem("DataType", 0, TmxParamDataTypes.TmxPInt32))

            Dim TaskID As String = String.Empty

            If SendProgressRequest("TmxFClt/1.0/Shifts/Accnt/Edit/Account2", Params, "Schreibe Abrechnungsdaten", TaskID) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxOk".ToLower
                        Dim ASCI As New Text.ASCIIEncoding
                        Dim Result As String = ASCI.GetString(Convert.FromBase64String(prtDataConn.ResultData))
                        Return Result.ToLower.Equals("ok")

                    Case "TmxMsg".ToLower
                        ShowTmxMsg(prtDataConn.ResultData)
                        Return False

                    Case Else
                        prtResult = Nothing
                        Return False
                End Select
            Else
                AccntWrite2 = False
                If _ShowMsgBox Then ShowMsgBox()
            End If

            Return False
        Catch ex As Exception
            AccntWrite2 = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
    ''' <summary>
    ''' Requests the accounting list for one month and one person and stores the deserialized binary
    ''' list in prtResult.
    ''' </summary>
    Friend Function AccntGetList(ByVal Month As Integer, ByVal PersID As Integer) As Boolean
        Try
            AccntGetList = True

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Abrechnungsliste..."))
            ResetClass()


            Dim Params As TmxParameters
            Params = GetNewParams()

            ' Unlike most other methods, the items are added without a separate key argument.
            Params.Add(New TmxParamItem("Month", Month, TmxParamDataTypes.TmxPInt32))
            Params.Add(New TmxParamItem("fkPersID", PersID, TmxParamDataTypes.TmxPInt32))

            If prtDataConn.SendCommand("TmxFClt/0.6/Shifts/Accnt/List/Account", Params) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxAccountingItmListBin".ToLower
                        ' A successful call leaves the list in prtResult; the caller must read it
                        ' from there because the Boolean only reports how the request went.
                        prtResult = ShiftTripMovement.TmxAccountItemList.Deserial(prtDataConn.ResultData)

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                    Case Else
                        ' An unrecognised result type still returns True, so callers have to check
                        ' prtResult for Nothing.
                        prtResult = Nothing
                End Select
            Else
                AccntGetList = False
                If _ShowMsgBox Then ShowMsgBox()
            End If

        Catch ex As Exception
            AccntGetList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
    ''' <summary>
    ''' Loads one accounting item by ID, and accepts four result encodings that all end with the
    ''' item in prtResult.
    ''' </summary>
    Friend Function AccntGetItemForEdit(ByVal ID As Integer) As Boolean
        Try
            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            ' This is set after the GetOK check, so the early return above gives False without
            ' relying on the default value.
            AccntGetItemForEdit = True
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lese Abrechnungsdaten zur Bearbeitung ..."))
            ResetClass()


            Dim Params As TmxParameters
            Params = GetNewParams()

            Params.Add("ID", New TmxParamItem("ID", ID, TmxParamDataTypes.TmxPInt32))

            If prtDataConn.SendCommand("TmxFClt/1.0/Shifts/Accnt/Edit/GetAccount", Params) Then
                AccntGetItemForEdit = True
            Else
                AccntGetItemForEdit = False
            End If

            ' The response is parsed even when SendCommand returned False, in which case the
            ' method still reports False.
            Select Case prtDataConn.ResultDataType.ToLower
                Case "TmxAccountingItmBin".ToLower
                    prtResult = ShiftTripMovement.TmxAccountItemList.Deserial(prtDataConn.ResultData)

                Case "TmxAccountingItmExt01Bin".ToLower
                    ' The extended binary type is read with the same list deserializer as the
                    ' plain type.
                    prtResult = ShiftTripMovement.TmxAccountItemList.Deserial(prtDataConn.ResultData)

                Case "TmxDbAccResultBIN".ToLower
                    Dim DAResult As DataTransportClasses.Misc.TmxDbAccResult
                    DAResult = DataTransportClasses.Misc.TmxDbAccResult.Deserial(prtDataConn.ResultData)
                    ' Only a result with RetCode 1 whose DataType matches
                    ' "TmxAccountingItmExt01Bin" exactly, with case respected unlike the outer
                    ' match, fills prtResult; any other wrapped result leaves prtResult unassigned
                    ' by this method.
                    If DAResult.RetCode = 1 Then
                        If DAResult.DataType = "TmxAccountingItmExt01Bin" Then
                            prtResult = ShiftTripMovement.TmxAccountItemExt01.Deserial(DAResult.DataStr)
                        End If
                    End If

                Case "TmxDbAccResultTmxTLV".ToLower
                    Dim DAResult As DataTransportClasses.Misc.TmxDbAccResult
                    ' The TLV wrapper arrives as Base64 of UTF-8 text and is built with the
                    ' constructor, while the BIN wrapper above is read with Deserial.
                    DAResult = New DataTransportClasses.Misc.TmxDbAccResult(New Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                    If DAResult.RetCode = 1 Then
                        If DAResult.DataType = "TmxAccountingItmExt01Bin" Then
                            prtResult = ShiftTripMovement.TmxAccountItemExt01.Deserial(DAResult.DataStr)
                        End If
                    End If

                Case "TmxMsg".ToLower
                    Return ShowTmxMsg(prtDataConn.ResultData)

                Case Else
                    prtResult = Nothing
            End Select

        Catch ex As Exception
            AccntGetItemForEdit = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Fetches one accounting item by ID through a progress request, where the only data type
    ''' accepted is a BLOB!-prefixed extended item.
    ''' </summary>
    Friend Function AccntGetItemForEdit2(ByVal ID As Integer) As Boolean
        Try
            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            AccntGetItemForEdit2 = True
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lese Abrechnungsdaten zur Bearbeitung ..."))
            ResetClass()


            Dim Params As TmxParameters
            Params = GetNewParams()

            Params.Add("ID", New TmxParamItem("ID", ID, TmxParamDataTypes.TmxPInt32))

            Dim TaskID As String = String.Empty

            If SendProgressRequest("TmxFClt/1.0/Shifts/Accnt/Edit/GetAccount2", Params, "Abfrage Abrechnungsdaten", TaskID) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "BLOB!TmxAccountingItmExt01Bin".ToLower
                        Dim DBlob As IO.MemoryStream = Nothing
                        ' BlobRead receives the result data and a stream that starts as Nothing;
                        ' only when it returns True is the stream handed to DeserialExt.
                        If BlobRead(prtDataConn.ResultData, DBlob) Then
                            Dim AccItm As ShiftTripMovement.TmxAccountItemExt01 = DataTransportClasses.ShiftTripMovement.TmxAccountItemExt01.DeserialExt(DBlob)
                            prtResult = AccItm

                        Else
                            ' A failed blob read returns False at once, leaving prtResult
                            ' unassigned by this method.
                            Return False
                        End If
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                    Case Else
                        prtResult = Nothing
                End Select
            Else
                AccntGetItemForEdit2 = False
                If _ShowMsgBox Then ShowMsgBox()
            End If

        Catch ex As Exception
            AccntGetItemForEdit2 = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Replaces the current user's password by sending only a hash produced by the data connection,
    ''' never the plain text.
    ''' </summary>
    Friend Function SetNewPassWord(ByVal Pwd As String) As Boolean
        Try
            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            SetNewPassWord = True

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Schreibe neues Passwort ..."))
            ResetClass()

            Dim PwdHash As String
            PwdHash = prtDataConn.GenPwdHsh(Pwd)
            If String.IsNullOrEmpty(PwdHash) Then
                ' The exception is caught by this method's own Catch, so an unusable hash makes
                ' the method return False with the reason in prtLastExcept.
                Throw New ApplicationException("Passwort konnte nicht aufbereitet werden")
            End If

            Dim Params As TmxParameters
            Params = GetNewParams()

            Params.Add(New TmxParamItem("NewHash", PwdHash, TmxParamDataTypes.TmxPStr01))

            If prtDataConn.SendCommand("TmxFClt/1.0/Personal/User/NewPwd", Params) Then

                ' Success sets no prtResult; only a server message changes the outcome, to the
                ' value ShowTmxMsg returns.
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select

            Else
                SetNewPassWord = False
                If _ShowMsgBox Then ShowMsgBox()
            End If

        Catch ex As Exception
            SetNewPassWord = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
    ''' <summary>
    ''' Loads the personnel selection list, filtered by a name prefix and optionally including
    ''' deleted entries and sorting by name.
    ''' </summary>
    Friend Function GetPersList(ByVal StartsWith As String, ByVal ShowDeleted As Boolean, ByVal SortByName As Boolean) As Boolean
        Try
            GetPersList = True

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Personalliste..."))
            ResetClass()


            Dim Params As TmxParameters
            Params = GetNewParams()

            Params.Add("StartsWith", New TmxParamItem("StartsWith", StartsWith, TmxParamDataTypes.TmxPStr))
            Params.Add("ShowDeleted", New TmxParamItem("ShowDeleted", ShowDeleted, TmxParamDataTypes.TmxPBool))
            Params.Add("SortByName", New TmxParamItem("SortByName", SortByName, TmxParamDataTypes.TmxPBool))

            If prtDataConn.SendCommand("TmxFClt/0.6/Personal/Lists/PersList", Params) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxSelItmLstBIN".ToLower
                        ' Only the binary list form is deserialized into prtResult.
                        prtResult = Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection.Deserial(prtDataConn.ResultData)

                    Case "TmxSelItmLstTLV".ToLower
                        ' The TLV form returns True with prtResult set to Nothing, so callers must
                        ' check prtResult and not just the Boolean.
                        prtResult = Nothing

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select

            Else
                GetPersList = False
                If _ShowMsgBox Then ShowMsgBox()
            End If

        Catch ex As Exception
            GetPersList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Writes one person record as a Base64 clone, with the DataType parameter 0 and the same
    ''' parameter layout as AccntWrite.
    ''' </summary>
    Friend Function SetPersData(ByVal Person As Weltenor.Common.DataAcc.DataTransportClasses.Personal.TmxPersonItem) As Boolean
        Try
            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            SetPersData = True

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Schreibe Personaldaten ..."))
            ResetClass()


            Dim Params As TmxParameters
            Params = GetNewParams()

            Params.Add("WriteData", New TmxParamItem("WriteData", Person.MyCloneStrB64(), TmxParamDataTypes.TmxPStr01))
            Params.Add("DataType", New TmxParamItem("DataType", 0, TmxParamDataTypes.TmxPInt32))

            If prtDataConn.SendCommand("TmxFClt/0.6/Personal/Person/Edit", Params) Then
                ' A successful send returns True unless the server answers with a message, in
                ' which case ShowTmxMsg decides the result.
                SetPersData = True
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select

            Else
                SetPersData = False
                If _ShowMsgBox Then ShowMsgBox()
            End If

        Catch ex As Exception
            SetPersData = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
End Class
