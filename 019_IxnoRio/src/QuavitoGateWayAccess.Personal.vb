' Wraps server commands for personnel data in Boolean methods that mostly follow one sequence:
' check the connection with GetOK, raise a busy action event, call ResetClass, build a
' TmxParameters set, send the command, then map the returned result type string to an object
' stored in prtResult. Callers read prtResult after a True return, so each call replaces what an
' earlier call left there. Plain reads and writes use SendCommand, while the appointment, RFID and
' gross-pay template commands go through SendProgressRequest with a progress label. Methods that
' talk to the server record exceptions in prtLastExcept and raise the action event with True in
' their Finally block to end the busy state. BLhnGetTmplListDALLAVEL takes a separate path through
' _DallavelConn and JSON.
Option Explicit On
Option Strict On

Imports Weltenor
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc.DataTransportClasses

Partial Class QuavitoGateWayAccess
    Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass

    ''' <summary>
    ''' Fordert den Server, den Datensatz mit den ID <paramref name="PersID"/>
    ''' zu selektieren.
    ''' </summary>
    ''' <param name="PersID">ID des Personaldatensatzes</param>
    ''' <returns>True bei Erfolg, False bei Fehler</returns>
    Friend Function GetPersData(PersID As Integer) As Boolean
        Const ProcNam As String = "GetPersData"
        Dim CmdName As String
        Dim Params As Common.FktHdl.TmxParameters
        Dim blnRet As Boolean

        Try
            CmdName = "QuavitoFClt/0.6/Personal/Person/Read"

            ' A Return inside Try still runs the Finally block, so when GetOK fails the end event
            ' is raised even though the start event never was.
            If Not MyBase.GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            Else
                blnRet = True
            End If

            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Laden von Personaldaten ..."))

            ' Here ResetClass runs after the start event and after GetOK; in GetRfidList and the
            ' methods after it, ResetClass comes before GetOK instead.
            MyBase.ResetClass()

            Params = Me.GetNewParams()
            With Params
                .Add("ID", New Common.FktHdl.QuavitoParamItem("ID", PersID, Common.FktHdl.QuavitoParamDataTypes.Integer))
                ' Only the base data is requested: every other With flag is sent as False, so the
                ' deserialized person item carries no addresses, payment, comments, communication
                ' data or contracts.
                .Add("WithBaseData", New Common.FktHdl.QuavitoParamItem("WithBaseData", True, Common.FktHdl.QuavitoParamDataTypes.Boolean))
                .Add("WithAdresses", New Common.FktHdl.QuavitoParamItem("WithAdresses", False, Common.FktHdl.QuavitoParamDataTypes.Boolean))
                .Add("WithPayment", New Common.FktHdl.QuavitoParamItem("WithPayment", False, Common.FktHdl.QuavitoParamDataTypes.Boolean))
                .Add("WithComments", New Common.FktHdl.QuavitoParamItem("WithComments", False, Common.FktHdl.QuavitoParamDataTypes.Boolean))
                .Add("WithCommData", New Common.FktHdl.QuavitoParamItem("WithComments", False, Common.FktHdl.QuavitoParamDataTypes.Boolean))
                .Add("WithContracts", New Common.FktHdl.QuavitoParamItem("WithContracts", False, Common.FktHdl.QuavitoParamDataTypes.Boolean))
            End With

            If MyBase.prtDataConn.SendCommand(CmdName, Params) Then
                ' Both sides are lowered before comparing, so the match ignores case: a server
                ' type of "QUAVITOPERSONBIN" still takes the binary branch.
                Select Case MyBase.prtDataConn.ResultDataType.ToLower()
                    Case "QuavitoPersonBIN".ToLower()
                        ' Only the binary form fills prtResult. For the TLV form prtResult is set
                        ' to Nothing, and for any other type it is left as it is; in both cases
                        ' blnRet stays True, so the caller gets True without a person item.
                        MyBase.prtResult = Personal.TmxPersonItem.Deserial(MyBase.prtDataConn.ResultData)
                    Case "QuavitoPersonTLV".ToLower()
                        MyBase.prtResult = Nothing
                    Case "QuavitoMsg".ToLower()
                        ' For a server message, the return value is whatever ShowQuavitoMsg
                        ' returns, not blnRet.
                        Return Me.ShowQuavitoMsg(MyBase.prtDataConn.ResultData)

                    Case Else
                End Select
            Else
                ' A failed send returns False; the message box appears only when _ShowMsgBox is
                ' set, otherwise the caller must inspect the state itself.
                blnRet = False
                If Me._ShowMsgBox Then MyBase.ShowMsgBox()
            End If

        Catch Ex As Exception
            ' After an exception, the Return after End Try yields False with prtResult cleared and
            ' the exception kept in prtLastExcept for the caller.
            blnRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        Return blnRet
    End Function

    Friend Function GetPersTermin(PersID As Integer) As Boolean
        Const ProcNam As String = "GetPersTermin"
        ' Delegates to pvtGetTerminLists with PersID, a fixed 0, a fixed date literal and the
        ' flags True and False, and returns its Boolean result unchanged.
        Return Me.pvtGetTerminLists(PersID, 0, #1/1/1900#, True, False)
    End Function

    Friend Function SetPersTermin(RS As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean
        Const ProcNam As String = "SetPersTermin"
        Dim CmdName As String
        Dim TaskID As String
        Dim Tmp As String
        Dim Params As Common.FktHdl.TmxParameters
        Dim bolHasErr As Boolean
        ' bolRet starts True, but every path in the Try block returns on its own, so the final
        ' Return is reached only after the Catch block has set it to False.
        Dim bolRet As Boolean = True

        Try
            If Not MyBase.GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If

            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Schreibe Termindaten auf den Server ..."))

            MyBase.ResetClass()

            Params = Me.GetNewParams()
            With Params
                ' The row set is serialized into one Base64 data line without line records and
                ' sent as a Blob_InitData parameter named WriteData.
                .Add("WriteData", New Common.FktHdl.QuavitoParamItem("WriteData",
                                                                 RS.ToDataLine(WithLines:=False,
                                                                               UseExtended:=True,
                                                                               IsBase64:=True,
                                                                               HasError:=bolHasErr),
                                                                               Common.FktHdl.QuavitoParamDataTypes.Blob_InitData))
            End With

            TaskID = String.Empty
            CmdName = "QuavitoFClt/1.0/Personal/Person/SetPersTermin"
            ' TaskID starts empty and is handed to SendProgressRequest together with the progress
            ' label; this method does not read it afterwards.
            If Me.SendProgressRequest(CmdName, Params, "Schreibe Termindaten", TaskID) Then
                Select Case MyBase.prtDataConn.ResultDataType.ToLower()
                    Case "QuavitoOk".ToLower()
                        ' A QuavitoOk answer carries Base64-encoded ASCII text; for example
                        ' "b2s=" decodes to "ok". Text that is not valid Base64 throws, which the
                        ' Catch block turns into False.
                        Tmp = New System.Text.ASCIIEncoding().GetString(System.Convert.FromBase64String(MyBase.prtDataConn.ResultData))
                        ' The comparison is case-insensitive and exact: "OK" gives True, while
                        ' "okay" or " ok" give False.
                        bolRet = Tmp.ToLower().Equals("ok")
                        Return bolRet

                    Case "QuavitoMsg".ToLower()
                        ' Unlike the read methods, a server message here always yields False,
                        ' whatever ShowQuavitoMsg returns.
                        Me.ShowQuavitoMsg(MyBase.prtDataConn.ResultData)
                        Return False

                    Case Else
                        ' Any other result type clears prtResult and counts as failure.
                        MyBase.prtResult = Nothing
                        Return False
                End Select
            Else
                bolRet = False
                If Me._ShowMsgBox Then MyBase.ShowMsgBox()
                Return False
            End If

        Catch Ex As Exception
            bolRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        ' Only reached after the Catch block, so the value returned here is always False.
        Return bolRet
    End Function


    Friend Function GetAddressList(PersID As Integer, ShowDeleted As Boolean) As Boolean
        Const ProcNam As String = "GetAddressList"
        Dim CmdName As String
        Dim Params As Common.FktHdl.TmxParameters
        Dim blnRet As Boolean

        Try
            ' Follows the same sequence as GetPersData; the only request parameter is the
            ' ShowDeleted flag.
            CmdName = "QuavitoFClt/0.6/Personal/Lists/PersList"

            If Not MyBase.GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            Else
                blnRet = True
            End If

            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Adressenliste..."))

            MyBase.ResetClass()

            Params = Me.GetNewParams()
            With Params
                .Add("ShowDeleted", New Common.FktHdl.QuavitoParamItem("ShowDeleted", ShowDeleted, Common.FktHdl.QuavitoParamDataTypes.Boolean))
            End With

            If MyBase.prtDataConn.SendCommand(CmdName, Params) Then
                Select Case MyBase.prtDataConn.ResultDataType.ToLower()
                    Case "QuavitoSelItmLstBIN".ToLower()
                        ' The binary list is deserialized into a selection item collection that
                        ' the caller then reads from prtResult; the TLV form and unknown types
                        ' leave blnRet True.
                        MyBase.prtResult = DataAcc.DataExchange.TmxSelectionItemCollection.Deserial(MyBase.prtDataConn.ResultData)
                    Case "QuavitoSelItmLstTLV".ToLower()
                        MyBase.prtResult = Nothing
                    Case "QuavitoMsg".ToLower()
                        Return Me.ShowQuavitoMsg(MyBase.prtDataConn.ResultData)

                    Case Else
                End Select
            Else
                blnRet = False
                If Me._ShowMsgBox Then MyBase.ShowMsgBox()
            End If

        Catch Ex As Exception
            blnRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        Return blnRet
    End Function

    Friend Function GetPersAddDataList(PersID As Integer) As Personal.TmxPersonAddData01Col
        Const ProcNam As String = "GetPersAddDataList"
        Try
            ' Calls the Boolean overload with ShowDeleted False. If that returns True while
            ' prtResult is Nothing (TLV or unknown type), DirectCast passes Nothing through, so
            ' the caller receives Nothing rather than an empty collection.
            If Me.GetPersAddDataList(PersID, False) Then
                Return DirectCast(MyBase.prtResult, Personal.TmxPersonAddData01Col)
            Else
                ' A failed request yields an empty collection, so callers that only iterate need
                ' no Nothing check on this path.
                Return New Personal.TmxPersonAddData01Col
            End If

        Catch ex As Exception
            ' An InvalidCastException from DirectCast, raised when prtResult holds some other
            ' type, ends up here as an empty collection.
            Return New Personal.TmxPersonAddData01Col

        End Try
    End Function

    Friend Function GetPersAddDataList(PersID As Integer, WithDel As Boolean, ByRef IsOk As Boolean) As Personal.TmxPersonAddData01Col
        Const ProcNam As String = "GetPersAddDataList"
        Try
            ' IsOk mirrors the Boolean overload's result, so callers can tell an empty server list
            ' from a failed request, which both return an empty collection.
            If Me.GetPersAddDataList(PersID, WithDel) Then
                IsOk = True
                Return DirectCast(MyBase.prtResult, Personal.TmxPersonAddData01Col)
            Else
                IsOk = False
                Return New Personal.TmxPersonAddData01Col
            End If

        Catch ex As Exception
            ' An exception, such as a failed cast, sets IsOk to False even when the request itself
            ' succeeded.
            IsOk = False
            Return New Personal.TmxPersonAddData01Col

        End Try
    End Function

    Friend Function GetPersAddDataList(PersID As Integer, ShowDeleted As Boolean) As Boolean
        Const ProcNam As String = "GetPersAddDataList"
        Dim CmdName As String
        Dim Params As Common.FktHdl.TmxParameters
        Dim blnRet As Boolean

        Try
            blnRet = True
            CmdName = "QuavitoFClt/1.0/Personal/Lists/PersAddList"

            If Not MyBase.GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            Else
                blnRet = True
            End If

            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Personalzusatzdaten..."))

            MyBase.ResetClass()

            Params = Me.GetNewParams()
            With Params
                ' Unlike GetAddressList, this request carries the person ID as well as the
                ' ShowDeleted flag.
                .Add("PersID", New Common.FktHdl.QuavitoParamItem("PersID", PersID, Common.FktHdl.QuavitoParamDataTypes.Integer))
                .Add("ShowDeleted", New Common.FktHdl.QuavitoParamItem("ShowDeleted", ShowDeleted, Common.FktHdl.QuavitoParamDataTypes.Boolean))
            End With

            If MyBase.prtDataConn.SendCommand(CmdName, Params) Then
                Select Case MyBase.prtDataConn.ResultDataType.ToLower()
                    ' The binary result type name is the same as in GetPersData, but here it is
                    ' deserialized into a TmxPersonAddData01Col.
                    Case "QuavitoPersonBIN".ToLower()
                        MyBase.prtResult = Personal.TmxPersonAddData01Col.Deserial(MyBase.prtDataConn.ResultData)
                    Case "QuavitoPersonTLV".ToLower()
                        MyBase.prtResult = Nothing
                    Case "QuavitoMsg".ToLower()
                        Return Me.ShowQuavitoMsg(MyBase.prtDataConn.ResultData)

                    Case Else
                End Select
            Else
                blnRet = False
                If Me._ShowMsgBox Then MyBase.ShowMsgBox()

            End If

        Catch Ex As Exception
            blnRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        Return blnRet
    End Function

    Friend Function SetPersAddDataList(AddDataList As Personal.TmxPersonAddData01Col) As Boolean
        Const ProcNam As String = "SetPersAddDataList"
        Dim CmdName As String
        Dim Params As Common.FktHdl.TmxParameters
        Dim blnRet As Boolean

        Try
            blnRet = True
            CmdName = "QuavitoFClt/1.0/Personal/Person/SetPersAddData"

            If Not MyBase.GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            Else
                blnRet = True
            End If

            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Schreibe Personalzusatzdaten ..."))

            MyBase.ResetClass()

            Params = Me.GetNewParams()
            With Params
                ' DataType is always sent as 0 from this method.
                .Add("DataType", New Common.FktHdl.QuavitoParamItem("DataType", 0, Common.FktHdl.QuavitoParamDataTypes.Integer))
                ' The collection is sent as the Base64 string that MyCloneStrB64 produces, passed
                ' as a Blob_InitData parameter.
                .Add("WriteData", New Common.FktHdl.QuavitoParamItem("WriteData", AddDataList.MyCloneStrB64(), Common.FktHdl.QuavitoParamDataTypes.Blob_InitData))
            End With

            If MyBase.prtDataConn.SendCommand(CmdName, Params) Then
                ' Any answer other than a server message counts as success; the answer body is not
                ' read and prtResult is not set.
                blnRet = True

                If MyBase.prtDataConn.ResultDataType.ToLower() = "QuavitoMsg".ToLower() Then
                    ' For a server message the return value is whatever ShowQuavitoMsg returns.
                    Return Me.ShowQuavitoMsg(MyBase.prtDataConn.ResultData)
                End If
            Else
                blnRet = False
                If Me._ShowMsgBox Then MyBase.ShowMsgBox()
            End If

        Catch Ex As Exception
            blnRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        Return blnRet
    End Function

    Friend Function GetRfidList(RfID As String, PersIdx As Integer) As Boolean
        Const ProcNam As String = "GetRfidList"
        Dim CmdName As String
        Dim TaskID As String
        Dim Params As Common.FktHdl.TmxParameters
        Dim blnRet As Boolean = True
        Dim RS As ObleZa.Common.Server.Data.KsDataRowSet

        Try
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Lade RFIDs ..."))
            ' ResetClass runs before GetOK here, so the previous result state is reset even when
            ' the connection check then fails.
            MyBase.ResetClass()

            If Not MyBase.GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            Else
                blnRet = True
            End If

            Params = Me.GetNewParams()
            With Params
                ' The RFID text is sent as a Blob_InitData parameter rather than as a plain
                ' string.
                .Add("RFID", New Common.FktHdl.QuavitoParamItem("RFID", RfID, Common.FktHdl.QuavitoParamDataTypes.Blob_InitData))
                .Add("PersIdx", New Common.FktHdl.QuavitoParamItem("PersIdx", PersIdx, Common.FktHdl.QuavitoParamDataTypes.Integer))
            End With

            TaskID = String.Empty
            CmdName = "QuavitoFClt/1.0/Personal/RFID/GetRfidList"
            If Me.SendProgressRequest(CmdName, Params, "Abfrage RFID-Daten", TaskID) Then
                Select Case MyBase.prtDataConn.ResultDataType.ToLower()
                    ' A "BLOB!InitData" answer holds a data file that is loaded into a
                    ' KsDataRowSet.
                    Case "BLOB!InitData".ToLower()
                        RS = New ObleZa.Common.Server.Data.KsDataRowSet()
                        ' prtResult is set only if FromDataFile succeeds; a parse failure leaves
                        ' it as it is, and blnRet stays True.
                        If RS.FromDataFile(MyBase.prtDataConn.ResultData) Then MyBase.prtResult = RS

                    Case "QuavitoMsg".ToLower()
                        Return Me.ShowQuavitoMsg(MyBase.prtDataConn.ResultData)

                    Case Else
                End Select
            Else
                blnRet = False
                If Me._ShowMsgBox Then MyBase.ShowMsgBox()
            End If

        Catch Ex As Exception
            blnRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        Return blnRet
    End Function

    Friend Function SaveRfidItem(ID As Integer,
                                 RawOpID As String, RawOpType As Integer, PersID As Integer,
                                 Von As Date, Bis As Date,
                                 Deleted As Boolean, IgnorePers As Boolean) As Boolean
        Const ProcNam As String = "SaveRfidItem"
        Dim CmdName As String
        Dim TaskID As String
        Dim Params As Common.FktHdl.TmxParameters
        Dim blnRet As Boolean = True
        Dim RS As ObleZa.Common.Server.Data.KsDataRowSet

        Try
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Schreibe RFID ..."))
            MyBase.ResetClass()

            If Not MyBase.GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            Else
                blnRet = True
            End If

            Params = Me.GetNewParams()
            With Params
                .Add("ID", New Common.FktHdl.QuavitoParamItem("ID", ID, Common.FktHdl.QuavitoParamDataTypes.Integer))

                .Add("RawOpID", New Common.FktHdl.QuavitoParamItem("RawOpID", RawOpID, Common.FktHdl.QuavitoParamDataTypes.String_Single))
                .Add("RawOpType", New Common.FktHdl.QuavitoParamItem("RawOpType", RawOpType, Common.FktHdl.QuavitoParamDataTypes.Integer))

                ' The person ID goes under the key fkPersID, and the Von and Bis dates use the
                ' Date_ddMMyyyyTHHmmss parameter type.
                .Add("fkPersID", New Common.FktHdl.QuavitoParamItem("fkPersID", PersID, Common.FktHdl.QuavitoParamDataTypes.Integer))
                .Add("Von", New Common.FktHdl.QuavitoParamItem("Von", Von, Common.FktHdl.QuavitoParamDataTypes.Date_ddMMyyyyTHHmmss))
                .Add("Bis", New Common.FktHdl.QuavitoParamItem("Bis", Bis, Common.FktHdl.QuavitoParamDataTypes.Date_ddMMyyyyTHHmmss))

                .Add("Deleted", New Common.FktHdl.QuavitoParamItem("Deleted", Deleted, Common.FktHdl.QuavitoParamDataTypes.Boolean))
                ' IgnorePers is sent under the shorter key IgnPers.
                .Add("IgnPers", New Common.FktHdl.QuavitoParamItem("IgnPers", IgnorePers, Common.FktHdl.QuavitoParamDataTypes.Boolean))
            End With

            TaskID = String.Empty
            CmdName = "QuavitoFClt/1.0/Personal/RFID/EditRfid"
            If Me.SendProgressRequest(CmdName, Params, "Schreibe RFID-Daten", TaskID) Then
                Select Case MyBase.prtDataConn.ResultDataType.ToLower()
                    ' A successful edit answers with a row set in the same data file form as
                    ' GetRfidList, loaded the same way into prtResult.
                    Case "BLOB!InitData".ToLower()
                        RS = New ObleZa.Common.Server.Data.KsDataRowSet()
                        If RS.FromDataFile(MyBase.prtDataConn.ResultData) Then MyBase.prtResult = RS

                    Case "QuavitoMsg".ToLower()
                        Return Me.ShowQuavitoMsg(MyBase.prtDataConn.ResultData)

                    Case Else
                End Select
            Else
                blnRet = False
                If Me._ShowMsgBox Then MyBase.ShowMsgBox()
            End If

        Catch Ex As Exception
            blnRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        Return blnRet
    End Function

    Friend Function BLhnGetTmplList(fkPersID As Integer) As Boolean
        Const ProcNam As String = "BLhnGetTmplList"
        Dim CmdName As String
        Dim TaskID As String
        Dim Params As Common.FktHdl.TmxParameters
        Dim blnRet As Boolean = True
        Dim RS As ObleZa.Common.Server.Data.KsDataRowSetExt1

        Try
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Bruttolohn-Vorlagen ..."))
            MyBase.ResetClass()

            If Not MyBase.GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            Else
                blnRet = True
            End If

            Params = Me.GetNewParams()
            With Params
                .Add("RFID", New Common.FktHdl.QuavitoParamItem("fkPersID", fkPersID, Common.FktHdl.QuavitoParamDataTypes.Integer))
                .Add("PersIdx", New Common.FktHdl.QuavitoParamItem("WithDel", False, Common.FktHdl.QuavitoParamDataTypes.Boolean))
            End With

            TaskID = String.Empty
            CmdName = "QuavitoFClt/1.0/Personal/BLhn/GetTmplList"
            If Me.SendProgressRequest(CmdName, Params, "Abfrage BLhn.-Daten", TaskID) Then
                Select Case MyBase.prtDataConn.ResultDataType.ToLower()
                    Case "BLOB!InitData".ToLower()
                        ' Template lists are loaded into the extended row set type
                        ' KsDataRowSetExt1, not into KsDataRowSet.
                        RS = New ObleZa.Common.Server.Data.KsDataRowSetExt1()
                        If RS.FromDataFile(MyBase.prtDataConn.ResultData) Then MyBase.prtResult = RS

                    Case "QuavitoMsg".ToLower()
                        Return Me.ShowQuavitoMsg(MyBase.prtDataConn.ResultData)

                    Case Else
                End Select
            Else
                blnRet = False
                If Me._ShowMsgBox Then MyBase.ShowMsgBox()
            End If

        Catch Ex As Exception
            blnRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        Return blnRet
    End Function

    Friend Function BLhnGetTmplListDALLAVEL(fkPersID As Integer) As Boolean
        Const ProcNam As String = "BLhnGetTmplList"
        Dim blnRet As Boolean = True
        Dim jArr As ObleZa.Common.Json.KsJsnArray
        Dim col As Collection

        Try
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Bruttolohn-Vorlagen ..."))
            ' These early returns skip GetOK and ResetClass and leave prtResult and prtLastExcept
            ' untouched; the Finally block still raises the end event.
            If Me._DallavelConn Is Nothing Then Return False
            If Not Me._DallavelConn.IsAvailable() Then Return False

            ' prtResult is cleared first, so every later False return leaves it empty unless an
            ' API error is stored in it below.
            Me.prtResult = Nothing
            jArr = Nothing
            If Not Me._DallavelConn.GetEmplGptData(10000, fkPersID, jArr) Then
                ' On an API error the error object is stored in prtResult, so after a False return
                ' the caller can read it from there.
                If Me._DallavelConn.HasApiError Then Me.prtResult = Me._DallavelConn.LastDallavelError
                Return False
            End If


            col = New Collection
            Dim strJSon As String = String.Empty
            Dim tplData As Common.DataAcc.DataTransportClasses.BLA.QuavitoBlaTmplData

            tplData = Nothing
            ' Each JSON array element is written back to JSON text and parsed into a template
            ' object. An element whose FromJsonText fails is skipped silently, so for three
            ' elements with the second one unparsable the collection holds two items.
            For idx As Integer = 0 To jArr.ItemCount - 1
                If jArr(idx).ToJson(strJSon, False) Then
                    tplData = New Common.DataAcc.DataTransportClasses.BLA.QuavitoBlaTmplData
                    If tplData.FromJsonText(strJSon) Then
                        col.Add(tplData)
                    End If
                Else
                    ' If an element cannot be written to JSON, the whole call returns False and
                    ' prtResult stays Nothing, so templates parsed before that point are
                    ' discarded.
                    Return False
                End If
            Next

            ' The result is a Visual Basic Collection, whose items are indexed from 1, not from 0.
            Me.prtResult = col

        Catch Ex As Exception
            blnRet = False
            MyBase.prtLastExcept = Ex
            MyBase.prtResult = Nothing

        Finally
            MyBase.RaiseEvent_Action(Me, New Server.Clients.QuavitoGatewayAccessActionEventArg(True))

        End Try

        ' blnRet changes only in the Catch block; every other failure returns early.
        Return blnRet
    End Function

End Class
