' Three JSON message types each implement IKsJsnItem the same way. FromJsonText parses text into a
' KsJsnObject and passes it to SetItemDataFromJsnObj, which reads each named member through
' TmxJsonObjHandler into the properties. SetJsnObjFromItemData does the reverse, and ToJsonText
' serializes the object it builds. Every read or write result is routed into a FlgBoolean whose
' final BoolVal becomes the method's result, and exceptions become False. TmxJsStLogin nests a
' stats object under "stat" and TmxJsStTaxiBriefItem nests a TmxJsStGpsItem under "myGps", each
' converted to and from the child's own JSON form; string properties are trimmed and never hold
' Nothing.
Option Strict On
Option Explicit On
Option Infer Off

Imports Microsoft.VisualBasic.DateAndTime
Imports ObleZa.Common.Json
Imports Weltenor.Common.JSON

Namespace JSON.Milavio
''' <summary>
''' Login message; its JSON must carry a "cmd" member equal to cCommand, otherwise parsing is
''' rejected before any property changes.
''' </summary>
Public Class TmxJsStLogin
    Implements IKsJsnItem

    ''' <summary>
    ''' Written into every serialized Login and compared exactly against the incoming "cmd" value
    ''' when reading.
    ''' </summary>
    Public Const cCommand As String = "Login"

    Private Const cNmeCmd As String = "cmd"
    Private Const cNmeMyId As String = "myId"
    Private Const cNmeSess As String = "session"

    Private Const cNmeLang As String = "language"
    Private Const cNmeCurr As String = "currency"
    Private Const cNmeDec As String = "decimals"
    Private Const cNmeUtc As String = "utc"
    Private Const cNmeFrst As String = "firstname"
    Private Const cNmeLast As String = "lastname"


    Private Const cNmeStat As String = "stat"

    Private _MyId As Integer = 0
    Private _Session As String = String.Empty

    Private _language As String = "en-us"
    Private _currency As String = "EUR"
    Private _decimals As Integer = 2
    ''' <summary>
    ''' Local offset from UTC in whole hours, taken once when the instance is created; at UTC+2 the
    ''' difference is about 2.0 hours and CInt gives 2, and the few ticks between reading Now and
    ''' UtcNow are absorbed by the rounding.
    ''' </summary>
    Private _utc As Integer = CInt(Now.Subtract(Date.UtcNow).TotalHours)
    Private _FirstName As String = String.Empty
    Private _LastName As String = String.Empty

    ''' <summary>
    ''' Kept non-Nothing by the StatBrief setter, because both conversion methods call into _Stats
    ''' without a null check.
    ''' </summary>
    Private _Stats As New TmxJsStStats()


    Public Property MyId() As Integer
        Get
            Return _MyId
        End Get
        Set(ByVal value As Integer)
            _MyId = value
        End Set
    End Property

    Public Property Session() As String
        Get
            Return _Session
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' these string properties never hold Nothing; the same pattern is used by every
            ' trimming setter in this file.
            _Session = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property Language() As String
        Get
            Return _language
        End Get
        Set(ByVal value As String)
            _language = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property Currency() As String
        Get
            Return _currency
        End Get
        Set(ByVal value As String)
            _currency = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property Decimals() As Integer
        Get
            Return _decimals
        End Get
        Set(ByVal value As Integer)
            _decimals = value
        End Set
    End Property

    ''' <summary>
    ''' Has no setter; the value comes from the clock at construction or from the "utc" member when
    ''' a message is parsed.
    ''' </summary>
    Public ReadOnly Property UTC() As Integer
        Get
            Return _utc
        End Get
    End Property

    Public Property FirstName() As String
        Get
            Return _FirstName
        End Get
        Set(ByVal value As String)
            _FirstName = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property LastName() As String
        Get
            Return _LastName
        End Get
        Set(ByVal value As String)
            _LastName = (String.Empty & value).Trim()
        End Set
    End Property


    Public Property StatBrief() As TmxJsStStats
        Get
            Return _Stats
        End Get
        Set(ByVal value As TmxJsStStats)
            _Stats = value
            If (_Stats Is Nothing) Then _Stats = New TmxJsStStats()
        End Set
    End Property

#Region "IKsJSonItem Implementation"

    Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText
        Try
            Dim xJsoTmp As New KsJsnObject()
            ' Only text that parses reaches SetItemDataFromJsnObj; otherwise the result is False
            ' and the properties are left as they were.
            If (xJsoTmp.FromJson(JsnText)) Then Return SetItemDataFromJsnObj(xJsoTmp)
            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function SetItemDataFromJsnObj(ByVal JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj
        Try
            SetItemDataFromJsnObj = True
            ' CType throws InvalidCastException when JsnObj is some other IKsJsnConvert
            ' implementation, and the Catch turns that into False.
            Dim xJsoOwn As KsJsnObject = CType(JsnObj, KsJsnObject)

            ' To HandleNullvalues in JSON Data set its Handler to
            ' fixed values for no Trigger and Null return False
            Dim xJsnHand As New TmxJsonObjHandler
            Dim xChk As New FlgBoolean(True)
            xChk.TriggerTrue = False

            With xJsnHand
                Dim xSVal As String = String.Empty
                ' The command is read into a local first so the check below runs before any
                ' property is overwritten.
                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeCmd, xSVal)
                ' A missing "cmd" leaves xSVal empty, so a message without the member, or with
                ' another command, stops here with False.
                If (xSVal <> cCommand) Then Return False

                ' Results are assigned to xChk.BoolVal instead of returned, so the remaining
                ' members are still read after one fails; the method's outcome is whatever xChk
                ' holds at the end.
                xChk.BoolVal = .GetValOfObjInt32(xJsoOwn, cNmeMyId, MyId)
                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeSess, Session)

                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeLang, Language)
                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeCurr, Currency)

                xChk.BoolVal = .GetValOfObjInt32(xJsoOwn, cNmeDec, Decimals)
                ' The field is passed instead of UTC because a read-only property cannot receive a
                ' value back.
                xChk.BoolVal = .GetValOfObjInt32(xJsoOwn, cNmeUtc, _utc)

                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeFrst, FirstName)
                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeLast, LastName)


                Dim xJsoStats As KsJsnObject = Nothing
                xSVal = String.Empty
                ' The nested stats member is taken as an object, turned back into unformatted text
                ' and handed to TmxJsStStats.FromJsonText, so the stats class does its own field
                ' mapping.
                xChk.BoolVal = .GetValOfObjJsObject(xJsoOwn, cNmeStat, xJsoStats)
                ' If xJsoStats is still Nothing here, this call throws and the Catch returns False
                ' for the whole message.
                xChk.BoolVal = xJsoStats.ToJson(xSVal, False)

                xChk.BoolVal = _Stats.FromJsonText(xSVal)
            End With

            SetItemDataFromJsnObj = xChk.BoolVal
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetJsnObjFromItemData(ByRef JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData
        Try
            SetJsnObjFromItemData = True
            ' A new object is built on each call and is handed out through JsnObj only if xChk
            ' ends True.
            Dim xJsoOwn As New KsJsnObject()
            Dim xChk As FlgBoolean
            With New TmxJsonObjHandler()

                ' this helper class checks all "set" returns on error
                xChk = New FlgBoolean(True)
                xChk.TriggerTrue = False

                ' Always writes the fixed command, so output from this method passes the "cmd"
                ' check in SetItemDataFromJsnObj.
                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeCmd, cCommand)

                xChk.BoolVal = .SetValOfObjInt32(xJsoOwn, cNmeMyId, MyId)
                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeSess, Session)

                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeLang, Language)
                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeCurr, Currency)

                xChk.BoolVal = .SetValOfObjInt32(xJsoOwn, cNmeDec, Decimals)
                xChk.BoolVal = .SetValOfObjInt32(xJsoOwn, cNmeUtc, UTC)

                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeFrst, FirstName)
                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeLast, LastName)


                Dim xJsoStats As New KsJsnObject()
                Dim xJsnData As String = String.Empty
                ' Stats go out as text and are parsed again into a KsJsnObject so they can be
                ' embedded as a nested object under "stat" rather than as a quoted string.
                xChk.BoolVal = _Stats.ToJsonText(xJsnData, False)
                xChk.BoolVal = xJsoStats.FromJson(xJsnData)
                xChk.BoolVal = .SetValOfObjJsObject(xJsoOwn, cNmeStat, xJsoStats)
            End With

            ' On failure JsnObj is set to Nothing, so callers must check the return value before
            ' using it.
            If (xChk.BoolVal) Then
                JsnObj = xJsoOwn
            Else
                JsnObj = Nothing
            End If

            SetJsnObjFromItemData = xChk.BoolVal
        Catch ex As Exception
            JsnObj = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' When building fails or throws there is no explicit Return, so the function yields Boolean's
    ''' default False and JsnText keeps whatever it held on entry.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
        Try
            Dim xJso As IKsJsnConvert = Nothing

            If (SetJsnObjFromItemData(xJso)) Then
                Return xJso.ToJson(JsnText, WithFormat)
            End If

        Catch ex As Exception
        End Try
    End Function

