' Adds data operations to QuavitoGateWayAccess that read, write, delete and generate records,
' either as gateway requests through SendProgressRequest or as calls on the _DallavelConn
' connection. Each Boolean method reports success through its return value and hands its data back
' through the shared prtResult field, which may hold a data row set, a Collection of parsed items,
' a server result, an error object or a FileInfo, so callers must check its type. Exceptions are
' caught, stored in prtLastExcept and turned into False with prtResult cleared. Gateway methods
' run ResetClass and GetOK before sending, and connection methods first require _DallavelConn to
' exist and report IsAvailable. Every Boolean method raises an action event with a status text on
' entry and a closing action event in its Finally block, while GetBLhnBaseData only searches the
' cached _BlaBaseDataDict.
Imports System.IO
Imports Weltenor.Common.IntCore.QuavitoCoreComm
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.FktHdl
Imports ObleZa.Common.Json
Imports Weltenor.Common.DataAcc.DataTransportClasses.BLA
Imports Weltenor.Comm.DALLAVEL

Partial Class QuavitoGateWayAccess
  Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass
  Implements System.IDisposable

'*************************************************************************************
'*************************************************************************************

  Friend Function BLhnSaveTmpl(Data As KsDataRowExt1) As Boolean

    Try

      ' The result starts as True and only the failure paths clear it, so a reply whose type
      ' matches neither case below still returns True.
      BLhnSaveTmpl = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Schreibe Lohndaten ..."))

      ' State is reset before GetOK is checked so that nothing from an earlier call is read as
      ' this call's outcome.
      ResetClass()

      If GetOK(True) = False Then

        HandleUnvalidReturn()
        BLhnSaveTmpl = False
        Exit Function

      End If

      Dim dtLine As String
      Dim params As QuavitoParameters

      ' The whole row travels as one serialized data line, stored under the key "ID" with the item
      ' name "RowData".
      dtLine = Data.ToDataLine
      params = GetNewParams()
      With params
        .Add("ID", New QuavitoParamItem("RowData", CObj(dtLine), QuavitoParamDataTypes.String))
      End With


      Dim TaskID As String = ""
      If SendProgressRequest("QuavitoFClt/1.0/Personal/BLhn/EditTempl", params, "Schreibe Lohndaten", TaskID) = True Then

        ' Both sides are lowered, so the reply type is matched without regard to case.
        Select Case prtDataConn.ResultDataType.ToLower

          Case "BLOB!InitData".ToLower

            Dim Dset As KsDataRowSet
            Dset = New KsDataRowSet
            ' prtResult is set only when the returned data parses into a row set, yet the method
            ' still returns True if parsing fails.
            If Dset.FromDataFile(prtDataConn.ResultData) = True Then

              prtResult = Dset

            End If

          Case "QuavitoMsg".ToLower

            ' A server message decides the result through ShowQuavitoMsg.
            BLhnSaveTmpl = ShowQuavitoMsg(prtDataConn.ResultData)
            Return BLhnSaveTmpl

        End Select

      Else

        ' The message box is shown only when _ShowMsgBox is set, so callers without it must read
        ' the outcome from the False result.
        BLhnSaveTmpl = False
        If _ShowMsgBox = True Then
          ShowMsgBox()

        End If

      End If

    Catch ex As Exception

      BLhnSaveTmpl = False
      ' Finally runs after this and after every Exit Function or Return above, so the closing
      ' action event fires on all paths.
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function

  Friend Function BLhnSaveTmplDALLAVEL(Data As QuavitoBlaTmplData, Delete As Boolean) As Boolean

    Try

      BLhnSaveTmplDALLAVEL = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Schreibe Lohndaten ..."))

      ' On these two early returns prtResult keeps whatever the previous call left in it, because
      ' it is cleared only after both checks pass.
      If _DallavelConn Is Nothing Then
        Return False

      End If

      If _DallavelConn.IsAvailable = False Then
        Return False

      End If

      prtResult = Nothing

      With Data
        ' The same call handles saving and deleting, chosen by the Delete flag; every template
        ' field is passed by position, so the argument order must follow the SetEmplGptData
        ' signature.
        If _DallavelConn.SetEmplGptData(3000, .ID, .fkPersID, .Von, .Bis, .StdLohn, .ProvisionPrz, .ZhlgPerProv,
                                    .ZhlgProvNetto, .ZschlgNacht, .ZschlgNachtErh, .ZschlgSonntag,
                                    .ZschlgFeiertag, .ZschlgWeihn, .MaxProzent, .MvA, .MvABetrg08, .MvABetrg14,
                                    .ProzentNutzen, .Nacht2306, .NachtMin2Std, .ArbWegNutzen, .ArbWegSek,
                                    .ZschlgAddieren, .KurzePause, Delete, .DataTimeUnspec, False, True) = False Then

          ' When the call fails, the API error object is stored if present, so prtResult is either
          ' that error or Nothing.
          If _DallavelConn.HasApiError = True Then
            prtResult = _DallavelConn.LastDallavelError

          End If

          BLhnSaveTmplDALLAVEL = False
          Exit Function

        End If

      End With

      With _DallavelConn
        ' Select Case True takes the first true branch, so an API error outranks a DB result even
        ' after a successful call and makes the method return False.
        Select Case True
          Case .HasApiError = True
            prtResult = .LastDallavelError
            BLhnSaveTmplDALLAVEL = False
            Exit Function

          Case .HasDbResult = True
            prtResult = .LastDbResult

          Case Else
            'nothing

        End Select
      End With
      
      BLhnSaveTmplDALLAVEL = True

    Catch ex As Exception

      BLhnSaveTmplDALLAVEL = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function

  Friend Function BLhnDeleteItemDALLAVEL(BlaID As Integer, PymYear As Integer) As Boolean

    Try

      BLhnDeleteItemDALLAVEL = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Bruttolohnabrechnung zur Bearbeitung ..."))

      prtResult = Nothing

      If _DallavelConn Is Nothing Then
        Return False

      End If

      If _DallavelConn.IsAvailable = False Then
        Return False

      End If

      Dim resArray As KsJsnArray
      resArray = Nothing

      ' A failed delete returns False without copying any API error into prtResult, unlike the
      ' other connection methods.
      If _DallavelConn.DelEmplGrossPym(10000, BlaID, PymYear, 0) = False Then
        Return False

      End If

      With _DallavelConn
        ' A DB result is checked first, then an API error; an API error here still returns True
        ' with the error in prtResult, and neither returns False.
        Select Case True
          Case .HasDbResult = True
            prtResult = .LastDbResult

          Case .HasApiError = True
            prtResult = .LastDallavelError

          Case Else
            Return False

        End Select
      End With

    Catch ex As Exception

      BLhnDeleteItemDALLAVEL = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function

  Friend Function GetBLhnPersSelectDALLAVEL(Month As Integer, Year As Integer) As Boolean

    Try

      GetBLhnPersSelectDALLAVEL = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Personalauswahl ..."))

      prtResult = Nothing

      If _DallavelConn Is Nothing Then
        Return False

      End If

      If _DallavelConn.IsAvailable = False Then
        Return False

      End If

      prtResult = Nothing

      Dim resArray As KsJsnArray
      resArray = Nothing

      ' resArray is filled by the call; on failure prtResult holds the API error if one exists.
      If _DallavelConn.GetEmplGptSelData(10000, 0, Month, Year, resArray) = False Then

        If _DallavelConn.HasApiError = True Then
          prtResult = _DallavelConn.LastDallavelError

        End If

        Return False

      End If

      ' A VB Collection is indexed from 1, so callers reading it by index must not start at 0.
      Dim dvcList As New Collection
      Dim jStr As String = String.Empty
      Dim BlaData As QuavitoBlaPersSelItem = Nothing

      ' An element that cannot be turned into JSON text aborts with False, while one whose text
      ' does not parse is skipped; for example, three elements with the second unparsable give a
      ' collection of two and True.
      For i As Integer = 0 To resArray.ItemCount - 1

        If resArray(i).ToJson(jStr, False) = True Then

          BlaData = New QuavitoBlaPersSelItem
          If BlaData.FromJsonText(jStr) = True Then

            dvcList.Add(BlaData)

          End If

        Else

          Return False

        End If
      Next

      ' An empty result array still yields an empty collection and True.
      prtResult = dvcList

    Catch ex As Exception

      GetBLhnPersSelectDALLAVEL = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function


  Friend Function BLhnGenAbrDALLAVEL(AbrDaten As QuavitoBlaTmplData, LstOfShfts As List(Of Integer), Modus As Integer) As Boolean

    Try

      BLhnGenAbrDALLAVEL = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Berechne Bruttolohn ..."))

      prtResult = Nothing

      If _DallavelConn Is Nothing Then
        Return False

      End If

      If _DallavelConn.IsAvailable = False Then
        Return False

      End If

      prtResult = Nothing

      Dim rslt As Boolean = False
      With AbrDaten

        ' The field list matches SetEmplGptData in BLhnSaveTmplDALLAVEL, followed by the selected
        ' shift IDs and the Modus value.
        rslt = _DallavelConn.GenEmplGrossPym(30000, .ID, .fkPersID, .Von, .Bis, .StdLohn, .ProvisionPrz, .ZhlgPerProv,
                                         .ZhlgProvNetto, .ZschlgNacht, .ZschlgNachtErh, .ZschlgSonntag,
                                         .ZschlgFeiertag, .ZschlgWeihn, .MaxProzent, .MvA, .MvABetrg08,
                                         .MvABetrg14, .ProzentNutzen, .Nacht2306, .NachtMin2Std, .ArbWegNutzen,
                                         .ArbWegSek, .ZschlgAddieren, .KurzePause, LstOfShfts, Modus)

      End With

      If rslt = True Then

        With _DallavelConn
          Select Case True
            Case .HasApiError = True
              prtResult = .LastDallavelError
              BLhnGenAbrDALLAVEL = False
              Exit Function

            Case .HasDbResult = True

              ' And evaluates both sides, which is harmless here because a DB result exists in
              ' this branch; only Modus 11 with DbRetVal 998 turns DbMessage into a PDF file, and
              ' any other pair hands back the DB result itself.
              If Modus = 11 And .LastDbResult.DbRetVal = 998 Then

                Dim binData() As Byte
                ' DbMessage holds the PDF bytes as base64; text that is not valid base64 throws
                ' FormatException, which the outer Catch turns into False.
                binData = Convert.FromBase64String(.LastDbResult.DbMessage)
                Dim pdfInfo As DirectoryInfo
                Dim pdfFileInfo As FileInfo
                ' The directory is not created here; if it is missing, OpenWrite throws and that
                ' error is rethrown after cleanup.
                Dim tmpDir As String = Path.GetTempPath() & cTmpSubDir
                pdfInfo = New DirectoryInfo(tmpDir)
                ' GetRandomFileName gives each generated document its own name, so earlier PDFs in
                ' the folder are not overwritten.
                pdfFileInfo = New FileInfo(pdfInfo.FullName & System.IO.Path.GetRandomFileName() & ".pdf")

                Dim obError As Boolean = False
                Dim obErrorIfo As Exception = Nothing
                Dim fs As FileStream = Nothing
                Try
                  fs = pdfFileInfo.OpenWrite()
                  fs.Write(binData, 0, binData.Length)

                Catch ex As Exception

                  obError = True
                  obErrorIfo = ex

                Finally

                  ' Flush and Close errors are recorded only when no earlier error exists, so a
                  ' write error takes precedence; Dispose errors are ignored.
                  If Not fs Is Nothing Then
                    Try
                      fs.Flush()

                    Catch ex As Exception
                      If obErrorIfo Is Nothing Then obErrorIfo = ex

                    End Try

                    Try
                      fs.Close()

                    Catch ex As Exception
                      If obErrorIfo Is Nothing Then obErrorIfo = ex

                    End Try

                    Try
                      fs.Dispose()

                    Catch ex As Exception
                      'nothing

                    End Try

                  End If

                End Try

                If Not obErrorIfo Is Nothing Then

                  ' Rethrowing sends the first recorded error to the outer Catch, so the method
                  ' returns False with prtResult cleared and the error in prtLastExcept.
                  Throw obErrorIfo

                End If


                prtResult = pdfFileInfo

              Else

                prtResult = .LastDbResult
              
              End If

            ' A successful call with neither an API error nor a DB result returns True with
            ' prtResult still Nothing.
            Case Else
              'nothing

          End Select
        End With

        BLhnGenAbrDALLAVEL = True

      Else

        If _DallavelConn.HasApiError = True Then
          prtResult = _DallavelConn.LastDallavelError

        End If

        Return False

      End If

    Catch ex As Exception

      BLhnGenAbrDALLAVEL = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function

  Friend Function GetBLhnPersShtListDALLAVEL(Month As Integer, Year As Integer, PersID As Integer, ShiftList As List(Of Integer)) As Boolean

    Try

      GetBLhnPersShtListDALLAVEL = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Schichtauswahl ..."))
      prtResult = Nothing
      If _DallavelConn Is Nothing Then
        Return False

      End If

      If _DallavelConn.IsAvailable = False Then
        Return False

      End If

      Dim resArray As KsJsnArray
      resArray = Nothing

      ' ShiftList is passed to the connection together with person, month and year; the reply is
      ' handled like the selection list in GetBLhnPersSelectDALLAVEL.
      If _DallavelConn.GetEmplGptShftList(15000, PersID, Month, Year, ShiftList, resArray) = False Then

        If _DallavelConn.HasApiError = True Then
          prtResult = _DallavelConn.LastDallavelError

        End If

        Return False

      End If


      Dim dvcList As New Collection
      Dim jStr As String = String.Empty
      Dim BlaData As QuavitoBlaShiftItem = Nothing


      ' Same conversion rule as above: a serialization failure aborts with False, and an item that
      ' fails to parse is dropped.
      For i As Integer = 0 To resArray.ItemCount - 1
        If resArray(i).ToJson(jStr, False) = True Then
          BlaData = New QuavitoBlaShiftItem
          If BlaData.FromJsonText(jStr) = True Then

            dvcList.Add(BlaData)

          End If

        Else

          Return False

        End If
      Next

      prtResult = dvcList

    Catch ex As Exception

      GetBLhnPersShtListDALLAVEL = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function

  Friend Function GetBLhnPersSelDALLAVEL(PersID As Integer) As Boolean

    Try
      GetBLhnPersSelDALLAVEL = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Bruttolohn-Liste ..."))
      prtResult = Nothing
      If _DallavelConn Is Nothing Then
        Return False

      End If

      If _DallavelConn.IsAvailable = False Then
        Return False

      End If

      Dim resArray As KsJsnArray
      resArray = Nothing

      ' The year comes from the _WorkYear field rather than a parameter, so it must be set before
      ' this call.
      If _DallavelConn.GetEmplGrossPymList(10000, PersID, _WorkYear, resArray) = False Then

        If _DallavelConn.HasApiError = True Then
          prtResult = _DallavelConn.LastDallavelError

        End If

        Return False

      End If

      ' A DB result takes precedence over the returned array, so prtResult holds either that
      ' result or a Collection of parsed items.
      If _DallavelConn.HasDbResult = True Then

        prtResult = _DallavelConn.LastDbResult

      Else

        Dim dvcList As New Collection
        Dim jStr As String = String.Empty
        Dim BlaData As QuavitoBlaSelItem = Nothing

        For i As Integer = 0 To resArray.ItemCount - 1

          If resArray(i).ToJson(jStr, False) = True Then
            BlaData = New QuavitoBlaSelItem
            If BlaData.FromJsonText(jStr) = True Then

              dvcList.Add(BlaData)

            End If

          Else

            Return False

          End If
        Next
        prtResult = dvcList

      End If

    Catch ex As Exception

      GetBLhnPersSelDALLAVEL = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function

  Friend Function GetBLhnItemDALLAVEL(PymID As Integer, PymYear As Integer, ByRef DataFile As FileInfo) As Boolean

    Try

      GetBLhnItemDALLAVEL = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Bruttolohnabrechnung ..."))
      prtResult = Nothing

      If _DallavelConn Is Nothing Then
        Return False

      End If

      If _DallavelConn.IsAvailable = False Then
        Return False

      End If

      Dim resArray As KsJsnArray
      resArray = Nothing

      ' The last argument is 2 here and 0 in GetBLhnItem4EditDALLAVEL, which reads the same record
      ' into an edit item instead of a PDF.
      If _DallavelConn.GetEmplGrossPym(10000, PymID, PymYear, 2) = False Then

        Return False

      End If

      ' Only a DB result with DbRetVal 998 counts as success; the PDF is handed back through
      ' DataFile while prtResult stays Nothing. Any other value returns False and leaves the
      ' result on _DallavelConn for the caller.
      If _DallavelConn.HasDbResult = True Then

        Dim dbRes As TmxDbAccResult = _DallavelConn.LastDbResult
        Select Case dbRes.DbRetVal
          Case 998
            'PDF erstellt
            Dim binData() As Byte
            ' The decode and file write follow the same steps as in BLhnGenAbrDALLAVEL, including
            ' keeping the first error and rethrowing it after cleanup.
            binData = Convert.FromBase64String(dbRes.DbMessage)
            Dim pdfInfo As DirectoryInfo
            Dim pdfFileInfo As FileInfo
            Dim tmpDir As String = Path.GetTempPath() & cTmpSubDir
            pdfInfo = New DirectoryInfo(tmpDir)
            pdfFileInfo = New FileInfo(pdfInfo.FullName & System.IO.Path.GetRandomFileName() & ".pdf")

            Dim obError As Boolean = False
            Dim obErrorIfo As Exception = Nothing
            Dim fs As FileStream = Nothing
            Try
              fs = pdfFileInfo.OpenWrite()
              fs.Write(binData, 0, binData.Length)

            Catch ex As Exception

              obError = True
              obErrorIfo = ex

            Finally

              If Not fs Is Nothing Then
                Try
                  fs.Flush()

                Catch ex As Exception
                  If obErrorIfo Is Nothing Then obErrorIfo = ex

                End Try

                Try
                  fs.Close()

                Catch ex As Exception
                  If obErrorIfo Is Nothing Then obErrorIfo = ex

                End Try

                Try
                  fs.Dispose()

                Catch ex As Exception
                  'nothing

                End Try

              End If

            End Try

            If Not obErrorIfo Is Nothing Then

              Throw obErrorIfo

            End If


            ' DataFile is assigned only on this path, so on any False result the caller's
            ' reference keeps its previous value.
            DataFile = pdfFileInfo

          Case Else
            'nichts, Resultate weitergeben, selbst entscheiden

            Return False

        End Select


      Else

        ' A successful call without a DB result counts as failure here.
        Return False

      End If

    Catch ex As Exception

      GetBLhnItemDALLAVEL = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function

  Friend Function GetBLhnItem4EditDALLAVEL(PymID As Integer, PymYear As Integer) As Boolean

    Try

      GetBLhnItem4EditDALLAVEL = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Bruttolohnabrechnung zur Bearbeitung ..."))

      prtResult = Nothing

      If _DallavelConn Is Nothing Then
        Return False

      End If

      If _DallavelConn.IsAvailable = False Then
        Return False

      End If

      Dim resArray As KsJsnArray
      resArray = Nothing

      ' On failure no API error is copied into prtResult, so it stays Nothing.
      If _DallavelConn.GetEmplGrossPym(10000, PymID, PymYear, 0) = False Then
        Return False

      End If

      ' Response data is checked before a DB result and an API error, so a parsed edit item wins
      ' whenever the connection holds one.
      If _DallavelConn.HasRespData = True Then

        Dim jStr As String = String.Empty
        ' LastRespData may implement either JSON interface; both branches turn it into JSON text
        ' and parse it into the same edit item, and an object implementing both takes this first
        ' branch.
        If TypeOf _DallavelConn.LastRespData Is IKsJsnConvert Then

          Dim kskJson As IKsJsnConvert

          kskJson = _DallavelConn.LastRespData

          If kskJson.ToJson(jStr, False) = True Then

            Dim BlaData As QuavitoBlaPersBlaEditItem = Nothing

            BlaData = New QuavitoBlaPersBlaEditItem
            If BlaData.FromJson(jStr) = True Then

              prtResult = BlaData

            Else

              Return False

            End If

          Else

            Return False

          End If

          kskJson = Nothing


        ElseIf TypeOf _DallavelConn.LastRespData Is IKsJsnItem Then

          Dim kskJson As IKsJsnItem

          kskJson = _DallavelConn.LastRespData

          If kskJson.ToJsonText(jStr, False) = True Then

            Dim BlaData As QuavitoBlaPersBlaEditItem = Nothing
            BlaData = New QuavitoBlaPersBlaEditItem
            If BlaData.FromJson(jStr) = True Then

              prtResult = BlaData

            Else

              Return False

            End If

          Else

            Return False

          End If

          kskJson = Nothing

        Else

          Return False

        End If


      ElseIf _DallavelConn.HasDbResult = True Then

        prtResult = _DallavelConn.LastDbResult

      ElseIf _DallavelConn.HasApiError = True Then

        ' As in BLhnDeleteItemDALLAVEL, an API error still returns True with the error object in
        ' prtResult.
        prtResult = _DallavelConn.LastDallavelError

      Else

        Return False

      End If

    Catch ex As Exception

      GetBLhnItem4EditDALLAVEL = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function

  Friend Function GetBLhnBaseData(Month As Integer, Year As Integer) As QuavitoBlaBaseData

    Try

      GetBLhnBaseData = Nothing
      ' A Month outside 1 to 12 or an invalid Year throws ArgumentOutOfRangeException, which the
      ' Catch turns into Nothing.
      Dim CompDate As Date = New Date(Year, Month, 1)

      ' Returns the first entry whose Von to Bis range contains the first day of the month, with
      ' both ends inclusive; among overlapping entries the dictionary's enumeration order decides,
      ' and no entry yields Nothing.
      For Each bls As QuavitoBlaBaseData In _BlaBaseDataDict.Values

        If bls.Von <= CompDate And bls.Bis >= CompDate Then
          Return bls

        End If

      Next

      Return Nothing

    Catch ex As Exception

      GetBLhnBaseData = Nothing

    End Try

  End Function

  Friend Function GetWebAccData(PersID As Integer) As Boolean

    Try

      GetWebAccData = True
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lese Zugangsdaten ..."))

      ' Like BLhnSaveTmpl, state is reset and GetOK must succeed before the request is sent.
      ResetClass()

      If GetOK(True) = False Then

        HandleUnvalidReturn()
        GetWebAccData = False
        Exit Function

      End If


      Dim params As QuavitoParameters
      params = GetNewParams()
      With params
        ' The person ID is sent as a numeric parameter under both the key and the item name
        ' "fkPersID".
        .Add("fkPersID", New QuavitoParamItem("fkPersID", CObj(PersID), QuavitoParamDataTypes.Number))
      End With


      Dim TaskID As String = ""
      If SendProgressRequest("QuavitoFClt/1.0/Personal/AppAcc/GetAccData", params, "Lese Zugangsdaten", TaskID) = True Then

        Select Case prtDataConn.ResultDataType.ToLower

          Case "BLOB!InitData".ToLower

            Dim Dset As KsDataRowSet
            Dset = New KsDataRowSet
            ' The reply is handled exactly as in BLhnSaveTmpl: a parsed row set goes to prtResult,
            ' and a server message decides the result through ShowQuavitoMsg.
            If Dset.FromDataFile(prtDataConn.ResultData) = True Then

              prtResult = Dset

            End If

          Case "QuavitoMsg".ToLower

            GetWebAccData = ShowQuavitoMsg(prtDataConn.ResultData)
            Return GetWebAccData

        End Select

      Else

        GetWebAccData = False
        If _ShowMsgBox = True Then
          ShowMsgBox()

        End If

      End If

    Catch ex As Exception

      GetWebAccData = False
      prtLastExcept = ex
      prtResult = Nothing

    Finally
      RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))

    End Try

  End Function


End Class
