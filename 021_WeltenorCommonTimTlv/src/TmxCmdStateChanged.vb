' Parses, validates and writes a state-change record: prctFromDataString resets the fields, lets
' tmxTexDataAnalyst split the input and copies each item, then derives an event time from the
' positioning string when none was supplied, before validating. prctChkData tells apart an event
' with a state or position, a power-fail report, a single position and a driver-absence record.
' When a validated record carries both driver-absence fields, the whole input is kept, and
' GetDrvAbsObj re-parses it as a TmxCmdDriverAbsent, so GetDrvAbsObj needs a preceding parse.
' prctToDataString validates again and writes the position, time and state fields, but not the
' driver-absence ones.
Imports System.Linq

''' <summary>
''' Represents a TmxCmdStateChanged
''' </summary>
''' <remarks></remarks>
<System.Serializable()> _
Public Class TmxCmdStateChanged
   Inherits TmxTexCmdBase

   Private _EventTime As TmxDate
   Private _SeatContact As TmxBoolean
   Private _Speed As TmxNumeric
   Private _PowerFail As TmxTimeSpan
   Private _TaxiOcc As TmxBoolean
   Private _PosData As TmxText
   Private _PosDataE As TmxText
   Private _PosDataType As TmxText
   Private _DrvrAbsnt As TmxTimeSpan
   Private _DrvrAbsntKm As TmxNumeric
   ''' <summary>
   ''' Holds the whole input text of the last parse that validated and carried both driver-absence
   ''' fields, and is empty otherwise; GetDrvAbsObj re-parses this text.
   ''' </summary>
   Private _RawDataDrv As String = String.Empty

   Public Property EventTime() As TmxDate
      Get
         Return _EventTime
      End Get
      Set(ByVal value As TmxDate)
         _EventTime = value
      End Set
   End Property

   Public Property SeatContact() As TmxBoolean
      Get
         Return _SeatContact
      End Get
      Set(ByVal value As TmxBoolean)
         _SeatContact = value
      End Set
   End Property

   Public Property Speed() As TmxNumeric
      Get
         Return _Speed
      End Get
      Set(ByVal value As TmxNumeric)
         _Speed = value
      End Set
   End Property

   Public Property PowerFail() As TmxTimeSpan
      Get
         Return _PowerFail
      End Get
      Set(ByVal value As TmxTimeSpan)
         _PowerFail = value
      End Set
   End Property

   Public Property TaxiOccupied() As TmxBoolean
      Get
         Return _TaxiOcc
      End Get
      Set(ByVal value As TmxBoolean)
         _TaxiOcc = value
      End Set
   End Property

   Public Property PosData() As TmxText
      Get
         Return _PosData
      End Get
      Set(ByVal value As TmxText)
         _PosData = value
      End Set
   End Property

   Public Property PosDataE() As TmxText
      Get
         Return _PosDataE
      End Get
      Set(ByVal value As TmxText)
         _PosDataE = value
      End Set
   End Property

   Public Property PosDataType() As TmxText
      Get
         Return _PosDataType
      End Get
      Set(ByVal value As TmxText)
         _PosDataType = value
      End Set
   End Property

   Public Property DriverAbsentTime() As TmxTimeSpan
      Get
         Return _DrvrAbsnt
      End Get
      Set(ByVal value As TmxTimeSpan)
         _DrvrAbsnt = value
      End Set
   End Property

   Public Property DriverAbsentKm() As TmxNumeric
      Get
         Return _DrvrAbsntKm
      End Get
      Set(ByVal value As TmxNumeric)
         _DrvrAbsntKm = value
      End Set
   End Property

   ''' <summary>
   ''' True only when both the absence time and the absence distance are valid. For records without
   ''' an event time, it also switches off the position and power-fail rules in prctChkData.
   ''' </summary>
   Public ReadOnly Property IsDriverAbsent() As Boolean
      Get
         Return _DrvrAbsnt.IsValid And _DrvrAbsntKm.IsValid
      End Get
   End Property

   ''' <summary>
   ''' Returns a TmxCmdDriverAbsent built by re-parsing the stored raw text, or Nothing when no
   ''' absence is recorded, the re-parse fails or an exception occurs. Setting DriverAbsentTime and
   ''' DriverAbsentKm through the properties does not touch the stored text, which stays as the last
   ''' parse left it.
   ''' </summary>
   Public Function GetDrvAbsObj() As TmxCmdDriverAbsent
      Dim res As TmxCmdDriverAbsent
      Dim obj As TmxCmdDriverAbsent
      Try

         res = Nothing

         If IsDriverAbsent Then
            obj = New TmxCmdDriverAbsent
            If obj.FromDataString(_RawDataDrv) Then
               res = obj
            End If
         End If
      Catch ex As Exception
         res = Nothing
      End Try
      Return res
   End Function

   Protected Overrides Function prctChkData(ByRef Result As String) As Boolean
      Dim isok As Boolean
      Dim allok As Boolean

      Try
         allok = True
         isok = True
         ' At least one of these eight fields must be valid, and the driver-absence pair is not
         ' counted. A record holding only DriverAbsentTime and DriverAbsentKm therefore fails here
         ' with "Not any valid data".
         If Not (_EventTime.IsValid Or _
                 _PosData.IsValid Or _
                 _PosDataE.IsValid Or _
                 _PosDataType.IsValid Or _
                 _PowerFail.IsValid Or _
                 _SeatContact.IsValid Or _
                 _TaxiOcc.IsValid Or _
                 _Speed.IsValid) Then Result &= ("StateChanged - Checkdata: Not any valid data available" & vbCrLf) : isok = False : GoTo Read_Done

         ' Position fields must form a set in every record: PosDataType with PosData, and PosDataE
         ' only with both. The first broken rule jumps to Read_Done and skips the shape rules.
         If _PosDataType.IsValid And Not _PosData.IsValid Then Result &= ("StateChanged - Checkdata: A valid ""PosDataType"" requires a valid ""PosData"" too" & vbCrLf) : isok = False : GoTo Read_Done
         If _PosData.IsValid And Not _PosDataType.IsValid Then Result &= ("StateChanged - Checkdata: A valid ""PosData"" requires a valid ""PosDataType"" too" & vbCrLf) : isok = False : GoTo Read_Done
         If _PosDataE.IsValid And Not (_PosDataType.IsValid And _PosData.IsValid) Then _
            Result &= ("StateChanged - Checkdata: A valid ""PosDataE"" requires a valid ""PosDataType"" AND a valid ""PosData"" too" & vbCrLf) : isok = False : GoTo Read_Done

         ' A valid EventTime, whether supplied or derived from the position in prctFromDataString,
         ' needs some state to report: SeatContact, TaxiOcc, Speed, or a position type with
         ' PosData or PosDataE.
         If _EventTime.IsValid Then
            'EventTime is set: 
            '==> data used at driverchange
            If Not (_SeatContact.IsValid Or _
                    _TaxiOcc.IsValid Or _
                    _Speed.IsValid Or _
                    (_PosDataType.IsValid And (_PosData.IsValid Or _PosDataE.IsValid))) Then _
               Result &= ("StateChanged - Checkdata: A valid ""EventTime"" requires a valid ""SeatContact"", a valid ""TaxiOcc"" or a vaild ""Speed""-tag or a valid position (""$GPRMC"")" & vbCrLf) : allok = False
         Else
            'no EventTime
            '==> Powerfail, non relevent Pos data or Driver absent 
            If IsDriverAbsent Then
               'Cmd and EventTime will not be created, if DriverAbsent is set !

            Else
               ' Without EventTime, driver absence or PowerFail, the record must be a single
               ' position: PosDataType with PosData, and no PosDataE.
               If Not _PowerFail.IsValid Then
                  If Not (_PosDataType.IsValid And _PosData.IsValid) Then
                     Result &= ("StateChanged - Checkdata: If ""EventTime"" and ""Powerfail"" not valid a valid Postition (""PosDataType"" and ""PosData"") is required" & vbCrLf) : allok = False
                  ElseIf _PosDataE.IsValid Then
                     Result &= ("StateChanged - Checkdata: A valid ""PosDataE"" is not allowed in this context (only a single point of position)" & vbCrLf) : allok = False
                  End If
               ElseIf _Speed.IsValid Or _EventTime.IsValid Or _SeatContact.IsValid Or _TaxiOcc.IsValid Then
                  ' With PowerFail valid, any valid Speed, SeatContact or TaxiOcc adds this
                  ' message; for example, PowerFail together with Speed.
                  Result &= ("StateChanged - Checkdata: Valid ""Speed"", ""EventTime"", ""SeatContact"" or ""TaxiOcc"" is not allowed while ""Powerfail"" is valid" & vbCrLf) : allok = False
               End If
            End If
         End If
