' Loads reports and lists from a gateway server for the access class. Each request method checks
' the connection with GetOK and raises a progress action event. It then calls ResetClass and
' builds a parameter set that starts with the work year, client, computer and program values,
' before sending it to a server path. The reply's result type decides whether prtResult gets
' decoded PDF bytes, a blob reference, a deserialized list or a loaded row set, or whether a
' server message is shown instead. Exceptions land in prtLastExcept. Shared helpers turn server
' messages into hint boxes and react to gateway status codes by raising the disconnect event.
#Region "Imports"

Imports Weltenor.Common                                         ' Schnittstelleneinheiten
Imports Weltenor.Common.FktHdl                                  ' TmxParameters und so.
Imports Weltenor.Common.Tools.Misc                              ' Verschiedene Tools
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc       ' Transportklassen

Imports Weltenor.Server.Clients                                 ' Client und erweitere Definitionen

Imports TmxGlobalDTC                                           ' Globale Datentypen 2013

Imports ObleZa.Common.Server.Data                             ' Neue Datenklassen ab 2013-04
#End Region

Partial Friend Class QuavitoGateWayAccess
  Inherits TmxGatewayAccessBaseClass
  Implements IDisposable

#Region "Pdf-Auswertungen (MIS-Statistik)"
  ''' <summary>Pdf-Daten für eine Schichtumsatz-Übersicht laden</summary>
  ''' <param name="Month">Monatsdatum</param>
  ''' <param name="PersonalData">"Persönlichkeitsdaten"</param>
  ''' <returns>Boolean - Fehler-Info</returns>
  Friend Function GetPdfOFPersonalSingle2(ByVal Month As Integer, ByVal PersonalData As String) As Boolean
    Try
      ' The result is set to True first, so a run that reaches no failure branch returns success;
      ' the branches below only lower it to False or return early.
      GetPdfOFPersonalSingle2 = True
      ' When the gate fails, HandleUnvalidReturn shows any pending gateway message and may raise
      ' the disconnect event before False is returned; the Finally block still runs on this early
      ' return.
      If GetOK(True) = False Then
        ' Fehlermeldung muss sein !
        HandleUnvalidReturn()
        Return False
      End If
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden der Personal-Einzelumsätze ..."))

      ResetClass()
      ' GetNewParams() pre-fills WorkYear, ClientID, WorkComp and WorkProg; the Adds below append
      ' the report-specific values after them.
      Dim Prms As Weltenor.Common.FktHdl.TmxParameters = GetNewParams()
      ' Die min. Values hinzufügen
      With Prms
        .Add(New TmxParamItem("Month", Month, TmxParamDataTypes.Integer32))
        .Add(New TmxParamItem("Personal", PersonalData, TmxParamDataTypes.AnyStr))
      End With

      ' An den Server senden
      Dim TaskID As String = String.Empty
      ' SendProgressRequest is given a label and the TaskID variable; on success the reply's type
      ' and data are read from prtDataConn.
      If SendProgressRequest("TmxFClt/1.0/Pdf/Report/PersonalSingle2", Prms, "Abfrage Personal-Schichtumsätze", TaskID) Then
        ' Both sides are lowered, so the result type matches regardless of case; "pdf" and "PDF"
        ' both hit the first branch.
        Select Case prtDataConn.ResultDataType.ToLower
          Case "PDF".ToLower    ' Direkt ein PDF-Dokument
            ' A plain "PDF" reply carries Base64 text, so prtResult becomes the decoded byte
            ' array; malformed Base64 throws and ends in the Catch with False.
            prtResult = Convert.FromBase64String(prtDataConn.ResultData)
          Case "BLOB!PDF".ToLower
            ' For "BLOB!PDF" the result data string itself is stored, and _ResultDataType records
            ' the reply type alongside it.
            prtResult = prtDataConn.ResultData
            _ResultDataType = prtDataConn.ResultDataType ' "PDF"
          Case "TmxMsg".ToLower
            ' A server message is shown as a hint, and the FunctionReturn carried by that message
            ' becomes this method's return value, so a message can report success or failure.
            Return ShowTmxMsg(prtDataConn.ResultData)
          Case Else
            ' An unlisted result type leaves prtResult Nothing while the function still returns
            ' True.
            prtResult = Nothing
        End Select
      Else
        ' A failed send returns False and shows the base message box only when _ShowMsgBox is set.
        GetPdfOFPersonalSingle2 = False
        If _ShowMsgBox Then MyBase.ShowMsgBox()
      End If
    Catch ex As Exception
      ' Any exception is kept in prtLastExcept and clears prtResult.
      GetPdfOFPersonalSingle2 = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      ' Raised on every exit path, including the early returns above, with an action argument
      ' built from True.
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
    End Try
  End Function

  ''' <summary>Pdf-Daten für einen Personal Arbeitszeitnachweis laden</summary>
  ''' <param name="Month">"Monatsdatum"</param>
  ''' <param name="PersonalData">"Persönlichkeitsdaten"</param>
  ''' <param name="KurzePausen">"Wenn TRUE, werden 15-Minuten-Klammerpausen gekürzt"</param>
  ''' <returns>Boolean - Fehler-Info</returns>
  Friend Function GetPdfOFPersArbZeitNw(ByVal Month As Integer, ByVal PersonalData As String, ByVal KurzePausen As Boolean) _
    As Boolean
    Try
      GetPdfOFPersArbZeitNw = True
      If GetOK(True) = False Then
        ' Fehlermeldung muss sein !
        HandleUnvalidReturn()
        Return False
      End If
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden der Personal-Arbeitszeitnachweise ..."))

      ResetClass()
      Dim Prms As Weltenor.Common.FktHdl.TmxParameters = GetNewParams()
      ' Die min. Values hinzufügen
      With Prms
        ' Same flow as GetPdfOFPersonalSingle2; only the extra KurzePausen flag, sent as Bool01,
        ' and the server path differ.
        .Add(New TmxParamItem("Month", Month, TmxParamDataTypes.Integer32))
        .Add(New TmxParamItem("Personal", PersonalData, TmxParamDataTypes.AnyStr))
        .Add(New TmxParamItem("KurzePausen", KurzePausen, TmxParamDataTypes.Bool01))
      End With

      ' An den Server senden
      Dim TaskID As String = String.Empty
      If SendProgressRequest("TmxFClt/1.0/Pdf/Report/PersonalAzNw", Prms, "Abfrage Personal-Arbeitszeitnachweise", TaskID) Then
        Select Case prtDataConn.ResultDataType.ToLower
          Case "PDF".ToLower    ' Direkt ein PDF-Dokument
            prtResult = Convert.FromBase64String(prtDataConn.ResultData)
          Case "BLOB!PDF".ToLower
            prtResult = prtDataConn.ResultData
            _ResultDataType = prtDataConn.ResultDataType ' "PDF"
          Case "TmxMsg".ToLower
            Return ShowTmxMsg(prtDataConn.ResultData)
          Case Else
            prtResult = Nothing
        End Select
      Else
        GetPdfOFPersArbZeitNw = False
        If _ShowMsgBox Then MyBase.ShowMsgBox()
      End If
    Catch ex As Exception
      GetPdfOFPersArbZeitNw = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
    End Try
  End Function

  ''' <summary>Das Kassenbuch als Pdf ausgeben</summary>
  ''' <param name="BookID">"The ID of the BookingPlan"</param>
  ''' <param name="EingSoll">"Soll die Kasseneinnahme (True) oder Kassenausgabe (False) gedruckt werden?"</param>
  ''' <returns>Boolean - Fehler-Info</returns>
  Friend Function GetPdfOFQuavariaCashBook(ByVal BookID As Integer, ByVal IntervCode As Integer, ByVal EingSoll As Boolean) As Boolean
    Try
      GetPdfOFQuavariaCashBook = True
      If GetOK(True) = False Then
        ' Fehlermeldung muss sein !
        HandleUnvalidReturn()
        Return False
      End If
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Laden des Kassenbuches ..."))

      ResetClass()
      Dim Prms As Weltenor.Common.FktHdl.TmxParameters = GetNewParams()
      ' Die min. Values hinzufügen
      With Prms
        .Add(New TmxParamItem("BookID", BookID, TmxParamDataTypes.Integer32))
        .Add(New TmxParamItem("IntervCode", IntervCode, TmxParamDataTypes.Integer32))
        .Add(New TmxParamItem("EingSoll", EingSoll, TmxParamDataTypes.Bool01))
      End With

      ' An den Server senden
      If prtDataConn.SendCommand("TmxFClt/1.0/Quavaria/Accounts/PrnCashBook", Prms) Then
        ' This request goes through prtDataConn.SendCommand directly instead of
        ' SendProgressRequest, and only the Base64 "PDF" reply and server messages are matched; a
        ' "BLOB!PDF" reply lands in Case Else and leaves prtResult Nothing.
        Select Case prtDataConn.ResultDataType.ToLower
          Case "PDF".ToLower    ' Direkt ein PDF-Dokument
            prtResult = Convert.FromBase64String(prtDataConn.ResultData)
          Case "TmxMsg".ToLower
            Return ShowTmxMsg(prtDataConn.ResultData)
          Case Else
            prtResult = Nothing
        End Select
      Else
        GetPdfOFQuavariaCashBook = False
        If _ShowMsgBox Then MyBase.ShowMsgBox()
      End If
    Catch ex As Exception
      GetPdfOFQuavariaCashBook = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
    End Try
  End Function

#End Region

#Region "getPdfOfRptSchDiv()"

  ''' <summary>Liste der aktiven Fahrzeuge</summary>
  Friend Function GetFzgAktiv() As Boolean
    Try
      GetFzgAktiv = True
      If GetOK(True) = False Then
        ' Fehlermeldung muss sein !
        HandleUnvalidReturn()
        Return False
      End If
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Fahrzeugaktivitäten ..."))

      ResetClass()
      Dim Prms As Weltenor.Common.FktHdl.TmxParameters = GetNewParams()

      ' An den Server senden
      If prtDataConn.SendCommand("TmxFClt/0.6/Vehicle/Lists/Activity", Prms) Then
        ' This Select has no Case Else, so an unlisted result type leaves prtResult unchanged by
        ' this method while True is returned.
        Select Case prtDataConn.ResultDataType.ToLower
          Case "VehicleActivityDataListExt01Bin".ToLower
            ' Die Binserialisierung durchführen
            prtResult = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.QuavitoVehicleActivityDataList.Deserial(prtDataConn.ResultData)
          Case "VehicleActivityDataListExt01TmxTlv".ToLower
            ' The TLV variant is accepted but yields no result object, yet the function still
            ' returns True.
            prtResult = Nothing
          Case "TmxMsg".ToLower
            Return ShowTmxMsg(prtDataConn.ResultData)
        End Select
      Else
        GetFzgAktiv = False
        If _ShowMsgBox Then MyBase.ShowMsgBox()
      End If

    Catch ex As Exception
      GetFzgAktiv = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
    End Try
  End Function


  ''' <summary>Daten der Schicht...</summary>
  Friend Function GetFzgAktivData(ByVal FzgID As Integer) As Boolean
    Try
      GetFzgAktivData = True
      If GetOK(True) = False Then
        ' Fehlermeldung muss sein !
        HandleUnvalidReturn()
        Return False
      End If
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Schichtdaten..."))

      ResetClass()
      Dim Prms As Weltenor.Common.FktHdl.TmxParameters = GetNewParams()
      ' Die min. Values hinzufügen
      With Prms
        ' Unlike the other requests, this item is added under the explicit key "fkFzgID", the same
        ' keyed form GetNewParams uses.
        .Add("fkFzgID", New TmxParamItem("fkFzgID", FzgID, TmxParamDataTypes.Integer32))
      End With

      ' An den Server senden
      If prtDataConn.SendCommand("TmxFClt/0.6/Vehicle/Lists/ActivityData", Prms) Then
        Select Case prtDataConn.ResultDataType.ToLower
          Case "TmxShiftItemListBIN".ToLower
            ' Die Binserialisierung durchführen
            prtResult = Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxShiftCol.Deserial(prtDataConn.ResultData)
          Case "TmxShiftItemListTLV".ToLower
            ' As with the vehicle list, the TLV reply produces no result and the call still counts
            ' as success.
            prtResult = Nothing
          Case "TmxMsg".ToLower
            Return ShowTmxMsg(prtDataConn.ResultData)
        End Select
      Else
        GetFzgAktivData = False
        If _ShowMsgBox Then MyBase.ShowMsgBox()
      End If

    Catch ex As Exception
      GetFzgAktivData = False
      prtLastExcept = ex
      prtResult = Nothing
    Finally
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
    End Try
  End Function

#End Region

#Region "pgtTerminLists"

  ''' <summary>Termindaten - Arbeitsversion.</summary>
  Private Function pvtGetTerminLists(ByVal PersID As Integer, ByVal FzgID As Integer, ByVal StartDate As Date, _
                                     ByVal WithEmpty As Boolean, ByVal WithBirthday As Boolean) As Boolean
    Try
      Dim TaskID As String

      ' Here the gate runs before the result is set to True, so the early return is explicit
      ' rather than relying on the function variable.
      If Not GetOK(True) Then ' Fehlermeldung muss sein !
        HandleUnvalidReturn()
        Return False
      End If
      pvtGetTerminLists = True

      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg("Lade Termindaten ..."))

      ResetClass()
      Dim Prms As Weltenor.Common.FktHdl.TmxParameters = GetNewParams()
      ' Die min. Values hinzufügen
      With Prms
        .Add(New TmxParamItem("PersID", PersID, TmxParamDataTypes.Integer32))
        .Add(New TmxParamItem("FzgID", FzgID, TmxParamDataTypes.Integer32))
        ' StartDate travels as DateTime02 and both flags as Bool01; WithBirthday is sent under the
        ' name "WithBirth".
        .Add(New TmxParamItem("StartDate", StartDate, TmxParamDataTypes.DateTime02))
        .Add(New TmxParamItem("WithEmpty", WithEmpty, TmxParamDataTypes.Bool01))
        .Add(New TmxParamItem("WithBirth", WithBirthday, TmxParamDataTypes.Bool01))
      End With

      TaskID = String.Empty

      ' An den Server senden
      If SendProgressRequest("TmxFClt/1.0/Common/Misc/TerminLists", Prms, "Abfrage Termindaten", TaskID) Then
        Select Case prtDataConn.ResultDataType.ToLower
          Case "BLOB!TmxSelItmLstBIN".ToLower
            ' The blob reply is loaded into a KsDataRowSet with FromDataFile; prtResult is set
            ' only when loading succeeds, otherwise it is left as it was and True is still
            ' returned.
            Dim lpDR As New KsDataRowSet
            If lpDR.FromDataFile(prtDataConn.ResultData) Then
              prtResult = lpDR
            End If
            ' BlobDelete runs after the read whether or not FromDataFile succeeded.
            BlobDelete(prtDataConn.ResultData)
          Case "TmxMsg".ToLower
            Return ShowTmxMsg(prtDataConn.ResultData)
          Case Else
            prtResult = Nothing
        End Select
      Else
        ' Unlike the other request methods, a failed send here calls HandleUnvalidReturn instead
        ' of the base message box.
        pvtGetTerminLists = False
        ' Fehlermeldung muss sein !
        HandleUnvalidReturn()
      End If

    Catch ex As Exception
      prtLastExcept = ex
      prtResult = Nothing
      ' The exception path returns False explicitly; the Finally still raises the action event
      ' afterwards.
      Return False
    Finally
      RaiseEvent_Action(Me, New TmxGatewayAccessActionEventArg(True))
    End Try
  End Function

