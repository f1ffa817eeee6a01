' Collects the field names, the XML header and tag strings, and the object names of the TmxTEX
' text format, plus shared helpers that turn ITmxTexDecoding fields into output lines. MakeLine
' asks a field for its wire text and wraps it either as an escaped XML element or as a "Name:
' value" line. It then indents the line and appends it to a Result string owned by the caller, so
' repeated calls build up a whole record. Invalid fields are skipped without error, while a field
' whose text cannot be produced makes MakeLine return False. MakeXmlO and MakeXmlC build the tags
' around elements.
Imports System.Xml

Public Class TmxTexDataFields
  Public Const cSEQUENCEID As String = "SequenceID"
  Public Const cPOWERFAIL As String = "PowerFail"
  Public Const cTRIPTIP As String = "TripTip"
  Public Const cTRIPDISTMODEKM As String = "TripDistModeKm"
  Public Const cTRIPEMPTYKM As String = "TripEmptyKm"
  Public Const cTRIPOCCKM As String = "TripOccKm"
  Public Const cTRIPPAYMCARD As String = "TripPaymCard"
  Public Const cTRIPPAYMCARDDTA As String = "TripPaymCardDta"
  Public Const cTRIPRCPTISSD As String = "TripRcptIssd"
  Public Const cTRIPRCPTDTA As String = "TripRcptDta"
  Public Const cTRIPCUSTMID As String = "TripCustmID"
  Public Const cTRIPCUSTMDTA As String = "TripCustmDta"
  Public Const cTRIPFLAT As String = "TripFlat"
  Public Const cTRIPTARIFFSTAGE As String = "TripTariffStage"
  Public Const cTRIPSUPPLEMENTS As String = "TripSupplements"
  Public Const cTRIPWAITTME As String = "TripWaitTme"
  Public Const cTRIPWAITTMECST As String = "TripWaitTmeCst"
  Public Const cTRIPWAITTMEKM As String = "TripWaitTmeKm"
  Public Const cPOSDATATYPE As String = "PosDataType"
  Public Const cPOSDATA As String = "PosData"
  Public Const cPOSDATAE As String = "PosDataE"
  Public Const cKMBETWSHIFTS As String = "KmBetwShifts"
  Public Const cTAXIOCCUPIED As String = "TaxiOccupied"
  Public Const cSEATCONTACT As String = "SeatContact"
  Public Const cEVENTTIME As String = "EventTime"
  Public Const cEVENTSPAN As String = "EventSpan"    'Zeitspanne aus historischen Events bei aufeinander folgenden Data.
  Public Const cMAXSPEED As String = "MaxSpeed"      'Max.Geschwindigkeit aus historischen Events bei aufeinander folgenden Data.
  Public Const cCARID As String = "CarID"
  Public Const cSHTNBREMTTRPS As String = "ShtNbrEmptTrps"
  Public Const cSHTWAITTMECST As String = "ShtWaitTmeCst"
  Public Const cSHTDISTTRVCST As String = "ShtDistTrvCst"
  Public Const cSHTPAYMCARDTO As String = "ShtPaymCardTO"
  Public Const cSHTTOTPAYMCARDTO As String = "ShtTotPaymCardTO"
  Public Const cSHTSPECTRIPKM As String = "ShtSpecTripKm"
  'Additional TMX data
  Public Const cSPEED As String = "Speed"
  Public Const cDRVABSNTTME As String = "DrAbsent"
  Public Const cDRVABSNTKM As String = "DrAbsentKm"

  ''' <summary>
  ''' Declares the XML document as ISO-8859-1 encoded.
  ''' </summary>
  Public Const cXMLHEADER As String = "<?xml version=""1.0"" encoding=""ISO-8859-1""?>"
  Public Const cXMLFULLTAGopen As String = "<TmxTEXxml vers=""1.0"">"
  Public Const cXMLFULLTAGclose As String = "</TmxTEXxml>"
  Public Const cXMLLINETAGopen As String = "<TmxTEX vers=""1.0"">"
  Public Const cXMLLINETAGclose As String = "</TmxTEX>"
  Public Const cXMLOBJDRVABSENT As String = "DrvAbsent"
  Public Const cXMLOBJLIFESIGN As String = "LifeSign"
  Public Const cXMLOBJSTATECHANGED As String = "StateChanged"
  Public Const cXMLOBJSPECIALTRIP As String = "SpecialTrip"
  Public Const cXMLOBJEMPTYTRIP As String = "EmptyTrip"
  Public Const cXMLOBJEMPTYTRIPBS As String = "EmptyTripBS"
  Public Const cXMLOBJBREAK As String = "Break"
  Public Const cXMLOBJINSIKATRIP As String = "Trip"
  Public Const cXMLOBJINSIKASHIFT As String = "Shift"

  ''' <summary>
  ''' Target is replaced only when Source is valid, and it then holds the Source reference itself
  ''' rather than a field-by-field copy. A Nothing Source makes IsValid throw, and the catch returns
  ''' False.
  ''' </summary>
  Public Shared Function SetData(ByVal Source As ITmxTexDecoding, ByRef Target As ITmxTexDecoding) As Boolean
    Dim retVal As Boolean
    Try
      retVal = True
      If Source.IsValid Then
        Target = Source
      End If

    Catch ex As Exception
      retVal = False
    End Try

    Return retVal
  End Function

  ''' <summary>
  ''' XML lines are indented by four spaces and plain lines not at all. Both end with a CrLf.
  ''' </summary>
  Public Shared Function MakeLine(ByRef Result As String, _
                                  ByVal Data As ITmxTexDecoding, _
                                  ByVal FieldName As String, _
                                  ByVal AsXml As Boolean) As Boolean
    If AsXml Then
      Return TmxTexDataFields.MakeLine(Result, Data, FieldName, AsXml, 4, False)
    Else
      Return TmxTexDataFields.MakeLine(Result, Data, FieldName, AsXml, 0, False)
    End If
  End Function

  ''' <summary>
  ''' Result is only appended to, never cleared, so the caller owns it and accumulates into it.
  ''' Returns False for an empty FieldName, a Nothing Data, failed serialization or an exception.
  ''' Returns True after appending, and also when Data is invalid.
  ''' </summary>
  Public Shared Function MakeLine(ByRef Result As String, _
                                  ByVal Data As ITmxTexDecoding, _
                                  ByVal FieldName As String, _
                                  ByVal AsXml As Boolean, _
                                  ByVal Intent As Integer, _
                                  ByVal LeedingCrLf As Boolean) As Boolean

    Dim retVal As Boolean
    Try
      retVal = True
      Dim myline As String = String.Empty
      If Result Is Nothing Then
        Result = String.Empty
      End If
      If String.IsNullOrEmpty(FieldName) Then
        Return False
      End If
      If Data Is Nothing Then
        Return False
      End If
      ' An unset field is left out of the output but does not count as an error.
      If Not Data.IsValid Then
        Return True
      End If

      'We have valid data object and valid fieldname
      Dim pad As String = String.Empty
      If Intent > 0 Then
        ' PadLeft on an empty string yields Intent spaces, and zero or a negative Intent leaves no
        ' indent.
        pad = pad.PadLeft(Intent)
      End If
      Dim IsOk As Boolean = False
      If AsXml Then
        ' Only the value is escaped, so a TmxText holding "A&B" under TripTip becomes
        ' <TripTip>A&amp;B</TripTip>. The tag name is inserted as given.
        myline = MakeXmlO(FieldName) & System.Security.SecurityElement.Escape(Data.ToDataString(IsOk)) & MakeXmlC(FieldName)
      Else
        ' For example, a TmxNumeric of 250 under TripTip gives "TripTip: 250".
        myline = FieldName & ": " & Data.ToDataString(IsOk)
      End If

      If IsOk Then
        ' With LeedingCrLf the line break comes before the indent; otherwise it follows the text.
        If LeedingCrLf Then
          myline = vbCrLf & pad & myline
        Else
          myline = pad & myline & vbCrLf
        End If
        Result &= myline
      Else
        ' A field whose ToDataString reports failure, such as a TmxText with control characters,
        ' adds nothing to Result.
        Return False
      End If

    Catch ex As Exception
      retVal = False
    End Try

    Return retVal
  End Function

  ''' <summary>
  ''' Builds a bare opening tag, with no attributes and no escaping of TagName.
  ''' </summary>
  Public Shared Function MakeXmlO(TagName As String) As String
    Dim retVal As String
    Try
      retVal = "<" & TagName & ">"
    Catch ex As Exception
      retVal = String.Empty
    End Try
    Return retVal
  End Function

  ''' <summary>
  ''' Generates a startingTag for following Subentries 
  ''' </summary>
  ''' <param name="TagName"></param>
  ''' <param name="StageNr">Indicates the stage of the repeatng entry and is provided as propertie "stagenr"</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function MakeXmlO(TagName As String, StageNr As Integer) As String
    Dim retVal As String
    Try
      ' For example, TagName "Stage" with StageNr 2 gives <Stage stagenr="2">.
      retVal = "<" & TagName & " stagenr=""" & StageNr.ToString & """>"
    Catch ex As Exception
      retVal = String.Empty
    End Try
    Return retVal
  End Function

  ''' <summary>
  ''' Closing counterpart of both MakeXmlO overloads; for example, "TripTip" gives &lt;/TripTip&gt;.
  ''' </summary>
  Public Shared Function MakeXmlC(TagName As String) As String
    Dim retVal As String
    Try
      retVal = "</" & TagName & ">"
    Catch ex As Exception
      retVal = String.Empty
    End Try
    Return retVal
  End Function


End Class
