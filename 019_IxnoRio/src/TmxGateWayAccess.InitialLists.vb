' Fetches base and list data from the gateway server for this access class. Most methods follow
' one sequence: raise a busy Action event, check GetOK, clear the previous result with ResetClass,
' build parameters from GetNewParams, then send a command through prtDataConn.SendCommand or
' SendProgressRequest. The reply is dispatched on prtDataConn.ResultDataType and stored in
' prtResult, prtInnerResult or, for GetInitialLists, in several list fields of the class. A
' "TmxMsg" reply is passed to ShowTmxMsg, whose return value becomes the function result.
' Exceptions are caught, usually stored in prtLastExcept, and the Finally block raises the
' completion event on every exit path.
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.Tools
Imports Weltenor.Server.Clients

Partial Class QuavitoGateWayAccess
    Inherits TmxGatewayAccessBaseClass
    Implements IDisposable


#Region "**** Property-Def ****"


#End Region

#Region "---- Funktionen: -------------------------------------------"


#Region "---- Daten holen -------------------------------------------"

    ''' <summary>
    ''' Loads all start-up lists in one request and distributes the named blocks of the reply into
    ''' the class fields (rights, nations, VAT rates, personnel, vehicles, communication types,
    ''' dates, BLhn types and data, tariff text).
    ''' </summary>
    Friend Function GetInitialLists(ByVal CountryID As Integer) As Boolean
        Try
            ' GetOK runs before the busy event is raised, but the Finally block still raises the
            ' completion event when this early Return is taken.
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            ' The result is True from here on; only a failed send or an exception sets it back to
            ' False, so an unknown reply type or a reply missing every block still returns True.
            GetInitialLists = True
            'Basisdaten holen ...
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Basisdaten ..."))
            ResetClass() 'Ergebnis löschen
            Dim Params As TmxParameters = GetNewParams()
            With Params
                ' CountryID is the only parameter and is sent without a declared data type
                ' (Keine).
                .Add(New TmxParamItem("CountryID", CountryID, TmxParamDataTypes.Keine))
            End With

            ' TaskID starts empty and is handed to SendProgressRequest; its value is not read
            ' again in this method.
            Dim TaskID As String = String.Empty

            If SendProgressRequest("TmxFClt/1.0/Common/Misc/InitLists", Params, "Abfrage Basisdaten", TaskID) Then
                ' Both sides are lower-cased, so the type match ignores case: a reply type
                ' "blob!initdata" matches "BLOB!InitData".
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "BLOB!InitData".ToLower

                        Dim RS As New ObleZa.Common.Server.Data.KsMultiRowSetHandler

                        Dim DR As ObleZa.Common.Server.Data.KsDataRowSet = Nothing
                        ' ResultData is parsed as a multi-row-set data file; if parsing fails, no
                        ' list field is touched, the blob is still deleted and the function still
                        ' returns True.
                        If RS.FromDataFile(prtDataConn.ResultData) Then
                            ' Each block is looked up by name and is optional: when a block is
                            ' absent or its converter returns Nothing, the matching field keeps
                            ' whatever value it held before this call.
                            DR = RS("Rights")
                            If DR IsNot Nothing Then
                                Dim RH As DataExchange.TmxRightHandlerCompUser = pvtGetRightHandler(DR)
                                If RH IsNot Nothing Then _RightHndlr = RH
                            End If
                            ' The nation block and the "CommTypes" block further down are both
                            ' converted by pvtGetSelListItemsOfRS into a selection-item
                            ' collection.
                            DR = RS("Nation")
                            If DR IsNot Nothing Then
                                Dim NAT As DataExchange.TmxSelectionItemCollection = pvtGetSelListItemsOfRS(DR)
                                If NAT IsNot Nothing Then _NatList = NAT
                            End If

                            DR = RS("MwSt")
                            If DR IsNot Nothing Then
                                Dim VAT As DataTransportClasses.Misc.TmxVatDataItemCol = pvtGetVATListOfRS(DR)
                                If VAT IsNot Nothing Then _VatList = VAT
                            End If

                            DR = RS("Pers")
                            If DR IsNot Nothing Then
                                Dim PERS As PersonalList = pvtGetPersListOfRS(DR)
                                If PERS IsNot Nothing Then _PersList = PERS
                            End If

                            ' "Pers2" yields the same PersonalList type as "Pers" but goes through
                            ' its own converter, pvtGetPersListOfRS2.
                            DR = RS("Pers2")
                            If DR IsNot Nothing Then
                                Dim PERS As PersonalList = pvtGetPersListOfRS2(DR)
                                If PERS IsNot Nothing Then _PersList2 = PERS
                            End If

                            DR = RS("Fzg")
                            If DR IsNot Nothing Then
                                Dim FZG As FzgList = pvtGetVehicleListOfRS(DR)
                                If FZG IsNot Nothing Then _FzgList = FZG
                            End If

                            ' "Fzg2" likewise uses a separate converter, pvtGetVehicleList2, and
                            ' fills _FzgList2 instead of _FzgList.
                            DR = RS("Fzg2")
                            If DR IsNot Nothing Then
                                Dim FZG As FzgList = pvtGetVehicleList2(DR)
                                If FZG IsNot Nothing Then _FzgList2 = FZG
                            End If

                            DR = RS("CommTypes")
                            If DR IsNot Nothing Then
                                Dim COMM As DataExchange.TmxSelectionItemCollection = pvtGetSelListItemsOfRS(DR)
                                If COMM IsNot Nothing Then _CommTypeList = COMM
                            End If

                            DR = RS("DateEntries")
                            If DR IsNot Nothing Then
                                Dim TERMS As DatesList = pvtGetDatesListOfRS(DR)
                                If TERMS IsNot Nothing Then _TerminListe = TERMS
                            End If

                            DR = RS("BL-Types")
                            If DR IsNot Nothing Then
                                Dim BLKAR As BLhnDtaTypeList = pvtGetBLhnDtaTypesOfRS(DR)
                                If BLKAR IsNot Nothing Then _BLhnDTypes = BLKAR
                            End If

                            DR = RS("BL-Data")
                            If DR IsNot Nothing Then
                                Dim BSTD As BLhnInitItemList = pvtGetBLhnInitListOfRS(DR)
                                If BSTD IsNot Nothing Then _BLhnInitList = BSTD
                            End If

                            ' The tariff text is built from a single row, Row(1). For example,
                            ' TarifName "Basis" and Tarif "T1" give "Basis (T1)".
                            DR = RS("TrfInfo")
                            If DR IsNot Nothing Then
                                Try

                                    With DR.Row(1)
                                        _TarifInfo = .Field("TarifName").GetString & " (" & .Field("Tarif").GetString & ")"
                                    End With

                                Catch ex As Exception
                                    ' Any failure while reading the row or its fields, for
                                    ' instance a missing row or field, leaves the tariff text
                                    ' empty instead of aborting the whole load.
                                    _TarifInfo = String.Empty
                                End Try
                            End If
                        Else

                        End If

                        ' The blob is deleted after the InitData branch, whether or not parsing
                        ' succeeded; the TmxMsg and unknown-type branches do not reach this line.
                        BlobDelete(prtDataConn.ResultData)

                    Case "TmxMsg".ToLower

                        ' Returning here skips the remaining steps, but the Finally block still
                        ' raises the completion event.
                        Return ShowTmxMsg(prtDataConn.ResultData)

                    Case Else
                        ' For an unrecognised reply type the result is cleared and the function
                        ' still returns True.
                        prtResult = Nothing
                End Select
            Else
                GetInitialLists = False
                ' A failed progress request sets False and lets HandleUnvalidReturn process the
                ' connection state.
                HandleUnvalidReturn()
            End If
        Catch ex As Exception
            ' On an exception the function returns False, keeps the exception in prtLastExcept and
            ' clears prtResult; list fields assigned before the exception keep their new values.
            GetInitialLists = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            ' Raising the event with True marks the operation as finished for listeners, on
            ' success, failure and early return alike.
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Fetches a tip from the server and shows it directly in a message box rather than storing it.
    ''' </summary>
    Friend Function ShowTip() As Boolean

        Try
            'Tipps holen ...
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Abrufen von Tipps..."))
            ' Unlike most methods here, the busy event is raised before GetOK, and a failed check
            ' returns False without calling HandleUnvalidReturn.
            If Not GetOK(True) Then
                Return False
            End If
            ShowTip = True
            'Ergebnis-Var (klassenintern) leeren
            ResetClass()

            ' The command is sent with a fresh, empty TmxParameters instead of GetNewParams.
            If prtDataConn.SendCommand("GetTips", New TmxParameters) Then
                Dim ERGCT As New TmxCommonRetCode
                ' This type check compares exactly, without lower-casing, against the DexDataType
                ' of a new TmxCommonRetCode.
                If prtDataConn.ResultDataType = ERGCT.DexDataType Then
                    ' ResultData is Base64 text holding UTF-8: for example "SGk=" decodes to the
                    ' bytes 72, 105 and then to the string "Hi", which is parsed into a return
                    ' code.
                    ERGCT = New TmxCommonRetCode(New Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                    MsgBox(ERGCT.LongMessage, MsgBoxStyle.Information, "Tip des Tages [" & ERGCT.StatusCode & "]")
                End If
            Else
                ' When the send fails, a reply of the return-code type is decoded the same way and
                ' shown via its own ShowMsgBox; the function result nevertheless stays True.
                Dim ERGCT As New TmxCommonRetCode
                If prtDataConn.ResultDataType = ERGCT.DexDataType Then
                    ERGCT = New TmxCommonRetCode(New Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                    ERGCT.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            prtLastExcept = ex
            ShowTip = False
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Requests the same "GetTips" command as ShowTip, but with GetNewParams, and keeps the message
    ''' text in prtResult for the caller instead of displaying it.
    ''' </summary>
    Friend Function GetTipOfTheDayData() As Boolean

        Try
            'Tipps holen ...
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Abrufen von Tipps..."))
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            GetTipOfTheDayData = True
            'Ergebnis-Var (klassenintern) leeren
            ResetClass()

            Dim Params As TmxParameters = GetNewParams()

            If prtDataConn.SendCommand("GetTips", Params) Then
                Dim ERGCT As New TmxCommonRetCode
                ' Only a return-code reply fills prtResult; any other reply type leaves it as
                ' ResetClass left it, and the function still returns True.
                If prtDataConn.ResultDataType = ERGCT.DexDataType Then
                    ERGCT = New TmxCommonRetCode(New Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                    prtResult = ERGCT.LongMessage
                End If
            Else
                ' Unlike ShowTip, a failed send here returns False and calls HandleUnvalidReturn.
                GetTipOfTheDayData = False
                HandleUnvalidReturn()
            End If
        Catch ex As Exception
            prtLastExcept = ex
            GetTipOfTheDayData = False
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Loads the nationality selection list, optionally with deleted entries and sorted by name,
    ''' into prtResult.
    ''' </summary>
    Friend Function GetSvNatList(ByVal ShowDeleted As Boolean, _
                                 ByVal SortByName As Boolean) As Boolean
        Try
            ' True is set before GetOK here, so the Return False below is what overrides it on a
            ' failed check.
            GetSvNatList = True
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            'Nationalitätenliste holen ...
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Nationalitätenliste ..."))
            'Ergebnis-Var (klassenintern) leeren
            ResetClass()
            Dim Params As TmxParameters = GetNewParams()
            With Params
                ' Parameters are added under an explicit key that repeats the item name.
                .Add("ShowDeleted", New TmxParamItem("ShowDeleted", ShowDeleted, TmxParamDataTypes.Keine))
                .Add("SortByName", New TmxParamItem("SortByName", SortByName, TmxParamDataTypes.Keine))
            End With

            If prtDataConn.SendCommand("TmxFClt/0.6/Common/Lists/SvNat", Params) Then

                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxSelItmLstBIN".ToLower
                        prtResult = DataExchange.TmxSelectionItemCollection.Deserial(prtDataConn.ResultData)
                    ' A TLV reply is accepted but produces no result; the function still returns
                    ' True with prtResult Nothing.
                    Case "TmxSelItmLstTLV".ToLower

                        prtResult = Nothing
                    ' No Case Else follows, so an unknown reply type leaves prtResult unchanged
                    ' from ResetClass.
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select
            Else
                GetSvNatList = False
                HandleUnvalidReturn()
                ' After HandleUnvalidReturn, a message box is shown only when _ShowMsgBox is set.
                If _ShowMsgBox Then ShowMsgBox()
            End If

        Catch ex As Exception
            GetSvNatList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Loads the VAT rates of a country in two stages: an outer database-access envelope goes to
    ''' prtResult and the decoded VAT collection inside it goes to prtInnerResult.
    ''' </summary>
    Friend Function GetVatList(ByVal CountryID As Integer) As Boolean
        Try
            If Not GetOK(True) Then
                HandleUnvalidReturn()

                Return False
            End If
            GetVatList = True
            'Mwst-Satzliste holen ...
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Mwst-Sätze ..."))
            'Ergebnis-Var (klassenintern) leeren
            ResetClass()
            Dim Params As TmxParameters = GetNewParams()

            With Params
                .Add(New TmxParamItem("CountryID", CountryID, TmxParamDataTypes.Keine))
                ' Invisible and deleted VAT entries are always excluded; only CountryID varies.
                .Add(New TmxParamItem("WithInvisible", False, TmxParamDataTypes.Keine))
                .Add(New TmxParamItem("ShowDeleted", False, TmxParamDataTypes.Keine))
            End With
            If prtDataConn.SendCommand("TmxFClt/0.6/Common/Lists/VatItems", Params) Then
                'Kopfdaten lesen
                Select Case prtDataConn.ResultDataType.ToLower
                    ' Two of the three envelope formats are decoded; a plain TLV envelope yields
                    ' Nothing.
                    Case "TmxDbAccResultBIN".ToLower
                        prtResult = GetDbResBin(prtDataConn.ResultData)
                    Case "TmxDbAccResultTLV".ToLower

                        prtResult = Nothing
                    Case "TmxDbAccResultTmxTLV".ToLower
                        prtResult = GetDbResTmxTlv(prtDataConn.ResultData)
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                    Case Else
                        prtResult = Nothing
                End Select

                ' The inner stage runs only when HasResult holds, and the CType below assumes
                ' prtResult is the TmxDbAccResult produced by GetDbResBin or GetDbResTmxTlv.
                If HasResult Then
                    Dim ERG As DataTransportClasses.Misc.TmxDbAccResult = CType(prtResult, DataTransportClasses.Misc.TmxDbAccResult)
                    ' The inner payload has its own type tag, also compared case-insensitively,
                    ' and is read from ERG.DataStr.
                    Select Case ERG.DataType.ToLower
                        Case "TmxVatDataItemColBin".ToLower
                            prtInnerResult = DataTransportClasses.Misc.TmxVatDataItemCol.Deserial(ERG.DataStr)
                        Case "TmxVatDataItemColTmxTlv".ToLower
                            ' The TmxTlv form is built by the collection's constructor from the
                            ' string, while the Bin form goes through Deserial.
                            prtInnerResult = New DataTransportClasses.Misc.TmxVatDataItemCol(ERG.DataStr)
                        Case "TmxMsg".ToLower
                            ' An inner message is shown, but its return value is ignored: the
                            ' function stays True and prtInnerResult stays unset.
                            ShowTmxMsg(ERG.DataStr)
                        Case Else
                            prtInnerResult = Nothing
                    End Select
                End If
            Else
                GetVatList = False
                HandleUnvalidReturn()
            End If

        Catch ex As Exception
            GetVatList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Requests the server list and returns it in prtResult as decoded text.
    ''' </summary>
    Friend Function ReadSvrList() As Boolean


        Try
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            ReadSvrList = True
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lese Serverliste ..."))
            ResetClass() 'Ergebnis löschen
            Dim Params As TmxParameters = GetNewParams()
            If prtDataConn.SendCommand("TmxFClt/1.0/DEX/?/GetServers", Params) Then

                ' The reply is decoded from Base64 and UTF-8 before its type is checked, so a
                ' reply that is not valid Base64 throws and ends in the Catch with False.
                prtResult = New Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))

                Select Case prtDataConn.ResultDataType.ToLower

                    ' For a TmxMsg reply, prtResult already holds the decoded text, while
                    ' ShowTmxMsg receives the raw ResultData.
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select

            Else
                ReadSvrList = False
                HandleUnvalidReturn()
            End If

        Catch ex As Exception
            ReadSvrList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try


    End Function

    ''' <summary>
    ''' Reloads only the date list by delegating to pvtGetTerminLists with fixed arguments (0, 0, 1
    ''' Jan 1900, False, True) and converting its result row set.
    ''' </summary>
    Friend Function RefreshTermine() As Boolean

        Try
            ' No GetOK check or Action event happens here; if pvtGetTerminLists returns False,
            ' this still returns True and _TerminListe is unchanged.
            RefreshTermine = True
            If _
                pvtGetTerminLists(0, 0, #1/1/1900#, False, True) Then
                ' Result must be a KsDataRowSet; any other type makes CType throw, which the Catch
                ' turns into False.
                Dim DR As ObleZa.Common.Server.Data.KsDataRowSet = CType(Result, ObleZa.Common.Server.Data.KsDataRowSet)
                If DR IsNot Nothing Then _TerminListe = pvtGetDatesListOfRS(DR)
            End If
        Catch ex As Exception
            ' The exception is not stored in prtLastExcept here, unlike the other methods.
            RefreshTermine = False
        End Try

    End Function
    'Rohdaten-Zusammenfassung holen, max-Index der Rohdaten holen
    Friend Function GetShortRawData() As Boolean
        Try
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            GetShortRawData = True
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Abrufen der Rohdaten-Übersicht ..."))
            'Ergebnis-Var (klassenintern) leeren
            ResetClass()
            ' The raw-data summary request carries only the parameters from GetNewParams.
            Dim Params As TmxParameters = GetNewParams()
            If prtDataConn.SendCommand("GetRawDataShort", Params) Then
                Dim DT As WelteNor.TControling.QuavitoKdCtrl.DataTransfObj.MainDataInfo = Nothing
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "RawData1".ToLower
                        ' The reply is deserialised by TmxSerialiser and must cast to
                        ' MainDataInfo, otherwise the Catch returns False.
                        prtResult = CType(Weltenor.Common.Tools.Misc.TmxSerialiser.DeserializeObj(prtDataConn.ResultData), WelteNor.TControling.QuavitoKdCtrl.DataTransfObj.MainDataInfo)
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select

            End If
            ' This check runs whether or not the send succeeded; a failed send does not set the
            ' result to False.
            If _ShowMsgBox Then ShowMsgBox()

        Catch ex As Exception
            GetShortRawData = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
    'Alle Zustände eines bestimmten Ticket-Index holen
    Friend Function ShowRawData(ByVal Index As Integer) As Boolean
        ' Returns all states of one raw-data index as decoded text in prtResult.
        Try

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Abrufen der Rohdaten-Informationen ..."))
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            ShowRawData = True
            'Ergebnis-Var (klassenintern) leeren
            ResetClass()
            Dim Params As TmxParameters = GetNewParams()
            ' Index is sent as a typed integer (Ganzzahl), unlike the untyped CountryID parameters
            ' above.
            Params.Add("Index", New TmxParamItem("Index", Index, TmxParamDataTypes.Ganzzahl))
            If prtDataConn.SendCommand("ShowRawData", Params) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "RawData2".ToLower
                        ' "RawData2" replies are Base64-encoded UTF-8 text and are stored as a
                        ' plain string.
                        prtResult = New Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select

            End If
            ' As in GetShortRawData, a failed send leaves the result True and only triggers the
            ' optional message box.
            If _ShowMsgBox Then ShowMsgBox()

        Catch ex As Exception
            ShowRawData = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    'Baukasten-Funktionen --------------------------------------------------------------------------------

    'TmxFClt/0.6/Shifts/Lists/TreeData
    Friend Function GetShiftTreeList(ByVal Month As Integer, ByVal fkTaxiID As Integer, ByVal fkPersID As Integer) As Boolean
        ' Loads the shift tree for a month, vehicle and person as a selection-item collection.
        Try
            GetShiftTreeList = True
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Schichtenliste..."))
            ' ResetClass runs before GetOK here, so even a failed connection check clears the
            ' previous result.
            ResetClass() 'Ergebnis löschen
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            Dim Params As TmxParameters = GetNewParams()
            With Params
                ' All three filters are sent as typed integers under keys equal to their names.
                .Add("Month", New TmxParamItem("Month", Month, TmxParamDataTypes.Ganzzahl))
                .Add("fkTaxiID", New TmxParamItem("fkTaxiID", fkTaxiID, TmxParamDataTypes.Ganzzahl))
                .Add("fkPersID", New TmxParamItem("fkPersID", fkPersID, TmxParamDataTypes.Ganzzahl))
            End With

            If prtDataConn.SendCommand("TmxFClt/0.6/Shifts/Lists/TreeData", Params) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxSelItmLstBIN".ToLower
                        prtResult = DataExchange.TmxSelectionItemCollection.Deserial(prtDataConn.ResultData)
                    Case "TmxSelItmLstTLV".ToLower

                        prtResult = Nothing
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select
            Else
                GetShiftTreeList = False
                ' A failed send returns False and may show a message box, but HandleUnvalidReturn
                ' is not called on this path.
                If _ShowMsgBox Then ShowMsgBox()
            End If
        Catch ex As Exception
            GetShiftTreeList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function


    ''' <summary>
    ''' Same inputs and reply handling as GetShiftTreeList, but the request goes through
    ''' SendProgressRequest to the 1.0 "TreeData2" endpoint under the label "Abfrage Schichtdaten".
    ''' </summary>
    Friend Function GetShiftTreeList2(ByVal Month As Integer, ByVal fkTaxiID As Integer, ByVal fkPersID As Integer) As Boolean
        Try
            GetShiftTreeList2 = True
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Schichtenliste..."))
            ResetClass() 'Ergebnis löschen
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            Dim Params As TmxParameters = GetNewParams()
            With Params
                .Add("Month", New TmxParamItem("Month", Month, TmxParamDataTypes.Ganzzahl))
                .Add("fkTaxiID", New TmxParamItem("fkTaxiID", fkTaxiID, TmxParamDataTypes.Ganzzahl))
                .Add("fkPersID", New TmxParamItem("fkPersID", fkPersID, TmxParamDataTypes.Ganzzahl))
            End With
            ' TaskID is handed to SendProgressRequest and is not read afterwards.
            Dim TaskID As String = String.Empty

            If SendProgressRequest("TmxFClt/1.0/Shifts/Lists/TreeData2", Params, "Abfrage Schichtdaten", TaskID) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "TmxSelItmLstBIN".ToLower
                        prtResult = DataExchange.TmxSelectionItemCollection.Deserial(prtDataConn.ResultData)
                    ' A TLV reply again yields Nothing while the function returns True.
                    Case "TmxSelItmLstTLV".ToLower

                        prtResult = Nothing
                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)
                End Select
            Else
                ' As in GetShiftTreeList, failure skips HandleUnvalidReturn and only shows the
                ' optional message box.
                GetShiftTreeList2 = False
                If _ShowMsgBox Then ShowMsgBox()
            End If
        Catch ex As Exception
            GetShiftTreeList2 = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

#End Region


#End Region

End Class
