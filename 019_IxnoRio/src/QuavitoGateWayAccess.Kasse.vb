' Sends vehicle-message and cash-book requests to the server over one shared connection and leaves
' any decoded answer in the shared prtResult field for the caller to read. After any null check,
' each method follows the same sequence: a GetOK(True) check, a start event through
' RaiseEvent_Action, ResetClass, a fresh parameter set from GetNewParams, one request, and then a
' branch on prtDataConn.ResultDataType. The Boolean result only tells the caller which path was
' taken. List data and edit results travel through prtResult, and exceptions through
' prtLastExcept. Each Finally block raises RaiseEvent_Action with True on every exit from its Try,
' so listeners see a closing event even after an early Return.
Option Strict On

Imports ObleZa.Common.Server.Utils.Client
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.FzgFuhrpark
Imports Weltenor.Common.PDClnt
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Server.Clients

Partial Class QuavitoGateWayAccess
    Inherits QuavitoGatewayAccessBaseClass

    ''' <summary>
    ''' Sends one break record to the EditBreak command and returns True only when the server
    ''' answers with an "ok" text; every other outcome returns False. Unlike the Kasse methods
    ''' below, it uses SendProgressRequest with a caption instead of prtDataConn.SendCommand, but it
    ''' still reads the answer from prtDataConn afterwards.
    ''' </summary>
    Friend Function SetFzgWorkBreak(ByVal RS As ObleZa.Common.Server.Data.KsDataRow) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim TaskID As String
            Dim IsOK As Boolean
            SetFzgWorkBreak = True
            Dim Result As String
            'QuavitoFClt/1.0/Vehicle/Msg/EditBreak
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            ' Opens the busy notice that the Finally block closes with the True argument.
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Schreibe Betriebspause auf den Server ..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                ' The whole record goes out as one parameter: the text from RS.ToDataLine(True,
                ' True), tagged TlvBin64 under the key WriteData.
                .Add("WriteData", New QuavitoParamItem("WriteData", RS.ToDataLine(True, True), QuavitoParamDataTypes.TlvBin64))
            End With
            TaskID = String.Empty
            ' SendProgressRequest gets the caption "Schreibe Betriebspause" and an empty TaskID.
            ' Its Boolean decides between reading the answer and taking the message-box path.
            IsOK = Me.SendProgressRequest("QuavitoFClt/1.0/Vehicle/Msg/EditBreak", PrmSnd, "Schreibe Betriebspause", TaskID)
            If IsOK Then
                ' Both sides are lowercased, so the match ignores case: a type of "QUAVITOOK"
                ' selects the first branch.
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "QuavitoOk".ToLower
                        ' The answer is Base64 text, decoded as ASCII and compared with "ok". The
                        ' comparison ignores case but not whitespace: "T0s=" decodes to "OK" and
                        ' gives True, while a decoded "ok " with a trailing space gives False.
                        ' Invalid Base64 throws and ends in the Catch block.
                        Result = New System.Text.ASCIIEncoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData))
                        Return Result.ToLower.Equals("ok")
                    Case "QuavitoMsg".ToLower
                        ' A server message is shown to the user and always counts as failure here,
                        ' whatever ShowQuavitoMsg returns.
                        Call Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return False
                    Case Else
                        ' Any other result type clears prtResult and reports failure, so a caller
                        ' cannot mistake an earlier value for this answer.
                        prtResult = Nothing
                        Return False
                End Select
            Else
                SetFzgWorkBreak = False
                ' The failure message box is shown only when _ShowMsgBox is set; the False result
                ' is the same either way.
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
                Return False
            End If
        Catch ex As Exception
            ' An exception from building parameters, sending or decoding is not rethrown. It is
            ' kept in prtLastExcept for the caller, and the function's own name variable carries
            ' False as the result.
            SetFzgWorkBreak = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            ' Runs on every exit from the Try, including the early Returns and the Catch path.
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Confirms one message, identified by ConfGuid, through the Confirm command. The flow and the
    ''' "ok" check match SetFzgWorkBreak; only the parameters and the captions differ.
    ''' </summary>
    Friend Function SetFzgMsgConfirm(ByVal ConfGuid As String) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim TaskID As String
            Dim IsOK As Boolean
            SetFzgMsgConfirm = True
            Dim Result As String
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Schreibe Meldungsbestägtigung auf den Server ..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                ' ConfGuid goes out as a plain string with no format check here, so an empty or
                ' malformed value is left for the server to answer.
                .Add("HndlGUID", New QuavitoParamItem("HndlGUID", ConfGuid, QuavitoParamDataTypes.Str))
                ' MsgConfType is always sent as the fixed value 2; no argument can change it.
                .Add("MsgConfType", New QuavitoParamItem("MsgConfType", 2, QuavitoParamDataTypes.Int))
            End With
            TaskID = String.Empty
            IsOK = Me.SendProgressRequest("QuavitoFClt/1.0/Vehicle/Msg/Confirm", PrmSnd, "Schreibe Bestätigung", TaskID)
            If IsOK Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "QuavitoOk".ToLower
                        ' Same decoding as in SetFzgWorkBreak: "b2s=" decodes to "ok" and returns
                        ' True, and any other decoded text returns False.
                        Result = New System.Text.ASCIIEncoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData))
                        Return Result.ToLower.Equals("ok")
                    Case "QuavitoMsg".ToLower
                        Call Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return False
                    Case Else
                        prtResult = Nothing
                        Return False
                End Select
            Else
                SetFzgMsgConfirm = False
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
                Return False
            End If
        Catch ex As Exception
            SetFzgMsgConfirm = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function
