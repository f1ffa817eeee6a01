' Holds one snapshot of statistics: the counts named closed, forHire and hired; income, trips and
' distance for the day, month and year; and a best driver for the week, month and year. It moves
' that snapshot between JSON and SQL result rows. JSON input flows from FromJsonText through
' KsJsnObject.FromJson into SetItemDataFromJsnObj, which pulls each key into its property through
' a TmxJsonObjHandler. Output flows from ToJsonText through SetJsnObjFromItemData to ToJson.
' FromDataReader fills the same properties from a reader row, scaling decimal income by 100 and
' distance by 1000, and the cNme constants are the key list that all three paths share.
Imports System.Data
Imports System.Data.SqlClient

Imports ObleZa.Common.Json

Imports Weltenor.Common.JSON
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.Interfaces
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON

Namespace JSON.Milavio
Public Class TmxJsStStats

  Implements IKsJsnItem, ITmxDbReader


  Const cDTEFORMAT As String = "yyyyMMddHHmmss"

  ''' <summary>
  ''' Each cNme constant is both the JSON key and, lowered, the column name FromDataReader matches,
  ''' so renaming one changes the JSON format and the expected query columns together; the trailing
  ''' comments show a sample payload.
  ''' </summary>
  Const cNmeClosed        As String = "closed"            ' "closed": 0,
  Const cNmeForHire       As String = "forHire"           ' "forHire": 0,
  Const cNmeHired         As String = "hired"             ' "hired" : 3,

  Const cNmeDayIncome     As String = "dayIncome"         ' "dayIncome": 0,
  Const cNmeDayTrips      As String = "dayTrips"          ' "dayTrips": 0,
  Const cNmeDayKm         As String = "dayKm"             ' "dayKm": 0,

  Const cNmeMonIncome     As String = "monthIncome"       ' "monthIncome": 12,
  Const cNmeMonTrips      As String = "monthTrips"        ' "monthTrips": 2,
  Const cNmeMonKm         As String = "monthKm"           ' "monthKm": 2,

  Const cNmeYearIncome    As String = "yearIncome"        ' "yearIncome": 13,
  Const cNmeYearTrips     As String = "yearTrips"         ' "yearTrips": 0,
  Const cNmeYearKm        As String = "yearKm"            ' "yearKm": 0,

  Const cNmeBdWeekId      As String = "bestDriverWeekId"                          ' "bestDriverWeekId": -1,
  Const cNmeBdWeekNme     As String = "bestDriverWeekName"                        ' "bestDriverWeekName": "",
  Const cNmeBdWeekInc     As String = "bestDriverWeekIncome"                      ' "bestDriverWeekIncome": 3,
  Const cNmeBdWeekTrp     As String = "bestDriverWeekTrips"                       ' "bestDriverWeekTrips": 1,
  Const cNmeBdWeekTKm     As String = "bestDriverWeekTotKm"                       ' "bestDriverWeekTotKm": 0,

  Const cNmeBdMonId       As String = "bestDriverMonthId"                         ' "bestDriverMonthId": -1,
  Const cNmeBdMonNme      As String = "bestDriverMonthName"                       ' "bestDriverMonthName": "",
  Const cNmeBdMonInc      As String = "bestDriverMonthIncome"                     ' "bestDriverMonthIncome": 11,
  Const cNmeBdMonTrp      As String = "bestDriverMonthTrips"                      ' "bestDriverMonthTrips": 1,
  Const cNmeBdMonTKm      As String = "bestDriverMonthTotKm"                      ' "bestDriverMonthTotKm": 2,

  Const cNmeBdYearId      As String = "bestDriverYearId"                          ' "bestDriverYearId": -1,
  Const cNmeBdYearNme     As String = "bestDriverYearName"                        ' "bestDriverYearName": "",
  Const cNmeBdYearInc     As String = "bestDriverYearIncome"                      ' "bestDriverYearIncome": 5,
  Const cNmeBdYearTrp     As String = "bestDriverYearTrips"                       ' "bestDriverYearTrips": 2,
  Const cNmeBdYearTKm     As String = "bestDriverYearTotKm"                       ' "bestDriverYearTotKm": 0,


  ''' <summary>
  ''' Numbers default to 0 and names to String.Empty, so a key or column that never arrives leaves
  ''' these values in place rather than Nothing.
  ''' </summary>
  Private _Closed         As Integer
  Private _ForHire        As Integer
  Private _Hired          As Integer

  ''' <summary>
  ''' Day, month and year distances are Long while the best-driver distances are Integer, which
  ''' after the ×1000 scaling in FromDataReader caps those at 2,147,483.647 source units.
  ''' </summary>
  Private _dayIncome      As Integer
  Private _dayTrips       As Integer
  Private _dayKm          As Long
  Private _monthIncome    As Integer
  Private _monthTrips     As Integer
  Private _monthKm        As Long
  Private _yearIncome     As Integer
  Private _yearTrips      As Integer
  Private _yearKm         As Long


  ''' <summary>
  ''' The three best-driver groups share one layout of id, name, income, trips and distance; the
  ''' names are filled from JSON only, because FromDataReader skips the name columns.
  ''' </summary>
  Private _bestDriverWeekID     As Integer
  Private _bestDriverWeekName   As String = String.Empty
  Private _bestDriverWeekIncome As Integer
  Private _bestDriverWeekTrips  As Integer
  Private _bestDriverWeekTotKm  As Integer

  Private _bestDriverMonthID     As Integer
  Private _bestDriverMonthName   As String = String.Empty
  Private _bestDriverMonthIncome As Integer
  Private _bestDriverMonthTrips  As Integer
  Private _bestDriverMonthTotKm  As Integer

  Private _bestDriverYearID     As Integer
  Private _bestDriverYearName   As String = String.Empty
  Private _bestDriverYearIncome As Integer
  Private _bestDriverYearTrips  As Integer
  Private _bestDriverYearTotKm  As Integer


#Region "uitvair properties/methods"

  ''' <summary>
  ''' None of the properties check range or sign; any Integer or Long is accepted as given.
  ''' </summary>
  Public Property Closed() As Integer
    Get
      Return _Closed
    End Get
    Set(ByVal value As Integer)
      _Closed = value
    End Set
  End Property
  Public Property ForHire() As Integer
    Get
      Return _ForHire
    End Get
    Set(ByVal value As Integer)
      _ForHire = value
    End Set
  End Property
  Public Property Hired() As Integer
    Get
      Return _Hired
    End Get
    Set(ByVal value As Integer)
      _Hired = value
    End Set
  End Property


  Public Property DayIncome() As Integer
    Get
      Return _dayIncome
    End Get
    Set(ByVal value As Integer)
      _dayIncome = value
    End Set
  End Property
  Public Property DayTrips() As Integer
    Get
      Return _dayTrips
    End Get
    Set(ByVal value As Integer)
      _dayTrips = value
    End Set
  End Property
  Public Property DayKm() As Long
    Get
      Return _dayKm
    End Get
    Set(ByVal value As Long)
      _dayKm = value
    End Set
  End Property
  Public Property MonthIncome() As Integer
    Get
      Return _monthIncome
    End Get
    Set(ByVal value As Integer)
      _monthIncome = value
    End Set
  End Property
  Public Property MonthTrips() As Integer
    Get
      Return _monthTrips
    End Get
    Set(ByVal value As Integer)
      _monthTrips = value
    End Set
  End Property
  Public Property MonthKm() As Long
    Get
      Return _monthKm
    End Get
    Set(ByVal value As Long)
      _monthKm = value
    End Set
  End Property
  Public Property YearIncome() As Integer
    Get
      Return _yearIncome
    End Get
    Set(ByVal value As Integer)
      _yearIncome = value
    End Set
  End Property
  Public Property YearTrips() As Integer
    Get
      Return _yearTrips
    End Get
    Set(ByVal value As Integer)
      _yearTrips = value
    End Set
  End Property
  Public Property YearKm() As Long
    Get
      Return _yearKm
    End Get
    Set(ByVal value As Long)
      _yearKm = value
    End Set
  End Property


  Public Property BestDriverWeekId() As Integer
    Get
      Return _bestDriverWeekID
    End Get
    Set(ByVal value As Integer)
      _bestDriverWeekID = value
    End Set
  End Property
  Public Property BestDriverWeekName() As String
    Get
      Return _bestDriverWeekName
    End Get
    Set(ByVal value As String)
      ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so the
      ' field is never Nothing: Nothing gives "" and "  X " gives "X".
      _bestDriverWeekName = (String.Empty & value).Trim
    End Set
  End Property
  Public Property BestDriverWeekIncome() As Integer
    Get
      Return _bestDriverWeekIncome
    End Get
    Set(ByVal value As Integer)
      _bestDriverWeekIncome = value
    End Set
  End Property
  Public Property BestDriverWeekTrips() As Integer
    Get
      Return _bestDriverWeekTrips
    End Get
    Set(ByVal value As Integer)
      _bestDriverWeekTrips = value
    End Set
  End Property
  Public Property BestDriverWeekTotKm() As Integer
    Get
      Return _bestDriverWeekTotKm
    End Get
    Set(ByVal value As Integer)
      _bestDriverWeekTotKm = value
    End Set
  End Property


  Public Property BestDriverMonthId() As Integer
    Get
      Return _bestDriverMonthID
    End Get
    Set(ByVal value As Integer)
      _bestDriverMonthID = value
    End Set
  End Property
  Public Property BestDriverMonthName() As String
    Get
      Return _bestDriverMonthName
    End Get
    Set(ByVal value As String)
      ' Same Nothing-to-empty and trim rule as the weekly name.
      _bestDriverMonthName = (String.Empty & value).Trim
    End Set
  End Property
  Public Property BestDriverMonthIncome() As Integer
    Get
      Return _bestDriverMonthIncome
    End Get
    Set(ByVal value As Integer)
      _bestDriverMonthIncome = value
    End Set
  End Property
  Public Property BestDriverMonthTrips() As Integer
    Get
      Return _bestDriverMonthTrips
    End Get
    Set(ByVal value As Integer)
      _bestDriverMonthTrips = value
    End Set
  End Property
  Public Property BestDriverMonthTotKm() As Integer
    Get
      Return _bestDriverMonthTotKm
    End Get
    Set(ByVal value As Integer)
      _bestDriverMonthTotKm = value
    End Set
  End Property


  Public Property BestDriverYearId() As Integer
    Get
      Return _bestDriverYearID
    End Get
    Set(ByVal value As Integer)
      _bestDriverYearID = value
    End Set
  End Property
  Public Property BestDriverYearName() As String
    Get
      Return _bestDriverYearName
    End Get
    Set(ByVal value As String)
      ' Same Nothing-to-empty and trim rule as the weekly name.
      _bestDriverYearName = (String.Empty & value).Trim
    End Set
  End Property
  Public Property BestDriverYearIncome() As Integer
    Get
      Return _bestDriverYearIncome
    End Get
    Set(ByVal value As Integer)
      _bestDriverYearIncome = value
    End Set
  End Property
  Public Property BestDriverYearTrips() As Integer
    Get
      Return _bestDriverYearTrips
    End Get
    Set(ByVal value As Integer)
      _bestDriverYearTrips = value
    End Set
  End Property
  Public Property BestDriverYearTotKm() As Integer
    Get
      Return _bestDriverYearTotKm
    End Get
    Set(ByVal value As Integer)
      _bestDriverYearTotKm = value
    End Set
  End Property