Read_Done:

         Return isok
      Catch ex As Exception
         Result &= ("StateChanged - Checkdata -> ERROR: " & ex.Message & vbCrLf)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Resets all fields and the stored raw text, copies each analysed item and fills a missing
   ''' EventTime from the position string. It then validates and returns that outcome, appending the
   ''' validation messages to the analyst's notes in Infos. A parse failure or an exception returns
   ''' False.
   ''' </summary>
   Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
      Dim oAnalyst As tmxTexDataAnalyst
      Dim myMsg As String
      Dim dt As DateTime
      Dim ok As Boolean

      Try
         prctFromDataString = True
         ' Resetting everything, including _RawDataDrv, keeps a previous record's values and
         ' driver-absence text out of this one.
         _PosData = Nothing
         _PosDataE = Nothing
         _PosDataType = Nothing
         _SeatContact = Nothing
         _TaxiOcc = Nothing
         _PowerFail = Nothing
         _EventTime = Nothing
         _Speed = Nothing
         _DrvrAbsnt = Nothing
         _DrvrAbsntKm = Nothing
         _RawDataDrv = String.Empty


         myMsg = String.Empty
         Infos = String.Empty
         oAnalyst = New tmxTexDataAnalyst
         If Not oAnalyst.AnalizeData(Data, Infos) Then Return False
         With oAnalyst
            _SequenceID.SetData(.itmSequenceID)
            _PosData.SetData(.itmPosData)
            _PosDataE.SetData(.itmPosDataE)
            _PosDataType.SetData(.itmPosDataType)
            _EventTime.SetData(.itmEventTime)
            _SeatContact.SetData(.itmSeatContact)
            _TaxiOcc.SetData(.itmTaxiOccupied)
            _Speed.SetData(.itmSpeed)
            _PowerFail.SetData(.itmPowerFail)
            _DrvrAbsnt.SetData(.itmDriverAbsentTime)
            _DrvrAbsntKm.SetData(.itmDriverAbsentKm)

            ' Applies only when the record has no EventTime of its own. PosData is preferred,
            ' PosDataE is used only if PosData is absent, and both are read with the analyst's raw
            ' position type.
            If Not _EventTime.IsValid Then
               If _PosData.IsValid Then
                  ' The found date is moved to the machine's local time zone (a value of
                  ' Unspecified kind counts as UTC) and passed on as a 14-digit yyyyMMddHHmmss
                  ' string. The derived EventTime then sends the record into the EventTime rules
                  ' of prctChkData.
                  If .GetDateOfPosStr(.itmPosDataType.Value, .itmPosData.Value, dt) Then
                     'Get the target date from the Positioning String
                     _EventTime.FromDataString(dt.ToLocalTime.ToString("yyyyMMddHHmmss"))
                  End If
               ElseIf _PosDataE.IsValid Then
                  If .GetDateOfPosStr(.itmPosDataType.Value, .itmPosDataE.Value, dt) Then
                     'Get the target date from the Positioning String
                     _EventTime.FromDataString(dt.ToLocalTime.ToString("yyyyMMddHHmmss"))
                  End If
               End If
            End If
         End With

         ok = ChkData(myMsg)
         ' The raw input is kept only after a passing check with both absence fields valid, and
         ' GetDrvAbsObj relies on it.
         If ok And (IsDriverAbsent) Then _RawDataDrv = Data
         prctFromDataString = ok


         If Not String.IsNullOrEmpty(myMsg) Then
            Infos &= myMsg
         End If
      Catch ex As Exception
         Return False
      End Try
   End Function


   ''' <summary>
   ''' Serialises the position fields first, then EventTime and the state fields, as tagged lines or
   ''' inside a StateChanged element of an XML document; the driver-absence fields are not written.
   ''' Invalid data or an exception yields an empty string with IsOk False.
   ''' </summary>
   Protected Overrides Function prctToDataString(ByVal AsXml As Boolean, ByRef IsOk As Boolean) As String
      Dim xs As String
      Dim s As String

      Try

         IsOk = ChkData()
         If Not IsOk Then
            Return String.Empty
         End If
         xs = String.Empty
         s = String.Empty

         TmxTexDataFields.MakeLine(s, _SequenceID, "SequenceID", AsXml)
         TmxTexDataFields.MakeLine(s, _PosDataType, "PosDataType", AsXml)
         TmxTexDataFields.MakeLine(s, _PosData, "PosData", AsXml)
         TmxTexDataFields.MakeLine(s, _PosDataE, "PosDataE", AsXml)

         ' A derived EventTime is written here like a supplied one, so serialising and re-parsing
         ' produces an explicit EventTime tag.
         TmxTexDataFields.MakeLine(s, _EventTime, "EventTime", AsXml)
         TmxTexDataFields.MakeLine(s, _SeatContact, "SeatContact", AsXml)
         TmxTexDataFields.MakeLine(s, _TaxiOcc, "TaxiOccupied", AsXml)
         TmxTexDataFields.MakeLine(s, _PowerFail, "PowerFail", AsXml)
         TmxTexDataFields.MakeLine(s, _Speed, "Speed", AsXml)


         s = s.Trim(vbCrLf.ToCharArray)
         If AsXml Then
            xs = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf & _
                 "<TmxTEXxml vers=""1.0"">" & vbCrLf
            xs &= TmxTexDataFields.MakeXmlO("StateChanged") & vbCrLf
            xs &= s
            xs &= vbCrLf & TmxTexDataFields.MakeXmlC("StateChanged")
            xs &= vbCrLf & "</TmxTEXxml>"
         Else
            xs = s
         End If
         prctToDataString = xs.Trim(vbCrLf.ToCharArray)

      Catch ex As Exception
         prctToDataString = String.Empty
         IsOk = False
      End Try

   End Function

End Class
