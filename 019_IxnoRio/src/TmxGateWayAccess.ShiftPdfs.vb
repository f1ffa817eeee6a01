' Each method wraps one server command and follows the same sequence: check readiness with GetOK,
' raise an action event with a German status text, call ResetClass, build a named parameter
' collection, then send the command. Some methods send through prtDataConn.SendCommand and others
' through SendProgressRequest. The reply is then dispatched on its lower-cased ResultDataType.
' Results are not returned directly; they are left in the shared fields prtResult, prtLastExcept
' and _ResultDataType, which callers read after checking the Boolean return value. Exceptions are
' caught, never rethrown, and every Finally raises the closing action event with True, including
' on early returns inside Try.
Imports System.Text
Imports TmxBase02
Imports TmxGui01Base
Imports TmxBase02.FrmWorkerBase
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Server.Clients

'--------------------------------------------------------------------------------
Partial Friend Class QuavitoGateWayAccess
    Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass
    Implements IDisposable
    '_________________________________________________________________________
    Friend Function QuavariaImpShtData(BookID As Integer, AbrIDs As String) As Boolean
        ' The function-name assignment makes True the default result. Later branches either return
        ' explicitly or overwrite it, so a successful send whose type matches no Case still
        ' returns True.
        Try
            QuavariaImpShtData = True
            ' When GetOK(True) fails, HandleUnvalidReturn runs and False is returned before any
            ' request is built. Because this sits inside Try, the Finally event is still raised.
            If Not GetOK(True) Then : HandleUnvalidReturn() : Return False

            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Führe Datenimport (Kasse) aus ..."))

            ' ResetClass runs after the readiness check and before the parameters are built, the
            ' same order used by every method here.
            ResetClass()

            Dim prms = GetNewParams()
            With prms
                ' BookID is sent as Int32, while AbrIDs is passed through unchanged as a string
                ' under the key AbrData. Its format is not checked here.
                .Add("BookID", New TmxParamItem("BookID", BookID, TmxParamDataTypes.Int32))
                .Add("AbrData", New TmxParamItem("AbrData", AbrIDs, TmxParamDataTypes.String))
            End With
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim ResDataType As String = ""

            ' This is a direct SendCommand without a progress task, unlike GetCltCommList. A False
            ' result means the send itself failed and leads to the Else branch.
            If prtDataConn.SendCommand("TmxFClt/1.0/Quavaria/Accounts/ImportShftAcc", prms) Then

                Dim DbRes As New TmxDbAccResult

                ' The type is lower-cased so that each Case, which also lower-cases its literal,
                ' matches regardless of case. For example, "TMXMSG" and "TmxMsg" both become
                ' "tmxmsg".
                ResDataType = prtDataConn.ResultDataType.ToLower

                Select Case ResDataType

                    ' The expected type name comes from DexDataType of a fresh TmxDbAccResult
                    ' rather than from a literal. The instance created above serves this
                    ' comparison and is replaced on the next line.
                    Case DbRes.DexDataType.ToLower
                        DbRes = GetDbResTmxTlv(prtDataConn.ResultData)

                        ' The decoded result is exposed only through prtResult; the return value
                        ' stays at the default True.
                        prtResult = DbRes

                    Case "TmxMsg".ToLower
                        ' For a server message, the method's result is whatever ShowTmxMsg
                        ' returns, and prtResult is not assigned in this branch.
                        Return ShowTmxMsg(prtDataConn.ResultData)

                End Select
            Else : If _ShowMsgBox Then ShowMsgBox()

                ' The send failed. A message box appears only when _ShowMsgBox is set, and the
                ' method returns False.
                QuavariaImpShtData = False
            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            ' Any exception turns into False, with the exception kept in prtLastExcept and
            ' prtResult cleared so callers do not read a partial result.
            QuavariaImpShtData = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally : RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________
    Friend Function QuavariaGenClosure(CloseDate As DateTime, AccountItm As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto) As Boolean
        Try
            QuavariaGenClosure = True
            ' A missing account is checked before the readiness check. The message box here is
            ' shown regardless of _ShowMsgBox.
            If AccountItm Is Nothing Then
                MsgBox("Es wurden keine Daten übergeben!", MsgBoxStyle.Exclamation, "Fehler beim Erstellen eines Abschlusses")
                Return False
            End If
            If Not GetOK(True) Then : HandleUnvalidReturn() : Return False

            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Erstelle Abschluss (Kasse) ..."))

            ResetClass()

            Dim prms = GetNewParams()
            With prms
                .Add("Date", New TmxParamItem("Date", CloseDate, TmxParamDataTypes.DateTime))
                ' The booking ID and the EingSoll flag are both read from AccountItm, so only
                ' CloseDate comes separately from the caller.
                .Add("BookID", New TmxParamItem("BookID", AccountItm.ID, TmxParamDataTypes.Int32))
                .Add("EingSoll", New TmxParamItem("EingSoll", AccountItm.EingSoll, TmxParamDataTypes.Boolean))
                ' AllowNegVal is always sent as False; this method offers no way to request
                ' negative values.
                .Add("AllowNegVal", New TmxParamItem("AllowNegVal", False, TmxParamDataTypes.Boolean))
            End With
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim ResDataType As String = ""

            ' The reply handling below matches QuavariaImpShtData exactly; only the command path
            ' and parameters differ.
            If prtDataConn.SendCommand("TmxFClt/1.0/Quavaria/Accounts/MakeAccClose", prms) Then

                Dim DbRes As New TmxDbAccResult

                ResDataType = prtDataConn.ResultDataType.ToLower

                Select Case ResDataType

                    Case DbRes.DexDataType.ToLower
                        DbRes = GetDbResTmxTlv(prtDataConn.ResultData)

                        prtResult = DbRes

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                End Select
            Else : If _ShowMsgBox Then ShowMsgBox()

                QuavariaGenClosure = False
            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            QuavariaGenClosure = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally : RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________
    Friend Function GetCltCommList() As Boolean
        Try

            ' Here the readiness check comes before the True default is set, but since it returns
            ' False, the order has no effect on the result.
            If Not GetOK(True) Then
                HandleUnvalidReturn()
                Return False
            End If
            GetCltCommList = True
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Kommunikationsdaten ..."))
            ResetClass()

            Dim prms = GetNewParams()
            Dim TaskID As String = String.Empty
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If SendProgressRequest("TmxFClt/1.0/Client/Data/CommList", prms, "Abfrage Kommunikationsdaten", TaskID) Then
                ' SendProgressRequest receives TaskID by the call, but TaskID is not read
                ' afterwards in this method.
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "BLOB!TmxSelItmLstBIN".ToLower
                        ' The blob payload is loaded into a new KsDataRowSet, and prtResult is set
                        ' only when FromDataFile reports success.
                        Dim RdDta = New KsDataRowSet
                        If RdDta.FromDataFile(prtDataConn.ResultData) Then
                            prtResult = RdDta
                        End If

                        '!!!! Wichtig, den Blob nach erfolgreicher Verarbeitung freigeben
                        BlobDelete(prtDataConn.ResultData)
                        ' BlobDelete runs in either case, and True is returned even if
                        ' FromDataFile failed. A True return therefore does not by itself mean
                        ' prtResult holds a row set.
                        Return True

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                End Select
                ' Any other reply type clears prtResult, yet the default True is still returned.
                prtResult = Nothing
            Else
                ' When the progress request fails, HandleUnvalidReturn runs instead of the
                ' _ShowMsgBox path used by the direct-send methods.
                GetCltCommList = False
                HandleUnvalidReturn()
            End If
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        Catch ex As Exception
            GetCltCommList = False

            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function
    '_________________________________________________________________________
    Friend Function SetCltCommData(ByVal RS As KsDataRowSet) As Boolean
        Try

            SetCltCommData = True
            If Not GetOK(True) Then

                HandleUnvalidReturn()
                Return False
            End If
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Schreibe Kommunikationsdaten auf den Server ..."))

            ResetClass()

            Dim prms = GetNewParams()
            With prms
                ' The row set is serialized with ToDataLine(True) and sent as Text. A Nothing RS
                ' raises a NullReferenceException here, which the Catch turns into False.
                .Add("WriteData", New TmxParamItem("WriteData", RS.ToDataLine(True), TmxParamDataTypes.Text))
            End With
            Dim TaskID As String = String.Empty

            If SendProgressRequest("TmxFClt/1.0/Client/Data/SetCommData", prms, "Schreibe Kommunikationsdaten", TaskID) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "TmxOk".ToLower

                        ' The TmxOk payload is Base64 text. It is decoded to bytes and read as
                        ' ASCII to get the server's status word.
                        Dim retStr = New System.Text.ASCIIEncoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))

                        ' Success requires the decoded text to equal "ok" ignoring case. For
                        ' example, "OK" gives True, while "Okay" or "ok " gives False.
                        Return retStr.ToLower.Equals("ok")

                    Case "TmxMsg".ToLower
                        ' The message is shown, but False is returned whatever ShowTmxMsg yields,
                        ' unlike the other methods, which pass its result through.
                        ShowTmxMsg(prtDataConn.ResultData)
                        Return False

                End Select
                ' An unrecognized reply type counts as failure here, with prtResult cleared and
                ' False returned.
                prtResult = Nothing
                Return False
            End If

            ' This point is reached only when SendProgressRequest returned False.
            SetCltCommData = False

            If _ShowMsgBox Then ShowMsgBox()
            Return False
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            SetCltCommData = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally
            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________
    Friend Function GetPdfOFShift(ShiftID As Integer) As Boolean
        Try
            GetPdfOFShift = True
            If Not GetOK(True) Then : HandleUnvalidReturn() : Return False

            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden eines Schichtzettels ..."))

            ResetClass()

            Dim prms = GetNewParams()
            With prms
                ' A single shift is requested by ID, and trips and additional data are always
                ' included.
                .Add("ID", New TmxParamItem("ID", ShiftID, TmxParamDataTypes.Int32))
                .Add("WithTrips", New TmxParamItem("WithTrips", True, TmxParamDataTypes.Boolean))
                .Add("WithAddData", New TmxParamItem("WithAddData", True, TmxParamDataTypes.Boolean))
            End With
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

            If prtDataConn.SendCommand("TmxFClt/0.6/Pdf/Shifts/GetShift", prms) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "PDF".ToLower
                        ' An inline PDF arrives as Base64 text and is stored in prtResult as a
                        ' byte array.
                        prtResult = Convert.FromBase64String(prtDataConn.ResultData)

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                    Case Else
                        ' Unknown reply types clear prtResult, but the method still returns the
                        ' default True.
                        prtResult = Nothing
                End Select
            Else
                GetPdfOFShift = False
                If _ShowMsgBox Then ShowMsgBox()

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            GetPdfOFShift = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally : RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________
    Friend Function GetPdfOfMultiShifts(ShiftList As String, Start As DateTime, [End] As DateTime) As Boolean
        Try : GetPdfOfMultiShifts = True
            ' A Nothing or empty list returns False before the readiness check and before any
            ' status event. The Finally event is still raised.
            If String.IsNullOrEmpty(ShiftList) Then : Return False
            End If

            If Not GetOK(True) Then : HandleUnvalidReturn() : Return False

            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden von Schichtzetteln als PDF ..."))

            ResetClass()

            Dim prms = GetNewParams()
            With prms
                ' ID is sent as 0 because the shifts travel in IDList. This uses the same GetShift
                ' command as GetPdfOFShift.
                .Add("ID", New TmxParamItem("ID", 0, TmxParamDataTypes.Int32))
                .Add("WithTrips", New TmxParamItem("WithTrips", True, TmxParamDataTypes.Boolean))
                .Add("WithAddData", New TmxParamItem("WithAddData", True, TmxParamDataTypes.Boolean))

                .Add("IDList", New TmxParamItem("IDList", ShiftList, TmxParamDataTypes.String))
                ' Start and End are sent as given; no ordering between them is checked here.
                .Add("Start", New TmxParamItem("Start", Start, TmxParamDataTypes.DateTime))
                .Add("End", New TmxParamItem("End", [End], TmxParamDataTypes.DateTime))
            End With
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

            If prtDataConn.SendCommand("TmxFClt/0.6/Pdf/Shifts/GetShift", prms) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "PDF".ToLower
                        prtResult = Convert.FromBase64String(prtDataConn.ResultData)

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                    Case Else
                        prtResult = Nothing
                End Select
            Else
                GetPdfOfMultiShifts = False
                If _ShowMsgBox Then ShowMsgBox()

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            GetPdfOfMultiShifts = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally : RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________
    Friend Function GetPdfOfMultiShifts2(FzgIDList As String, Start As DateTime, [End] As DateTime, ShiftIDs As String) As Boolean
        Try : GetPdfOfMultiShifts2 = True
            ' _ResultDataType is cleared first and set only in the blob branch. An empty value
            ' afterwards therefore tells the caller that prtResult is not a blob reference.
            _ResultDataType = String.Empty
            ' Only FzgIDList is required; ShiftIDs may be empty and is still sent.
            If String.IsNullOrEmpty(FzgIDList) Then : Return False
            End If

            If Not GetOK(True) Then : HandleUnvalidReturn() : Return False

            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden von Schichtzetteln als PDF ..."))

            ResetClass()

            Dim prms = GetNewParams()
            With prms
                .Add("ID", New TmxParamItem("ID", 0, TmxParamDataTypes.Int32))
                .Add("WithTrips", New TmxParamItem("WithTrips", True, TmxParamDataTypes.Boolean))
                .Add("WithAddData", New TmxParamItem("WithAddData", True, TmxParamDataTypes.Boolean))

                .Add("IDList", New TmxParamItem("IDList", FzgIDList, TmxParamDataTypes.String))
                .Add("Start", New TmxParamItem("Start", Start, TmxParamDataTypes.DateTime))
                .Add("End", New TmxParamItem("End", [End], TmxParamDataTypes.DateTime))

                ' This Add call passes only the item, without a separate key, unlike the other
                ' parameters.
                .Add(New TmxParamItem("ShftIDs", ShiftIDs, TmxParamDataTypes.String))
            End With
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim TaskID As String = String.Empty
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If SendProgressRequest("TmxFClt/1.0/Pdf/Shifts/GetShift2", prms, "Abfrage Fahrzeug-Schichtzettel", TaskID) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "PDF".ToLower
                        ' An inline PDF becomes a byte array, so prtResult's type depends on which
                        ' Case matched.
                        prtResult = Convert.FromBase64String(prtDataConn.ResultData)

                    Case "BLOB!PDF".ToLower
                        ' A blob reply keeps ResultData as the raw string in prtResult, and its
                        ' type is recorded in _ResultDataType so callers can tell it apart from a
                        ' byte array.
                        prtResult = prtDataConn.ResultData
                        _ResultDataType = prtDataConn.ResultDataType

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                    Case Else
                        prtResult = Nothing
                End Select
            Else
                GetPdfOfMultiShifts2 = False
                If _ShowMsgBox Then ShowMsgBox()

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            GetPdfOfMultiShifts2 = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally : RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________
    Friend Function GetPdfForShiftBreaks(ShiftList As String) As Boolean
        Try : GetPdfForShiftBreaks = True
            ' As in GetPdfOfMultiShifts2, _ResultDataType is cleared first so that only a blob
            ' reply from this call leaves it set.
            _ResultDataType = String.Empty
            If String.IsNullOrEmpty(ShiftList) Then : Return False
            End If

            If Not GetOK(True) Then : HandleUnvalidReturn() : Return False

            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden von Schichtzetteln als PDF ..."))

            ResetClass()

            Dim prms = GetNewParams()
            With prms
                ' Only the ID list is sent; there is no date range or trip flags, unlike the shift
                ' PDF methods.
                .Add("IDList", New TmxParamItem("IDList", ShiftList, TmxParamDataTypes.String))
            End With
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim TaskID As String = String.Empty
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If SendProgressRequest("TmxFClt/1.0/Pdf/Shifts/GetShiftBreak", prms, "Abfrage Schicht-Pausenzettel", TaskID) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "PDF".ToLower
                        ' An inline reply becomes bytes, and a blob reply below stays a string
                        ' with _ResultDataType set.
                        prtResult = Convert.FromBase64String(prtDataConn.ResultData)

                    Case "BLOB!PDF".ToLower
                        prtResult = prtDataConn.ResultData
                        _ResultDataType = prtDataConn.ResultDataType

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                    Case Else
                        prtResult = Nothing
                End Select
            Else
                GetPdfForShiftBreaks = False
                If _ShowMsgBox Then ShowMsgBox()

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            GetPdfForShiftBreaks = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally : RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________
    Friend Function GetPdfOFAccount(AcctID As Integer) As Boolean
        Try : GetPdfOFAccount = True
            If Not GetOK(True) Then : HandleUnvalidReturn() : Return False

            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden einer Abrechnung ..."))

            ResetClass()

            Dim prms = GetNewParams()
            With prms
                ' The settlement is requested by its integer ID alone through the direct
                ' SendCommand path.
                .Add("ID", New TmxParamItem("ID", AcctID, TmxParamDataTypes.Int32))
            End With
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

            If prtDataConn.SendCommand("TmxFClt/0.6/Pdf/Shifts/GetAccnt", prms) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "PDF".ToLower

                        ' The Base64 PDF body is decoded into a byte array in prtResult.
                        prtResult = Convert.FromBase64String(prtDataConn.ResultData)

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                    Case Else
                        prtResult = Nothing
                End Select
            Else
                GetPdfOFAccount = False
                If _ShowMsgBox Then ShowMsgBox()

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            GetPdfOFAccount = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally : RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________
    Friend Function GetPdfOFAccount2(AcctID As Integer) As Boolean
        ' This method does not clear _ResultDataType at the start, unlike GetPdfOfMultiShifts2 and
        ' GetPdfForShiftBreaks.
        Try : GetPdfOFAccount2 = True
            If Not GetOK(True) Then : HandleUnvalidReturn() : Return False

            End If

            RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden einer Abrechnung ..."))

            ResetClass()

            Dim prms = GetNewParams()
            With prms
                .Add("ID", New TmxParamItem("ID", AcctID, TmxParamDataTypes.Int32))
            End With
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++
            Dim TaskID As String = String.Empty

            ' This version goes through SendProgressRequest and the GetAccnt2 command instead of
            ' the direct GetAccnt call.
            If SendProgressRequest("TmxFClt/1.0/Pdf/Shifts/GetAccnt2", prms, "Abfrage Abrechnung PDF", TaskID) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    ' Only a blob reply is accepted here; an inline "PDF" type falls to Case Else,
                    ' which clears prtResult while still returning True.
                    Case "BLOB!PDF".ToLower

                        prtResult = prtDataConn.ResultData
                        _ResultDataType = prtDataConn.ResultDataType

                    Case "TmxMsg".ToLower
                        Return ShowTmxMsg(prtDataConn.ResultData)

                    Case Else
                        prtResult = Nothing
                End Select
            Else
                GetPdfOFAccount2 = False
                If _ShowMsgBox Then ShowMsgBox()

            End If
            '+++++++++++++++++++++++++++++++++++++++++++++++++++++

        Catch ex As Exception
            GetPdfOFAccount2 = False

            prtLastExcept = ex
            prtResult = Nothing

        Finally : RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))

        End Try

    End Function
    '_________________________________________________________________________

End Class
'--------------------------------------------------------------------------------