#End Region ' uitvair properties/methods


#Region "IKsJsnItem interface functions"


  ''' <summary>
  ''' Parses the text into a fresh KsJsnObject and copies its keys into this item only when parsing
  ''' reports success; a parse failure and any exception both give False instead of propagating.
  ''' </summary>
  Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
    Try
      Dim sData As New KsJsnObject

      If (sData.FromJson(JsnText)) Then
        Return SetItemDataFromJsnObj(sData)
      Else
        Return False
      End If
    Catch ex As Exception

      Return False
    End Try

  End Function


  ''' <summary>
  ''' Reads every known key from the object. No call returns early, so all keys are attempted even
  ''' after one fails, and the result is whatever bRslt.BoolVal holds at the end.
  ''' </summary>
  Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
    Try

      Dim lJsnObj As KsJsnObject
      Dim lSetFunc As TmxJsonObjHandler
      Dim bRslt As FlgBoolean

      SetItemDataFromJsnObj = True

      ' Converts the interface reference to the concrete KsJsnObject the handler works with; an
      ' object that is not a KsJsnObject fails this conversion, and the Catch returns False.
      lJsnObj = JsnObj
      lSetFunc = New TmxJsonObjHandler
      bRslt = New FlgBoolean(True)

      ' TriggerTrue = False sets how FlgBoolean folds the successive BoolVal assignments below
      ' into one result, so that rule decides what a single missing or mistyped key does to the
      ' return value.
      bRslt.TriggerTrue = False

      With lSetFunc
        ' Each property is passed as the target argument; when the handler's parameter is ByRef,
        ' VB copies the value back through the property setter, so the name setters' trimming also
        ' applies to JSON input.
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeClosed, Closed)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeForHire, ForHire)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeHired, Hired)

        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeDayIncome, DayIncome)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeDayTrips, DayTrips)
        ' Distances use the Int64 getter to match their Long properties; the best-driver distances
        ' below use Int32 to match theirs.
        bRslt.BoolVal = .GetValOfObjInt64(lJsnObj, cNmeDayKm, DayKm)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeMonIncome, MonthIncome)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeMonTrips, MonthTrips)
        bRslt.BoolVal = .GetValOfObjInt64(lJsnObj, cNmeMonKm, MonthKm)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeYearIncome, YearIncome)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeYearTrips, YearTrips)
        bRslt.BoolVal = .GetValOfObjInt64(lJsnObj, cNmeYearKm, YearKm)

        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdWeekId, BestDriverWeekId)
        bRslt.BoolVal = .GetValOfObjString(lJsnObj, cNmeBdWeekNme, BestDriverWeekName)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdWeekInc, BestDriverWeekIncome)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdWeekTrp, BestDriverWeekTrips)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdWeekTKm, BestDriverWeekTotKm)

        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdMonId, BestDriverMonthId)
        bRslt.BoolVal = .GetValOfObjString(lJsnObj, cNmeBdMonNme, BestDriverMonthName)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdMonInc, BestDriverMonthIncome)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdMonTrp, BestDriverMonthTrips)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdMonTKm, BestDriverMonthTotKm)

        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdYearId, BestDriverYearId)
        bRslt.BoolVal = .GetValOfObjString(lJsnObj, cNmeBdYearNme, BestDriverYearName)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdYearInc, BestDriverYearIncome)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdYearTrp, BestDriverYearTrips)
        bRslt.BoolVal = .GetValOfObjInt32(lJsnObj, cNmeBdYearTKm, BestDriverYearTotKm)
      End With

      SetItemDataFromJsnObj = bRslt.BoolVal

    Catch ex As Exception
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Builds a brand-new KsJsnObject rather than editing the caller's, and hands it back through the
  ''' ByRef argument only when bRslt.BoolVal ends True; otherwise, and on any exception, the
  ''' argument becomes Nothing, so a caller never gets a half-filled object.
  ''' </summary>
  Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
    Try

      Dim lJsnObj As KsJsnObject
      Dim lSetFunc As TmxJsonObjHandler
      Dim bRslt As FlgBoolean

      SetJsnObjFromItemData = True

      lJsnObj = New KsJsnObject
      lSetFunc = New TmxJsonObjHandler
      bRslt = New FlgBoolean(True)

      bRslt.TriggerTrue = False

      With lSetFunc
        ' Keep this list in step with SetItemDataFromJsnObj: a key written here but not read
        ' there, or the reverse, breaks the round trip through ToJsonText and FromJsonText.
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeClosed, Closed)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeForHire, ForHire)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeHired, Hired)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeDayIncome, DayIncome)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeDayTrips, DayTrips)
        bRslt.BoolVal = .SetValOfObjInt64(lJsnObj, cNmeDayKm, DayKm)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeMonIncome, MonthIncome)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeMonTrips, MonthTrips)
        bRslt.BoolVal = .SetValOfObjInt64(lJsnObj, cNmeMonKm, MonthKm)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeYearIncome, YearIncome)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeYearTrips, YearTrips)
        bRslt.BoolVal = .SetValOfObjInt64(lJsnObj, cNmeYearKm, YearKm)

        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdWeekId, BestDriverWeekId)
        bRslt.BoolVal = .SetValOfObjString(lJsnObj, cNmeBdWeekNme, BestDriverWeekName)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdWeekInc, BestDriverWeekIncome)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdWeekTrp, BestDriverWeekTrips)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdWeekTKm, BestDriverWeekTotKm)

        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdMonId, BestDriverMonthId)
        bRslt.BoolVal = .SetValOfObjString(lJsnObj, cNmeBdMonNme, BestDriverMonthName)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdMonInc, BestDriverMonthIncome)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdMonTrp, BestDriverMonthTrips)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdMonTKm, BestDriverMonthTotKm)

        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdYearId, BestDriverYearId)
        bRslt.BoolVal = .SetValOfObjString(lJsnObj, cNmeBdYearNme, BestDriverYearName)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdYearInc, BestDriverYearIncome)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdYearTrp, BestDriverYearTrips)
        bRslt.BoolVal = .SetValOfObjInt32(lJsnObj, cNmeBdYearTKm, BestDriverYearTotKm)
      End With

      If (bRslt.BoolVal) Then
        JsnObj = lJsnObj
      Else
        JsnObj = Nothing
      End If

      SetJsnObjFromItemData = bRslt.BoolVal

    Catch ex As Exception
      JsnObj = Nothing
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Serialises in two steps, first building the JSON object and then letting it render text with
  ''' WithFormat passed through; if building fails, JsnText is left as it was, while an exception
  ''' clears it to an empty string.
  ''' </summary>
  Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
    Try
      Dim lJsnObj As IKsJsnConvert = Nothing

      If (SetJsnObjFromItemData(lJsnObj)) Then
        Return lJsnObj.ToJson(JsnText, WithFormat)
      Else
        Return False
      End If
    Catch ex As Exception
      JsnText = String.Empty
      Return False
    End Try
  End Function

