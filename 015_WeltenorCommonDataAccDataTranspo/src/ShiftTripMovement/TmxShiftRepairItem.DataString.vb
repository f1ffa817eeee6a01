' Turns a shift repair item into line-based text and back, and derives a hash from that text.
' ToDataString writes one line per field, made of the key constant followed by the value.
' FromDataString reads such text line by line, finds each line's key prefix and parses the rest
' into the matching field. The two methods must stay in step, or a field is lost on a round trip.
' GetHash builds on ToDataString, so items with equal field values give the same hash.
Imports System.Security.Cryptography
Namespace ShiftTripMovement
  Partial Public Class TmxShiftRepairItem

    ''' <summary> create a string containing all property values, formatted as data fields.
    ''' example:<BR/>
    ''' cAnzTour + _AnzTour.ToString() + vbCrLf + ... </summary>
    ''' <remarks>this string is natively related to <see cref="FromDataString(String)">FromDataString(String)</see></remarks>
    Public Function ToDataString() As String
      ' Calls the overload and drops its success flag, so a failure shows only as an empty result.
      Return Me.ToDataString(Nothing)
    End Function

    ''' <summary> create a string containing all property values, formatted as data fields.
    ''' example:<BR/>
    ''' cAnzTour + _AnzTour.ToString() + vbCrLf + ... </summary>
    Public Function ToDataString(ByRef IsOk As Boolean) As String
      Try
        ' Decimals are written with the invariant culture, so the separator is always a period,
        ' matching the invariant parsing in FromDataString.
        Dim tNumFrm = System.Globalization.CultureInfo.InvariantCulture
        IsOk = True
        ToDataString = String.Empty
        Dim tUmsU As String = String.Empty
        ' Only slots 1 to 6 are written, and slot 0 of the array is never serialized. For example,
        ' slots 1.5, 0, 0, 0, 0, 2 give "1.5,0,0,0,0,2".
        For tIdx = 1 To _UmsatzU.GetUpperBound(0)
          tUmsU &= _UmsatzU(tIdx).ToString(tNumFrm) + ","
        Next
        ' Removes the comma left after the last value by the loop.
        tUmsU = tUmsU.TrimEnd(",".ToCharArray)

        ' Each field becomes one key-plus-value line, such as "AnzTour:3". Dates go out as their
        ' ToBinary number, so Date.FromBinary restores them exactly, including their Kind.
        ' IsShiftStart is written from its backing integer, so it appears as 0 or 1.
        ToDataString = cAnzTour + _AnzTour.ToString + vbCrLf + cAnzTourOF + _AnzTourOF.ToString + vbCrLf _
          + cEvtDate + _EvtDate.ToBinary().ToString + vbCrLf _
          + cFahrPr + _FahrPr.ToString(tNumFrm) + vbCrLf + cFahrPrOF + _FahrPrOF.ToString(tNumFrm) + vbCrLf _
          + cfkPersID + _fkPersID.ToString + vbCrLf + cfkRawDataID + _fkRawDataID.ToString + vbCrLf _
          + cfkTarifID + _fkTarifID.ToString + vbCrLf + cfkTaxiID + _fkTaxiID.ToString + vbCrLf _
          + cIsShiftStart + _IsShiftStart.ToString + vbCrLf + cKmBes + _KmBes.ToString(tNumFrm) + vbCrLf + cKmBesOF + _KmBesOF.ToString(tNumFrm) + vbCrLf _
          + cKmTot + _KmTot.ToString(tNumFrm) + vbCrLf + cKmTotOF + _KmTotOF.ToString(tNumFrm) + vbCrLf

        ' The final Zuschlag overflow line has no trailing line break, and ReadLine still returns
        ' it as a complete line.
        ToDataString = ToDataString _
         + cRawDataType + _RawDataType.ToString + vbCrLf _
         + cRawDriver + _RawDriver + vbCrLf + cSeqNrRept + _SeqNrRept.ToString + vbCrLf + cSeqNrTrns + _SeqNrTrns.ToString + vbCrLf + cshiftDbID + _shiftDbID.ToString + vbCrLf _
         + cShiftTypeDB + _ShiftTypeDB.ToString + vbCrLf _
         + cStartDate + _StartDate.ToBinary().ToString + vbCrLf _
        + cTpID + _TpID + vbCrLf + cTpIdNr + _TpIdNr.ToString + vbCrLf + cTrnsSqFrom + _TrnsSqFrom.ToString + vbCrLf + cTrnsSqUpTo + CStr(_TrnsSqUpTo) + vbCrLf + cUmsatzU + tUmsU + vbCrLf + cZuschlg + _Zuschlg.ToString(tNumFrm) + vbCrLf + cZuschlgOF + _ZuschlgOF.ToString(tNumFrm)

      Catch ex As Exception
        ' Any exception gives an empty string together with IsOk False.
        IsOk = False
        ToDataString = String.Empty

      End Try
    End Function

    ''' <summary>
    ''' collects all data strings and assign the private properties with the values 
    ''' </summary>
    ''' <param name="Data">the string containing the formatted data</param>
    ''' <remarks>this data string is natively related to <see cref="ToDataString">ToDataString()</see></remarks>
    Public Function FromDataString(ByVal Data As String) As Boolean

      Try
        ' Only the catch block turns this to False, so lines with unknown keys are skipped without
        ' failing the call.
        FromDataString = True
        Dim tFrom = System.Globalization.CultureInfo.InvariantCulture

        ' A Nothing argument makes the StringReader constructor throw, and the catch turns that
        ' into False.
        Dim tStrRdr As New IO.StringReader(Data)
        Dim tREADLn As String = Nothing
        Dim tStkAry() As String
        Do
          tREADLn = tStrRdr.ReadLine

          ' Blank lines are skipped. Nothing also passes through here and then ends the loop
          ' below.
          If Not String.IsNullOrEmpty(tREADLn) Then

            With tREADLn
              ' The first key that is a prefix of the line wins. Every key ends with a colon, so
              ' "AnzTourOF:5" does not match "AnzTour:" and reaches its own case.
              Select Case True
                Case .StartsWith(cAnzTour) : _AnzTour = Integer.Parse(tREADLn.Substring(cAnzTour.Length))
                Case .StartsWith(cAnzTourOF) : _AnzTourOF = Integer.Parse(tREADLn.Substring(cAnzTourOF.Length))
                Case .StartsWith(cEvtDate) : _EvtDate = Date.FromBinary(Long.Parse(tREADLn.Substring(cEvtDate.Length)))
                Case .StartsWith(cFahrPr) : _FahrPr = Decimal.Parse(tREADLn.Substring(cFahrPr.Length), tFrom)
                Case .StartsWith(cFahrPrOF) : _FahrPrOF = Decimal.Parse(tREADLn.Substring(cFahrPrOF.Length), tFrom)
                Case .StartsWith(cfkPersID) : _fkPersID = Integer.Parse(tREADLn.Substring(cfkPersID.Length))
                Case .StartsWith(cfkRawDataID) : _fkRawDataID = Integer.Parse(tREADLn.Substring(cfkRawDataID.Length))
                Case .StartsWith(cfkTarifID) : _fkTarifID = Integer.Parse(tREADLn.Substring(cfkTarifID.Length))
                Case .StartsWith(cfkTaxiID) : fkTaxiID = Integer.Parse(tREADLn.Substring(cfkTaxiID.Length))
                ' Stores the 0 or 1 written by ToDataString; the IsShiftStart property treats any
                ' non-zero value as True.
                Case .StartsWith(cIsShiftStart) : _IsShiftStart = Integer.Parse(tREADLn.Substring(cIsShiftStart.Length))
                Case .StartsWith(cKmBes) : _KmBes = Decimal.Parse(tREADLn.Substring(cKmBes.Length), tFrom)
                Case .StartsWith(cKmBesOF) : _KmBesOF = Decimal.Parse(tREADLn.Substring(cKmBesOF.Length), tFrom)
                Case .StartsWith(cKmTot) : _KmTot = Decimal.Parse(tREADLn.Substring(cKmTot.Length), tFrom)
                Case .StartsWith(cKmTotOF) : _KmTotOF = Decimal.Parse(tREADLn.Substring(cKmTotOF.Length), tFrom)
                Case .StartsWith(cRawDataType) : _RawDataType = Integer.Parse(tREADLn.Substring(cRawDataType.Length))
                ' Taken as is, without the 16-character limit that the RawDriver property applies.
                Case .StartsWith(cRawDriver) : _RawDriver = tREADLn.Substring(cRawDriver.Length)
                Case .StartsWith(cSeqNrRept) : _SeqNrRept = Long.Parse(tREADLn.Substring(cSeqNrRept.Length))
                Case .StartsWith(cSeqNrTrns) : _SeqNrTrns = Long.Parse(tREADLn.Substring(cSeqNrTrns.Length))
                Case .StartsWith(cshiftDbID) : _shiftDbID = Integer.Parse(tREADLn.Substring(cshiftDbID.Length))
                Case .StartsWith(cShiftTypeDB) : _ShiftTypeDB = Integer.Parse(tREADLn.Substring(cShiftTypeDB.Length))
                Case .StartsWith(cStartDate) : _StartDate = Date.FromBinary(Long.Parse(tREADLn.Substring(cStartDate.Length)))
                ' Assigned through the TpID property, so the text is cut to 16 characters and
                ' trimmed.
                Case .StartsWith(cTpID) : TpID = tREADLn.Substring(cTpID.Length)
                Case .StartsWith(cTpIdNr) : _TpIdNr = Integer.Parse(tREADLn.Substring(cTpIdNr.Length))
                Case .StartsWith(cTrnsSqFrom) : _TrnsSqFrom = Long.Parse(tREADLn.Substring(cTrnsSqFrom.Length))
                Case .StartsWith(cTrnsSqUpTo) : _TrnsSqUpTo = Long.Parse(tREADLn.Substring(cTrnsSqUpTo.Length))
                ' Values go into slots 1 upward in order. A bad number or more than six values
                ' stops the call, which returns False. Slots already set are kept. An empty
                ' list fails on its first value the same way.
                Case .StartsWith(cUmsatzU)
                  tStkAry = tREADLn.Substring(cUmsatzU.Length).Split(",")
                  For tIdx = 0 To tStkAry.GetUpperBound(0)
                    _UmsatzU(tIdx + 1) = Decimal.Parse(tStkAry(tIdx), tFrom)
                  Next
                Case .StartsWith(cZuschlg) : _Zuschlg = Decimal.Parse(tREADLn.Substring(cZuschlg.Length), tFrom)
                Case .StartsWith(cZuschlgOF) : _ZuschlgOF = Decimal.Parse(tREADLn.Substring(cZuschlgOF.Length), tFrom)
              End Select
            End With
          End If

        Loop Until tREADLn Is Nothing


      Catch ex As Exception
        ' Fields parsed before the failing line keep their new values, so the item can be left
        ' partly updated.
        FromDataString = False
      End Try

    End Function


    ''' <summary>
    ''' returns a base64 string of the DataString ins SHA1 Hash System
    ''' </summary>
    ''' <returns>Hash string</returns>
    ''' <remarks>the String is Base64-Codiert</remarks>
    Public Function GetHash() As String
      Try
        Dim tUTF8 As New System.Text.UTF8Encoding()
        ' Hashes exactly the text ToDataString produces, so any change to field order or
        ' formatting there changes every hash.
        Dim tBts() As Byte = tUTF8.GetBytes(Me.ToDataString())
        Dim tSha1 As New SHA1Managed()

        ' SHA-1 gives 20 bytes, which Base64 encodes as a 28-character string.
        GetHash = Convert.ToBase64String(tSha1.ComputeHash(tBts))
      Catch ex As Exception
        ' Any exception gives an empty string instead of propagating.
        GetHash = String.Empty
      End Try
    End Function

  End Class
End Namespace
