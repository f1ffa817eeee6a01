' Holds one taxi trip record and converts it between JSON text, a KsJsnObject tree and the current
' row of a SqlDataReader. Reading JSON goes from FromJsonText, which parses the text, to
' SetItemDataFromJsnObj, which copies each key into a property through TmxJsonObjHandler. Writing
' goes the other way: ToJsonText calls SetJsnObjFromItemData to build a fresh object and then
' serialises it. Both JSON directions use the same key constants and date format, so a renamed key
' changes reading and writing together. Every load path assigns through the property setters,
' which trim strings and turn negative integers into zero.
Imports ObleZa
Imports System.Data.SqlClient
Imports Weltenor.Common.DataAcc.Interfaces
Imports Weltenor.Common.JSON


Namespace JSON.Milavio

    Public Class TmxJsStTaxiTripItem
        Implements ObleZa.Common.Json.IKsJsnItem, ITmxDbReader

#Region " *** Declarations *** "

        ''' <summary>
        ''' Layout of both JSON date fields on read and write: a 14-digit timestamp, years down to
        ''' seconds, with no separators and no time zone, so the time is kept exactly as written.
        ''' </summary>
        Private Const cDTEFORMAT As String = "yyyyMMddHHmmss"

        ''' <summary>
        ''' JSON key names, shared by the read and write methods; FromDataReader also matches column
        ''' names against their lowercase forms, except for the receipt column.
        ''' </summary>
        Private Const cNmeType As String = "tripType"
        Private Const cNmeID As String = "tripID"
        Private Const cNmeDteStrt As String = "startDate"
        Private Const cNmeDteEnde As String = "endDate"
        Private Const cNmeKmTot As String = "totalKm"
        Private Const cNmeFare As String = "fare"
        Private Const cNmeSppl As String = "supplements"
        Private Const cNmeMapAv As String = "map"
        Private Const cNmeSeat As String = "seatContact"
        Private Const cNmeFlat As String = "flatTrip"
        Private Const cNmeCredit As String = "credit"
        Private Const cNmeReceipt As String = "receipt"
        Private Const cNmeTip As String = "tip"
        Private Const cNmeCustmrId As String = "customerId"
        Private Const cNmeMaxSpeed As String = "maxSpeed"
        Private Const cNmeDistChrge As String = "distanceCharged"
        Private Const cNmeWaitChrge As String = "waitTimeCharged"
        Private Const cNmeWaitCost As String = "waitTimeCost"

        ''' <summary>
        ''' String fields start empty rather than Nothing, so the getters return a usable string
        ''' even before any load.
        ''' </summary>
        Private _TripType As String = String.Empty
        Private _TripId As Integer
        Private _DteStart As Date
        Private _DteEnde As Date
        Private _TotalKm As Integer
        Private _Fare As Integer
        Private _Supplements As Integer
        Private _Map As Boolean
        Private _SeatCont As Boolean
        Private _FlatTrip As Boolean
        Private _Credit As Boolean
        Private _Receipt As Boolean
        Private _Tip As Integer
        Private _CustmID As String = String.Empty
        Private _MaxSpeed As Integer
        Private _DistChrgd As Integer
        Private _TimeChrgd As Integer
        Private _TimeCost As Integer

#End Region