#End Region


End Class

''' <summary>
''' One GPS fix: a date, a longitude/latitude pair and a validity flag, serialized under "utcDate",
''' "lon", "lat" and "valid".
''' </summary>
Public Class TmxJsStGpsItem
    Implements IKsJsnItem

    ''' <summary>
    ''' Date pattern without separators: four-digit year, then two digits each for month, day,
    ''' 24-hour hour, minute and second, 14 characters in all; the same pattern is used for reading
    ''' and writing so the two stay symmetric.
    ''' </summary>
    Private Const cDTEFORMAT As String = "yyyyMMddHHmmss"

    Private Const cNmeDate As String = "utcDate"

    Private Const cNmeLongtde As String = "lon"
    Private Const cNmeLatitde As String = "lat"
    Private Const cNmeIsValid As String = "valid"

    ''' <summary>
    ''' Starting date given as a tick count, kept until a constructor, the setter or a parsed
    ''' "utcDate" replaces it.
    ''' </summary>
    Private _utcDate As Date = New Date(630822816000000000)
    ' define the position
    Private _Longitude As Double
    Private _Latitude As Double

    ''' <summary>
    ''' A default-constructed item is not valid; the flag changes only through the three-argument
    ''' constructor, the setter or a parsed "valid" member.
    ''' </summary>
    Private _IsValid As Boolean = False

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Marks the item valid without checking the ranges of the supplied coordinates.
    ''' </summary>
    Public Sub New(ByVal xGpsDate As Date, ByVal xGpsLongitude As Double, ByVal xGpsLatitude As Double)
        GpsUtcDate = xGpsDate
        GpsLongitude = xGpsLongitude
        GpsLatitude = xGpsLatitude

        GpsIsValid = True
    End Sub

    Public Sub New(ByVal GpsString As String)

    End Sub

    Public Property GpsUtcDate() As Date
        Get
            Return _utcDate
        End Get
        Set(ByVal value As Date)
            _utcDate = value
        End Set
    End Property

    Public Property GpsLongitude() As Double
        Get
            Return _Longitude
        End Get
        Set(ByVal value As Double)
            _Longitude = value
        End Set
    End Property

    Public Property GpsLatitude() As Double
        Get
            Return _Latitude
        End Get
        Set(ByVal value As Double)
            _Latitude = value
        End Set
    End Property

    Public Property GpsIsValid() As Boolean
        Get
            Return _IsValid
        End Get
        Set(ByVal value As Boolean)
            _IsValid = value
        End Set
    End Property

