' Models an empty-trip command in which TripEmptyKm is mandatory and EventSpan, SeatContact,
' MaxSpeed and a position group are optional. prctFromDataString fills the fields from a
' tmxTexDataAnalyst parse and runs ChkData, appending its messages to Infos. prctToDataString
' serializes only data that passes ChkData, in a fixed field order, as plain lines or inside an
' XML envelope with an EmptyTripBS element. prctChkData makes every optional field depend on a
' valid TripEmptyKm.
Option Strict On
#If (CONF_LANG_GER > 0) OrElse (CONF_LANG_ENG > 0) OrElse (CONF_LANG_ITA > 0) Then
Imports System
#End If

#If (True) AndAlso _
((CONF_LANG_GER > 0) OrElse (CONF_LANG_ENG > 0) OrElse (CONF_LANG_ITA > 0)) AndAlso _
((CONF_MDF_YEVO > 0) OrElse (CONF_MDF_SET > 0)) Then
 ''' <summary>
 ''' Compiled only when a language constant is above zero and CONF_MDF_YEVO or CONF_MDF_SET is above
 ''' zero too; with no constructor declared, every field is Nothing until assigned through its
 ''' property.
 ''' </summary>
 <Serializable()> Public Class TmxCmdEmptyTripBS
     Inherits TmxTexCmdBase


     '-----------------------------------------------------------------
     '   Parameters
     '-----------------------------------------------------------------
     Private _EventSpan As TmxTimeSpan
     Private _TripEmptyKm As TmxNumeric
     Private _SeatContact As TmxBoolean
     Private _PosDataType As TmxText
     Private _PosData As TmxText
     Private _PosDataE As TmxText
     Private _MaxSpeed As TmxNumeric


     '-----------------------------------------------------------------
     Public Property EventSpan() As TmxTimeSpan
         Get
             Return Me._EventSpan
         End Get
         Set(ByVal value As TmxTimeSpan)
             Me._EventSpan = value
         End Set
     End Property
     Public Property TripEmptyKM() As TmxNumeric
         Get
             Return Me._TripEmptyKm
         End Get
         Set(ByVal value As TmxNumeric)
             Me._TripEmptyKm = value
         End Set
     End Property
     Public Property SeatContact() As TmxBoolean
         Get
             Return Me._SeatContact
         End Get
         Set(ByVal value As TmxBoolean)
             Me._SeatContact = value
         End Set
     End Property
     Public Property PosData() As TmxText
         Get
             Return Me._PosData
         End Get
         Set(ByVal value As TmxText)
             Me._PosData = value
         End Set
     End Property
     Public Property PosDataE() As TmxText
         Get
             Return Me._PosDataE
         End Get
         Set(ByVal value As TmxText)
             Me._PosDataE = value
         End Set
     End Property
     Public Property PosDataType() As TmxText
         Get
             Return Me._PosDataType
         End Get
         Set(ByVal value As TmxText)
             Me._PosDataType = value
         End Set
     End Property
     Public Property MaxSpeed() As TmxNumeric
         Get
             Return Me._MaxSpeed
         End Get
         Set(ByVal value As TmxNumeric)
             Me._MaxSpeed = value
         End Set
     End Property


     '-----------------------------------------------------------------
     '   Function to check the current parameters
     '-----------------------------------------------------------------
     Protected Overrides Function prctChkData(ByRef Result As String) As Boolean
         ' All rules run and each failure appends its own line to Result, so a False result lists
         ' every problem found.
         Try
             ' Check the data and generates the warnings
             ' -------------------------------------------------------------------------------
             prctChkData = True

             ' Is EventSpan & SeatContact & co valids?
             ' -------------------------------------------------------------------------------
             If (Not Me._TripEmptyKm.IsValid) Then
                 Result &= "EmptyTripBS - Checkdata: No valid ""TripEmptyKm""" & vbNewLine
                 prctChkData = False
             End If
             ' With a valid TripEmptyKm only the position group is constrained: PosDataType and
             ' PosData must be valid together, and PosDataE needs both.
             If (Me._TripEmptyKm.IsValid) Then
                 If (Me._PosDataType.IsValid) And (Not Me._PosData.IsValid) Then
                     Result &= "EmptyTripBS - Checkdata: A valid ""PosDataType"" requires a valid ""PosData"" too" & vbNewLine
                     prctChkData = False
                 End If
                 If (Me._PosData.IsValid) And (Not Me._PosDataType.IsValid) Then
                     Result &= "EmptyTripBS - Checkdata: A valid ""PosData"" requires a valid ""PosDataType"" too" & vbNewLine
                     prctChkData = False
                 End If
                 If (Me._PosDataE.IsValid) And (Not ((Me._PosDataType.IsValid) And (Me._PosData.IsValid))) Then
                     Result &= "EmptyTripBS - Checkdata: A valid ""PosDataE"" requires a valid ""PosDataType"" AND a valid ""PosData"" too" & vbNewLine
                     prctChkData = False
                 End If

             Else
                 ' Without a valid TripEmptyKm, EventSpan, SeatContact, MaxSpeed and each position
                 ' field must all be invalid. Example: TripEmptyKm invalid with EventSpan and
                 ' PosData valid gives three messages, one for the missing distance and one per
                 ' present field, and returns False.
                 If (Me._EventSpan.IsValid) Then
                     Result &= "EmptyTripBS - Checkdata: ""EventSpan"" is only allowed if ""TripEmptyKmBS"" is valid" & vbNewLine
                     prctChkData = False
                 End If
                 If (Me._SeatContact.IsValid) Then
                     Result &= "EmptyTripBS - Checkdata: ""SeatContact"" is only allowed if ""TripEmptyKmBS"" is valid" & vbNewLine
                     prctChkData = False
                 End If
                 If (Me._MaxSpeed.IsValid) Then
                     Result &= "EmptyTripBS - Checkdata: ""MaxSpeed"" is only allowed if ""TripEmptyKmBS"" is valid" & vbNewLine
                     prctChkData = False
                 End If
                 If (Me._PosDataType.IsValid) Then
                     Result &= "EmptyTripBS - Checkdata: ""PosDataType"" is only allowed if ""TripEmptyKmBS"" is valid" & vbNewLine
                     prctChkData = False
                 End If
                 If (Me._PosData.IsValid) Then
                     Result &= "EmptyTripBS - Checkdata: ""PosData"" is only allowed if ""TripEmptyKmBS"" is valid" & vbNewLine
                     prctChkData = False
                 End If
                 If (Me._PosDataE.IsValid) Then
                     Result &= "EmptyTripBS - Checkdata: ""PosDataE"" is only allowed if ""TripEmptyKmBS"" is valid" & vbNewLine
                     prctChkData = False
                 End If
             End If

         Catch ex As Exception
             ' An exception while checking adds its message to Result and reports failure instead
             ' of propagating.
             Result &= "EmptyTripBS - Checkdata -> ERROR: " & ex.Message & vbNewLine
             Return (False)
         End Try
     End Function


     '-----------------------------------------------------------------
     '   Function to fill the data from a command sequence
     '-----------------------------------------------------------------
     Protected Overrides Function prctFromDataString(ByVal Data As String, ByRef Infos As String) As Boolean
         Dim tmpAnalist As tmxTexDataAnalyst
         Dim tmpResult As String

         Try
             ' Convert the data using the data analist
             ' -------------------------------------------------------------------------------
             prctFromDataString = True
             Me._EventSpan = Nothing
             Me._TripEmptyKm = Nothing
             Me._SeatContact = Nothing
             Me._PosDataType = Nothing
             Me._PosData = Nothing
             Me._PosDataE = Nothing
             Me._MaxSpeed = Nothing

             ' Extract from the response the parameters
             ' -------------------------------------------------------------------------------
             tmpResult = String.Empty
             Infos = String.Empty
             tmpAnalist = New tmxTexDataAnalyst
             ' If the analyser fails, the method returns False with Infos holding only what
             ' AnalizeData wrote.
             If Not (tmpAnalist.AnalizeData(Data, Infos)) Then
                 Return (False)
             End If

             With tmpAnalist
                 Me._SequenceID.SetData(.itmSequenceID)
                 Me._PosData.SetData(.itmPosData)
                 Me._PosDataE.SetData(.itmPosDataE)
                 Me._PosDataType.SetData(.itmPosDataType)
                 Me._EventSpan.SetData(.itmEventSpan)
                 Me._SeatContact.SetData(.itmSeatContact)
                 Me._TripEmptyKm.SetData(.itmTripEmptyKM)
                 Me._MaxSpeed.SetData(.itmMaxSpeed)
             End With

             ' Check the data and generates the warnings
             ' -------------------------------------------------------------------------------
             If Not (Me.ChkData(tmpResult)) Then
                 prctFromDataString = False
             End If
             If Not (String.IsNullOrEmpty(tmpResult)) Then
                 Infos &= tmpResult
             End If

         Catch ex As Exception
             Return (False)
         End Try
     End Function


     '-----------------------------------------------------------------
     '   Function to generate the data string
     '-----------------------------------------------------------------
     Protected Overrides Function prctToDataString(ByVal AsXml As Boolean, ByRef IsOk As Boolean) As String
         Dim sData As String
         Dim sAux As String

         Try
             ' The check messages are discarded; a failing rule gives an empty string with IsOk
             ' False, so nothing partial is written.
             IsOk = Me.ChkData("")
             If Not (IsOk) Then
                 Return (String.Empty)
             End If
             sAux = String.Empty
             sData = String.Empty

             ' Fill in the output the parameters
             ' -------------------------------------------------------------------------------
             TmxTexDataFields.MakeLine(sData, Me._SequenceID, "SequenceID", AsXml)
             TmxTexDataFields.MakeLine(sData, Me._EventSpan, "EventSpan", AsXml)
             TmxTexDataFields.MakeLine(sData, Me._SeatContact, "SeatContact", AsXml)
             TmxTexDataFields.MakeLine(sData, Me._TripEmptyKm, "TripEmptyKm", AsXml)
             TmxTexDataFields.MakeLine(sData, Me._MaxSpeed, "MaxSpeed", AsXml)
             TmxTexDataFields.MakeLine(sData, Me._PosDataType, "PosDataType", AsXml)
             TmxTexDataFields.MakeLine(sData, Me._PosData, "PosData", AsXml)
             TmxTexDataFields.MakeLine(sData, Me._PosDataE, "PosDataE", AsXml)
             ' Removing CR and LF at both ends drops the newline after the last field line, so the
             ' wrapper below adds exactly one before the closing tag.
             sData = sData.Trim(ChrW(13), ChrW(10))

             ' Add the xml main headers and footers
             ' -------------------------------------------------------------------------------
             If (AsXml) Then
                 ' The XML form declares ISO-8859-1 and wraps the lines in a TmxTEXxml root of
                 ' version 1.0 around an EmptyTripBS element; the plain form is the field lines
                 ' alone.
                 sAux = "<?xml version=" & ChrW(34) & "1.0" & ChrW(34) & " encoding=" & ChrW(34) & "ISO-8859-1" & ChrW(34) & "?>" & vbNewLine
                 sAux &= "<TmxTEXxml vers=" & ChrW(34) & "1.0" & ChrW(34) & ">" & vbNewLine

                 sAux &= TmxTexDataFields.MakeXmlO("EmptyTripBS") & vbNewLine
                 sAux &= sData
                 sAux &= vbNewLine & TmxTexDataFields.MakeXmlC("EmptyTripBS")
                 sAux &= vbNewLine & "</TmxTEXxml>"
             Else
                 sAux = sData
             End If


             Return (sAux.Trim(ChrW(13), ChrW(10)))
         Catch ex As Exception
             ' Any exception gives an empty string with IsOk False, the same result as a failed
             ' check.
             IsOk = False
             Return (String.Empty)
         End Try
     End Function

 End Class
#End If