#End Region

#Region "Common Funktionen (bis hier sollte alles verschoben) werden !"

  ''' <summary>Überprüfe Rückgabeparameter, auf ungültige Daten.</summary>
  ''' <remarks>Das Script-Pendant gibt es in TmxFuncs unter GetGtwLastErrInfo()</remarks>
  Private Function HandleUnvalidReturn() As Boolean
    ' The pending gateway message comes from prtGtwErrMsg, or from ptctGetMsgBoxData when that is
    ' Nothing. If one exists it is shown, and then its status code decides whether the disconnect
    ' event is raised. The callers in this file ignore the Boolean result.
    Try
      ' Erst PROPERTIES überprüfen:
      If prtGtwErrMsg Is Nothing Then prtGtwErrMsg = ptctGetMsgBoxData()
      If prtGtwErrMsg IsNot Nothing Then
        ' ... vielleicht daher schon eine Meldung auf diese Art und Weise erzeugen:
        ShowTmxMsg(prtGtwErrMsg)
        ' ... dann auffordern Schluß zu machen:
        Select Case prtGtwErrMsg.StatusCode
          ' Invalid Login + Timeout
          Case 1000 To 1099
            RaiseEvent_DisCon(Me, New EventArgs)
            Return False

          ' Worked cases: StatusCode 1042 takes the branch above, 5 disconnects here as well,
          ' while 0 or -3 falls through to return True.
          Case Else
            ' Not mapped Errors
            ' > Zero Error:
            If prtGtwErrMsg.StatusCode > 0 Then
              ' AutoDisconnect
              RaiseEvent_DisCon(Me, New EventArgs)
              Return False
            End If
        End Select
      End If
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' The override only forwards to the base implementation.
  ''' </summary>
  Public Overrides Sub ShowMsgBox()
    MyBase.ShowMsgBox()
  End Sub

  ''' <summary>Aufruf einer ShowMsgBox mit neuem Wrapper für JSON-Meldungen</summary>
  Private Function ShowTmxMsg(ByVal Data As String) As Boolean
    ' The data string is parsed into a TmxMsgBoxData and the typed overload is called; if
    ' FromDataString returns False, the function ends without a Return and yields Boolean's
    ' default False.
    Try
      ' Standardmeldung basiswiese
      Dim lpMsg As New TmxMsgBoxData
      If lpMsg.FromDataString(Data) Then
        Return ShowTmxMsg(lpMsg)
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  Private Function ShowTmxMsg(ByVal MsgItm As TmxMsgBoxData) As Boolean
    Try
      ' The owner control is preferred over the owner form; with neither set, the hint is shown
      ' without an owner and the symbol is cast to SymbolMode.
      If _OwnerControl IsNot Nothing Then
        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(_OwnerControl, MsgItm.Message, MsgItm.Title, MsgItm.Symbol)
      ElseIf _OwnerForm IsNot Nothing Then
        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(_OwnerForm, MsgItm.Message, MsgItm.Title, MsgItm.Symbol)
      Else
        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(MsgItm.Message, MsgItm.Title, CType(MsgItm.Symbol, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode))
      End If

      ' The message's own FunctionReturn is passed back, which the request methods return as their
      ' result.
      Return MsgItm.FunctionReturn
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Builds the hint from a TmxCommonRetCode: MsgBoxStyle flags pick the symbol, ToString(4) gives
  ''' the text and Title the caption; it returns True unless showing throws.
  ''' </summary>
  Private Function ShowTmxMsg(ByVal MsgItm As TmxCommonRetCode) As Boolean
    Try
      ' Standardmeldung basiswiese
      Dim Txt As String = String.Empty
      Dim Capt As String = String.Empty
      Dim Symb As Gui.ucQuavitoMsg.SymbolMode

      With MsgItm
        ' Symbol auswerten
        Select Case True
          ' The cases are tested in order and the first match wins; as they are bit tests,
          ' Information (64) matches only the third case and gives Information, while Question
          ' (32) reaches the fourth and gives Attention.
          Case (.Style And MsgBoxStyle.Critical) = MsgBoxStyle.Critical : Symb = Gui.ucQuavitoMsg.SymbolMode.Critical
          Case (.Style And MsgBoxStyle.Exclamation) = MsgBoxStyle.Exclamation : Symb = Gui.ucQuavitoMsg.SymbolMode.Attention
          Case (.Style And MsgBoxStyle.Information) = MsgBoxStyle.Information : Symb = Gui.ucQuavitoMsg.SymbolMode.Information
          Case (.Style And MsgBoxStyle.Question) = MsgBoxStyle.Question : Symb = Gui.ucQuavitoMsg.SymbolMode.Attention
          ' A style with none of the four flags gets no symbol (None, -1).
          Case Else : Symb = Gui.ucQuavitoMsg.SymbolMode.None
        End Select
        Txt = .ToString(4)
        Capt = .Title
      End With

      If _OwnerControl IsNot Nothing Then
        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(_OwnerControl, Txt, Capt, Symb)
      ElseIf _OwnerForm IsNot Nothing Then
        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(_OwnerForm, Txt, Capt, Symb)
      Else
        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Txt, Capt, Symb)
      End If

      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