#Region " *** Properties *** "

        Public Property TripType As String
            Get
                Return _TripType

            End Get
            Set(value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so a null input stores "" and " A1 " stores "A1".
                _TripType = (String.Empty & value).Trim
            End Set
        End Property

        Public Property TripID As Integer
            Get
                Return _TripId
            End Get
            Set(value As Integer)
                _TripId = value
            End Set
        End Property

        Public Property dteStart As Date
            Get
                Return _DteStart
            End Get
            Set(value As Date)
                _DteStart = value
            End Set
        End Property

        Public Property dteEnde As Date
            Get
                Return _DteEnde
            End Get
            Set(value As Date)
                _DteEnde = value
            End Set
        End Property

        ''' <summary>
        ''' Private, so TotalKm can only be filled by the three load paths in this class, yet it is
        ''' still read and written under the totalKm key and column.
        ''' </summary>
        Private Property TotalKm As Integer
            Get
                Return _TotalKm
            End Get
            Set(value As Integer)
                _TotalKm = value
            End Set
        End Property

        Public Property Fare As Integer
            Get
                Return _Fare
            End Get
            Set(value As Integer)
                ' Negative amounts are clamped instead of rejected: setting -50 stores 0, while
                ' 120 stays 120. The same rule holds for every integer property except TripID and
                ' TotalKm.
                If value < 0 Then value = 0
                _Fare = value
            End Set
        End Property

        Public Property Supplements As Integer
            Get
                Return _Supplements
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                _Supplements = value
            End Set
        End Property

        Public Property Map As Boolean
            Get
                Return _Map
            End Get
            Set(value As Boolean)
                _Map = value
            End Set
        End Property

        Public Property SeatContact As Boolean
            Get
                Return _SeatCont
            End Get
            Set(value As Boolean)
                _SeatCont = value
            End Set
        End Property

        Public Property FlatTrip As Boolean
            Get
                Return _FlatTrip
            End Get
            Set(value As Boolean)
                _FlatTrip = value
            End Set
        End Property

        Public Property Credit As Boolean
            Get
                Return _Credit
            End Get
            Set(value As Boolean)
                _Credit = value
            End Set
        End Property

        Public Property Receipt As Boolean
            Get
                Return _Receipt
            End Get
            Set(value As Boolean)
                _Receipt = value
            End Set
        End Property

        Public Property Tip As Integer
            Get
                Return _Tip
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                _Tip = value
            End Set
        End Property

        Public Property CustomerID As String
            Get
                Return _CustmID
            End Get
            Set(value As String)
                _CustmID = (String.Empty & value).Trim
            End Set
        End Property

        Public Property MaxSpeed As Integer
            Get
                Return _MaxSpeed
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                _MaxSpeed = value
            End Set
        End Property

        Public Property DistanceCharged As Integer
            Get
                Return _DistChrgd
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                _DistChrgd = value
            End Set
        End Property

        Public Property TimeCharged As Integer
            Get
                Return _TimeChrgd
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                _TimeChrgd = value
            End Set
        End Property

        Public Property TimeCost As Integer
            Get
                Return _TimeCost
            End Get
            Set(value As Integer)
                If value < 0 Then value = 0
                _TimeCost = value
            End Set
        End Property

#End Region

#Region " *** Methods *** "

        ''' <summary>
        ''' Returns False for text the parser rejects and for any exception, so callers only need to
        ''' check the result. A False result after parsing can still leave some properties changed,
        ''' because SetItemDataFromJsnObj fills them one at a time.
        ''' </summary>
        Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText

            Try
                Dim vJsnObj As New ObleZa.Common.Json.KsJsnObject

                ' Only a successful parse hands the object on; the item's properties stay
                ' untouched when parsing fails.
                If vJsnObj.FromJson(JsnText) Then
                    Return SetItemDataFromJsnObj(vJsnObj)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Copies each known key from the JSON object into the matching property. Keys that are not
        ''' listed are ignored. The per-key results are combined in a FlgBoolean, and that combined
        ''' value is what the method returns.
        ''' </summary>
        Public Function SetItemDataFromJsnObj(ByVal JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj

            Try
                Dim vRetVal As Boolean = True
                ' The interface parameter is cast to the concrete KsJsnObject; any other
                ' implementation throws here, and the Catch turns that into False before any
                ' property is touched.
                Dim vKsJsnObj As ObleZa.Common.Json.KsJsnObject = CType(JsnObj, ObleZa.Common.Json.KsJsnObject)

                Dim vJsnHelper As New TmxJsonObjHandler
                Dim vFlgBool As FlgBoolean

                ' The flag starts True with TriggerTrue set to False; every later assignment goes
                ' through FlgBoolean, which decides how each per-key result affects the final
                ' value.
                vFlgBool = New FlgBoolean(True) With {.TriggerTrue = False}

                ' Properties are passed to the helper instead of backing fields, so any value VB
                ' writes back through a ByRef argument goes through the setters and is trimmed or
                ' clamped. Every call runs in order whatever the earlier results, so one bad key
                ' does not stop later keys from loading.
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjString(vKsJsnObj, cNmeType, TripType)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeID, TripID)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjDate(vKsJsnObj, cNmeDteStrt, cDTEFORMAT, dteStart)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjDate(vKsJsnObj, cNmeDteEnde, cDTEFORMAT, dteEnde)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeKmTot, TotalKm)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeFare, Fare)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeSppl, Supplements)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjBool(vKsJsnObj, cNmeMapAv, Map)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjBool(vKsJsnObj, cNmeSeat, SeatContact)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjBool(vKsJsnObj, cNmeFlat, FlatTrip)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjBool(vKsJsnObj, cNmeCredit, Credit)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjBool(vKsJsnObj, cNmeReceipt, Receipt)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeTip, Tip)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjString(vKsJsnObj, cNmeCustmrId, CustomerID)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeMaxSpeed, MaxSpeed)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeDistChrge, DistanceCharged)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeWaitChrge, TimeCharged)
                vFlgBool.BoolVal = vJsnHelper.GetValOfObjInt32(vKsJsnObj, cNmeWaitCost, TimeCost)

                ' An exception part way through the list leaves the earlier properties already
                ' overwritten, so a False result does not mean the item is unchanged.
                Return vFlgBool.BoolVal

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Builds a brand-new JSON object from the current properties under the same keys and date
        ''' format that the read side uses, so the output can be read back by SetItemDataFromJsnObj.
        ''' </summary>
        Public Function SetJsnObjFromItemData(ByRef JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData

            Try
                Dim vRetVal As Boolean = True
                ' Writing into a new local object rather than the caller's one means a failed
                ' build never leaves a half-filled object behind.
                Dim vNewJsnObj As New ObleZa.Common.Json.KsJsnObject
                Dim vJsnHelper As New TmxJsonObjHandler
                Dim vFlgBool As FlgBoolean
                vFlgBool = New FlgBoolean(True) With {.TriggerTrue = False}

                vFlgBool.BoolVal = vJsnHelper.SetValOfObjString(vNewJsnObj, cNmeType, TripType)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeID, TripID)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjDate(vNewJsnObj, cNmeDteStrt, cDTEFORMAT, dteStart)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjDate(vNewJsnObj, cNmeDteEnde, cDTEFORMAT, dteEnde)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeKmTot, TotalKm)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeFare, Fare)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeSppl, Supplements)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjBool(vNewJsnObj, cNmeMapAv, Map)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjBool(vNewJsnObj, cNmeSeat, SeatContact)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjBool(vNewJsnObj, cNmeFlat, FlatTrip)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjBool(vNewJsnObj, cNmeCredit, Credit)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjBool(vNewJsnObj, cNmeReceipt, Receipt)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeTip, Tip)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjString(vNewJsnObj, cNmeCustmrId, CustomerID)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeMaxSpeed, MaxSpeed)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeDistChrge, DistanceCharged)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeWaitChrge, TimeCharged)
                vFlgBool.BoolVal = vJsnHelper.SetValOfObjInt32(vNewJsnObj, cNmeWaitCost, TimeCost)


                ' The caller gets the built object only when the combined flag is True; otherwise,
                ' and on any exception, JsnObj becomes Nothing, so callers must check the return
                ' value before using it.
                If vFlgBool.BoolVal Then
                    JsnObj = vNewJsnObj
                Else
                    JsnObj = Nothing
                End If

                Return vFlgBool.BoolVal

            Catch ex As Exception
                JsnObj = Nothing
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Serialises the item by building a JSON object first and then asking that object for its
        ''' text; WithFormat is passed on unchanged to ToJson.
        ''' </summary>
        Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
            Try
                Dim vRetVal As Boolean = True
                Dim vNewJsnObj As ObleZa.Common.Json.IKsJsnConvert = Nothing

                ' Convert this class to JSON object
                If SetJsnObjFromItemData(vNewJsnObj) Then

                    ' The serialiser's own success flag is returned as is, so a False here can
                    ' come from either the build step or the text conversion.
                    Return vNewJsnObj.ToJson(JsnText, WithFormat)

                Else
                    Return False
                End If
            Catch ex As Exception
                ' JsnText is cleared only when an exception occurs; when the build step just
                ' returns False, the caller's string is left as it was.
                JsnText = String.Empty
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fills the properties from the reader's current row, so the caller must already have
        ''' called Read and got True; with no current row the first getter throws and the method
        ''' returns False.
        ''' </summary>
        Public Function FromDataReader(Reader As SqlDataReader) As Boolean Implements ITmxDbReader.FromDataReader

            Try
                Dim vRetVal As Boolean = True

                With Reader
                    ' Columns are matched by name rather than by position, so the query may return
                    ' them in any order, may include extra columns, which are ignored, and may
                    ' leave columns out, in which case those properties keep their previous
                    ' values.
                    For vCnt As Integer = 0 To .FieldCount - 1
                        ' Both sides are lowercased, so column names match without regard to case,
                        ' for example TripID or TRIPID for tripID.
                        Select Case .GetName(vCnt).ToLower
                            Case cNmeID.ToLower
                                ' The typed getters need the exact SQL type and a non-null value:
                                ' a NULL, or a bigint where an int is expected, throws. The Catch
                                ' then returns False, and any columns that came earlier in the row
                                ' have already been applied.
                                TripID = .GetInt32(vCnt)
                            Case cNmeType.ToLower
                                TripType = .GetString(vCnt)
                            Case cNmeDteStrt.ToLower
                                dteStart = .GetDateTime(vCnt)
                            Case cNmeDteEnde.ToLower
                                dteEnde = .GetDateTime(vCnt)
                            Case cNmeKmTot.ToLower
                                TotalKm = .GetInt32(vCnt)
                            Case cNmeFare.ToLower
                                Fare = .GetInt32(vCnt)
                            Case cNmeSppl.ToLower
                                Supplements = .GetInt32(vCnt)
                            Case cNmeMapAv.ToLower
                                Map = .GetBoolean(vCnt)
                            Case cNmeSeat.ToLower
                                SeatContact = .GetBoolean(vCnt)
                            Case cNmeFlat.ToLower
                                FlatTrip = .GetBoolean(vCnt)
                            Case cNmeCredit.ToLower
                                Credit = .GetBoolean(vCnt)
                            ' This column name is receiptIssued, unlike the receipt key used for
                            ' JSON, so a column named just receipt falls through unmatched and
                            ' Receipt keeps its value.
                            Case "receiptIssued".ToLower
                                Receipt = .GetBoolean(vCnt)
                            Case cNmeTip.ToLower
                                Tip = .GetInt32(vCnt)
                            Case cNmeCustmrId.ToLower
                                CustomerID = .GetString(vCnt)
                            Case cNmeMaxSpeed.ToLower
                                MaxSpeed = .GetInt32(vCnt)
                            Case cNmeDistChrge.ToLower
                                DistanceCharged = .GetInt32(vCnt)
                            Case cNmeWaitChrge.ToLower
                                TimeCharged = .GetInt32(vCnt)
                            Case cNmeWaitCost.ToLower
                                TimeCost = .GetInt32(vCnt)

                        End Select
                    Next
                End With

                Return vRetVal

            Catch ex As Exception
                Return False
            End Try

        End Function

#End Region


    End Class

End Namespace
