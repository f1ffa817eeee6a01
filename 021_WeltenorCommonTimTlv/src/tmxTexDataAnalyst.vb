Imports System.Globalization
Imports System.Xml

''' <summary>
''' Reads the data string of a TEX command, as the commands' ToDataString writes it: either text
''' lines "Name: value" or the XML form (&lt;Name&gt;value&lt;/Name&gt; inside the command's element),
''' and hands each known field (names of <see cref="TmxTexDataFields">TmxTexDataFields</see>) over
''' as its TEX data type. Fields that are not in the text stay invalid; unknown names are skipped.
''' </summary>
Public Class tmxTexDataAnalyst

    Public ReadOnly Property itmSequenceID As TmxNumeric
    Public ReadOnly Property itmPowerFail As TmxTimeSpan
    Public ReadOnly Property itmTripTip As TmxNumeric
    Public ReadOnly Property itmTripDistModeKm As TmxNumeric
    Public ReadOnly Property itmTripEmptyKM As TmxNumeric
    Public ReadOnly Property itmTripOccKm As TmxNumeric
    Public ReadOnly Property itmTripPaymCard As TmxBoolean
    Public ReadOnly Property itmTripPaymCardData As TmxBinary
    Public ReadOnly Property itmTripRcptIssd As TmxBoolean
    Public ReadOnly Property itmTripRcptData As TmxBinary
    Public ReadOnly Property itmTripCustmID As TmxText
    Public ReadOnly Property itmTripCustmData As TmxBinary
    Public ReadOnly Property itmTripFlat As TmxBoolean
    Public ReadOnly Property itmTripTarifStages As New TmxTariffStages
    Public ReadOnly Property itmTripSupplements As TmxNumeric
    Public ReadOnly Property itmTripWaitTme As TmxNumeric
    Public ReadOnly Property itmTripWaitTmeCst As TmxNumeric
    Public ReadOnly Property itmTripWaitTmeKm As TmxNumeric
    Public ReadOnly Property itmPosDataType As TmxText
    Public ReadOnly Property itmPosData As TmxText
    Public ReadOnly Property itmPosDataE As TmxText
    Public ReadOnly Property itmKmBetwShifts As TmxNumeric
    Public ReadOnly Property itmTaxiOccupied As TmxBoolean
    Public ReadOnly Property itmSeatContact As TmxBoolean
    Public ReadOnly Property itmEventTime As TmxDate
    Public ReadOnly Property itmEventSpan As TmxTimeSpan
    Public ReadOnly Property itmMaxSpeed As TmxNumeric
    Public ReadOnly Property itmSpeed As TmxNumeric
    Public ReadOnly Property itmCarID As TmxNumeric
    Public ReadOnly Property itmShtNbrEmptTrips As TmxNumeric
    Public ReadOnly Property itmShtWaitTimeCosts As TmxNumeric
    Public ReadOnly Property itmShtDistTravCosts As TmxNumeric
    Public ReadOnly Property itmShtPaymCardTO As TmxNumeric
    Public ReadOnly Property itmShtTotPaymCardTO As TmxNumeric
    Public ReadOnly Property itmShtSpecTripKm As TmxNumeric
    Public ReadOnly Property itmDriverAbsentTime As TmxTimeSpan
    Public ReadOnly Property itmDriverAbsentKm As TmxNumeric

    ''' <summary>
    ''' Reads the fields of a TEX data string (text lines or XML).
    ''' </summary>
    ''' <param name="Data">data string of a TEX command</param>
    ''' <param name="Infos">gets a note for every field that could not be read</param>
    ''' <returns>False when the text is empty, not readable, holds no known field or a field
    ''' value could not be read.</returns>
    Public Function AnalizeData(ByVal Data As String, ByRef Infos As String) As Boolean
        Dim tFound As Boolean = False
        Dim tOk As Boolean = True
        Try
            Data = (String.Empty & Data).Trim
            If Data.Length = 0 Then
                Infos &= "TEX-Analyst: no data" & vbCrLf
                Return False
            End If

            If Data.StartsWith("<") Then
                Dim tDoc As New XmlDocument
                tDoc.LoadXml(Data)
                For Each tNode As XmlNode In tDoc.SelectNodes("//*[not(*)]")
                    Dim tStage As Integer = 0
                    If tNode.Attributes IsNot Nothing AndAlso tNode.Attributes("stagenr") IsNot Nothing Then
                        tStage = Integer.Parse(tNode.Attributes("stagenr").Value, CultureInfo.InvariantCulture)
                    End If
                    If Not SetField(tNode.LocalName, tStage, tNode.InnerText, tFound, Infos) Then tOk = False
                Next
            Else
                For Each tLine As String In Data.Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
                    Dim tSep As Integer = tLine.IndexOf(":"c)
                    If tSep < 1 Then Continue For
                    Dim tName As String = tLine.Substring(0, tSep).Trim
                    Dim tVal As String = tLine.Substring(tSep + 1).Trim
                    Dim tStage As Integer = 0
                    If tName.StartsWith(TmxTexDataFields.cTRIPTARIFFSTAGE) AndAlso tName.Length > TmxTexDataFields.cTRIPTARIFFSTAGE.Length Then
                        tStage = Integer.Parse(tName.Substring(TmxTexDataFields.cTRIPTARIFFSTAGE.Length), CultureInfo.InvariantCulture)
                        tName = TmxTexDataFields.cTRIPTARIFFSTAGE
                    End If
                    If Not SetField(tName, tStage, tVal, tFound, Infos) Then tOk = False
                Next
            End If

            If Not tFound Then
                Infos &= "TEX-Analyst: no TEX data field found" & vbCrLf
                Return False
            End If
            Return tOk
        Catch ex As Exception
            Infos &= "TEX-Analyst ERROR -> " & ex.Message & vbCrLf
            Return False
        End Try
    End Function

    ''' <summary> Hands one named value to its field. </summary>
    Private Function SetField(ByVal Name As String, ByVal Stage As Integer, ByVal Value As String, ByRef Found As Boolean, ByRef Infos As String) As Boolean
        Dim tInf As String = String.Empty
        Dim tOk As Boolean
        Select Case Name
            Case TmxTexDataFields.cSEQUENCEID : tOk = _itmSequenceID.FromDataString(Value, tInf)
            Case TmxTexDataFields.cPOWERFAIL : tOk = _itmPowerFail.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPTIP : tOk = _itmTripTip.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPDISTMODEKM : tOk = _itmTripDistModeKm.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPEMPTYKM : tOk = _itmTripEmptyKM.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPOCCKM : tOk = _itmTripOccKm.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPPAYMCARD : tOk = _itmTripPaymCard.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPPAYMCARDDTA : tOk = _itmTripPaymCardData.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPRCPTISSD : tOk = _itmTripRcptIssd.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPRCPTDTA : tOk = _itmTripRcptData.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPCUSTMID : tOk = _itmTripCustmID.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPCUSTMDTA : tOk = _itmTripCustmData.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPFLAT : tOk = _itmTripFlat.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPTARIFFSTAGE
                Dim tMeter As Integer
                tOk = Integer.TryParse(Value, NumberStyles.Integer, CultureInfo.InvariantCulture, tMeter) AndAlso _itmTripTarifStages.AddStage(Stage, tMeter)
                If Not tOk Then tInf = "stage " & Stage.ToString & ": '" & Value & "'"
            Case TmxTexDataFields.cTRIPSUPPLEMENTS : tOk = _itmTripSupplements.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPWAITTME : tOk = _itmTripWaitTme.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPWAITTMECST : tOk = _itmTripWaitTmeCst.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTRIPWAITTMEKM : tOk = _itmTripWaitTmeKm.FromDataString(Value, tInf)
            Case TmxTexDataFields.cPOSDATATYPE : tOk = _itmPosDataType.FromDataString(Value, tInf)
            Case TmxTexDataFields.cPOSDATA : tOk = _itmPosData.FromDataString(Value, tInf)
            Case TmxTexDataFields.cPOSDATAE : tOk = _itmPosDataE.FromDataString(Value, tInf)
            Case TmxTexDataFields.cKMBETWSHIFTS : tOk = _itmKmBetwShifts.FromDataString(Value, tInf)
            Case TmxTexDataFields.cTAXIOCCUPIED : tOk = _itmTaxiOccupied.FromDataString(Value, tInf)
            Case TmxTexDataFields.cSEATCONTACT : tOk = _itmSeatContact.FromDataString(Value, tInf)
            Case TmxTexDataFields.cEVENTTIME : tOk = _itmEventTime.FromDataString(Value, tInf)
            Case TmxTexDataFields.cEVENTSPAN : tOk = _itmEventSpan.FromDataString(Value, tInf)
            Case TmxTexDataFields.cMAXSPEED : tOk = _itmMaxSpeed.FromDataString(Value, tInf)
            Case TmxTexDataFields.cSPEED : tOk = _itmSpeed.FromDataString(Value, tInf)
            Case TmxTexDataFields.cCARID : tOk = _itmCarID.FromDataString(Value, tInf)
            Case TmxTexDataFields.cSHTNBREMTTRPS : tOk = _itmShtNbrEmptTrips.FromDataString(Value, tInf)
            Case TmxTexDataFields.cSHTWAITTMECST : tOk = _itmShtWaitTimeCosts.FromDataString(Value, tInf)
            Case TmxTexDataFields.cSHTDISTTRVCST : tOk = _itmShtDistTravCosts.FromDataString(Value, tInf)
            Case TmxTexDataFields.cSHTPAYMCARDTO : tOk = _itmShtPaymCardTO.FromDataString(Value, tInf)
            Case TmxTexDataFields.cSHTTOTPAYMCARDTO : tOk = _itmShtTotPaymCardTO.FromDataString(Value, tInf)
            Case TmxTexDataFields.cSHTSPECTRIPKM : tOk = _itmShtSpecTripKm.FromDataString(Value, tInf)
            Case TmxTexDataFields.cDRVABSNTTME : tOk = _itmDriverAbsentTime.FromDataString(Value, tInf)
            Case TmxTexDataFields.cDRVABSNTKM : tOk = _itmDriverAbsentKm.FromDataString(Value, tInf)
            Case Else
                Return True
        End Select
        Found = True
        If Not tOk Then Infos &= "TEX-Analyst: field '" & Name & "' not readable " & tInf & vbCrLf
        Return tOk
    End Function

    ''' <summary>
    ''' Date and time (UTC) of a position string: the NMEA RMC sentence (time in field 1, date
    ''' ddMMyy in field 9) that PosData holds.
    ''' </summary>
    ''' <returns>False when the position string holds no readable date.</returns>
    Public Function GetDateOfPosStr(ByVal PosDataType As String, ByVal PosData As String, ByRef Result As DateTime) As Boolean
        Try
            Dim tFlds() As String = (String.Empty & PosData).Trim.Split(","c)
            If tFlds.Length < 10 OrElse Not tFlds(0).ToUpperInvariant.EndsWith("RMC") Then Return False
            Dim tTme As String = tFlds(1).Split("."c)(0)
            Result = DateTime.ParseExact(tFlds(9) & tTme, "ddMMyyHHmmss", CultureInfo.InvariantCulture, DateTimeStyles.AssumeUniversal Or DateTimeStyles.AdjustToUniversal)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The XML form of a TEX data string.
    ''' </summary>
    ''' <param name="Data">TEX data string (text lines or XML)</param>
    ''' <param name="IsXml">set to True when Data already was XML</param>
    ''' <param name="IsTex">set to True when Data holds readable TEX fields</param>
    ''' <param name="Infos">notes of the analysis</param>
    ''' <returns>the XML text, or an empty string when Data holds no TEX data</returns>
    Public Function GetTexXmlOfString(ByVal Data As String, ByRef IsXml As Boolean, ByRef IsTex As Boolean, ByRef Infos As String) As String
        Data = (String.Empty & Data).Trim
        IsXml = Data.StartsWith("<")
        IsTex = AnalizeData(Data, Infos)
        If Not IsTex Then Return String.Empty
        If IsXml Then Return Data

        Dim tXml As String = TmxTexDataFields.cXMLHEADER & vbCrLf & TmxTexDataFields.cXMLFULLTAGopen & vbCrLf
        For Each tLine As String In Data.Split(New String() {vbCrLf, vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries)
            Dim tSep As Integer = tLine.IndexOf(":"c)
            If tSep < 1 Then Continue For
            Dim tName As String = tLine.Substring(0, tSep).Trim
            tXml &= "    " & TmxTexDataFields.MakeXmlO(tName) & System.Security.SecurityElement.Escape(tLine.Substring(tSep + 1).Trim) & TmxTexDataFields.MakeXmlC(tName) & vbCrLf
        Next
        Return tXml & TmxTexDataFields.cXMLFULLTAGclose
    End Function

End Class
