' Requests shift exports, verification data and booking add-on data from the gateway server, and
' sets or releases user locks on shifts, with one server command per method. Every method runs the
' same sequence: it reports progress through RaiseEvent_Action, calls ResetClass, checks
' GetOK(True), builds a fresh parameter set from GetNewParams, sends it and then branches on the
' lowercased ResultDataType of prtDataConn. The payload, decoded or raw, lands in the shared
' prtResult field, and the export methods also record its type in _ResultDataType. A caught
' exception is kept in prtLastExcept and clears prtResult. The Boolean return mainly reports
' whether the request went through, so a True return can still come with prtResult set to Nothing
' when the result type is not recognised.
Imports System.Text
Imports Weltenor.Common.CoreApp
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataBaseAccess
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.TicketTools
Imports Weltenor.Common.QuavitoGuiHlp
Imports Weltenor.Common.QuavitoGuiHlp.PrgrssCtrl
Imports Weltenor.Server.Clients

Partial Friend Class QuavitoGateWayAccess
    Inherits QuavitoGatewayAccessBaseClass
    Implements IDisposable

#Region "Shifts"

    ''' <summary>
    ''' Builds and sends the shift CSV export request. Apart from a QuavitoMsg answer, the result is
    ''' True whenever the progress request succeeds, even when the server answers with an
    ''' unrecognised type and prtResult ends up Nothing. It is False only if GetOK fails, the
    ''' request fails or an exception is caught.
    ''' </summary>
    Friend Function GetShiftExportData3(DrvID As String,
                                        CarID As String,
                                        KnzID As String,
                                        Start As Date,
                                        [End] As Date,
                                        Abger As Boolean,
                                        ToEdit As Boolean,
                                        ExpMode As Integer,
                                        WithHdr As Boolean,
                                        CiNbr As Integer,
                                        CiNbrD As Integer,
                                        SepChar As String,
                                        ShiftIDs As String,
                                        KurzePausen As Boolean) As Boolean
        Try
            Dim iCnt As Integer
            Dim ResultColl As Collection  'Result-Collection
            Dim TaskID As String
            Dim CmdName As String
            Dim TmpParams As QuavitoParameters
            Dim shiftE As QuavitoParameters
            Dim cseg As System.Text.StringBuilder

            Dim sitemp As String
            Dim TmpDt As Date

            Dim DatItems As String
            Dim isComplete As Boolean

            Dim DataMode As Integer

            ' The result starts as True and is only lowered on the failure paths, so any branch
            ' that does not assign it again reports success.
            GetShiftExportData3 = True
            RaiseEvent_Action(Me, "Starte Schichtdatenexport ...")

            ' ResetClass runs before the GetOK guard, so the early return below also leaves the
            ' object in the state ResetClass sets up.
            ResetClass()

            ' A failed GetOK(True) leaves through Return False, and the Finally block still raises
            ' the closing action event.
            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If


            ' Reversed ranges are accepted and normalised. Start 31.03 and End 01.03 are sent as
            ' @Start 01.03 and @Ende 31.03, so the server always receives Start <= End.
            If Start > [End] Then
                'Swap
                TmpDt = [End]
                [End] = Start
                Start = TmpDt
            End If

            DataMode = 0

            ResultColl = New Collection()

            DatItems = String.Empty

            ' Picks the first filled identifier: DrvID gives DataMode 0, otherwise CarID gives 1,
            ' otherwise KnzID gives 2, and with all three empty the mode is 3 and DataItems is
            ' "0". For example, DrvID "", CarID "17" and KnzID "AB" send DataMode 1 with DataItems
            ' "17"; KnzID is ignored whenever CarID is set.
            If String.IsNullOrEmpty(DrvID) Then
                DataMode = 1
                If String.IsNullOrEmpty(CarID) Then
                    DataMode = 2            'Fahrzeugexport
                    If String.IsNullOrEmpty(KnzID) Then
                        'Alle Fahrzeuge !!
                        DataMode = 3
                        DatItems = "0"
                    Else
                        DatItems = KnzID
                    End If
                Else
                    DatItems = CarID
                End If
            Else
                DatItems = DrvID
            End If
            cseg = New System.Text.StringBuilder
            shiftE = Nothing
            iCnt = 0
            isComplete = False

            'Parameterabfrage
            '####################################################################################

            iCnt = iCnt + 1
            RaiseEvent_Action(Me, "Datenexportabfrage")

            ' Thirteen items are sent. The three identifier arguments reach the server only
            ' through DataMode and DataItems, and the other arguments pass through as given, with
            ' the dates possibly swapped.
            TmpParams = Me.GetNewParams()
            With TmpParams
                .Add(New QuavitoParamItem("DataMode", DataMode, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                .Add(New QuavitoParamItem("DataItems", DatItems, QuavitoParamDataTypes.QUAVITO_PRPMD_ARR32))
                .Add(New QuavitoParamItem("@Start", Start, QuavitoParamDataTypes.QUAVITO_PRPMD_DATL64))
                .Add(New QuavitoParamItem("@Ende", [End], QuavitoParamDataTypes.QUAVITO_PRPMD_DATL64))
                .Add(New QuavitoParamItem("@Abger", Abger, QuavitoParamDataTypes.QUAVITO_PRPMD_BOOL1))
                .Add(New QuavitoParamItem("@ToEdit", ToEdit, QuavitoParamDataTypes.QUAVITO_PRPMD_BOOL1))
                .Add(New QuavitoParamItem("ExpMode", ExpMode, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                .Add(New QuavitoParamItem("WithHeaders", WithHdr, QuavitoParamDataTypes.QUAVITO_PRPMD_BOOL1))
                .Add(New QuavitoParamItem("CI", CiNbr, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                .Add(New QuavitoParamItem("CID", CiNbrD, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                .Add(New QuavitoParamItem("Sep", SepChar, QuavitoParamDataTypes.QUAVITO_PRPMD_CHR))
                .Add(New QuavitoParamItem("ShftIDs", ShiftIDs, QuavitoParamDataTypes.QUAVITO_PRPMD_ARR32))
                .Add(New QuavitoParamItem("KurzePause", KurzePausen, QuavitoParamDataTypes.QUAVITO_PRPMD_BOOL1))
            End With


            ' TaskID starts empty, so PrgrssDeleteTask below is called only if SendProgressRequest
            ' put a task ID into it.
            TaskID = String.Empty
            CmdName = "QuavitoFClt/0.6/Shifts/Shift/Export2Csv2"
            ' ExpMode 10 always uses ExportTCv2. ExpMode 4 switches to Export2Csv3 only when
            ' _WorkYear is above 2014, so ExpMode 4 with _WorkYear 2014 still uses Export2Csv2, as
            ' does every other mode.
            If ExpMode = 4 And _WorkYear > 2014 Then
                CmdName = "QuavitoFClt/0.6/Shifts/Shift/Export2Csv3"
            ElseIf ExpMode = 10 Then
                CmdName = "QuavitoFClt/1.0/Shifts/Shift/ExportTCv2"
            End If

            If SendProgressRequest(CmdName, TmpParams, "Abfrage CSV-Export", TaskID) Then
                '!!ResultData ist Base64-encoded!!
                sitemp = prtDataConn.ResultDataType
                ' Both sides of each comparison are lowercased, which makes the match
                ' case-insensitive. The four BLOB types are handled identically: the payload is
                ' stored unchanged in prtResult and its type in _ResultDataType, so the format
                ' stays readable after the call.
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "BLOB!Dex2RowSet".ToLower
                        'Bei MiniDX als Base64 enkodierte XML-Daten (Kompatibilitaet zu Weltenor-Monats-Export)
                        prtResult = prtDataConn.ResultData
                        _ResultDataType = prtDataConn.ResultDataType

                    Case "BLOB!CSVdataTC".ToLower
                        'MiniTC
                        prtResult = prtDataConn.ResultData
                        _ResultDataType = prtDataConn.ResultDataType

                    Case "BLOB!CSVdataQuavito".ToLower
                        'Alter TicketCalc - Monatsexport
                        prtResult = prtDataConn.ResultData
                        _ResultDataType = prtDataConn.ResultDataType

                    Case "BLOB!CSVdataQuavito2Ext".ToLower
                        'Alter TicketCalc - Monatsexport (2-teilig - Männer auf Frauen)
                        prtResult = prtDataConn.ResultData
                        _ResultDataType = prtDataConn.ResultDataType

                    ' The function returns whatever ShowQuavitoMsg returns. Exit Function skips
                    ' the progress-task handling and the failure branch below, but the Finally
                    ' block still runs.
                    Case "QuavitoMsg".ToLower
                        GetShiftExportData3 = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function

                    Case Else
                        ' An unknown result type clears prtResult and does not set _ResultDataType
                        ' here, yet the function still returns True.
                        prtResult = Nothing
                End Select
                ' The progress task is removed only on this path. A failed request or a QuavitoMsg
                ' answer skips this step.
                If Not String.IsNullOrEmpty(TaskID) Then
                    'Remove TaskItem
                    PrgrssDeleteTask(TaskID)
                End If
            Else
                ' isComplete is set only when the request fails, so the block below turns a failed
                ' request into False and shows the message box if _ShowMsgBox is set.
                isComplete = True
            End If

            If isComplete Then
                GetShiftExportData3 = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            ' Exceptions are not rethrown. The caller sees False and finds the exception in
            ' prtLastExcept.
            GetShiftExportData3 = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            ' Runs on every exit, including the Return False after GetOK and the Exit Function in
            ' the QuavitoMsg case, and closes the action started at the top.
            RaiseEvent_Action(Me, True)
        End Try
    End Function

    ''' <summary>
    ''' Requests the cash-register export for a month and booking date. It follows the same send,
    ''' dispatch and cleanup steps as GetShiftExportData3, but only the BLOB!KassenExport type
    ''' produces a result.
    ''' </summary>
    Friend Function GetShiftExportKasse1(Monat As Integer, BuchDat As Date, ExpModus As Integer, MitKorrekturen As Boolean) As Boolean
        Try
            Dim iCnt As Integer
            Dim TaskID As String
            Dim CmdName As String
            Dim TmpParams As QuavitoParameters
            Dim shiftE As QuavitoParameters
            Dim cseg As System.Text.StringBuilder

            Dim sitemp As String

            Dim isComplete As Boolean

            GetShiftExportKasse1 = True
            RaiseEvent_Action(Me, "Starte Kassendatenexport ...")

            ResetClass()

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If


            cseg = New System.Text.StringBuilder
            shiftE = Nothing
            iCnt = 0
            isComplete = False

            'Parameterabfrage
            '####################################################################################

            iCnt = iCnt + 1
            RaiseEvent_Action(Me, "Datenexportabfrage")

            TmpParams = Me.GetNewParams()
            ' QuavitoRegHdlKasse fills TmpParams before the month items are added. If it reports
            ' False, the function returns False without sending anything and without a message
            ' box, though the Finally block still raises the closing event.
            Dim RegHdlKasse As New QuavitoRegHdlKasse
            If Not RegHdlKasse.SetzeParameter(TmpParams) Then
                Return False
            End If


            With TmpParams
                .Add(New QuavitoParamItem("Monat", Monat, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                ' .Date drops the time of day, so a BuchDat of 15.04 14:30 is sent as 15.04 00:00.
                .Add(New QuavitoParamItem("BuchDat", BuchDat.Date, QuavitoParamDataTypes.QUAVITO_PRPMD_DATL64))
                ' MitKorr is the only item built without an explicit QuavitoParamDataTypes value,
                ' so its type is chosen by the QuavitoParamItem constructor that takes just a name
                ' and a Boolean.
                .Add(New QuavitoParamItem("MitKorr", MitKorrekturen))
            End With


            TaskID = String.Empty
            ' A single fixed command is used for the cash export, with no mode-dependent switch as
            ' in GetShiftExportData3.
            CmdName = "QuavitoFClt/1.0/Shifts/Shift/ExportLexWv1"
            If SendProgressRequest(CmdName, TmpParams, "Abfrage Kassen-Export", TaskID) Then
                '!!ResultData ist Base64-encoded!!
                sitemp = prtDataConn.ResultDataType
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "BLOB!KassenExport".ToLower
                        ' The payload is stored undecoded in prtResult, and its type in
                        ' _ResultDataType.
                        prtResult = prtDataConn.ResultData
                        _ResultDataType = prtDataConn.ResultDataType

                    Case "QuavitoMsg".ToLower
                        ' As in GetShiftExportData3, leaving here skips PrgrssDeleteTask and the
                        ' failure branch, but the Finally block still runs.
                        GetShiftExportKasse1 = ShowQuavitoMsg(prtDataConn.ResultData)
                        Exit Function

                    Case Else
                        prtResult = Nothing
                End Select
                If Not String.IsNullOrEmpty(TaskID) Then
                    'Remove TaskItem
                    PrgrssDeleteTask(TaskID)
                End If
            Else
                isComplete = True
            End If

            ' Only a failed SendProgressRequest reaches this point. It returns False and shows the
            ' message box when _ShowMsgBox is set.
            If isComplete Then
                GetShiftExportKasse1 = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            GetShiftExportKasse1 = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, True)
        End Try
    End Function

    ''' <summary>
    ''' Fetches verification data for the given shift IDs with a plain SendCommand, so no progress
    ''' task is involved.
    ''' </summary>
    Friend Function GetShiftVerifyData(ShiftIDs As String) As Boolean
        Try
            Dim TmpParams As QuavitoParameters

            GetShiftVerifyData = True
            RaiseEvent_Action(Me, "Lade Schichtdaten ...")

            ResetClass()

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            TmpParams = Me.GetNewParams()

            With TmpParams
                ' ShiftIDs goes out as one NTS string parameter and is not parsed or split here.
                .Add(New QuavitoParamItem("ShiftIDs", ShiftIDs, QuavitoParamDataTypes.QUAVITO_PRPMD_NTS))
            End With

            If prtDataConn.SendCommand("quavitoFClt/0.6/Shifts/Shift/VerifyExp", TmpParams) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "ShiftVerifyDataInsika".ToLower
                        ' The Base64 payload is decoded to bytes and read as ASCII. ASCIIEncoding
                        ' turns any byte above 127 into '?', so prtResult holds 7-bit text only. A
                        ' malformed Base64 string throws and ends in the Catch block with False.
                        prtResult = New System.Text.ASCIIEncoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData))

                    Case "QuavitoMsg".ToLower
                        GetShiftVerifyData = ShowQuavitoMsg(prtDataConn.ResultData)

                        Exit Function

                    Case Else
                        prtResult = Nothing
                End Select

            Else
                ' A failed SendCommand returns False. A successful send with an unknown type still
                ' returns True, with prtResult set to Nothing.
                GetShiftVerifyData = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            GetShiftVerifyData = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, True)
        End Try
    End Function

    ''' <summary>
    ''' Works like GetShiftVerifyData but selects shifts by vehicle IDs and a date range. Unlike
    ''' GetShiftExportData3, the range is sent as given, without swapping Start and Ende.
    ''' </summary>
    Friend Function GetShiftVerifyData2(FzgIDs As String, Start As Date, Ende As Date) As Boolean
        Try
            Dim TmpParams As QuavitoParameters

            GetShiftVerifyData2 = True
            RaiseEvent_Action(Me, "Lade Schichtdaten ...")

            ResetClass()

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            TmpParams = Me.GetNewParams()

            With TmpParams
                .Add(New QuavitoParamItem("FzgIDs", FzgIDs, QuavitoParamDataTypes.QUAVITO_PRPMD_NTS))
                .Add(New QuavitoParamItem("Start", Start, QuavitoParamDataTypes.QUAVITO_PRPMD_DATL64))
                .Add(New QuavitoParamItem("Ende", Ende, QuavitoParamDataTypes.QUAVITO_PRPMD_DATL64))
            End With

            If prtDataConn.SendCommand("quavitoFClt/0.6/Shifts/Shift/VerifyExp2", TmpParams) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "ShiftVerifyDataInsika".ToLower
                        ' Decoded exactly as in GetShiftVerifyData, so prtResult holds a String on
                        ' this path in both methods.
                        prtResult = New System.Text.ASCIIEncoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData))

                    Case "QuavitoMsg".ToLower
                        GetShiftVerifyData2 = ShowQuavitoMsg(prtDataConn.ResultData)

                        Exit Function

                    Case Else
                        prtResult = Nothing
                End Select

            Else
                GetShiftVerifyData2 = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            GetShiftVerifyData2 = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, True)
        End Try
    End Function

    ''' <summary>
    ''' Takes the same inputs as GetShiftVerifyData2 but sends them through SendProgressRequest, and
    ''' it accepts the verification data in two result formats.
    ''' </summary>
    Friend Function GetShiftVerifyData3(FzgIDs As String, Start As Date, Ende As Date) As Boolean
        Try
            Dim TmpParams As QuavitoParameters

            Dim TaskID As String

            GetShiftVerifyData3 = True
            RaiseEvent_Action(Me, "Lade Schichtdaten ...")

            ResetClass()

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            TmpParams = Me.GetNewParams()

            With TmpParams
                .Add(New QuavitoParamItem("FzgIDs", FzgIDs, QuavitoParamDataTypes.QUAVITO_PRPMD_NTS))
                .Add(New QuavitoParamItem("Start", Start, QuavitoParamDataTypes.QUAVITO_PRPMD_DATL64))
                .Add(New QuavitoParamItem("Ende", Ende, QuavitoParamDataTypes.QUAVITO_PRPMD_DATL64))
            End With

            TaskID = String.Empty

            If SendProgressRequest("quavitoFClt/1.0/Shifts/Shift/VerifyExp3", TmpParams, "Abfrage INSIKA-Export", TaskID) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    ' The plain type is decoded inline as Base64 ASCII text. The BLOB variant is
                    ' handed to GetTextFile, so prtResult then holds whatever GetTextFile returns.
                    Case "ShiftVerifyDataInsika".ToLower
                        prtResult = New System.Text.ASCIIEncoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData))

                    Case "BLOB!ShiftVerifyDataInsika".ToLower
                        prtResult = GetTextFile(prtDataConn.ResultData)

                    Case "QuavitoMsg".ToLower
                        GetShiftVerifyData3 = ShowQuavitoMsg(prtDataConn.ResultData)

                        Exit Function

                    Case Else
                        prtResult = Nothing
                End Select

            Else
                ' Only a failed progress request lands here. Both recognised formats and the
                ' unknown-type case return True.
                GetShiftVerifyData3 = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            GetShiftVerifyData3 = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, True)
        End Try
    End Function

    ''' <summary>
    ''' Sends AddDataColl serialized as Base64 together with ShiftRowHash and ShiftDataTime. Once
    ''' SendCommand succeeds, True is returned for every result type except QuavitoMsg.
    ''' </summary>
    Friend Function HandleAddData(AddDataColl As QuavitoShiftAddBookItemCol, ShiftRowHash As String, ShiftDataTime As Date) As Boolean
        ' MyCloneStrB64 is called inside the Try, so an exception there, including a call on a
        ' Nothing collection, ends in False with prtLastExcept set.
        Try
            Dim TmpParams As QuavitoParameters

            HandleAddData = True
            RaiseEvent_Action(Me, "Schreibe Buchungszusatzdaten ...")

            ResetClass()

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            TmpParams = Me.GetNewParams()

            With TmpParams
                ' WriteData and DataType are added under explicit keys, while the shift hash and
                ' time are added without keys. DataType is always 0 in this call.
                .Add("WriteData", New QuavitoParamItem("WriteData", AddDataColl.MyCloneStrB64(), QuavitoParamDataTypes.QUAVITO_PRPMD_BLOBTLV))
                .Add("DataType", New QuavitoParamItem("DataType", 0, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                .Add(New QuavitoParamItem("ShiftRowHash", ShiftRowHash, QuavitoParamDataTypes.QUAVITO_PRPMD_NTS))
                .Add(New QuavitoParamItem("ShiftDataTime", ShiftDataTime, QuavitoParamDataTypes.QUAVITO_PRPMD_DATL64))
            End With

            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/AddData/Handle", TmpParams) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        ' GetDbResQuavitoTlv converts the TLV payload, while the
                        ' QuavitoShiftItemBIN answer sets prtResult to Nothing.
                        prtResult = GetDbResQuavitoTlv(prtDataConn.ResultData)

                    Case "QuavitoMsg".ToLower
                        ' A Return inside the Try still runs the Finally block, so the closing
                        ' action event fires after ShowQuavitoMsg.
                        Return ShowQuavitoMsg(prtDataConn.ResultData)

                    Case "QuavitoShiftItemBIN".ToLower
                        prtResult = Nothing
                End Select

                HandleAddData = True

            Else
                ' A failed SendCommand is the only non-exception path that returns False after the
                ' GetOK check.
                HandleAddData = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            HandleAddData = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, True)
        End Try
    End Function


    ''' <summary>
    ''' Only the BIN result is deserialized into a QuavitoShiftAddBookItemCol. The TLV type yields
    ''' Nothing, and any other type leaves prtResult untouched while the function still returns
    ''' True.
    ''' </summary>
    Friend Function ReadAddDataOfParent(ParentID As Integer, IsShiftData As Boolean, VatIDx As Integer, WithStorno As Boolean) As Boolean
        Try
            Dim TmpParams As QuavitoParameters

            ReadAddDataOfParent = True
            RaiseEvent_Action(Me, "Lese Buchungs - Zusatzdaten ...")

            ResetClass()

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            TmpParams = Me.GetNewParams()

            With TmpParams
                ' All four items are keyed by their own names, and IsShiftData travels under the
                ' name ReadShiftAddData.
                .Add("ParentID", New QuavitoParamItem("ParentID", ParentID, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                .Add("ReadShiftAddData", New QuavitoParamItem("ReadShiftAddData", IsShiftData, QuavitoParamDataTypes.QUAVITO_PRPMD_BOOL1))
                .Add("VatIDx", New QuavitoParamItem("VatIDx", VatIDx, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                .Add("WithStorno", New QuavitoParamItem("WithStorno", WithStorno, QuavitoParamDataTypes.QUAVITO_PRPMD_BOOL1))
            End With

            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Lists/AddData", TmpParams) Then
                Select Case prtDataConn.ResultDataType.ToLower

                    Case "QuavitoAddBookItemCollectionBIN".ToLower
                        ' Deserial receives the raw ResultData string. Any exception inside it is
                        ' caught below and turns the result into False.
                        prtResult = QuavitoShiftAddBookItemCol.Deserial(prtDataConn.ResultData)

                    Case "QuavitoMsg".ToLower
                        ReadAddDataOfParent = ShowQuavitoMsg(prtDataConn.ResultData)

                        Exit Function

                    Case "QuavitoAddBookItemCollectionTLV".ToLower
                        prtResult = Nothing

                End Select
            Else
                ' A failed SendCommand returns False and shows the message box when _ShowMsgBox is
                ' set.
                ReadAddDataOfParent = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            ReadAddDataOfParent = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, True)
        End Try
    End Function

    ''' <summary>
    ''' The TLV result is Base64-encoded UTF-8 text parsed into a QuavitoDbAccResult. A QuavitoMsg
    ''' result returns the value of ShowQuavitoMsg directly.
    ''' </summary>
    Friend Function LockShift(RowID As Integer) As Boolean
        Try
            Dim TmpParams As QuavitoParameters

            LockShift = True
            RaiseEvent_Action(Me, "Setze Benutzersperre einer Schicht ...")

            ResetClass()

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            TmpParams = Me.GetNewParams()

            With TmpParams
                ' The shift is identified only by its integer row ID.
                .Add(New QuavitoParamItem("ID", RowID, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
            End With

            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Lock", TmpParams) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        ' The payload goes from Base64 to bytes, then to a UTF-8 string, then to a
                        ' QuavitoDbAccResult. A malformed Base64 string throws FormatException,
                        ' which is caught below, so the call returns False with prtLastExcept set.
                        prtResult = New QuavitoDbAccResult(New UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))

                    Case "QuavitoMsg".ToLower
                        Return ShowQuavitoMsg(prtDataConn.ResultData)

                    Case Else
                        prtResult = Nothing
                End Select

            Else
                ' Any result type reached after a successful send returns True, so only this
                ' branch and the Catch block report failure.
                LockShift = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            LockShift = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            RaiseEvent_Action(Me, True)
        End Try
    End Function

    ''' <summary>
    ''' Sends the Unlock command for the same row ID that LockShift uses, together with SetData and
    ''' RowHash, and parses the answer exactly as LockShift does.
    ''' </summary>
    Friend Function UnlockShift(RowId As Integer, SetData As Boolean, RowHash As String) As Boolean
        Try
            Dim TmpParams As QuavitoParameters

            UnlockShift = True
            RaiseEvent_Action(Me, "Hebe Benutzersperre einer Schicht auf ...")

            ResetClass()

            If Not GetOK(True) Then
                Call HandleUnvalidReturn()
                Return False
            End If

            TmpParams = Me.GetNewParams()

            With TmpParams
                .Add(New QuavitoParamItem("ID", RowId, QuavitoParamDataTypes.QUAVITO_PRPMD_LNG32))
                .Add(New QuavitoParamItem("SetData", SetData, QuavitoParamDataTypes.QUAVITO_PRPMD_BOOL1))
                ' RowHash is sent as an NTS string exactly as given. A Nothing or empty hash is
                ' not checked here.
                .Add(New QuavitoParamItem("RowHash", RowHash, QuavitoParamDataTypes.QUAVITO_PRPMD_NTS))
            End With

            If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Unlock", TmpParams) Then
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "QuavitoDbAccResultQuavitoTLV".ToLower
                        ' With the same decoding as LockShift, a QuavitoDbAccResult is the only
                        ' non-Nothing value prtResult can hold after this call.
                        prtResult = New QuavitoDbAccResult(New UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))

                    Case "QuavitoMsg".ToLower
                        Return ShowQuavitoMsg(prtDataConn.ResultData)

                    Case Else
                        prtResult = Nothing
                End Select

            Else
                UnlockShift = False
                If _ShowMsgBox Then
                    ShowMsgBox()
                End If
            End If

        Catch ex As Exception
            UnlockShift = False
            prtLastExcept = ex
            prtResult = Nothing
        Finally
            ' Runs after every exit, including the early Return False and the QuavitoMsg Return,
            ' so each call ends with the closing action event.
            RaiseEvent_Action(Me, True)
        End Try
    End Function

#End Region

End Class
