' Holds two taxi records that can be exchanged as JSON: a taxi detail with its nested GPS item and
' running counters, and a shift with its totals. Both implement IKsJsnItem in the same way.
' FromJsonText parses text into a KsJsnObject and hands it to SetItemDataFromJsnObj. ToJsonText
' builds a KsJsnObject through SetJsnObjFromItemData and then renders it. Both map fields by fixed
' key names through a TmxJsonObjHandler and return the last value held by a FlgBoolean that
' receives every call's result. The shift record can also be filled from a SqlDataReader row, and
' on every path the property setters trim strings and clamp counters.
Imports System.Text
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON
Imports Weltenor.Common.DataAcc.Interfaces
Imports System.Data.SqlClient

Namespace JSON.Milavio


    ''' <summary>
    ''' Unterklasse für die taxi Detail descriptive class to exchange
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TmxJsStTaxiDetItem
        Implements IKsJsnItem
        '
        '.  Name in den JSON files
        '
        Private cNmeMyGps As String = "myGps"
        ''' <summary>
        ''' Key names read and written in the JSON object; several differ from the property names,
        ''' e.g. Fares uses "fare" and TotalOccKm uses "totalOccKm". Unlike in the shift class these
        ''' are instance fields, not constants.
        ''' </summary>
        Private cNmeTaxiID As String = "taxiID"
        Private cNmeStatus As String = "status"
        Private cNmeDriver As String = "driverID"
        Private cNmeCarID As String = "carID"
        Private cNmeTotKm As String = "totalKm"
        Private cNmeOccKm As String = "totalOccKm"
        Private cNmeTrips As String = "trips"
        Private cNmeFares As String = "fare"
        Private cNmeSpplt As String = "supplements"
        '
        '.  data values
        '
        Private _TaxiID As String = String.Empty
        ''' <summary>
        ''' The GPS sub-item exists from construction, and the MyGps setter keeps it from becoming
        ''' Nothing.
        ''' </summary>
        Private _GpsItm As New TmxJsStGpsItem()
        Private _Status As String = String.Empty
        Private _DriverID As String = String.Empty
        Private _CarID As String = String.Empty
        Private _TotKm As Int64 = 0
        Private _TotOccKm As Int64 = 0
        Private _Trips As Integer = 0
        Private _Fares As Integer = 0
        Private _Supplements As Int64 = 0
        Private _Items As New KsJsnArray()
        '
        '.  constructor
        '
        Public Sub New()
            '
        End Sub
        '
        Public Sub New(ByVal xTaxiId As String, ByVal xStatus As String, ByVal xDriverId As String, ByVal xCarId As String)

            ' Goes through the property setters, so the four strings arrive trimmed and Nothing
            ' becomes empty; all counters stay 0.
            TaxiID = xTaxiId

            Status = xStatus

            DriverID = xDriverId

            CarID = xCarId

        End Sub

        '
        '.  properties
        '
        Public Property TaxiID As String
            Get
                Return _TaxiID
            End Get
            Set(value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim runs, e.g. "
                ' T12 " stores "T12" and Nothing stores "".
                _TaxiID = (String.Empty & value).Trim
            End Set
        End Property

        Public Property MyGps As TmxJsStGpsItem
            Get
                Return _GpsItm
            End Get
            Set(value As TmxJsStGpsItem)
                ' Replacing Nothing with a fresh item lets both JSON methods call MyGps without a
                ' null check.
                If value Is Nothing Then
                    _GpsItm = New TmxJsStGpsItem()
                Else
                    _GpsItm = value
                End If

            End Set
        End Property

        Public Property Status As String
            Get
                Return _Status
            End Get
            Set(value As String)
                _Status = (String.Empty & value).Trim
            End Set
        End Property

        Public Property DriverID As String
            Get
                Return _DriverID
            End Get
            Set(value As String)
                _DriverID = (String.Empty & value).Trim
            End Set
        End Property

        Public Property CarID As String
            Get
                Return _CarID
            End Get
            Set(value As String)
                _CarID = (String.Empty & value).Trim
            End Set
        End Property

        Public Property TotalKm As Int64
            Get
                Return _TotKm
            End Get
            Set(value As Int64)
                ' Negative values clamp to zero, e.g. -5 stores 0; the same rule guards every
                ' counter below, including values read from JSON.
                If value < 0 Then value = 0
                _TotKm = value
            End Set
        End Property

        Public Property TotalOccKm As Int64
            Get
                Return _TotOccKm
            End Get
            Set(value As Int64)
                If value < 0 Then value = 0
                _TotOccKm = value
            End Set
        End Property

        Public Property Trips As Integer
            Get
                Return _Trips
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                _Trips = value
            End Set
        End Property

        Public Property Fares As Integer
            Get
                Return _Fares
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                _Fares = value
            End Set
        End Property

        Public Property Supplements As Int64
            Get
                Return _Supplements
            End Get
            Set(value As Int64)
                If value < 0 Then value = 0
                _Supplements = value
            End Set
        End Property

        ''' <summary>
        ''' Parses into a new object first; if FromJson fails, no field of this item changes and
        ''' False is returned.
        ''' </summary>
        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
            Try
                Dim jsn As New KsJsnObject
                ' A parse error returns False here; any exception raised while parsing or mapping
                ' is caught below and also gives False.
                If Not jsn.FromJson(JsnText) Then Return (False)
                Return (SetItemDataFromJsnObj(jsn))
            Catch ex As Exception
                Return (False)
            End Try

        End Function

        Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
            Try
                Dim RetVal As Boolean = True

                ' Implicit narrowing cast: a JsnObj of another IKsJsnConvert type throws
                ' InvalidCastException, which is caught and returned as False before any field is
                ' touched.
                Dim MyObj As KsJsnObject = JsnObj

                Dim oBj As New TmxJsonObjHandler : With oBj
                    ' Every lookup result is assigned to BoolVal and the final BoolVal is
                    ' returned; how successive assignments combine is decided by FlgBoolean with
                    ' TriggerTrue off.
                    Dim boolRet As New FlgBoolean(True) : With boolRet
                        .TriggerTrue = False
                        '
                        .BoolVal = oBj.GetValOfObjString(MyObj, cNmeTaxiID, TaxiID)
                        '
                        Dim myGpsObj As KsJsnObject = Nothing
                        ' myGpsObj starts as Nothing, and whatever the lookup leaves in it is
                        ' handed to the GPS item, which reads its own keys.
                        .BoolVal = oBj.GetValOfObjJsObject(MyObj, cNmeMyGps, myGpsObj)
                        ' The GPS item parses its own fields; its result is folded into the same
                        ' flag as the taxi fields.
                        .BoolVal = MyGps.SetItemDataFromJsnObj(myGpsObj)
                        '
                        .BoolVal = oBj.GetValOfObjString(MyObj, cNmeStatus, Status)
                        .BoolVal = oBj.GetValOfObjString(MyObj, cNmeDriver, DriverID)
                        .BoolVal = oBj.GetValOfObjString(MyObj, cNmeCarID, CarID)
                        '
                        .BoolVal = oBj.GetValOfObjInt64(MyObj, cNmeTotKm, TotalKm)
                        .BoolVal = oBj.GetValOfObjInt64(MyObj, cNmeOccKm, TotalOccKm)
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeTrips, Trips)
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeFares, Fares)
                        .BoolVal = oBj.GetValOfObjInt64(MyObj, cNmeSpplt, Supplements)
                        '
                        Return (.BoolVal)
                    End With ' boolRet
                End With ' oBj

            Catch ex As Exception
                Return (False)
            End Try

        End Function

        ''' <summary>
        ''' Builds a fresh KsJsnObject and hands it out only when the final flag is true. Otherwise
        ''' JsnObj is Nothing, and it is also Nothing on an exception, so callers must test the
        ''' return value before using JsnObj.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
            Try
                Dim RetVal As Boolean = True
                Dim MyObj As New KsJsnObject

                Dim oBj As New TmxJsonObjHandler : With oBj
                    Dim boolRet As New FlgBoolean(True) : With boolRet
                        .TriggerTrue = False
                        '
                        '
                        .BoolVal = oBj.SetValOfObjString(MyObj, cNmeTaxiID, TaxiID)
                        ' The GPS item fills an IKsJsnConvert out value, which is narrowed to
                        ' KsJsnObject so it can be nested under "myGps".
                        Dim myGpsObjDmmy As IKsJsnConvert = Nothing
                        .BoolVal = MyGps.SetJsnObjFromItemData(myGpsObjDmmy)
                        Dim myGpsObj As KsJsnObject = myGpsObjDmmy
                        .BoolVal = oBj.SetValOfObjJsObject(MyObj, cNmeMyGps, myGpsObj)
                        .BoolVal = oBj.SetValOfObjString(MyObj, cNmeStatus, Status)
                        .BoolVal = oBj.SetValOfObjString(MyObj, cNmeDriver, DriverID)
                        .BoolVal = oBj.SetValOfObjString(MyObj, cNmeCarID, CarID)
                        '
                        .BoolVal = oBj.SetValOfObjInt64(MyObj, cNmeTotKm, TotalKm)
                        .BoolVal = oBj.SetValOfObjInt64(MyObj, cNmeOccKm, TotalOccKm)
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeTrips, Trips)
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeFares, Fares)
                        .BoolVal = oBj.SetValOfObjInt64(MyObj, cNmeSpplt, Supplements)
                        '
                        If .BoolVal Then
                            JsnObj = MyObj
                        Else
                            JsnObj = Nothing
                        End If

                        Return (.BoolVal)
                    End With ' boolRet
                End With ' oBj


            Catch ex As Exception
                JsnObj = Nothing
                Return (False)
            End Try

        End Function

        ''' <summary>
        ''' Builds the object and then renders it; if building fails, JsnText is left as passed in,
        ''' while an exception clears it.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
            Try
                Dim JsObj As IKsJsnConvert = Nothing
                If SetJsnObjFromItemData(JsObj) Then
                    ' WithFormat is passed through to ToJson unchanged.
                    Return (JsObj.ToJson(JsnText, WithFormat))
                End If
                Return (False)
            Catch ex As Exception
                JsnText = String.Empty
                Return (False)
            End Try

        End Function



    End Class ' TmxJsStTaxiDetItem


    ''' <summary>
    ''' Inhaltsklasse der einzelnen Schicht - descriptive class to exchange the Shifts
    ''' Diese Klasse entstand in der Version 1.0.0.10
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TmxJsStTaxiShiftItem
        Implements IKsJsnItem
        Implements ITmxDbReader

        ''' <summary>
        ''' Both date keys use this 14-digit pattern, from year down to seconds, for reading and for
        ''' writing.
        ''' </summary>
        Private Const cDTEFORMAT As String = "yyyyMMddHHmmss"
        Private Const cNmeShiftID As String = "shiftID"
        Private Const cNmeDteStrt As String = "startDate"
        Private Const cNmeDteEnde As String = "endDate"
        Private Const cNmeDrivrID As String = "driverID"
        Private Const cNmeTaxiID As String = "taxiID"
        Private Const cNmeKmBtwSh As String = "freeKmBetweenShifts"
        Private Const cNmeKmTotal As String = "totalDistance"
        Private Const cNmeKmOccpt As String = "totalOccKm"
        Private Const cNmeTotFare As String = "totalFare"
        Private Const cNmeTotSupp As String = "totalSupplements"
        Private Const cNmeTotTrip As String = "totalTrips"
        '
        ' Value data - daten für die einzelne shift
        '
        Private _ShiftID As Integer = 0
        ''' <summary>
        ''' Neither date has an initialiser, so both start at Date.MinValue until JSON or a reader
        ''' row sets them.
        ''' </summary>
        Private _dteStrt As Date
        Private _dteEnde As Date
        Private _DriverID As String = String.Empty
        Private _TaxiId As String = String.Empty
        ''' <summary>
        ''' These Int32 counters default to 0 and clamp negatives through their setters.
        ''' </summary>
        Private _KmBtwSht As Int32
        Private _KmTotal As Int32
        Private _KmOcc As Int32
        Private _TotFare As Int32
        Private _TotSupp As Int32
        Private _TotTrip As Int32
        ''' <summary>
        ''' Written only by FromDataReader through a private setter; it stays -1 unless the row has
        ''' an fkPers column.
        ''' </summary>
        Private _fkPersID As Integer = -1
        ''' <summary>
        ''' Like the field above, this stays empty unless a reader row has an orgDrv column.
        ''' </summary>
        Private _orgDrv As String = String.Empty
        '
        Public Property ShiftID As Integer
            Get
                Return _ShiftID
            End Get
            Set(value As Integer)
                ' ShiftID is the only numeric property stored without clamping, so a negative id
                ' passes through.
                _ShiftID = value
            End Set
        End Property

        Public Property DateStart() As Date
            Get
                Return _dteStrt
            End Get
            Set(value As Date)
                _dteStrt = value
            End Set
        End Property

        Public Property DateEnd() As Date
            Get
                Return _dteEnde
            End Get
            Set(value As Date)
                _dteEnde = value
            End Set
        End Property

        Public Property DriverID() As String
            Get
                Return _DriverID
            End Get
            Set(value As String)
                ' Same pattern as in the taxi item: Nothing is stored as "" and surrounding blanks
                ' are removed.
                _DriverID = (String.Empty & value).Trim
            End Set
        End Property

        Public Property TaxiID() As String
            Get
                Return _TaxiId
            End Get
            Set(value As String)
                _TaxiId = (String.Empty & value).Trim
            End Set
        End Property

        Public Property KmBtwShifts() As Int32
            Get
                Return _KmBtwSht
            End Get
            Set(value As Int32)
                ' Clamps like the taxi counters, e.g. -3 km stores 0.
                If value < 0 Then value = 0
                _KmBtwSht = value
            End Set
        End Property

        Public Property KmTotal() As Int32
            Get
                Return _KmTotal
            End Get
            Set(value As Int32)
                If value < 0 Then value = 0
                _KmTotal = value
            End Set
        End Property

        Public Property KmOccupied() As Int32
            Get
                Return _KmOcc
            End Get
            Set(value As Int32)
                If value < 0 Then value = 0
                _KmOcc = value
            End Set
        End Property

        Public Property TotalFare() As Int32
            Get
                Return _TotFare
            End Get
            Set(value As Int32)
                If value < 0 Then value = 0
                _TotFare = value
            End Set
        End Property

        Public Property TotalSupplements() As Int32
            Get
                Return _TotSupp
            End Get
            Set(value As Int32)
                If value < 0 Then value = 0
                _TotSupp = value
            End Set
        End Property

        Public Property TotalTrips() As Int32
            Get
                Return _TotTrip
            End Get
            Set(value As Int32)
                If value < 0 Then value = 0
                _TotTrip = value
            End Set
        End Property

        ''' <summary>
        ''' The getter is public but the setter is private, so only this class assigns the value.
        ''' </summary>
        Public Property TmxFkPersID As Integer
            Get
                Return _fkPersID
            End Get
            Private Set(value As Integer)
                _fkPersID = value
            End Set
        End Property

        Public Property TmxOrgDrvID As String
            Get
                Return _orgDrv
            End Get
            Private Set(value As String)
                _orgDrv = (String.Empty & value).Trim
            End Set
        End Property


        ''' <summary>
        ''' Same flow as in the taxi item: a parse failure leaves every field untouched and returns
        ''' False.
        ''' </summary>
        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
            Try
                Dim jsn As New KsJsnObject
                If Not jsn.FromJson(JsnText) Then Return (False)
                Return (SetItemDataFromJsnObj(jsn))
            Catch ex As Exception
                Return (False)
            End Try

        End Function

        Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
            Try
                Dim RetVal As Boolean = True

                ' A JsnObj that is not a KsJsnObject throws here and the method returns False
                ' before any field changes.
                Dim MyObj As KsJsnObject = JsnObj

                Dim oBj As New TmxJsonObjHandler : With oBj
                    Dim bRet As New FlgBoolean(True) : With bRet
                        .TriggerTrue = False
                        '
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeShiftID, ShiftID)
                        ' The start date must parse with cDTEFORMAT, and its result goes into the
                        ' flag.
                        .BoolVal = oBj.GetValOfObjDate(MyObj, cNmeDteStrt, cDTEFORMAT, DateStart)
                        '
                        Dim endStr As String = String.Empty
                        ' The end date has several outcomes. A value in cDTEFORMAT is stored
                        ' directly. The string "inprogress" in any letter case sets the year-2100
                        ' sentinel. Any other string leaves DateEnd unchanged and does not touch
                        ' the flag. If neither a date nor a string can be read, the flag is set
                        ' False.
                        If Not oBj.GetValOfObjDate(MyObj, cNmeDteEnde, cDTEFORMAT, DateEnd) Then
                            If oBj.GetValOfObjString(MyObj, cNmeDteEnde, endStr) Then
                                If endStr.ToLower.Equals("inprogress") Then
                                    ' Assigns the field directly; SetJsnObjFromItemData treats any
                                    ' DateEnd in year 2100 or later as this marker.
                                    _dteEnde = #1/1/2100#
                                End If
                            Else
                                .BoolVal = False
                            End If

                        End If
                        '
                        .BoolVal = oBj.GetValOfObjString(MyObj, cNmeDrivrID, DriverID)
                        .BoolVal = oBj.GetValOfObjString(MyObj, cNmeTaxiID, TaxiID)
                        '
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeKmBtwSh, KmBtwShifts)
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeKmTotal, KmTotal)
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeKmOccpt, KmOccupied)
                        '
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeTotFare, TotalFare)
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeTotSupp, TotalSupplements)
                        .BoolVal = oBj.GetValOfObjInt32(MyObj, cNmeTotTrip, TotalTrips)
                        '

                        Return (.BoolVal)
                    End With ' bRet

                End With ' oBj

            Catch ex As Exception
                Return (False)
            End Try

        End Function

        ''' <summary>
        ''' Same output contract as in the taxi item: JsnObj is set only on success and is Nothing
        ''' otherwise.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
            Try
                Dim RetVal As Boolean = True
                Dim MyObj As New KsJsnObject
                Dim oBj As New TmxJsonObjHandler : With oBj
                    Dim bRet As New FlgBoolean(True) : With bRet
                        .TriggerTrue = False
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeShiftID, ShiftID)
                        .BoolVal = oBj.SetValOfObjDate(MyObj, cNmeDteStrt, cDTEFORMAT, DateStart)
                        ' Round trip of the sentinel: an end date before year 2100 is written in
                        ' cDTEFORMAT, otherwise the literal "InProgress" is written.
                        ' SetItemDataFromJsnObj maps that literal back to the sentinel because it
                        ' compares in lower case.
                        If DateEnd.Year < 2100 Then
                            .BoolVal = oBj.SetValOfObjDate(MyObj, cNmeDteEnde, cDTEFORMAT, DateEnd)
                        Else
                            .BoolVal = oBj.SetValOfObjString(MyObj, cNmeDteEnde, "InProgress")
                        End If
                        '
                        .BoolVal = oBj.SetValOfObjString(MyObj, cNmeDrivrID, DriverID)
                        .BoolVal = oBj.SetValOfObjString(MyObj, cNmeTaxiID, TaxiID)
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeKmBtwSh, KmBtwShifts)
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeKmTotal, KmTotal)
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeKmOccpt, KmOccupied)
                        '
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeTotFare, TotalFare)
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeTotSupp, TotalSupplements)
                        .BoolVal = oBj.SetValOfObjInt32(MyObj, cNmeTotTrip, TotalTrips)
                        '
                        If .BoolVal Then
                            JsnObj = MyObj
                        Else
                            JsnObj = Nothing
                        End If

                        Return (.BoolVal)

                    End With ' bRet
                End With ' oBj

            Catch ex As Exception
                JsnObj = Nothing
                Return (False)
            End Try

        End Function

        ''' <summary>
        ''' Renders through SetJsnObjFromItemData; a failed build returns False and leaves JsnText
        ''' as passed in.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
            Try
                Dim JsObj As IKsJsnConvert = Nothing
                If SetJsnObjFromItemData(JsObj) Then
                    Return (JsObj.ToJson(JsnText, WithFormat))
                End If
                Return (False)
            Catch ex As Exception
                JsnText = String.Empty
                Return (False)
            End Try
        End Function


        ''' <summary>
        ''' Reads only the current row, so the caller must already have called Read with a true
        ''' result; this method never advances the reader.
        ''' </summary>
        Public Function FromDataReader(Reader As SqlDataReader) As Boolean Implements ITmxDbReader.FromDataReader
            Try
                With Reader
                    ' Columns are matched by lower-cased name, so the letter case of SQL aliases
                    ' does not matter. Columns without a Case are skipped, and a repeated name
                    ' assigns twice, with the last value kept.
                    For i As Integer = 0 To .FieldCount - 1

                        Select Case .GetName(i).ToLower
                            '
                            Case "ID".ToLower : ShiftID = .GetInt32(i)
                            Case cNmeDteStrt.ToLower : DateStart = .GetDateTime(i)
                            ' The stored end date is taken as is; only a value in year 2100 or
                            ' later is later written out as "InProgress".
                            Case cNmeDteEnde.ToLower : DateEnd = .GetDateTime(i)
                            Case "fkPers".ToLower : TmxFkPersID = .GetInt32(i)
                            ' The taxi column is read as an integer and turned into text, e.g. 42
                            ' becomes "42"; a column of another type makes GetInt32 throw.
                            Case cNmeTaxiID.ToLower : TaxiID = .GetInt32(i).ToString
                            Case "orgDrv".ToLower : TmxOrgDrvID = .GetString(i)
                            Case "kmBtwSht".ToLower : KmBtwShifts = .GetInt32(i)
                            Case "totDist".ToLower : KmTotal = .GetInt32(i)
                            Case "occDist".ToLower : KmOccupied = .GetInt32(i)
                            Case cNmeTotFare.ToLower : TotalFare = .GetInt32(i)
                            Case "totSpplmnts".ToLower : TotalSupplements = .GetInt32(i)
                            Case cNmeTotTrip.ToLower : TotalTrips = .GetInt32(i)
                                '
                        End Select
                        '
                    Next
                End With
                ' Fields assigned before a failing column keep their new values. A DBNull value
                ' makes the typed getter throw, and the catch then returns False.
                Return (True)
            Catch ex As Exception
                Return (False)
            End Try
        End Function
    End Class ' TmxJsStTaxiShiftItem


End Namespace
