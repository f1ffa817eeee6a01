' Holds one taximeter shift summary (shift links, vehicle and driver identifiers, start and end
' times, kilometre and money totals) together with a list of per-trip entries, and moves it
' between JSON text, JSON objects and SQL query rows. Reading JSON goes through FromJsonText,
' which parses the text and hands the object to SetItemDataFromJsnObj; writing goes through
' ToJsonText, which builds the object in SetJsnObjFromItemData and then serializes it. Both
' directions use the same name constants and a "cmd" tag equal to cCommand, so changing one
' constant changes both reader and writer. Trip entries are stored as JSON objects in _Value
' rather than as TmxJsStTaxiTripItem instances, and AddItem, RemoveItem and the default Item
' property convert between the two on every call. FromDataReader fills the same header fields from
' a database row, plus three database-only keys that never appear in JSON.
Imports ObleZa.Common.Json
Imports Weltenor.Common.DataAcc.Interfaces
Imports Weltenor.Common.JSON

Namespace JSON.Milavio
Public Class TmxJsStTaxiTrips
  Implements ObleZa.Common.Json.IKsJsnItem
  Implements ITmxDbReader

  ''' <summary>
  ''' Value the "cmd" member must carry; SetItemDataFromJsnObj rejects any object whose cmd differs
  ''' before it reads any other field, and SetJsnObjFromItemData always writes it.
  ''' </summary>
  Public Const cCommand As String = "TaximeterTrips"

  ''' <summary>
  ''' Date pattern for startDate and endDate in JSON: year down to second with no separators, 14
  ''' digits in all. Database reads do not use it and take the column as a DateTime instead.
  ''' </summary>
  Private Const cDTEFORMAT As String = "yyyyMMddHHmmss"
  ''' <summary>
  ''' JSON member names. FromDataReader also compares the lower-cased forms of many of them against
  ''' column names, so renaming one can change both the JSON and the database mapping.
  ''' </summary>
  Private Const cNmeNxtShft As String = "nextShiftId"
  Private Const cNmePrvShft As String = "prevShiftId"
  Private Const cNmeTaxiSer As String = "taxiSerial"
  Private Const cNmeDriverID As String = "driverId"
  Private Const cNmeCarID As String = "carId"
  Private Const cNmeTimCard As String = "timcard"
  Private Const cNmeDteStrt As String = "startDate"
  Private Const cNmeDteEnde As String = "endDate"
  Private Const cNmeShtState As String = "shiftState"
  Private Const cNmeKmTotal As String = "totalKm"
  Private Const cNmeKmOccpd As String = "totalOccKm"
  Private Const cNmeKmBtwSht As String = "kmBetweenShifts"
  Private Const cNmeTrips As String = "trips"
  Private Const cNmeTotSppl As String = "totalSupplements"
  Private Const cNmeTotIncome As String = "totalIncome"
  Private Const cNmeTotWtTmeCst As String = "totalWaitTimeCost"
  Private Const cNmeTotDistCost As String = "totalDistanceCost"
  Private Const cNmeTotInitFees As String = "totalInitialFees"
  Private Const cNmeKmSpcTrips As String = "totalSpecialTripsKm"
  Private Const cNmeTotCredit As String = "totalCredit"
  Private Const cNmeTotCash As String = "totalCash"

  ''' <summary>
  ''' Database-only keys: only FromDataReader fills them, and neither JSON method reads or writes
  ''' them.
  ''' </summary>
  Private _TmxID As Integer = 0
  Private _TmxDrvID As Integer = 0
  Private _TmxDrvRaw As String = String.Empty
  Private _NextShift As Integer
  Private _PrevShift As Integer
  Private _TaxiSerial As String = String.Empty
  Private _DriverID As String = String.Empty
  Private _CarId As String = String.Empty
  Private _TimCard As String = String.Empty
  Private _DteStart As Date
  Private _DteEnde As Date
  Private _ShiftState As String = String.Empty
  Private _KmTotal As Integer
  Private _KmOccpd As Integer
  Private _KmBtwSht As Integer
  Private _Trips As Integer
  Private _TotSppl As Integer
  Private _TotIncome As Integer
  Private _TotWtCost As Integer
  Private _TotDistCost As Integer
  Private _TotInitFees As Integer
  Private _KmTotSpecTrp As Integer
  Private _TotCredit As Integer
  Private _TotCash As Integer
  ''' <summary>
  ''' Trip entries kept as JSON objects. The field starts as an empty array and the Items setter
  ''' replaces Nothing with a new one, so ItemCount and the list methods dereference it without a
  ''' null check.
  ''' </summary>
  Private _Value As ObleZa.Common.Json.KsJsnArray = New ObleZa.Common.Json.KsJsnArray


  Public Property TmxIDx As Integer
    Get
      Return _TmxID
    End Get
    Set(ByVal value As Integer)
      _TmxID = value
    End Set
  End Property

  Public Property TmxDrvIdx As Integer
    Get
      Return _TmxDrvID
    End Get
    Set(ByVal value As Integer)
      _TmxDrvID = value
    End Set
  End Property

  Public Property TmxDrvRaw As String
    Get
      Return _TmxDrvRaw
    End Get
    Set(ByVal value As String)
      ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
      ' assigning Nothing stores "" instead of throwing; every string setter in this class follows
      ' the same pattern.
      _TmxDrvRaw = (String.Empty + value).Trim
    End Set
  End Property

  Public Property NextShift As Integer
    Get
      Return _NextShift
    End Get
    Set(ByVal value As Integer)
      _NextShift = value
    End Set
  End Property

  Public Property PrevShift As Integer
    Get
      Return _PrevShift
    End Get
    Set(ByVal value As Integer)
      _PrevShift = value
    End Set
  End Property

  Public Property TaxiSerialNr As String
    Get
      Return _TaxiSerial
    End Get
    Set(ByVal value As String)
      _TaxiSerial = (String.Empty + value).Trim
    End Set
  End Property

  Public Property DriverID As String
    Get
      Return _DriverID
    End Get
    Set(ByVal value As String)
      _DriverID = (String.Empty + value).Trim
    End Set
  End Property

  Public Property CarId As String
    Get
      Return _CarId
    End Get
    Set(ByVal value As String)
      _CarId = (String.Empty + value).Trim
    End Set
  End Property

  Public Property TimCard As String
    Get
      Return _TimCard
    End Get
    Set(ByVal value As String)
      _TimCard = (String.Empty + value).Trim
    End Set
  End Property

  Public Property DteStart As Date
    Get
      Return _DteStart
    End Get
    Set(ByVal value As Date)
      _DteStart = value
    End Set
  End Property

  Public Property DteEnde As Date
    Get
      Return _DteEnde
    End Get
    Set(ByVal value As Date)
      _DteEnde = value
    End Set
  End Property

  Public Property ShiftState As String
    Get
      Return _ShiftState
    End Get
    Set(ByVal value As String)
      _ShiftState = (String.Empty + value).Trim
    End Set
  End Property

  Public Property KmTotal As Integer
    Get
      Return _KmTotal
    End Get
    Set(ByVal value As Integer)
      _KmTotal = value
    End Set
  End Property

  Public Property KmTotalOccupied As Integer
    Get
      Return _KmOccpd
    End Get
    Set(ByVal value As Integer)
      _KmOccpd = value
    End Set
  End Property

  Public Property KmBetwnShifts As Integer
    Get
      Return _KmBtwSht
    End Get
    Set(ByVal value As Integer)
      _KmBtwSht = value
    End Set
  End Property

  Public Property TripCount As Integer
    Get
      Return _Trips
    End Get
    Set(ByVal value As Integer)
      _Trips = value
    End Set
  End Property

  Public Property TotalSupplements As Integer
    Get
      Return _TotSppl
    End Get
    Set(ByVal value As Integer)
      _TotSppl = value
    End Set
  End Property

  Public Property TotalIncome As Integer
    Get
      Return _TotIncome
    End Get
    Set(ByVal value As Integer)
      _TotIncome = value
    End Set
  End Property

  Public Property TotalWaitTimeCost As Integer
    Get
      Return _TotWtCost
    End Get
    Set(ByVal value As Integer)
      _TotWtCost = value
    End Set
  End Property

  Public Property TotalDistanceCost As Integer
    Get
      Return _TotDistCost
    End Get
    Set(ByVal value As Integer)
      _TotDistCost = value
    End Set
  End Property

  Public Property TotalInitFees As Integer
    Get
      Return _TotInitFees
    End Get
    Set(ByVal value As Integer)
      _TotInitFees = value
    End Set
  End Property

  Public Property KmTotSpecTrip As Integer
    Get
      Return _KmTotSpecTrp
    End Get
    Set(ByVal value As Integer)
      _KmTotSpecTrp = value
    End Set
  End Property

  Public Property TotalCredit As Integer
    Get
      Return _TotCredit
    End Get
    Set(ByVal value As Integer)
      _TotCredit = value
    End Set
  End Property

  Public Property TotalCash As Integer
    Get
      Return _TotCash
    End Get
    Set(ByVal value As Integer)
      _TotCash = value
    End Set
  End Property

  ''' <summary>
  ''' Private so only the JSON methods reach the raw array. They pass it ByRef, and VB writes the
  ''' result back through this setter, which is where a Nothing result becomes an empty array.
  ''' </summary>
  Private Property Items() As KsJsnArray
    Get
      Return _Value
    End Get
    Set(ByVal value As KsJsnArray)
      _Value = value
      If _Value Is Nothing Then
        _Value = New KsJsnArray
      End If
    End Set
  End Property

  Public ReadOnly Property ItemCount As Integer
    Get
      Return (_Value.ItemCount)
    End Get
  End Property

  Public Function AddItem(ByVal Item As TmxJsStTaxiTripItem) As Boolean
    Try
      Dim strSet As String = String.Empty
      ' Serializing the item and parsing the text again stores a snapshot, so later changes to
      ' Item do not reach the stored entry. A Nothing Item throws here and the Catch turns that
      ' into False.
      If Item.ToJsonText(strSet, False) Then
        Dim objJsn As New KsJsnObject
        If objJsn.FromJson(strSet) Then
          _Value.Add(DirectCast(objJsn, IKsJsnConvert))
          Return True
        Else
          Return False
        End If
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try

  End Function

  Public Function RemoveItem(ByVal Item As TmxJsStTaxiTripItem) As Boolean
    Try
      RemoveItem = False
      ' The list holds JSON copies, so the entry is found by comparing its serialized text.
      Dim strSet As String = String.Empty
      If Item.ToJsonText(strSet, False) Then
        ' Linear scan that rebuilds every entry through Me.Item and serializes it again. Only the
        ' first entry with identical unformatted text is removed, so a trip added twice needs two
        ' calls. If nothing matches, the result stays False.
        For nmbr As Integer = 0 To _Value.ItemCount - 1
          Dim itm As TmxJsStTaxiTripItem = Me.Item(nmbr)
          Dim strCmp As String = String.Empty
          If itm IsNot Nothing AndAlso itm.ToJsonText(strCmp, False) AndAlso strCmp = strSet Then
            ' The result is whatever the array's Remove reports for that position.
            RemoveItem = _Value.Remove(nmbr)
            Exit Function
          End If
        Next
      End If
    Catch ex As Exception
      RemoveItem = False
    End Try
  End Function

  Public Function RemoveItem(ByVal Index As Integer) As Boolean
    Try
      RemoveItem = True
      ' Removes by position. Any exception from the array, such as one for an index outside the
      ' list, yields False.
      RemoveItem = _Value.Remove(Index)
    Catch ex As Exception
      RemoveItem = False
    End Try
  End Function

  Default Public Property Item(ByVal Index As Integer) As TmxJsStTaxiTripItem
    Get
      Try
        ' Each read builds a new item from the stored JSON, so edits to the returned object reach
        ' the list only when it is assigned back through the setter. A failed conversion or a bad
        ' index gives Nothing, not an exception.
        Dim itm As New TmxJsStTaxiTripItem
        Dim strJsn As String = String.Empty
        If _Value.Item(Index).ToJson(strJsn, False) Then
          If itm.FromJsonText(strJsn) Then
            Return (itm)
          Else
            Return Nothing
          End If
        Else
          Return Nothing
        End If
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
    Set(ByVal value As TmxJsStTaxiTripItem)
      Try
        ' Nothing is ignored silently. Otherwise the stored object at Index is refilled in place
        ' from the new item's text, so Index must already exist; this setter never appends.
        If value Is Nothing Then
          Exit Property
        End If
        Dim strJsn As String = String.Empty
        If value.ToJsonText(strJsn, False) Then
          ' The Boolean from FromJson is not checked and exceptions are swallowed, so the caller
          ' gets no signal whether the replacement took effect.
          _Value.Item(Index).FromJson(strJsn)
        End If
      Catch ex As Exception
      End Try
    End Set
  End Property

  Public Sub Clear()
    Try
      ' Empties only the trip list; header fields keep their values.
      _Value.Clear()
    Catch ex As Exception
    End Try
  End Sub

  Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText
    Try
      Dim objJsn As New KsJsnObject
      ' Unparseable text returns False before any property is touched.
      If objJsn.FromJson(JsnText) Then
        Return (SetItemDataFromJsnObj(objJsn))
      Else
        Return (False)
      End If
    Catch ex As Exception
      Return (False)
    End Try
  End Function

  Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj
    Try
      SetItemDataFromJsnObj = True

      ' An IKsJsnConvert that is not a KsJsnObject makes DirectCast throw, which the Catch turns
      ' into False.
      Dim objJsn As KsJsnObject = DirectCast(JsnObj, KsJsnObject)
      Dim wrkJson As New TmxJsonObjHandler
      ' The result is fbool.BoolVal after every field read has been assigned to it. Each read runs
      ' regardless of the ones before, so one missing or malformed member does not stop the
      ' remaining fields from loading.
      Dim fbool As New FlgBoolean(True)
      fbool.TriggerTrue = False

      Dim strCmd As String = String.Empty
      ' A missing cmd, or one that differs from cCommand, returns False while the instance is
      ' still unchanged.
      If wrkJson.GetValOfObjString(objJsn, "cmd", strCmd) Then
        If strCmd <> cCommand Then
          Return (False)
        End If
      Else
        Return (False)
      End If

      ' Properties are passed ByRef, so VB copies each result back through the property setter
      ' after the call. That is how the trimming in the string setters also applies to JSON input.
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeNxtShft, NextShift)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmePrvShft, PrevShift)

      fbool.BoolVal = wrkJson.GetValOfObjString(objJsn, cNmeTaxiSer, TaxiSerialNr)
      fbool.BoolVal = wrkJson.GetValOfObjString(objJsn, cNmeDriverID, DriverID)
      fbool.BoolVal = wrkJson.GetValOfObjString(objJsn, cNmeCarID, CarId)
      fbool.BoolVal = wrkJson.GetValOfObjString(objJsn, cNmeTimCard, TimCard)

      fbool.BoolVal = wrkJson.GetValOfObjDate(objJsn, cNmeDteStrt, cDTEFORMAT, DteStart)
      fbool.BoolVal = wrkJson.GetValOfObjDate(objJsn, cNmeDteEnde, cDTEFORMAT, DteEnde)
      fbool.BoolVal = wrkJson.GetValOfObjString(objJsn, cNmeShtState, ShiftState)

      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeKmTotal, KmTotal)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeKmOccpd, KmTotalOccupied)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeKmBtwSht, KmBetwnShifts)

      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeTrips, TripCount)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeTotSppl, TotalSupplements)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeTotIncome, TotalIncome)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeTotWtTmeCst, TotalWaitTimeCost)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeTotDistCost, TotalDistanceCost)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeTotInitFees, TotalInitFees)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeKmSpcTrips, KmTotSpecTrip)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeTotCredit, TotalCredit)
      fbool.BoolVal = wrkJson.GetValOfObjInt32(objJsn, cNmeTotCash, TotalCash)

      ' The trip list uses the literal name "items", not a constant; SetJsnObjFromItemData writes
      ' the same literal, and the two must stay equal.
      fbool.BoolVal = wrkJson.GetValOfObjJsArray(objJsn, "items", Items)


      Return (fbool.BoolVal)
    Catch ex As Exception
      Return (False)
    End Try
  End Function

  Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData
    Try
      SetJsnObjFromItemData = True

      ' Builds a fresh object each time, so the caller's previous JsnObj is never modified, only
      ' replaced.
      Dim objJsn As New KsJsnObject
      Dim wrkJson As New TmxJsonObjHandler
      Dim fbool As New FlgBoolean(True)
      fbool.TriggerTrue = False

      ' Field order mirrors SetItemDataFromJsnObj. A field added to one method without the other
      ' will not survive a round trip.
      fbool.BoolVal = wrkJson.SetValOfObjString(objJsn, "cmd", cCommand)

      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeNxtShft, NextShift)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmePrvShft, PrevShift)

      fbool.BoolVal = wrkJson.SetValOfObjString(objJsn, cNmeTaxiSer, TaxiSerialNr)
      fbool.BoolVal = wrkJson.SetValOfObjString(objJsn, cNmeDriverID, DriverID)
      fbool.BoolVal = wrkJson.SetValOfObjString(objJsn, cNmeCarID, CarId)
      fbool.BoolVal = wrkJson.SetValOfObjString(objJsn, cNmeTimCard, TimCard)
      fbool.BoolVal = wrkJson.SetValOfObjDate(objJsn, cNmeDteStrt, cDTEFORMAT, DteStart)
      fbool.BoolVal = wrkJson.SetValOfObjDate(objJsn, cNmeDteEnde, cDTEFORMAT, DteEnde)
      fbool.BoolVal = wrkJson.SetValOfObjString(objJsn, cNmeShtState, ShiftState)

      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeKmTotal, KmTotal)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeKmOccpd, KmTotalOccupied)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeKmBtwSht, KmBetwnShifts)

      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeTrips, TripCount)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeTotSppl, TotalSupplements)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeTotIncome, TotalIncome)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeTotWtTmeCst, TotalWaitTimeCost)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeTotDistCost, TotalDistanceCost)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeTotInitFees, TotalInitFees)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeKmSpcTrips, KmTotSpecTrip)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeTotCredit, TotalCredit)
      fbool.BoolVal = wrkJson.SetValOfObjInt32(objJsn, cNmeTotCash, TotalCash)

      fbool.BoolVal = wrkJson.SetValOfObjJsArray(objJsn, "items", Items)

      ' JsnObj receives the built object only when fbool reports success. Otherwise it is set to
      ' Nothing, which ToJsonText relies on by checking the Boolean before touching the object.
      If fbool.BoolVal Then
        JsnObj = objJsn
      Else
        JsnObj = Nothing
      End If

      Return (fbool.BoolVal)
    Catch ex As Exception
      JsnObj = Nothing
      Return (False)
    End Try
  End Function

  Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
    Try
      Dim objJsn As IKsJsnConvert = Nothing
      ' If building fails, JsnText is left as the caller passed it; only the exception path clears
      ' it.
      If Me.SetJsnObjFromItemData(objJsn) Then
        Return (objJsn.ToJson(JsnText, WithFormat))
      Else
        Return (False)
      End If
    Catch ex As Exception
      JsnText = String.Empty
      Return (False)
    End Try
  End Function

  ''' <summary>
  ''' Maps one row of the current reader position onto the properties. The caller must already have
  ''' advanced the reader with Read.
  ''' </summary>
  Public Function FromDataReader(ByVal Reader As System.Data.SqlClient.SqlDataReader) As Boolean Implements ITmxDbReader.FromDataReader
    Try
      Dim blnRet As Boolean = True

      Dim strCardNme As String = String.Empty
      Dim strCardIdx As String = String.Empty
      With Reader
        ' Column names are compared lower-cased, so their case in the query does not matter.
        ' Columns without a branch are skipped, and a column absent from the row leaves its
        ' property at its prior value.
        For nmbr As Integer = 0 To .FieldCount - 1
          Dim strCol As String = (.GetName(nmbr)).ToLower
          If strCol = "ID".ToLower Then
            ' Typed getters throw on a database NULL or a column of a different type. The Catch
            ' then returns False, with the fields read so far already overwritten.
            TmxIDx = .GetInt32(nmbr)
          ElseIf strCol = cNmeTaxiSer.ToLower Then
            TaxiSerialNr = .GetString(nmbr)
          ElseIf strCol = "tmxFkDrv".ToLower Then
            TmxDrvIdx = .GetInt32(nmbr)
          ElseIf strCol = "tmxDrvRaw".ToLower Then
            TmxDrvRaw = .GetString(nmbr)
          ElseIf strCol = "carID".ToLower Then
            CarId = .GetString(nmbr)
          ElseIf strCol = "TpID".ToLower Then
            strCardNme = (.GetString(nmbr))
          ElseIf strCol = "TpIdNr".ToLower Then
            ' The card number column is read as an integer and kept as text only so it can be
            ' joined into TimCard below.
            Dim strCardNr = .GetInt32(nmbr)
            strCardIdx = strCardNr.ToString
          ElseIf strCol = cNmeDteStrt.ToLower Then
            DteStart = (.GetDateTime(nmbr))
          ElseIf strCol = cNmeDteEnde.ToLower Then
            DteEnde = (.GetDateTime(nmbr))
          ElseIf strCol = cNmeShtState.ToLower Then
            ShiftState = .GetString(nmbr)


          ElseIf strCol = cNmeKmTotal.ToLower Then
            KmTotal = .GetInt32(nmbr)
          ElseIf strCol = cNmeKmOccpd.ToLower Then
            KmTotalOccupied = .GetInt32(nmbr)
          ElseIf strCol = cNmeKmBtwSht.ToLower Then
            KmBetwnShifts = .GetInt32(nmbr)

          ElseIf strCol = cNmeTrips.ToLower Then
            TripCount = .GetInt32(nmbr)
          ElseIf strCol = cNmeTotSppl.ToLower Then
            TotalSupplements = .GetInt32(nmbr)
          ElseIf strCol = cNmeTotIncome.ToLower Then
            TotalIncome = .GetInt32(nmbr)
          ElseIf strCol = cNmeTotWtTmeCst.ToLower Then
            TotalWaitTimeCost = .GetInt32(nmbr)
          ElseIf strCol = cNmeTotDistCost.ToLower Then
            TotalDistanceCost = .GetInt32(nmbr)
          ElseIf strCol = cNmeTotInitFees.ToLower Then
            TotalInitFees = .GetInt32(nmbr)

          ElseIf strCol = cNmeKmSpcTrips.ToLower Then
            KmTotSpecTrip = .GetInt32(nmbr)
          ElseIf strCol = cNmeTotCredit.ToLower Then
            TotalCredit = .GetInt32(nmbr)
          ElseIf strCol = cNmeTotCash.ToLower Then
            TotalCash = .GetInt32(nmbr)

          ElseIf strCol = "prevShiftID".ToLower Then
            PrevShift = .GetInt32(nmbr)
          ElseIf strCol = "nextShiftID".ToLower Then
            NextShift = .GetInt32(nmbr)

          End If
        Next
      End With
      ' TimCard is built from two columns instead of being read directly. For example, TpID "AB"
      ' and TpIdNr 42 give "AB-42". If neither column is present the result is "-", and this line
      ' overwrites any TimCard set earlier.
      TimCard = strCardNme & "-" & strCardIdx

      Return (blnRet)
    Catch ex As Exception
      Return (False)
    End Try

  End Function

End Class


End Namespace
