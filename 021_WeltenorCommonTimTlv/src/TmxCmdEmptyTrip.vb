''' <summary>
''' Represents a TmxCmdEmptyTrip
''' </summary>
''' <remarks></remarks>
<System.Serializable()> _
   Public Class TmxCmdEmptyTrip
   Inherits TmxTexCmdBase

   ''' <summary>
   ''' EventSpan, MaxSpeed and the three position fields are optional and are accepted only
   ''' alongside a valid TripEmptyKm, as prctChkData enforces.
   ''' </summary>
   Private _EventSpan As TmxTimeSpan
   Private _TripEmptyKm As TmxNumeric
   Private _PosDataType As TmxText
   Private _PosData As TmxText
   Private _PosDataE As TmxText
   Private _MaxSpeed As TmxNumeric


   Public Property EventSpan() As TmxTimeSpan
      Get
         Return _EventSpan
      End Get
      Set(ByVal value As TmxTimeSpan)
         _EventSpan = value
      End Set
   End Property


   Public Property TripEmptyKM() As TmxNumeric
      Get
         Return _TripEmptyKm
      End Get
      Set(ByVal value As TmxNumeric)
         _TripEmptyKm = value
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

   Public Property MaxSpeed() As TmxNumeric
      Get
         Return _MaxSpeed
      End Get
      Set(ByVal value As TmxNumeric)
         _MaxSpeed = value
      End Set
   End Property


   ''' <summary>
   ''' Checks the field combination and appends one CR/LF-terminated line to Result for each broken
   ''' rule, returning False if any rule fails. Every message is collected rather than stopping at
   ''' the first position error. An exception appends an ERROR line and returns False.
   ''' </summary>
   Protected Overrides Function prctChkData(ByRef Result As String) As Boolean
      Dim isok As Boolean

      Try
         isok = True
         ' TripEmptyKm is the only mandatory field, and its validity decides which of the two rule
         ' groups below applies.
         If Not _TripEmptyKm.IsValid Then Result &= ("EmptyTrip - Checkdata: No valid ""TripEmptyKm""" & vbCrLf) : isok = False

         ' With a valid distance, the position fields must come as a set: PosDataType and PosData
         ' together, and PosDataE only when both of those are valid.
         If (_TripEmptyKm.IsValid) Then
            If _PosDataType.IsValid And Not _PosData.IsValid Then Result &= ("EmptyTrip - Checkdata: A valid ""PosDataType"" requires a valid ""PosData"" too" & vbCrLf) : isok = False
            If _PosData.IsValid And Not _PosDataType.IsValid Then Result &= ("EmptyTrip - Checkdata: A valid ""PosData"" requires a valid ""PosDataType"" too" & vbCrLf) : isok = False
            If _PosDataE.IsValid And Not (_PosDataType.IsValid And _PosData.IsValid) Then _
               Result &= ("EmptyTrip - Checkdata: A valid ""PosDataE"" requires a valid ""PosDataType"" AND a valid ""PosData"" too" & vbCrLf) : isok = False
         Else
            ' Without a valid distance no optional field may be set, and each valid one adds its
            ' own line; for example, an invalid TripEmptyKm with a valid MaxSpeed and EventSpan
            ' yields three lines and False.
            If _EventSpan.IsValid Then Result &= ("EmptyTrip - Checkdata: ""EventSpan"" is only allowed if ""TripEmptyKm"" is valid" & vbCrLf) : isok = False
            If _MaxSpeed.IsValid Then Result &= ("EmptyTrip - Checkdata: ""MaxSpeed"" is only allowed if  ""TripEmptyKm"" is valid" & vbCrLf) : isok = False
            If _PosDataType.IsValid Then Result &= ("EmptyTrip - Checkdata: ""PosDataType"" is only allowed if ""TripEmptyKm"" is valid" & vbCrLf) : isok = False
            If _PosData.IsValid Then Result &= ("EmptyTrip - Checkdata: ""PosData"" is only allowed if ""TripEmptyKm"" is valid" & vbCrLf) : isok = False
            If _PosDataE.IsValid Then Result &= ("EmptyTrip - Checkdata: ""PosDataE"" is only allowed if ""TripEmptyKm"" is valid" & vbCrLf) : isok = False
         End If

         Return (isok)
      Catch ex As Exception
         Result &= ("EmptyTrip - Checkdata -> ERROR: " & ex.Message & vbCrLf)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Resets the fields, lets tmxTexDataAnalyst split Data, copies each analysed item in and then
   ''' validates. Infos gets the analyst's notes followed by any validation messages. A parse
   ''' failure returns False with only the analyst's notes, and an exception returns False with
   ''' nothing added.
   ''' </summary>
   Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
      Dim oAnalyst As tmxTexDataAnalyst
      Dim myMsg As String
      Try
         prctFromDataString = True
         ' Resetting every field first keeps values from an earlier parse out of this one when the
         ' new data lacks a tag.
         _EventSpan = Nothing
         _TripEmptyKm = Nothing
         _PosDataType = Nothing
         _PosData = Nothing
         _PosDataE = Nothing
         _MaxSpeed = Nothing

         myMsg = String.Empty
         Infos = String.Empty
         oAnalyst = New tmxTexDataAnalyst
         If Not oAnalyst.AnalizeData(Data, Infos) Then Return False
         With oAnalyst
            _SequenceID.SetData(.itmSequenceID)
            _PosData.SetData(.itmPosData)
            _PosDataE.SetData(.itmPosDataE)
            _PosDataType.SetData(.itmPosDataType)
            _EventSpan.SetData(.itmEventSpan)
            _TripEmptyKm.SetData(.itmTripEmptyKM)
            _MaxSpeed.SetData(.itmMaxSpeed)
         End With

         ' The validation outcome, not the parse, decides the return value, so well-formed data
         ' with a forbidden field combination still returns False.
         prctFromDataString = ChkData(myMsg)
         If Not String.IsNullOrEmpty(myMsg) Then
            Infos &= myMsg
         End If
      Catch ex As Exception
         Return False
      End Try
   End Function


   ''' <summary>
   ''' Serialises the fields as tagged lines, optionally wrapped in an XML document. When validation
   ''' fails or an exception occurs it returns an empty string with IsOk False, so failing data is
   ''' not written.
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

         ' Lines are written in this fixed order, and the tag literals rather than the property
         ' names form the output; for example, TripEmptyKM is written as "TripEmptyKm".
         TmxTexDataFields.MakeLine(s, _SequenceID, "SequenceID", AsXml)
         TmxTexDataFields.MakeLine(s, _EventSpan, "EventSpan", AsXml)
         TmxTexDataFields.MakeLine(s, _TripEmptyKm, "TripEmptyKm", AsXml)
         TmxTexDataFields.MakeLine(s, _MaxSpeed, "MaxSpeed", AsXml)
         TmxTexDataFields.MakeLine(s, _PosDataType, "PosDataType", AsXml)
         TmxTexDataFields.MakeLine(s, _PosData, "PosData", AsXml)
         TmxTexDataFields.MakeLine(s, _PosDataE, "PosDataE", AsXml)

         ' Trim with a character array strips any run of CR and LF characters from both ends, so
         ' the last line's break is dropped and the XML branch can add its own before the closing
         ' element.
         s = s.Trim(vbCrLf.ToCharArray)
         If AsXml Then
            xs = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>" & vbCrLf & _
                 "<TmxTEXxml vers=""1.0"">" & vbCrLf
            xs &= TmxTexDataFields.MakeXmlO("EmptyTrip") & vbCrLf
            xs &= s
            xs &= vbCrLf & TmxTexDataFields.MakeXmlC("EmptyTrip")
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