#Region "Common Paramters + Dataholder"

  ' Class-Get 
  Private Function GetNewParams() As TmxParameters
    ' The parameterless overload includes the connection data.
    Return GetNewParams(True)
  End Function

  Private Function GetNewParams(ByVal WithData As Boolean) As TmxParameters
    ' Connection-Data füllen
    Try
      Dim Prm As New TmxParameters
      If WithData = True Then
        ' Items are keyed by name; every request in this file starts from these four and then
        ' appends its own items.
        Prm.Add("WorkYear", New TmxParamItem("WorkYear", _WorkYear, TmxParamDataTypes.Integer32))
        Prm.Add("ClientID", New TmxParamItem("ClientID", _CltID, TmxParamDataTypes.AnyStr))
        Prm.Add("WorkComp", New TmxParamItem("WorkComp", _WorkComp, TmxParamDataTypes.AnyStr))
        Prm.Add("WorkProg", New TmxParamItem("WorkProg", _WorkProg, TmxParamDataTypes.AnyStr))
      End If
      GetNewParams = Prm
    Catch ex As Exception
      ' If building fails, an empty parameter set is returned, so a request would carry none of
      ' the connection values.
      GetNewParams = New TmxParameters
    End Try
  End Function

  ''' <summary>
  ''' Writes _WorkProg and _WorkComp into the row's DataProg and DataComp fields only where the row
  ''' has them; any error is swallowed.
  ''' </summary>
  Private Sub SetClientData(ByRef DataRow As KsDataRow)
    Try
      With DataRow
        If .ContainsField("DataProg") Then .Field("DataProg").SetValue(_WorkProg)
        If .ContainsField("DataComp") Then .Field("DataComp").SetValue(_WorkComp)
      End With
    Catch ex As Exception

    End Try
  End Sub

  Private Sub SetWorkComp()
    Try
      ' Each call yields a new value: the computer name, a slash and a fresh GUID string; if that
      ' fails the exception message is used, and either result then goes through StringTrim with
      ' 128.
      _WorkComp = My.Computer.Name & "/" & Guid.NewGuid.ToString
    Catch ex As Exception
      _WorkComp = ex.Message
    End Try
    _WorkComp = TmxTools.StringTrim(_WorkComp, 128)
  End Sub

  Private Sub InitBaseData()
    ' Blacklist-Data erzeugen
    Dim lpItm As New TmxBlaBaseData
    ' There is no Try here, so an exception from Add reaches the caller.
    _BlaBaseDataDict.Add(lpItm.ID, lpItm)
  End Sub

#End Region

#Region "Serialisierungswandler - Typ 'TmxDbAccResult'"

  ''' <summary>Konverter für TLV-Serialisierung</summary>
  Private Function GetDbResTmxTlv(ByVal DataB64 As String) As TmxDbAccResult
    Try
      ' The TLV converter decodes Base64 to bytes, reads them as UTF-8 text and passes that string
      ' to the TmxDbAccResult constructor; any failure returns Nothing.
      Return New TmxDbAccResult(New Text.UTF8Encoding().GetString(Convert.FromBase64String(DataB64)))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>Konverter für BDS-Serialisierung</summary>
  ''' <remarks>Der neue und umgezogene Standard (2013-06->) Prämisse - fester Typ für das Deserialisieren.</remarks>
  Private Function GetDbResBin(ByVal DataB64 As String) As TmxDbAccResult
    Try
      ' The binary converter passes the Base64 string straight to TmxDbAccResult.Deserial;
      ' failures also yield Nothing.
      Return TmxDbAccResult.Deserial(DataB64)
    Catch ex As Exception
      Return Nothing
    End Try
  End Function
#End Region

#End Region

End Class
