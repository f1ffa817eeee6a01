' Builds plain-text, mostly German listings of shift and trip records for inspection. Each
' ShowData overload echoes the raw string, lets the passed object decode it through DecodeData,
' times that call, and then prints the object's properties with fixed labels and number and date
' formats. For shifts, the raw string also goes through a TEX analysis. On success it is parsed as
' additional shift data, and the private GetInfoText turns that command object into dot-padded
' label lines via LineAppender. Each call collects its text in its own StringBuilder, so nothing
' is shared between calls, and errors are written into the returned text instead of being thrown.
Imports System.Text
''' <summary>
''' Has no fields; every method works only on its arguments and a local StringBuilder, so one
''' instance can serve any number of calls.
''' </summary>
Public Class QuavitoTimHelpFunctions
    ''' <summary>
    ''' Returns the full shift listing: raw data, decoded fields, optional report and container
    ''' blocks, decode time, then the TEX analysis. All values are read from X after X.DecodeData
    ''' has run. With an empty RawData, DecodeData is skipped and X is printed as it was passed in.
    ''' </summary>
    Public Function ShowData(ByVal X As QuavitoTimShiftItem, ByVal RawData As String) As String
        ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so a
        ' missing argument behaves like an empty one and every later Length check is safe;
        ' surrounding whitespace is also dropped before echoing and decoding.
        RawData = (String.Concat(String.Empty, RawData)).Trim
        Dim SB As New StringBuilder
        With X
            Try
                SB.AppendLine("Empfangene Schichtdaten")
                SB.AppendLine("=======================" & vbCrLf)
                ' An empty RawData prints a note instead of the raw text; the same emptiness check
                ' later gates decoding and the timing block.
                If RawData.Length > 0 Then
                    SB.AppendLine(RawData)
                Else
                    SB.AppendLine("Dieser Funktion wurden keine Rohdaten übergeben")
                End If
                SB.AppendLine(vbCrLf & vbCrLf)
                SB.AppendLine("Dekodierte Schichtdaten")
                SB.AppendLine("=======================" & vbCrLf)
                ' The stopwatch surrounds only the DecodeData call and stays at zero when nothing
                ' is decoded, which is why the timing section below uses the same condition.
                Dim D As New Stopwatch
                If RawData.Length > 0 Then
                    D.Start()
                    ' Called on X itself; everything printed after this point is read back from
                    ' X's properties.
                    .DecodeData(RawData, True)
                    D.Stop()
                End If
                With X
                    ' IsShiftStart is read before, and independently of, the HasReport check
                    ' further down; if reading it throws, the outer Catch ends the listing with a
                    ' Decode Error line.
                    If .Report.IsShiftStart Then
                        SB.AppendLine("Datensatz wurde als SchichtBEGINN erkannt" & vbCrLf & vbCrLf)
                    Else
                        SB.AppendLine("Datensatz wurde als SchichtENDE erkannt" & vbCrLf & vbCrLf)
                    End If

                    SB.AppendLine("Schichtbeginn...: " & .StartDate.ToString("dd/MM/yyyy HH:mm:ss") & vbCrLf)
                    SB.AppendLine("Schichtende.....: " & .EndDate.ToString("dd/MM/yyyy HH:mm:ss") & vbCrLf)
                    SB.AppendLine("Start/Ende......: " & .Price.ToString("#,##0.00") & " Euro" & vbCrLf)
                    SB.AppendLine("Fahrer..........: " & .Driver.ToString & vbCrLf)
                    SB.AppendLine("Fahrer Rohdaten.: " & .DriverRaw & vbCrLf)
                    ' Distances are divided by 1000 and shown with four decimals, e.g. a Distance
                    ' of 12345 prints as 12.3450, with separators taken from the current culture.
                    SB.AppendLine("Totalkm.........: " & CDec(X.Distance / 1000).ToString("#,##0.0000") & vbCrLf)
                    SB.AppendLine("Total.bes km....: " & CDec(X.HiredDistance / 1000).ToString("#,##0.0000") & vbCrLf)
                    SB.AppendLine("TotalUmsatz.....: " & .TotalFare.ToString("#,##0.00") & " Euro" & vbCrLf)
                    SB.AppendLine("TotalZuschl.....: " & .TotalSupplements.ToString("#,##0.00") & " Euro" & vbCrLf)
                    SB.AppendLine("Tourenzähler....: " & .Hirings.ToString("#,##0") & vbCrLf & vbCrLf)
                    SB.AppendLine("Fahrzeug......: " & .Vehicle & vbCrLf & vbCrLf)
                    SB.AppendLine("Steuerpfl. ID.: " & .TaxPayerID & vbCrLf)
                    SB.AppendLine("lfd. Tim-Nr...: " & .TaxPayerTimNr.ToString & vbCrLf)
                    SB.AppendLine("Sequenznr.....: " & .SeqNr.ToString & vbCrLf)

                    ' The report block and its containers are added only when HasReport is set.
                    If X.HasReport Then
                        With .Report
                            SB.AppendLine(vbCrLf & vbCrLf & vbCrLf & "Reportdaten" & vbCrLf & "===========" & vbCrLf & vbCrLf)
                            SB.AppendLine("Reportdatum...: " & .ReportDate.ToString("dd/MM/yyyy HH:mm:ss") & vbCrLf)
                            SB.AppendLine("Report-SeqNr..: " & .ReportSeqNr.ToString & vbCrLf)
                            SB.AppendLine("Steuerpfl.....: " & .TpID & vbCrLf)
                            SB.AppendLine("TIM-Nr........: " & .TpIdNr.ToString & vbCrLf)
                            SB.AppendLine("Start Seq.Nr..: " & .TransActSeqNrStart.ToString & vbCrLf)
                            SB.AppendLine("Ende Seq.Nr...: " & .TransActSeqNrEnde.ToString & vbCrLf)

                            ' Slots 0 to 9 of ContainersOfReport are visited, so at most ten
                            ' containers are listed; slots holding Nothing produce no output.
                            For n As Integer = 0 To 9
                                If Not .ContainersOfReport(n) Is Nothing Then
                                    Dim T As QuavitoTimContainer = .ContainersOfReport(n)

                                    With T
                                        ' The heading appends the ContainerID text directly after
                                        ' the literal prefix, e.g. ID 3 gives "Container 0xE3".
                                        SB.AppendLine(vbCrLf & vbCrLf & "    Container 0xE" & T.ContainerID.ToString & vbCrLf & "    ==============" & vbCrLf)
                                        SB.AppendLine("    Container-ID..: " & .ContainerID.ToString & vbCrLf)
                                        SB.AppendLine("    Buchungszähler: " & .TurnoverCounter.ToString("#,##0") & vbCrLf)
                                        SB.AppendLine("    Umsatz........: " & .TurnOver.ToString("#,##0.00") & vbCrLf)
                                        SB.AppendLine("    Negativ Umsatz: " & .NegTurnOver.ToString("#,##0.00") & vbCrLf)
                                        SB.AppendLine("    Umsatzsteuer..: " & .VAT.ToString("#,##0.00") & vbCrLf)
                                        SB.AppendLine("    USt-Satz......: " & .VatRate.ToString("#0.00") & vbCrLf)
                                        SB.AppendLine("    USt-Wechsel...: " & .VatHasChanged.ToString & vbCrLf)
                                        SB.AppendLine("    Überlauf......: " & .Overflow.ToString & vbCrLf)
                                    End With

                                End If
                            Next

                        End With
                    End If
                End With

                ' Decode time is reported only when DecodeData actually ran.
                If RawData.Length > 0 Then
                    SB.AppendLine(vbCrLf)
                    SB.AppendLine("Dauer TIM - Dekodierung:")
                    SB.AppendLine("========================")
                    SB.AppendLine(D.Elapsed.TotalMilliseconds.ToString & " ms")
                End If

                ' TimTex-Analyse
                Try
                    ' The TEX analysis has its own Try with an empty Catch: a failure here keeps
                    ' everything listed so far and simply adds nothing more, rather than producing
                    ' a Decode Error line.
                    Dim TA As New quavitoTexDataAnalyst
                    Dim TexError As Boolean = False
                    Dim Typ As Boolean = False
                    Dim Errmsg1 As String = String.Empty
                    Dim ErrMsg2 As String = String.Empty
                    ' GetTexXmlOfString also reports through Typ, TexError and Errmsg1; only the
                    ' returned XML, TexError and Errmsg1 are used afterwards.
                    Dim xml As String = TA.GetTexXmlOfString(RawData, Typ, TexError, Errmsg1)
                    SB.AppendLine(vbCrLf & vbCrLf & vbCrLf)
                    ' Three outcomes follow: TexError True with non-empty XML leads to a second
                    ' parse; TexError False prints the first-step error; TexError True with empty
                    ' XML adds only the blank lines above. The code treats a True TexError as the
                    ' go-ahead for parsing.
                    If TexError And xml.Length > 0 Then

                        ' The record is always decoded as QuavitoCmdAddShift, so only the shift
                        ' branch of GetInfoText can be reached from this call.
                        Dim TexData As New QuavitoCmdAddShift
                        ' The same raw string is parsed a second time into the shift command; on
                        ' failure, ErrMsg2 is printed together with the first-step message from
                        ' the analysis.
                        If TexData.FromDataString(RawData, ErrMsg2) Then
                            SB.AppendLine(GetInfoText(TexData))

                        Else

                            SB.AppendLine("TEX Decoding-ERROR!" & vbCrLf & "===================" & vbCrLf & vbCrLf & vbCrLf & "ERROR-Informations:" & vbCrLf & vbCrLf & "-------------------" & vbCrLf & "Infos first step" & vbCrLf & Errmsg1 & vbCrLf & vbCrLf & "Infos second step" & vbCrLf & ErrMsg2)

                        End If
                    ElseIf Not TexError Then
                        ' Only the first-step message is shown here, since no second parse was
                        ' attempted.
                        SB.AppendLine("TEX Decoding-ERROR!" & vbCrLf & "===================" & vbCrLf & vbCrLf & vbCrLf & "ERROR-Informations:" & vbCrLf & vbCrLf & "-------------------" & vbCrLf & "Infos first step" & vbCrLf & Errmsg1)
                    End If


                Catch ex As Exception

                End Try
            Catch ex2 As Exception
                ' Any exception from decoding or formatting stops the listing at that point and
                ' appends its message.
                SB.AppendLine("Decode Error: " & ex2.Message)
            Finally
                ' Assigning the function name in Finally makes the collected text the result on
                ' every path, including after an exception.
                ShowData = SB.ToString
            End Try
        End With
    End Function

    ''' <summary>
    ''' Trip counterpart of the shift overload, with the same layout minus the report, container and
    ''' TEX sections. RawData is neither trimmed nor checked for Nothing here: whitespace is echoed
    ''' and passed to DecodeData as is. A Nothing value throws at the first Length check, which the
    ''' Catch turns into a Decode Error line right after the header.
    ''' </summary>
    Public Function ShowData(ByVal X As QuavitoTimTrip, ByVal RawData As String) As String
        With X
            Dim SB As New StringBuilder
            Try
                SB.AppendLine("Empfangene Fahrtdaten")
                SB.AppendLine("=====================" & vbCrLf)
                If RawData.Length > 0 Then
                    SB.AppendLine(RawData)
                Else
                    SB.AppendLine("Dieser Funktion wurden keine Rohdaten übergeben")
                End If
                SB.AppendLine(vbCrLf & vbCrLf)
                SB.AppendLine("Dekodierte Fahrttdaten")
                SB.AppendLine("======================" & vbCrLf)
                Dim D As New Stopwatch
                ' As in the shift overload, an empty RawData skips decoding and prints X
                ' unchanged.
                If RawData.Length > 0 Then
                    D.Start()
                    .DecodeData(RawData, True)
                    D.Stop()
                End If
                With X

                    SB.AppendLine("Fahrtbeginn.....: " & .StartDate.ToString("dd/MM/yyyy HH:mm:ss") & vbCrLf)
                    SB.AppendLine("Fahrtende.......: " & .EndDate.ToString("dd/MM/yyyy HH:mm:ss") & vbCrLf)
                    SB.AppendLine("Fahrpreis.......: " & .Price.ToString("#,##0.00") & " Euro" & vbCrLf)
                    SB.AppendLine("Fahrer..........: " & X.Driver.ToString & vbCrLf)
                    SB.AppendLine("Fahrer Rohdaten.: " & X.DriverRaw & vbCrLf)
                    ' Same scaling as for shifts: a Distance of 2500 prints as 2.5000.
                    SB.AppendLine("Fahrtstrecke....: " & CDec(X.Distance / 1000).ToString("#,##0.0000") & vbCrLf)
                    SB.AppendLine("Fahrtstr.bes....: " & CDec(X.HiredDistance / 1000).ToString("#,##0.0000") & vbCrLf)
                    SB.AppendLine("UmsatzSt........: " & .VAT.ToString("#,##0.00") & " Euro" & vbCrLf)
                    ' The format has no percent placeholder, so the value is not multiplied by
                    ' 100; a VatRate of 19 prints as "19.00 %" with the sign added as plain text.
                    SB.AppendLine("USt Satz........: " & .VatRate.ToString("#,##0.00") & " %" & vbCrLf)
                    SB.AppendLine("USt-Index.......: " & .VatIdx.ToString & vbCrLf)
                    SB.AppendLine("Fahrzeug......v: " & .Vehicle & vbCrLf & vbCrLf)
                    SB.AppendLine("Steuerpfl. ID...: " & .TaxPayerID & vbCrLf)
                    SB.AppendLine("lfd. Tim-Nr.....: " & .TaxPayerTimNr.ToString & vbCrLf)
                    SB.AppendLine("Sequenznr.......: " & .SeqNr.ToString & vbCrLf)

                End With

                ' Timing is printed under the same condition that started the stopwatch.
                If RawData.Length > 0 Then
                    SB.AppendLine(vbCrLf)
                    SB.AppendLine("Dauer Dekodierung:")
                    SB.AppendLine("==================")
                    SB.AppendLine(D.Elapsed.TotalMilliseconds.ToString & " ms")
                End If
            Catch ex2 As Exception
                SB.AppendLine("Decode Error: " & ex2.Message)
            Finally
                ShowData = SB.ToString
            End Try
        End With
    End Function

    Public Function ShowData(ByVal X As QuavitoTimReport) As String
        ShowData = "Noch nicht implementiert"
    End Function

    ''' <summary>
    ''' Renders a TEX command object as text. Select Case True runs the first Case whose TypeOf test
    ''' matches, so case order decides which branch handles an object. Each branch sets its label
    ''' width and appends one line per field through LineAppender; every field's own ToString
    ''' overload receives the padded label and, where given, a format string and flags. Unmatched
    ''' types fall to Case Else and yield an empty string, and any exception returns an error text
    ''' instead.
    ''' </summary>
    Private Function GetInfoText(ByVal Data As QuavitoTexCmdBase) As String
        Try
            Dim SB = New Text.StringBuilder()
            ' Every matching Case assigns its own width before its first padded label, so this
            ' initial value never reaches the output.
            Dim _leftLengt As Integer = 3
            Select Case True
                Case TypeOf Data Is QuavitoCmdAddServers
                    LineAppender(SB, "TEX-Command/dataitem ""Add. Serverrequstdata"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdAddServers)
                        _leftLengt = 20
                        ' PadRight fills the label with dots up to the branch width, e.g.
                        ' "EventTime" (9 characters) padded to 20 becomes "EventTime" followed by
                        ' 11 dots, which lines the values up in one column.
                        LineAppender(SB, .EventTime.ToString("EventTime".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .PosDataType.ToString("Position Datatype".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosData.ToString("Position".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .SeatContact.ToString("SeatContact".PadRight(_leftLengt, "."c), True))
                    End With
                Case TypeOf Data Is QuavitoCmdAddShift
                    LineAppender(SB, "TEX-Command/dataitem ""Additional Shift Data"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdAddShift)
                        _leftLengt = 30
                        LineAppender(SB, .CarID.ToString("CarID"))
                        ' In .NET custom formats the backslashes make each letter of "meter"
                        ' literal, so 1234 prints as "1,234 meter", with the group separator taken
                        ' from the culture.
                        LineAppender(SB, .KmBetwShifts.ToString("KM between Shifts".PadRight(_leftLengt, "."c), "#,##0 \m\e\t\e\r", True))
                        LineAppender(SB, .PosDataType.ToString("Position Datatype".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosData.ToString("Position".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PowerFail.ToString("Powerfail".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .SeatContact.ToString("SeatContact".PadRight(_leftLengt, "."c), True))
                        ' The escaped space and euro sign are printed literally after two
                        ' decimals, so 12.5 prints as "12.50 €".
                        LineAppender(SB, .ShiftDistanceTravelCosts.ToString("Shift distance travelcosts".PadRight(_leftLengt, "."c), "#,##0.00\ \€", True))
                        LineAppender(SB, .ShiftNbrEmptyTrips.ToString("Shift Number of empty trips".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .ShiftWaitTimeCosts.ToString("Shift waittimecosts".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .TripTariffStages.ToString("Tariffstages of shift".PadRight(_leftLengt, "."c), "#,##0.00\ \€"))
                    End With
                Case TypeOf Data Is QuavitoCmdAddTripData
                    LineAppender(SB, "TEX-Command/dataitem ""Additional Trip Data"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdAddTripData)
                        _leftLengt = 25
                        LineAppender(SB, .MaxSpeed.ToString("Maximum speed".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosDataType.ToString("Pos.Datatype".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosData.ToString("Startposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosDataE.ToString("Endposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PowerFail.ToString("Powerfail".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .SeatContact.ToString("Seatcontact".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TaxiOccupied.ToString("Taxi occupied".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TripCustmID.ToString("Trip customID".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .TripCustmDta.ToString("Trip customdata".PadRight(_leftLengt, "."c), True, True))
                        LineAppender(SB, .TripEmptyKM.ToString("trip empty distance".PadRight(_leftLengt, "."c), "#,##0 \m\e\t\e\r"))
                        LineAppender(SB, .TripFlat.ToString("Trip flatrate".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TripPaymCard.ToString("Trip paymentcart".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TripPaymCardDta.ToString("Trip paymentcard data".PadRight(_leftLengt, "."c), True, True))
                        LineAppender(SB, .TripRcptIssd.ToString("Receipt issued".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TripRctpDta.ToString("Receipt data".PadRight(_leftLengt, "."c), True, True))
                        LineAppender(SB, .TripTariffStages.ToString("Tariffstages of trip".PadRight(_leftLengt, "."c), "#,##0.00\ \€"))
                        LineAppender(SB, .TripTip.ToString("Tip of Trip".PadRight(_leftLengt, "."c), "#,##0.00\ \€", True))
                    End With
                ' The break, empty-trip, between-shifts and special-trip branches share one field
                ' pattern at width 20. Break and special trip list the same fields; the empty-trip
                ' branch omits seat contact and occupied distance, and the between-shifts branch
                ' omits only occupied distance.
                Case TypeOf Data Is QuavitoCmdBreak
                    LineAppender(SB, "TEX-Command/dataitem ""Break-Data"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdBreak)
                        _leftLengt = 20
                        LineAppender(SB, .EventSpan.ToString("Event timespan".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .PosDataType.ToString("Pos.Datatype".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosData.ToString("Startposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosDataE.ToString("Endposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .MaxSpeed.ToString("Maximum speed".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .SeatContact.ToString("Seatcontact".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TripEmptyKM.ToString("Empty distance".PadRight(_leftLengt, "."c), "#,##0 \m\e\t\e\r"))
                        LineAppender(SB, .TripOccupiedKM.ToString("Occupied distance".PadRight(_leftLengt, "."c), "#,##0 \m\e\t\e\r"))
                    End With
                Case TypeOf Data Is QuavitoCmdEmptyTrip
                    LineAppender(SB, "TEX-Command/dataitem ""Emptytrip-Data"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdEmptyTrip)
                        _leftLengt = 20
                        LineAppender(SB, .EventSpan.ToString("Event timespan".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .PosDataType.ToString("Pos.Datatype".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosData.ToString("Startposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosDataE.ToString("Endposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .MaxSpeed.ToString("Maximum speed".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .TripEmptyKM.ToString("Empty distance".PadRight(_leftLengt, "."c), "#,##0 \m\e\t\e\r"))
                    End With
                Case TypeOf Data Is QuavitoCmdEmptyTripBS
                    LineAppender(SB, "TEX-Command/dataitem ""Emptytrip-Between-Shifts-Data"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdEmptyTripBS)
                        _leftLengt = 20
                        LineAppender(SB, .EventSpan.ToString("Event timespan".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .PosDataType.ToString("Pos.Datatype".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosData.ToString("Startposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosDataE.ToString("Endposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .MaxSpeed.ToString("Maximum speed".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .SeatContact.ToString("Seatcontact".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TripEmptyKM.ToString("Empty distance".PadRight(_leftLengt, "."c), "#,##0 \m\e\t\e\r"))
                    End With
                Case TypeOf Data Is QuavitoCmdLifeSign
                    LineAppender(SB, "TEX-Command/dataitem ""LifeSign-Data"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdLifeSign)
                        _leftLengt = 20
                        LineAppender(SB, .EventTime.ToString("Event DateTime".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                    End With
                Case TypeOf Data Is QuavitoCmdSpecialTrip
                    LineAppender(SB, "TEX-Command/dataitem ""Specialtrip-Data"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdSpecialTrip)
                        _leftLengt = 20
                        LineAppender(SB, .EventSpan.ToString("Event timespan".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .PosDataType.ToString("Pos.Datatype".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosData.ToString("Startposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosDataE.ToString("Endposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .MaxSpeed.ToString("Maximum speed".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .SeatContact.ToString("Seatcontact".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TripEmptyKM.ToString("Empty distance".PadRight(_leftLengt, "."c), "#,##0 \m\e\t\e\r"))
                        LineAppender(SB, .TripOccupiedKM.ToString("Occupied distance".PadRight(_leftLengt, "."c), "#,##0 \m\e\t\e\r"))
                    End With
                Case TypeOf Data Is QuavitoCmdStateChanged
                    LineAppender(SB, "TEX-Command/dataitem ""Statechanged-Data"" detected" & vbCrLf & vbCrLf)
                    With DirectCast(Data, QuavitoCmdStateChanged)
                        _leftLengt = 20
                        LineAppender(SB, .EventTime.ToString("Eventtime".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .PosDataType.ToString("Pos.Datatype".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosData.ToString("Startposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PosDataE.ToString("Endposition".PadRight(_leftLengt, "."c)))
                        LineAppender(SB, .PowerFail.ToString("Powerfail".PadRight(_leftLengt, "."c), "dd/MM/yyyy HH:mm:ss"))
                        LineAppender(SB, .SeatContact.ToString("Seatcontact".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .TaxiOccupied.ToString("Taxi occupied".PadRight(_leftLengt, "."c), True))
                        LineAppender(SB, .Speed.ToString("Speed".PadRight(_leftLengt, "."c)))
                    End With
                ' Unknown command types add nothing, so the method returns an empty string for
                ' them.
                Case Else
            End Select
            ' Trimming CR and LF characters from both ends removes the line break left by the last
            ' AppendLine, and the blank lines after a headline when no field line follows it.
            Return SB.ToString.Trim(vbCrLf.ToCharArray)
        Catch ex As Exception
            ' The error is returned as text so the caller appends it like normal output.
            Return "Error while generate debug-data!" & vbCrLf & ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Appends Text as its own line only when it is neither Nothing nor empty, so a field whose
    ''' ToString yields an empty string leaves no blank line; any exception raised while appending
    ''' is swallowed.
    ''' </summary>
    Private Sub LineAppender(ByRef SB As StringBuilder, ByVal Text As String)
        Try
            If String.IsNullOrEmpty(Text) = False Then
                SB.AppendLine(Text)
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