#End Region ' IKsJsnItem interface functions


#Region "ITmxDbReader interface functions"

  ''' <summary>
  ''' Maps the reader's current row onto the properties by column name, ignoring case and column
  ''' order. It never calls Read, so the caller must already have moved the reader onto a row.
  ''' </summary>
  Public Function FromDataReader(ByVal Reader As SqlDataReader) As Boolean Implements ITmxDbReader.FromDataReader
    Try

      Dim idx As Integer
      Dim nme As String
      With Reader

        ' Set before the loop, so finishing it without an exception returns True; a row with no
        ' columns also returns True and changes nothing.
        FromDataReader = True

        ' Columns with no matching key are ignored, and keys with no column keep their earlier
        ' value, so a query may return any subset of the fields.
        For idx = 0 To .FieldCount - 1

          ' Lowering both sides lets DayIncome, dayincome and DAYINCOME all match the same branch.
          nme = .GetName(idx).ToLower

          ' Count, id and trip columns must be SQL int: GetInt32 throws on NULL or on another
          ' type, the Catch returns False, and properties set from earlier columns stay changed.
          If (nme = cNmeClosed.ToLower) Then
            Closed = .GetInt32(idx)
          ElseIf (nme = cNmeForHire.ToLower) Then
            ForHire = .GetInt32(idx)
          ElseIf (nme = cNmeHired.ToLower) Then
            Hired = .GetInt32(idx)

          ElseIf (nme = cNmeDayIncome.ToLower) Then
            ' Money arrives as decimal and is stored in hundredths, so 12.34 becomes 1234. Extra
            ' decimal places are rounded by VB's conversion to Integer, which rounds half to even:
            ' 12.345 gives 1234.
            DayIncome = .GetDecimal(idx) * 100
          ElseIf (nme = cNmeDayTrips.ToLower) Then
            DayTrips = .GetInt32(idx)
          ElseIf (nme = cNmeDayKm.ToLower) Then
            ' Distance is stored in thousandths, so 2.5 becomes 2500.
            DayKm = .GetDecimal(idx) * 1000
          ElseIf (nme = cNmeMonIncome.ToLower) Then
            MonthIncome = .GetDecimal(idx) * 100
          ElseIf (nme = cNmeMonTrips.ToLower) Then
            MonthTrips = .GetInt32(idx)
          ElseIf (nme = cNmeMonKm.ToLower) Then
            MonthKm = .GetDecimal(idx) * 1000
          ElseIf (nme = cNmeYearIncome.ToLower) Then
            ' An income above 21,474,836.47 no longer fits an Integer after ×100; the conversion
            ' throws, and the method returns False.
            YearIncome = .GetDecimal(idx) * 100
          ElseIf (nme = cNmeYearTrips.ToLower) Then
            YearTrips = .GetInt32(idx)
          ElseIf (nme = cNmeYearKm.ToLower) Then
            YearKm = .GetDecimal(idx) * 1000

          ElseIf (nme = cNmeBdWeekId.ToLower) Then
            ' The id is read as a plain int with no scaling, unlike income and distance.
            BestDriverWeekId = .GetInt32(idx)
          ElseIf (nme = ("BestDriverWeekName").ToLower) Then
            'Not used.
          ElseIf (nme = cNmeBdWeekInc.ToLower) Then
            ' The branch just above catches the name column and does nothing, so
            ' BestDriverWeekName keeps whatever JSON or a caller last gave it; the same holds for
            ' the month and year names.
            BestDriverWeekIncome = .GetDecimal(idx) * 100
          ElseIf (nme = cNmeBdWeekTrp.ToLower) Then
            BestDriverWeekTrips = .GetInt32(idx)
          ElseIf (nme = cNmeBdWeekTKm.ToLower) Then
            ' A weekly distance above 2,147,483.647 overflows the Integer after ×1000 and ends the
            ' read with False.
            BestDriverWeekTotKm = .GetDecimal(idx) * 1000

          ElseIf (nme = cNmeBdMonId.ToLower) Then
            BestDriverMonthId = .GetInt32(idx)
          ElseIf (nme = ("BestDriverMonthName").ToLower) Then
            'Not used.
          ElseIf (nme = cNmeBdMonInc.ToLower) Then
            BestDriverMonthIncome = .GetDecimal(idx) * 100
          ElseIf (nme = cNmeBdMonTrp.ToLower) Then
            BestDriverMonthTrips = .GetInt32(idx)
          ElseIf (nme = cNmeBdMonTKm.ToLower) Then
            ' Same ×1000 scaling and Integer limit as the weekly distance.
            BestDriverMonthTotKm = .GetDecimal(idx) * 1000

          ElseIf (nme = cNmeBdYearId.ToLower) Then
            BestDriverYearId = .GetInt32(idx)
          ElseIf (nme = ("BestDriverYearName").ToLower) Then
            'Not used.
          ElseIf (nme = cNmeBdYearInc.ToLower) Then
            BestDriverYearIncome = .GetDecimal(idx) * 100
          ElseIf (nme = cNmeBdYearTrp.ToLower) Then
            BestDriverYearTrips = .GetInt32(idx)
          ElseIf (nme = cNmeBdYearTKm.ToLower) Then
            ' Same ×1000 scaling and Integer limit as the weekly distance.
            BestDriverYearTotKm = .GetDecimal(idx) * 1000
          End If

        Next

      End With

    Catch ex As Exception
      ' Any conversion or overflow error ends the loop early with False; columns handled before it
      ' have already changed the properties, and nothing is reset.
      Return False
    End Try
  End Function



#End Region ' ITmxDbReader interface functions
End Class
End Namespace