#Region "Kasse"
    ''' <summary>
    ''' Loads the account list. On success prtResult holds a QuavitoQuavariaKontenCol; the returned
    ''' Boolean only says the request path did not fail, not that a list was filled.
    ''' </summary>
    Friend Function QuavariaGetKtoList(ByVal SortMode As QuavitoQuavariaKtoSortModes, ByVal WithDeAct As Boolean, ByVal OnlyBooks As Boolean, ByVal WithDel As Boolean) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim Result As String
            ' This True is the result whenever the send succeeds, the answer is not a server
            ' message and no exception occurs. That includes the Tlv branch and a result type that
            ' matches no case.
            QuavariaGetKtoList = True
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Kontenliste (Kasse)..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                ' The three filter flags go out as separate Boolean parameters; WithDel is sent
                ' under the key ShowDeleted.
                .Add("WithDeAct", New QuavitoParamItem("WithDeAct", WithDeAct, QuavitoParamDataTypes.Boolean))
                .Add("OnlyBooks", New QuavitoParamItem("OnlyBooks", OnlyBooks, QuavitoParamDataTypes.Boolean))
                .Add("ShowDeleted", New QuavitoParamItem("ShowDeleted", WithDel, QuavitoParamDataTypes.Boolean))
                ' The enum is sent by its numeric value. Reordering or renumbering
                ' QuavitoQuavariaKtoSortModes changes what the server receives.
                .Add("SortMode", New QuavitoParamItem("SortMode", CInt(SortMode), QuavitoParamDataTypes.Int))
            End With
            Result = ""
            ' SendCommand returning False takes the Else path, which sets False and may show a
            ' message box. The answer type is read only after a successful send.
            If prtDataConn.SendCommand("QuavitoFClt/1.0/Quavaria/Accounts/GetList", PrmSnd) Then
                Result = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "CashAccountListBin".ToLower
                        ' Only the Bin type is turned into objects, and Deserial reads
                        ' prtDataConn.ResultData directly.
                        prtResult = QuavitoQuavariaKontenCol.Deserial(prtDataConn.ResultData)
                    Case "CashAccountListTlv".ToLower
                        ' For the Tlv type prtResult is set to Nothing, yet the function still
                        ' returns True, so callers need to test prtResult before using it.
                        prtResult = Nothing
                    Case "QuavitoMsg".ToLower
                        ' Here the return value is whatever ShowQuavitoMsg returns. In
                        ' SetFzgWorkBreak and SetFzgMsgConfirm, a server message always means
                        ' False.
                        QuavariaGetKtoList = Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return QuavariaGetKtoList
                End Select
            Else
                QuavariaGetKtoList = False
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            QuavariaGetKtoList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Loads all booking texts into prtResult as a QuavitoQuavariaBtxtItemCol. It takes no filters:
    ''' the fresh set from GetNewParams is sent without additions.
    ''' </summary>
    Friend Function QuavariaGetBtxtList() As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim Result As String
            QuavariaGetBtxtList = True
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Buchungstexte (Kasse)..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            Result = ""
            If prtDataConn.SendCommand("QuavitoFClt/1.0/Quavaria/Accounts/GetBkTxtList", PrmSnd) Then
                Result = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "CashBkTextListBin".ToLower
                        prtResult = QuavitoQuavariaBtxtItemCol.Deserial(prtDataConn.ResultData)
                    ' As in QuavariaGetKtoList, a Tlv answer leaves prtResult as Nothing and the
                    ' return value True.
                    Case "CashBkTextListTlv".ToLower
                        prtResult = Nothing
                    Case "QuavitoMsg".ToLower
                        QuavariaGetBtxtList = Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return QuavariaGetBtxtList
                End Select
            Else
                QuavariaGetBtxtList = False
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            QuavariaGetBtxtList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Loads the bookings of account BuchKtoId into prtResult as a QuavitoQuavariaBookItemCol.
    ''' </summary>
    Friend Function QuavariaGetBuchList(ByVal BuchKtoId As Integer) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim Result As String
            QuavariaGetBuchList = True
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Buchungen (Kasse)..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                ' The account id goes under the key BookAcc, the same key that
                ' QuavariaGetPrnSelect uses; only the command path differs between the two.
                .Add("BookAcc", New QuavitoParamItem("BookAcc", BuchKtoId, QuavitoParamDataTypes.Int))
            End With
            Result = ""
            ' A failed send leaves QuavariaGetBuchList False. An answer of an unknown type leaves
            ' it True, and this method does not set prtResult.
            If prtDataConn.SendCommand("QuavitoFClt/1.0/Quavaria/Accounts/GetBookingList", PrmSnd) Then
                Result = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "CashAccBookListBin".ToLower
                        prtResult = QuavitoQuavariaBookItemCol.Deserial(prtDataConn.ResultData)
                    Case "CashAccBookListTlv".ToLower
                        prtResult = Nothing
                    Case "QuavitoMsg".ToLower
                        QuavariaGetBuchList = Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return QuavariaGetBuchList
                End Select
            Else
                QuavariaGetBuchList = False
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            QuavariaGetBuchList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Loads the closing list for account BuchKtoId. It expects the same result type names and the
    ''' same QuavitoQuavariaBookItemCol as QuavariaGetBuchList, so both results can be handled by the same
    ''' caller code.
    ''' </summary>
    Friend Function QuavariaGetPrnSelect(ByVal BuchKtoId As Integer) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim Result As String
            QuavariaGetPrnSelect = True
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Abschlüsse (Kasse)..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                .Add("BookAcc", New QuavitoParamItem("BookAcc", BuchKtoId, QuavitoParamDataTypes.Int))
            End With
            Result = ""
            ' Compared with QuavariaGetBuchList, only this command path changes; the parameters
            ' and the result handling are identical.
            If prtDataConn.SendCommand("QuavitoFClt/1.0/Quavaria/Accounts/GetBookPrnList", PrmSnd) Then
                Result = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "CashAccBookListBin".ToLower
                        prtResult = QuavitoQuavariaBookItemCol.Deserial(prtDataConn.ResultData)
                    Case "CashAccBookListTlv".ToLower
                        prtResult = Nothing
                    Case "QuavitoMsg".ToLower
                        QuavariaGetPrnSelect = Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return QuavariaGetPrnSelect
                End Select
            Else
                QuavariaGetPrnSelect = False
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            QuavariaGetPrnSelect = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Loads the shift settlements into prtResult as a QuavitoQuavariaShtAccItmCol. UpToDate is only an
    ''' optional upper limit; see the year check below.
    ''' </summary>
    Friend Function QuavariaGetAbrchngList(ByVal UpToDate As DateTime) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim Result As String
            QuavariaGetAbrchngList = True
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Schichtabrechnungen (Kasse)..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                ' Any date whose year is 2000 or earlier, including the default DateTime value
                ' with year 1, leaves the parameter out entirely. A year of 2001 or later includes
                ' it.
                If Year(UpToDate) > 2000 Then
                    .Add("UpToDate", New QuavitoParamItem("UpToDate", UpToDate, QuavitoParamDataTypes.DateTime))
                End If
            End With
            Result = ""
            If prtDataConn.SendCommand("QuavitoFClt/1.0/Quavaria/Accounts/GetShftAccList", PrmSnd) Then
                Result = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "CashShiftAccListBin".ToLower
                        ' Only the Bin type is deserialized. The Tlv branch below again returns
                        ' True with prtResult set to Nothing.
                        prtResult = QuavitoQuavariaShtAccItmCol.Deserial(prtDataConn.ResultData)
                    Case "CashShiftAccListTlv".ToLower
                        prtResult = Nothing
                    Case "QuavitoMsg".ToLower
                        QuavariaGetAbrchngList = Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return QuavariaGetAbrchngList
                End Select
            Else
                QuavariaGetAbrchngList = False
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            QuavariaGetAbrchngList = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Sends one booking under BookID. On success, prtResult holds the QuavitoDbAccResult decoded
    ''' from the answer.
    ''' </summary>
    Friend Function QuavariaEditItem(ByVal BookID As Integer, ByVal BookItm As QuavitoQuavariaBookItem) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim Result As String
            Dim ValRes As QuavitoDbAccResult
            QuavariaEditItem = True
            ' The null check runs before GetOK, so a missing booking sends nothing and returns
            ' False. It shows a message box that ignores _ShowMsgBox, and the Finally block still
            ' raises the closing event.
            If BookItm Is Nothing Then
                MsgBox("Es wurden keine Daten übergeben!", MsgBoxStyle.Exclamation, "Fehler beim Buchen von Kassendaten")
                Return False
            End If
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Führe Buchung (Kasse) aus ..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                .Add("BookID", New QuavitoParamItem("BookID", BookID, QuavitoParamDataTypes.Int))
                ' The booking is sent as its Base64 text from MyCloneStrB64 under the type KsObj,
                ' next to BookID as a separate Int parameter.
                .Add("BookItem", New QuavitoParamItem("BookItem", BookItm.MyCloneStrB64, QuavitoParamDataTypes.KsObj))
            End With
            Result = ""
            If prtDataConn.SendCommand("QuavitoFClt/1.0/Quavaria/Accounts/EditBook", PrmSnd) Then
                ' This empty instance only supplies DexDataType, the type name the answer must
                ' carry to be decoded; the decoded result replaces it below.
                ValRes = New QuavitoDbAccResult
                Result = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    Case ValRes.DexDataType.ToLower
                        ' The returned True does not reflect what the decoded QuavitoDbAccResult
                        ' says; the caller has to read that from prtResult.
                        ValRes = GetDbResQuavitoTlv(prtDataConn.ResultData)
                        prtResult = ValRes
                    Case "QuavitoMsg".ToLower
                        QuavariaEditItem = Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return QuavariaEditItem
                End Select
            Else
                QuavariaEditItem = False
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            QuavariaEditItem = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Sends one booking text. Null handling, result decoding and the server message path are the
    ''' same as in QuavariaEditItem.
    ''' </summary>
    Friend Function QuavariaEditBkTxtItem(ByVal BkTxtItm As QuavitoQuavariaBtxtItem) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim Result As String
            Dim ValRes As QuavitoDbAccResult
            QuavariaEditBkTxtItem = True
            If BkTxtItm Is Nothing Then
                MsgBox("Es wurden keine Daten übergeben!", MsgBoxStyle.Exclamation, "Fehler beim Bearbeiten von Buchungstexten")
                Return False
            End If
            If Not GetOK(True) Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Übermittle Buchungstextdaten ..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                ' Only the Base64 text of the item is sent; unlike QuavariaEditItem, no separate
                ' id parameter is added.
                .Add("BTxtItem", New QuavitoParamItem("BTxtItem", BkTxtItm.MyCloneStrB64, QuavitoParamDataTypes.KsObj))
            End With
            Result = ""
            If prtDataConn.SendCommand("QuavitoFClt/1.0/Quavaria/Accounts/EditBkTxt", PrmSnd) Then
                ValRes = New QuavitoDbAccResult
                Result = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    ' An answer whose type is neither DexDataType nor a server message matches no
                    ' case, so the function returns True and this method does not set prtResult.
                    Case ValRes.DexDataType.ToLower
                        ValRes = GetDbResQuavitoTlv(prtDataConn.ResultData)
                        prtResult = ValRes
                    Case "QuavitoMsg".ToLower
                        QuavariaEditBkTxtItem = Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return QuavariaEditBkTxtItem
                End Select
            Else
                QuavariaEditBkTxtItem = False
                If _ShowMsgBox Then
                    Call Me.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            QuavariaEditBkTxtItem = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Sends one account. It follows the same flow as QuavariaEditBkTxtItem, but uses the key "KtoItm"
    ''' and the EditAccount command.
    ''' </summary>
    Friend Function QuavariaEditKontoItem(ByVal KtoItm As QuavitoQuavariaKonto) As Boolean
        Try
            Dim PrmSnd As QuavitoParameters
            Dim Result As String
            Dim ValRes As QuavitoDbAccResult
            QuavariaEditKontoItem = True
            ' A Nothing account is rejected before GetOK, with a message box shown regardless of
            ' _ShowMsgBox.
            If KtoItm Is Nothing Then
                MsgBox("Es wurden keine Daten übergeben!", MsgBoxStyle.Exclamation, "Fehler beim Bearbeiten von Buchungstexten")
                Return False
            End If
            ' GetOK(True) = False is the same test as Not GetOK(True) in the other methods.
            If Me.GetOK(True) = False Then
                Call Me.HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Übermittle Kontodaten ..."))
            Call ResetClass()

            PrmSnd = GetNewParams()
            With PrmSnd
                .Add("KtoItm", New QuavitoParamItem("KtoItm", KtoItm.MyCloneStrB64, QuavitoParamDataTypes.KsObj))
            End With
            Result = ""
            ' Only a successful send reads the answer; the decoded QuavitoDbAccResult then stays
            ' in prtResult for the caller.
            If prtDataConn.SendCommand("QuavitoFClt/1.0/Quavaria/Accounts/EditAccount", PrmSnd) Then
                ValRes = New QuavitoDbAccResult
                Result = prtDataConn.ResultDataType.ToLower
                Select Case prtDataConn.ResultDataType.ToLower
                    Case ValRes.DexDataType.ToLower
                        ValRes = GetDbResQuavitoTlv(prtDataConn.ResultData)
                        prtResult = ValRes
                    Case "QuavitoMsg".ToLower
                        QuavariaEditKontoItem = Me.ShowQuavitoMsg(prtDataConn.ResultData)
                        Return QuavariaEditKontoItem
                End Select
            Else
                QuavariaEditKontoItem = False
                If _ShowMsgBox Then
                    Me.ShowMsgBox()
                End If
            End If
        Catch ex As Exception
            ' Catch sets prtResult to Nothing, so after an exception a caller cannot read a
            ' half-filled result; the exception itself stays in prtLastExcept.
            QuavariaEditKontoItem = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            ' Closes the busy notice opened with "Übermittle Kontodaten ...". When the call ended
            ' at the null check or the GetOK check, this event is raised on its own.
            RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function
#End Region
End Class
