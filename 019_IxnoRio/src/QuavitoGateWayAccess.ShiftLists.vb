' Adds the shift requests to the gateway access class: loading a shift tree or a shift list,
' reading one shift in three views, and exporting shift data for one shift or for many drivers,
' vehicles or plates. Every method runs the same sequence: it raises a start action event, calls
' ResetClass, runs the GetOK(True) check, builds parameters from GetNewParams, sends one command
' (or one per key in the bulk export) and branches on the lower-cased ResultDataType. The data
' goes back in the shared prtResult field, and the Boolean return only reports success. Exceptions
' are stored in prtLastExcept and clear prtResult. Each Finally block raises the closing action
' event, also after an early Return.
Imports Weltenor
Imports Weltenor.Server.Clients

Partial Friend Class QuavitoGateWayAccess

  Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass
  Implements IDisposable

#Region "Public Functions"

  ''' <summary>
  ''' get shift tree data for shifts
  ''' </summary>
  ''' <param name="Month">'*'= 0, 1=> '[x.m.]'</param>
  ''' <param name="fkTaxiID">0=>ALL_TAXI, POS=> '[x.ID]'</param>
  ''' <param name="fkPersID">0=>ALL_DRIVERS, POS=> '[x.ID]'</param>
  Friend Function GetShiftTreeList3(Month As Integer, fkTaxiID As Integer, fkPersID As Integer) As Boolean

    Try

      ' The result starts as True and is cleared by a failed connection check, a failed send or an
      ' exception. The data itself is handed over in prtResult.
      GetShiftTreeList3 = True
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Schichtenliste..."))
      ' ResetClass runs before GetOK, so each request starts from the state ResetClass sets. If
      ' GetOK(True) fails, HandleUnvalidReturn is called and the method returns False without
      ' sending anything.
      Me.ResetClass()
      If Not Me.GetOK(True) Then
        Me.HandleUnvalidReturn()
        Return False
      End If

      ' All three filters go out as C_Long, so the 0 that means "all" in the parameter docs is
      ' sent as a plain number.
      Dim Params As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
      With Params
        .Add("Month", New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Common.FktHdl.QuavitoParamDataTypes.C_Long))
        .Add("fkTaxiID", New Weltenor.Common.FktHdl.QuavitoParamItem("fkTaxiID", fkTaxiID, Common.FktHdl.QuavitoParamDataTypes.C_Long))
        .Add("fkPersID", New Weltenor.Common.FktHdl.QuavitoParamItem("fkPersID", fkPersID, Common.FktHdl.QuavitoParamDataTypes.C_Long))
      End With
      Dim TaskID As String = String.Empty
      ' SendProgressRequest gets an empty TaskID. A False answer leads to the Else branch, which
      ' shows the message box only when _ShowMsgBox is set.
      If Me.SendProgressRequest("QuavitoFClt/1.0/Shifts/Lists/TreeData3", Params, "Abfrage Schichtdaten", TaskID) Then
        ' Both sides are lower-cased, so type names match regardless of case. For example, a
        ' server type of "blob!quavitoselitmlstbin" hits the first branch.
        Select Case prtDataConn.ResultDataType.ToLower
          Case "BLOB!QuavitoSelItmLstBIN".ToLower
            ' returns Blob as string
            Dim ReturnValue = New ObleZa.Common.Server.Data.KsDataRowSet
            ' If FromDataFile returns False, this branch leaves prtResult untouched and the method
            ' still returns True, so a caller should check prtResult as well.
            If ReturnValue.FromDataFile(prtDataConn.ResultData) Then
              prtResult = ReturnValue
            End If

          ' A server message takes over the return value, which becomes whatever ShowQuavitoMsg
          ' reports.
          Case "QuavitoMsg".ToLower
            ' just send message and return empty search
            GetShiftTreeList3 = Me.ShowQuavitoMsg(prtDataConn.ResultData)

          ' An unknown result type assigns nothing, and the return value stays True.
          Case Else

        End Select

      Else
        GetShiftTreeList3 = False
        If _ShowMsgBox Then Me.ShowMsgBox()
      End If

    Catch ex As Exception
      ' Any exception ends here, including one from reading the result: the return becomes False
      ' and prtResult is cleared.
      GetShiftTreeList3 = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      ' This runs on every path, so each start event raised above is paired with a closing event
      ' built with True.
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
    End Try
  End Function

  ''' <summary>
  ''' Get shift data as QuavitoSelItmLst
  ''' </summary>
  ''' <param name="Month">'*'= 0, 1=> '[x.m.]'</param>
  ''' <param name="TaxiIDs">'*'=0, else '[x;..;z]'</param>
  ''' <param name="PersIDs">'*'=0, else '[x;..;z]'</param>
  Friend Function GetShiftListData(Month As Integer, TaxiIDs As String, PersIDs As String) As Boolean

    Try

      ' Same start sequence and result handling as GetShiftTreeList3; only the parameters,
      ' endpoint and result types differ.
      GetShiftListData = True
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade Schichtenliste..."))
      Me.ResetClass()
      If Not Me.GetOK(True) Then
        Me.HandleUnvalidReturn()
        Return False
      End If

      ' Here the vehicle and person filters travel as variable-length strings, so a caller passes
      ' "0" for all or a semicolon-joined list such as "3;8;12". The collection keys stay fkTaxiID
      ' and fkPersID, while the item names are FzgIDs and PersIDs.
      Dim Params As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
      With Params
        .Add("Month", New Weltenor.Common.FktHdl.QuavitoParamItem("Month", Month, Common.FktHdl.QuavitoParamDataTypes.C_Long))
        .Add("fkTaxiID", New Weltenor.Common.FktHdl.QuavitoParamItem("FzgIDs", TaxiIDs, Common.FktHdl.QuavitoParamDataTypes.C_VarCharVariable))
        .Add("fkPersID", New Weltenor.Common.FktHdl.QuavitoParamItem("PersIDs", PersIDs, Common.FktHdl.QuavitoParamDataTypes.C_VarCharVariable))
      End With
      Dim TaskID As String = String.Empty
      ' The result types checked below are plain names, without the BLOB! prefix that
      ' GetShiftTreeList3 matches.
      If Me.SendProgressRequest("QuavitoFClt/1.0/Shifts/Lists/ShiftData", Params, "Abfrage Liste Schichtdaten", TaskID) Then
        Select Case prtDataConn.ResultDataType.ToLower
          Case "QuavitoSelItmLstBIN".ToLower
            ' Deserial turns the binary selection list into a collection. An exception it raises
            ' is caught below and makes the method return False.
            Me.prtResult = Common.DataAcc.DataExchange.TmxSelectionItemCollection.Deserial(prtDataConn.ResultData)

          ' A TLV answer is accepted but not read: prtResult becomes Nothing while the method
          ' returns True.
          Case "QuavitoSelItmLstTLV".ToLower
            prtResult = Nothing

          Case "QuavitoMsg".ToLower
            ' just send message and return empty search
            GetShiftListData = Me.ShowQuavitoMsg(prtDataConn.ResultData)

          Case Else

        End Select

      Else
        GetShiftListData = False
        If _ShowMsgBox Then Me.ShowMsgBox()
      End If

    Catch ex As Exception
      GetShiftListData = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
    End Try
  End Function

  ''' <summary>
  ''' load single shift data
  ''' </summary>
  Friend Function GetSingleShift(ShiftID As Integer, WithTrips As Boolean, WithAddData As Boolean) As Boolean

    Try
      GetSingleShift = True
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade eine Schicht ..."))
      Me.ResetClass()
      If Not Me.GetOK(True) Then
        Me.HandleUnvalidReturn()
        Return False
      End If

      Dim Params As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
      With Params
        ' ShiftID goes as C_Long and both flags as C_Boolean. The flags are passed through
        ' unchanged, unlike GetShiftExportData, which always sets both to True.
        .Add("ID", New Weltenor.Common.FktHdl.QuavitoParamItem("ID", ShiftID, Common.FktHdl.QuavitoParamDataTypes.C_Long))
        .Add("WithTrips", New Weltenor.Common.FktHdl.QuavitoParamItem("WithTrips", WithTrips, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
        .Add("WithAddData", New Weltenor.Common.FktHdl.QuavitoParamItem("WithAddData", WithAddData, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
      End With

      ' This request goes straight through prtDataConn.SendCommand on the 0.6 path instead of
      ' SendProgressRequest, so no TaskID is involved.
      If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Read", Params) Then
        Select Case prtDataConn.ResultDataType.ToLower

      'Surfboard[[Boot:QuavitoDbAccResultQuavitoTLV]]Surfboard[[Base64CodeType:HtmlSp]]
      'PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiPz4KPFNjaGljaHQ+PElEPjAwPC9JRD48 ....
      'als Base64 kodiert

          Case "QuavitoDbAccResultQuavitoTLV".ToLower
            ' ResultData is Base64 text: it is decoded to bytes, read as UTF-8, and the resulting
            ' string is given to the TmxDbAccResult constructor. Invalid Base64 raises a
            ' FormatException, which the Catch turns into a False return.
            prtResult = New Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData)))

          Case "QuavitoMsg".ToLower
            ' Return leaves the Try at once with the value from ShowQuavitoMsg; the Finally event
            ' still fires.
            Return Me.ShowQuavitoMsg(prtDataConn.ResultData)

          Case Else
            ' An unknown type clears prtResult, but the return stays True.
            prtResult = Nothing
        End Select


      Else
        GetSingleShift = False
        If _ShowMsgBox Then Me.ShowMsgBox()
      End If

    Catch ex As Exception
      GetSingleShift = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
    End Try
  End Function

  ''' <summary>
  ''' load single shift data
  ''' </summary>
  Friend Function GetSingleShiftAccntItem(ShiftID As Integer, WithTrips As Boolean, WithAddData As Boolean) As Boolean

    Try
      GetSingleShiftAccntItem = True
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade eine Schicht ..."))
      Me.ResetClass()
      If Not Me.GetOK(True) Then
        Me.HandleUnvalidReturn()
        Return False
      End If

      Dim Params As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
      With Params
        .Add("ID", New Weltenor.Common.FktHdl.QuavitoParamItem("ID", ShiftID, Common.FktHdl.QuavitoParamDataTypes.C_Long))
        .Add("WithTrips", New Weltenor.Common.FktHdl.QuavitoParamItem("WithTrips", WithTrips, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
        .Add("WithAddData", New Weltenor.Common.FktHdl.QuavitoParamItem("WithAddData", WithAddData, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
      End With

      ' Same parameters and decoding as GetSingleShift; only the command path ReadAccItm differs.
      If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/ReadAccItm", Params) Then
        Select Case prtDataConn.ResultDataType.ToLower

          'Surfboard[[Boot:QuavitoDbAccResultQuavitoTLV]]Surfboard[[Base64CodeType:HtmlSp]]
          'PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiPz4KPFNjaGljaHQ+PElEPjAwPC9JRD48 ....
          'als Base64 kodiert

          Case "QuavitoDbAccResultQuavitoTLV".ToLower
            prtResult = New Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData)))

          Case "QuavitoMsg".ToLower
            Return Me.ShowQuavitoMsg(prtDataConn.ResultData)

          Case Else
            prtResult = Nothing
        End Select


      Else
        GetSingleShiftAccntItem = False
        If _ShowMsgBox Then Me.ShowMsgBox()
      End If

    Catch ex As Exception
      GetSingleShiftAccntItem = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
    End Try
  End Function

  ''' <summary>
  ''' load single shift data
  ''' </summary>
  Friend Function GetSingleShiftInfoData(ShiftID As Integer, WithTrips As Boolean, WithAddData As Boolean) As Boolean

    Try
      GetSingleShiftInfoData = True
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade eine Schicht ..."))
      Me.ResetClass()
      If Not Me.GetOK(True) Then
        Me.HandleUnvalidReturn()
        Return False
      End If

      Dim Params As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
      With Params
        .Add("ID", New Weltenor.Common.FktHdl.QuavitoParamItem("ID", ShiftID, Common.FktHdl.QuavitoParamDataTypes.C_Long))
        .Add("WithTrips", New Weltenor.Common.FktHdl.QuavitoParamItem("WithTrips", WithTrips, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
        .Add("WithAddData", New Weltenor.Common.FktHdl.QuavitoParamItem("WithAddData", WithAddData, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
      End With

      ' Again the parameters and decoding match GetSingleShift, sent to the ShowInfoData path.
      If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Info/ShowInfoData", Params) Then
        Select Case prtDataConn.ResultDataType.ToLower

          'Surfboard[[Boot:QuavitoDbAccResultQuavitoTLV]]Surfboard[[Base64CodeType:HtmlSp]]
          'PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiPz4KPFNjaGljaHQ+PElEPjAwPC9JRD48 ....
          'als Base64 kodiert

          Case "QuavitoDbAccResultQuavitoTLV".ToLower
            prtResult = New Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData)))

          Case "QuavitoMsg".ToLower
            Return Me.ShowQuavitoMsg(prtDataConn.ResultData)

          Case Else
            prtResult = Nothing
        End Select


      Else
        GetSingleShiftInfoData = False
        If _ShowMsgBox Then Me.ShowMsgBox()
      End If

    Catch ex As Exception
      GetSingleShiftInfoData = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
    End Try
  End Function

  ''' <summary>
  ''' Loads the export of one shift as text. ExportType is passed on as C_Long, and on success
  ''' prtResult holds a String rather than a TmxDbAccResult.
  ''' </summary>
  Friend Function GetShiftExportData(ShiftID As Integer, ExportType As Integer) As Boolean

    Try
      GetShiftExportData = True
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Lade eine Schicht ..."))
      Me.ResetClass()
      If Not Me.GetOK(True) Then
        Me.HandleUnvalidReturn()
        Return False
      End If

      Dim Params As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
      With Params
        ' Items are added without a separate collection key here, and trips plus additional data
        ' are always requested.
        .Add(New Common.FktHdl.QuavitoParamItem("ID", ShiftID, Common.FktHdl.QuavitoParamDataTypes.C_Long))
        .Add(New Common.FktHdl.QuavitoParamItem("WithTrips", True, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
        .Add(New Common.FktHdl.QuavitoParamItem("WithAddData", True, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
        .Add(New Common.FktHdl.QuavitoParamItem("ExportType", ExportType, Common.FktHdl.QuavitoParamDataTypes.C_Long))
      End With

      If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Export", Params) Then
        Select Case prtDataConn.ResultDataType.ToLower

          'Surfboard[[Boot:QuavitoDbAccResultQuavitoTLV]]Surfboard[[Base64CodeType:HtmlSp]]
          'PD94bWwgdmVyc2lvbj0iMS4wIiBlbmNvZGluZz0idXRmLTgiPz4KPFNjaGljaHQ+PElEPjAwPC9JRD48 ....
          'als Base64 kodiert

          Case "QuavitoDbAccResultQuavitoTLV".ToLower
            Dim aDbAccResult As New Common.DataAcc.DataTransportClasses.Misc.TmxDbAccResult(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData)))
            ' Only a wrapped result whose DataType is exactly "TextUTF8" is unpacked to its
            ' DataStr. This comparison is case-sensitive, and any other DataType leaves prtResult
            ' untouched while the method returns True.
            If aDbAccResult.DataType = "TextUTF8" Then
              prtResult = aDbAccResult.DataStr
            End If

          Case "TextUTF8".ToLower
            ' A bare TextUTF8 answer skips the wrapper: the Base64 payload is decoded straight to
            ' a UTF-8 string.
            prtResult = New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData))

          Case "QuavitoMsg".ToLower
            Return Me.ShowQuavitoMsg(prtDataConn.ResultData)

          Case Else
            prtResult = Nothing
        End Select


      Else
        GetShiftExportData = False
        If _ShowMsgBox Then Me.ShowMsgBox()
      End If

    Catch ex As Exception
      GetShiftExportData = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
    End Try
  End Function

  ''' <summary>
  ''' Exports shifts over a date range for one kind of key, as CSV text or as a parameter set. It
  ''' sends one Export2Csv command per parsed key and joins the answers.
  ''' </summary>
  Friend Function GetShiftExportData2(DrvID As String, CarID As String, KnzID As String, Start As Date, [End] As Date, Abger As Boolean, ToEdit As Boolean, ExpMode As Integer, WithHdr As Boolean) As Boolean

    Try
      GetShiftExportData2 = True

      ' starte aktion
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Starte Schichtdatenexport ..."))
      Me.ResetClass()
      If Not Me.GetOK(True) Then
        Me.HandleUnvalidReturn()
        Return False
      End If

      ' Start < Ende
      Dim tmpDat As Date
      ' The range is normalised so Start is never after End. For example, Start on the 31st and
      ' End on the 1st of a month are swapped before sending.
      If Start > [End] Then
        tmpDat = [End]
        [End] = Start
        Start = tmpDat
      End If

      ' prüfen welcher'ss
      Dim Modus As Integer = 0
      Dim VchlkList As New Collection
      Dim KeysTemp() As String
      ' Modus picks the key kind from the first non-empty argument: DrvID gives 0, otherwise CarID
      ' gives 1, otherwise KnzID gives 2, and all three empty gives 3 with the single key "0". For
      ' example, DrvID "" and CarID "5;7" give Modus 1 and keys 5 and 7, whatever KnzID holds.
      If String.IsNullOrEmpty(DrvID) Then
        Modus += 1      ' 1
        If String.IsNullOrEmpty(CarID) Then
          Modus += 1    ' 2
          If String.IsNullOrEmpty(KnzID) Then
            Modus += 1  ' 3
            ReDim KeysTemp(0)
            KeysTemp(0) = "0"
          Else
            KeysTemp = KnzID.Split(";".ToCharArray)
          End If
        Else
          KeysTemp = CarID.Split(";".ToCharArray)
        End If
      Else
        KeysTemp = DrvID.Split(";".ToCharArray)
      End If

      Dim tmpInt As Integer = 0
      For Each itm As String In KeysTemp
        ' Tokens that are not integers are dropped silently, so "5;;x;7" still yields 5 and 7. If
        ' no token parses, the loop below sends nothing, and the result is an empty string with a
        ' True return.
        If Integer.TryParse(itm, tmpInt) Then
          VchlkList.Add(tmpInt)
        End If
      Next
      Dim datResStr As New System.Text.StringBuilder
      Dim datResObj As Weltenor.Common.FktHdl.TmxParameters = Nothing

      Dim Ctr As Integer = 0
      Dim SError As Boolean = False

      ' tmpInt is reused as the loop variable and takes each key in the order it was parsed. Ctr
      ' feeds the progress text, for example "Datenexportabfrage 2 von 3".
      For Each tmpInt In VchlkList

        ' event
        Ctr += 1
        RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg("Datenexportabfrage " & Ctr.ToString & " von " & VchlkList.Count.ToString))

        ' command abfrage
        Dim Params As Weltenor.Common.FktHdl.TmxParameters = Me.GetNewParams
        With Params

          ' Exactly one of the three IDs carries the key and the other two are 0; Modus 3 sends
          ' all three as 0.
          Select Case Modus
            Case 0  ' drv
              .Add(New Common.FktHdl.QuavitoParamItem("@DrvID", tmpInt, Common.FktHdl.QuavitoParamDataTypes.C_Long))
              .Add(New Common.FktHdl.QuavitoParamItem("@CarID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
              .Add(New Common.FktHdl.QuavitoParamItem("@KnzID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
            Case 1  ' taxi
              .Add(New Common.FktHdl.QuavitoParamItem("@DrvID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
              .Add(New Common.FktHdl.QuavitoParamItem("@CarID", tmpInt, Common.FktHdl.QuavitoParamDataTypes.C_Long))
              .Add(New Common.FktHdl.QuavitoParamItem("@KnzID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
            Case 2  ' knz
              .Add(New Common.FktHdl.QuavitoParamItem("@DrvID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
              .Add(New Common.FktHdl.QuavitoParamItem("@CarID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
              .Add(New Common.FktHdl.QuavitoParamItem("@KnzID", tmpInt, Common.FktHdl.QuavitoParamDataTypes.C_Long))
            Case 3
              .Add(New Common.FktHdl.QuavitoParamItem("@DrvID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
              .Add(New Common.FktHdl.QuavitoParamItem("@CarID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
              .Add(New Common.FktHdl.QuavitoParamItem("@KnzID", 0, Common.FktHdl.QuavitoParamDataTypes.C_Long))
          End Select

          ' The date range and flags are the same for every key; only the key parameter changes
          ' between requests.
          .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("@Start", Start, Common.FktHdl.QuavitoParamDataTypes.C_Date))
          .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("@Ende", [End], Common.FktHdl.QuavitoParamDataTypes.C_Date))
          .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("@Abger", Abger, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
          .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("@ToEdit", ToEdit, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
          .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("ExpMode", ExpMode, Common.FktHdl.QuavitoParamDataTypes.C_Long))
          .Add(New Weltenor.Common.FktHdl.QuavitoParamItem("WithHeaders", WithHdr, Common.FktHdl.QuavitoParamDataTypes.C_Boolean))
        End With

        ' command senden, resultat holen
        If prtDataConn.SendCommand("QuavitoFClt/0.6/Shifts/Shift/Export2Csv", Params) Then
          Select Case prtDataConn.ResultDataType.ToLower

            ' Answers are appended in request order with no separator added, so line breaks
            ' between chunks come only from the data itself. The bytes are decoded as UTF-8 text.
            Case "Dex2RowSet".ToLower
              ' ergebnis aufnehmen bei csv teilen,
              datResStr.Append(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData)))

            Case "CSVdataTC".ToLower
              ' ergebnis aufnehmen bei csv teilen,
              datResStr.Append(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData)))

            ' A parameter-set answer discards the string builder, so the final result becomes
            ' datResObj. Each further answer of this type replaces it, so only the last one is
            ' kept. A failing FromString raises an exception that ends the whole export with
            ' False.
            Case Common.FktHdl.TmxParameters.TmxDexDataTypeS.ToLower
              ' ergebnis aufnehmen,
              datResStr = Nothing
              datResObj = New Common.FktHdl.TmxParameters()
              If Not datResObj.FromString(New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(prtDataConn.ResultData))) Then
                Throw New ApplicationException("Fehler bei der Datenkonvertierung")
              End If

            ' A server message stops the export at the current key, and the data collected so far
            ' is not handed to prtResult.
            Case "QuavitoMsg".ToLower
              ' abbruch des exports,
              Return Me.ShowQuavitoMsg(prtDataConn.ResultData)

            Case Else
              prtResult = Nothing


          End Select


        Else
          ' abbruch des exports
          SError = True
          ' The first failed send ends the loop: later keys are not requested and the collected
          ' text is not returned.
          Exit For

        End If

      Next

      If SError Then
        GetShiftExportData2 = False
        If _ShowMsgBox Then Me.ShowMsgBox()
      Else

        ' datResStr is Nothing only after a parameter-set answer, and that decides whether
        ' prtResult gets a String or a TmxParameters.
        If datResStr IsNot Nothing Then
          ' rückgabe ergeber
          prtResult = datResStr.ToString
        Else
          ' rückgabe ergebnis
          prtResult = datResObj
        End If

      End If


    Catch ex As Exception
      GetShiftExportData2 = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New QuavitoGatewayAccessActionEventArg(True))
    End Try
  End Function

#End Region

End Class
