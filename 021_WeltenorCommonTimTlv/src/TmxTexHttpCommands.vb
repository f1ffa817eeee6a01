''' <summary>
''' Recognises which TmxTEX command an HTTP path names and extracts the identifiers around it.
''' DetectCommand splits the path on slashes and looks for a head segment "Tmx" followed exactly
''' three segments later by a known command. It reads TPID and TpIdNR from the two segments in
''' between and an optional sequence number from the segment after the command. A command's position
''' in _sCmds plus one is its enum value, so that array and TmxTEXextCommands must keep the same
''' order. Unmatched or incomplete paths give Unknown, and exceptions give Error.
''' </summary>
Public Class TmxTexHttpCommands
  Public Const cLIFESIGN As String = "LifeSign"
  Public Const cSTATECHANGE As String = "StateChanged"
  Public Const cSPECIALTRIP As String = "SpecialTrip"
  Public Const cEMPTYTRIP As String = "EmptyTrip"
  Public Const cEMPTYTRIPBS As String = "EmptyTripBS"
  Public Const cBREAK As String = "Break"
  'JSON defined structure
  Public Const cSHIFT As String = "Shifts"
  Public Const cTRIP As String = "Trips"

  Private Shared _sCmds() As String = {cLIFESIGN, cSTATECHANGE, cSPECIALTRIP, cEMPTYTRIP, cEMPTYTRIPBS, cBREAK, _
                                       cSHIFT, cTRIP}

  ''' <summary>
  ''' Apart from Unknown and Error, DetectCommand only produces the values 1 to 8.
  ''' </summary>
  Public Enum TmxTEXextCommands
    Unknown = 0
    LifeSign = 1
    StateChange
    SpecialTrip
    EmptyTrip
    EmptryTripBS
    [Break]
    Shift
    Trip
    DriverAbsent

    ProtocolNotSupported = 998
    [Error] = 999
  End Enum

  Public Shared Function DetectCommand(UriOrLink As String) As TmxTEXextCommands
    Return DetectCommand(UriOrLink, False, "", 0, 0)
  End Function

  Public Shared Function DetectCommand(UriOrLink As String, CaseSensitive As Boolean) As TmxTEXextCommands
    Return DetectCommand(UriOrLink, CaseSensitive, "", 0, 0)
  End Function

  Public Shared Function DetectCommand(UriOrLink As String, CaseSensitive As Boolean, ByRef TPID As String, ByRef TpIdNR As Integer) As TmxTEXextCommands
    Return DetectCommand(UriOrLink, CaseSensitive, TPID, TpIdNR, 0)
  End Function

  Public Shared Function DetectCommand(UriOrLink As String, CaseSensitive As Boolean, ByRef TPID As String, ByRef TpIdNR As Integer, ByRef SeqNr As Integer) As TmxTEXextCommands
    Dim retVal As TmxTEXextCommands
    Try
      retVal = TmxTEXextCommands.Unknown
      Dim ckUri As String = (String.Empty & UriOrLink).Trim
      ' Lowercasing works on a clone, so the shared _sCmds keeps its original case for later
      ' calls.
      Dim testCmds() As String = CType(_sCmds.Clone(), String())
      Dim headstring As String = "Tmx"

      If Not CaseSensitive Then
        ckUri = ckUri.ToLower()
        headstring = headstring.ToLower()
        For pin As Integer = 0 To testCmds.GetUpperBound(0)
          testCmds(pin) = testCmds(pin).ToLower()
        Next
      End If

      '/TmxTex/{TPID}/{TpIdNR}/{Command}

      If String.IsNullOrEmpty(UriOrLink) Then
        retVal = TmxTEXextCommands.Unknown
        Exit Try
      End If

      Dim dummy() As String = ckUri.Split("/".ToCharArray)
      ' The split of the original-case text supplies TPID, so case-insensitive matching still
      ' returns TPID unchanged.
      Dim dummyOrg() As String = ((String.Empty & UriOrLink).Trim).Split("/".ToCharArray)
      Dim posHead As Integer = -1
      Dim posCmd As Integer = -1
      ' Later matches overwrite earlier ones, so the last head segment and the last command
      ' segment are used.
      For pin As Integer = dummy.GetLowerBound(0) To dummy.GetUpperBound(0)
        If dummy(pin).Equals(headstring) Then
          posHead = pin
        End If
        If testCmds.Contains(dummy(pin)) Then
          posCmd = pin
        End If
      Next
      ' Example: "/api/Tmx/ABC/7/LifeSign/42" puts the head at 2 and the command at 5, giving
      ' LifeSign (1) with TPID "ABC", TpIdNR 7 and SeqNr 42.
      If (posHead > -1) And (posCmd > -1) And (posHead + 3) = posCmd Then
        'Has Head, Has Command, pattern is ROOT/TEX/TPID/TpIDnr/Command --> OK
        Dim tmp As Integer = -1
        For pin As Integer = 0 To testCmds.GetUpperBound(0)
          If testCmds(pin).Equals(dummy(posCmd)) Then
            tmp = pin
            Exit For
          End If
        Next

        TPID = dummyOrg(posHead + 1)
        If Not Integer.TryParse(dummy(posHead + 2), TpIdNR) Then
          TpIdNR = -1
        End If
        ' SeqNr keeps its passed value when nothing follows the command. A trailing slash leaves
        ' an empty segment, which sets SeqNr to -1.
        If (posCmd + 1) <= dummy.GetUpperBound(0) Then
          If Not Integer.TryParse(dummy(posCmd + 1), SeqNr) Then
            SeqNr = -1
          End If
        End If

        ' A TpIdNR below 1, including -1 for a non-numeric segment, turns the result into Unknown.
        If String.IsNullOrEmpty(TPID) Or TpIdNR < 1 Then
          'Fehler
          retVal = TmxTEXextCommands.Unknown
        Else
          retVal = CType(tmp + 1, TmxTEXextCommands)
        End If


      Else
        'We do NOT support the TmxTex protokol


        retVal = TmxTEXextCommands.Unknown
        Exit Try
      End If
    Catch ex As Exception
      retVal = TmxTEXextCommands.Error
    End Try

    Return retVal
  End Function

End Class