#Region "IKsJSonItem Implementation"

    Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText
        Try
            Dim xJsoTmp As New KsJsnObject()
            If (xJsoTmp.FromJson(JsnText)) Then Return SetItemDataFromJsnObj(xJsoTmp)
            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function SetItemDataFromJsnObj(ByVal JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj
        Try
            SetItemDataFromJsnObj = True
            Dim xJsoOwn As KsJsnObject = CType(JsnObj, KsJsnObject)

            ' To HandleNullvalues in JSON Data set its Handler to
            ' fixed values for no Trigger and Null return False
            Dim xJsnHand As New TmxJsonObjHandler
            Dim xChk As New FlgBoolean(True)
            xChk.TriggerTrue = False

            With xJsnHand
                ' The date text is interpreted with cDTEFORMAT; each result is folded into xChk so
                ' the later members are still read after a failure.
                xChk.BoolVal = .GetValOfObjDate(xJsoOwn, cNmeDate, cDTEFORMAT, GpsUtcDate)
                xChk.BoolVal = .GetValOfObjDouble(xJsoOwn, cNmeLatitde, GpsLatitude)

                xChk.BoolVal = .GetValOfObjDouble(xJsoOwn, cNmeLongtde, GpsLongitude)
                xChk.BoolVal = .GetValOfObjBool(xJsoOwn, cNmeIsValid, GpsIsValid)

            End With

            SetItemDataFromJsnObj = xChk.BoolVal
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetJsnObjFromItemData(ByRef JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData
        Try
            SetJsnObjFromItemData = True
            Dim xJsoOwn As New KsJsnObject()
            Dim xChk As FlgBoolean
            With New TmxJsonObjHandler()

                ' this helper class checks all "set" returns on error
                xChk = New FlgBoolean(True)
                xChk.TriggerTrue = False

                ' Writes with the same format and member names that SetItemDataFromJsnObj reads,
                ' so the item round-trips through its own JSON.
                xChk.BoolVal = .SetValOfObjDate(xJsoOwn, cNmeDate, cDTEFORMAT, GpsUtcDate)
                xChk.BoolVal = .SetValOfObjDouble(xJsoOwn, cNmeLatitde, GpsLatitude)

                xChk.BoolVal = .SetValOfObjDouble(xJsoOwn, cNmeLongtde, GpsLongitude)
                xChk.BoolVal = .SetValOfObjBool(xJsoOwn, cNmeIsValid, GpsIsValid)

            End With

            If (xChk.BoolVal) Then
                JsnObj = xJsoOwn
            Else
                JsnObj = Nothing
            End If

            SetJsnObjFromItemData = xChk.BoolVal
        Catch ex As Exception
            JsnObj = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike the Login version, this returns False explicitly and clears JsnText when an exception
    ''' occurs.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
        Try
            Dim xJso As IKsJsnConvert = Nothing

            If (SetJsnObjFromItemData(xJso)) Then
                Return xJso.ToJson(JsnText, WithFormat)
            End If

            Return False

        Catch ex As Exception
            '  return No valid JSON data
            JsnText = String.Empty
            Return False
        End Try
    End Function

#End Region

End Class

''' <summary>
''' Brief taxi status message: identifiers held as trimmed strings plus the taxi's position nested
''' under "myGps" as a TmxJsStGpsItem object.
''' </summary>
Public Class TmxJsStTaxiBriefItem
    Implements ObleZa.Common.Json.IKsJsnItem

    Private _Intent As Integer = 4
    Private _Level As Integer = 0

    Private cNmeCmd As String = "cmd"
    Private cNmeMyGps As String = "myGps"
    Private cNmeTaxiID As String = "taxiID"

    Private cNmeStatus As String = "status"
    Private cNmeDriver As String = "driverID"
    Private cNmeCarID As String = "carID"

    Private _TaxiID As String = String.Empty

    ''' <summary>
    ''' Kept non-Nothing by the MyGps setter, because parsing and building both call into it
    ''' directly.
    ''' </summary>
    Private _GpsItm As New TmxJsStGpsItem()

    Private _Status As String = String.Empty
    Private _DriverID As String = String.Empty
    Private _CarID As String = String.Empty

    Sub New()
    End Sub


    ''' <summary>
    ''' Values pass through the trimming setters; the GPS item keeps its default state, marked not
    ''' valid, until MyGps is set or a message is parsed.
    ''' </summary>
    Public Sub New(ByVal xTaxiId As String, ByVal xStatus As String, _
    ByVal xDriverId As String, ByVal xCarId As String)
        TaxiID = xTaxiId
        Status = xStatus
        DriverID = xDriverId
        CarID = xCarId

    End Sub

    Public Property TaxiID() As String
        Get
            Return _TaxiID
        End Get
        Set(ByVal value As String)
            _TaxiID = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property MyGps() As TmxJsStGpsItem
        Get
            Return _GpsItm
        End Get
        Set(ByVal value As TmxJsStGpsItem)
            ' Nothing is replaced by a fresh default item so MyGps can always be dereferenced.
            If (value Is Nothing) Then
                _GpsItm = New TmxJsStGpsItem()
            Else
                _GpsItm = value
            End If
        End Set
    End Property

    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property DriverID() As String
        Get
            Return _DriverID
        End Get
        Set(ByVal value As String)
            _DriverID = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property CarID() As String
        Get
            Return _CarID
        End Get
        Set(ByVal value As String)
            _CarID = (String.Empty & value).Trim()
        End Set
    End Property

#Region "IKsJSonItem Implementation"

    Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.FromJsonText
        Try
            Dim xJsoTmp As New KsJsnObject()
            If (xJsoTmp.FromJson(JsnText)) Then Return SetItemDataFromJsnObj(xJsoTmp)
            Return False

        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function SetItemDataFromJsnObj(ByVal JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetItemDataFromJsnObj
        Try
            SetItemDataFromJsnObj = True
            Dim xJsoOwn As KsJsnObject = CType(JsnObj, KsJsnObject)

            ' To HandleNullvalues in JSON Data set its Handler to
            ' fixed values for no Trigger and Null return False
            Dim xJsnHand As New TmxJsonObjHandler
            Dim xChk As New FlgBoolean(True)
            xChk.TriggerTrue = False

            With xJsnHand
                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeTaxiID, TaxiID)

                Dim xJsoGps As KsJsnObject = Nothing
                ' The "myGps" member is extracted as an object and parsed by the GPS item itself,
                ' so its date format and member names stay owned by TmxJsStGpsItem.
                xChk.BoolVal = .GetValOfObjJsObject(xJsoOwn, cNmeMyGps, xJsoGps)
                ' The nested parse result joins the other results in xChk and does not stop the
                ' remaining string members from being read.
                xChk.BoolVal = MyGps.SetItemDataFromJsnObj(xJsoGps)


                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeStatus, Status)
                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeDriver, DriverID)
                xChk.BoolVal = .GetValOfObjString(xJsoOwn, cNmeCarID, CarID)

            End With

            SetItemDataFromJsnObj = xChk.BoolVal
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetJsnObjFromItemData(ByRef JsnObj As ObleZa.Common.Json.IKsJsnConvert) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.SetJsnObjFromItemData
        Try
            SetJsnObjFromItemData = True
            Dim xJsoOwn As New KsJsnObject()
            Dim xChk As FlgBoolean
            With New TmxJsonObjHandler()

                ' this helper class checks all "set" returns on error
                xChk = New FlgBoolean(True)
                xChk.TriggerTrue = False

                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeTaxiID, TaxiID)
                Dim xJsoGps As KsJsnObject = Nothing
                Dim xObj As IKsJsnConvert = Nothing
                ' The GPS item builds its own KsJsnObject, returned through an IKsJsnConvert
                ' reference and cast back so it can be embedded under "myGps".
                xChk.BoolVal = MyGps.SetJsnObjFromItemData(xObj)
                ' CType throws if a different IKsJsnConvert type comes back, and the Catch turns
                ' that into False with JsnObj set to Nothing.
                xJsoGps = CType(xObj, KsJsnObject)

                xChk.BoolVal = .SetValOfObjJsObject(xJsoOwn, cNmeMyGps, xJsoGps)

                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeStatus, Status)
                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeDriver, DriverID)
                xChk.BoolVal = .SetValOfObjString(xJsoOwn, cNmeCarID, CarID)

            End With

            ' As in the other types, JsnObj receives the object only on success, otherwise
            ' Nothing.
            If (xChk.BoolVal) Then
                JsnObj = xJsoOwn
            Else
                JsnObj = Nothing
            End If

            SetJsnObjFromItemData = xChk.BoolVal
        Catch ex As Exception
            JsnObj = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds through SetJsnObjFromItemData and serializes the result; on an exception JsnText is
    ''' cleared and False is returned.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
        Try
            Dim xJso As IKsJsnConvert = Nothing

            If (SetJsnObjFromItemData(xJso)) Then
                Return xJso.ToJson(JsnText, WithFormat)
            End If

            Return False

        Catch ex As Exception
            '  return No valid JSON data
            JsnText = String.Empty
            Return False
        End Try
    End Function

#End Region

End Class
End Namespace
