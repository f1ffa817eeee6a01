Imports Xunit
Imports Weltenor.Common.TimTlv

Namespace P021_TimTlv

    Public Class TimReportDecodeTests

        Private Shared Function B64(ParamArray Bytes() As Integer) As String
            Return Convert.ToBase64String(Bytes.Select(Function(b) CByte(b)).ToArray())
        End Function

        ' Report request: container 0xE1 (turnover 123.45, VAT rate 19.00), report number 42,
        ' transactions 5 to 9, report date 2024-03-15 14:30:05.
        Private Shared ReadOnly cRequest As String = B64(&HE1, 9, &HD8, 3, &H12, &H34, &H5C, &HDB, 2, &H19, &H0,
                                                        &HCC, 1, 42, &HD2, 1, 5, &HD3, 1, 9,
                                                        &HCD, 4, &H20, &H24, &H3, &H15, &HCE, 3, &H14, &H30, &H5)
        ' Report response: tax payer "DE123", TIM number 7, signature.
        Private Shared ReadOnly cResponse As String = B64(&HC4, 5, &H44, &H45, &H31, &H32, &H33, &HC5, 1, 7, &H9E, 2, &HAA, &HBB)
        ' Item list: vehicle "TX1", driver "0815", 123456 m, 100000 m occupied, 12 hirings,
        ' supplements 2.50, fare 123.45, shift start 2024-03-15 06:00.
        Private Shared ReadOnly cItemList As String = B64(&HA0, 3, &H54, &H58, &H31, &HA1, 4, &H30, &H38, &H31, &H35,
                                                         &HA5, 3, &H1, &HE2, &H40, &HA6, 3, &H1, &H86, &HA0, &HA7, 1, 12,
                                                         &HA8, 2, &H25, &HC, &HA9, 3, &H12, &H34, &H5C,
                                                         &HAD, 4, &H20, &H24, &H3, &H15, &HAE, 2, &H6, &H0)

        <Fact>
        Public Sub ShiftReport_DecodesFiguresContainersAndResponse()
            Dim tShift As New QuavitoTimShiftItem

            Assert.True(tShift.DecodeData(cItemList, cRequest, cResponse))

            Assert.Equal(123456UI, tShift.Distance)
            Assert.Equal(100000UI, tShift.HiredDistance)
            Assert.Equal(12, tShift.Hirings)
            Assert.Equal(123.45D, tShift.TotalFare)
            Assert.Equal(2.5D, tShift.TotalSupplements)
            Assert.Equal(New DateTime(2024, 3, 15, 6, 0, 0), tShift.StartDate)
            Assert.Equal(New DateTime(2024, 3, 15, 14, 30, 5), tShift.EndDate)
            Assert.Equal(42UI, tShift.SeqNr)
            Assert.Equal("DE123", tShift.TaxPayerID)
            Assert.Equal(7UI, tShift.TaxPayerTimNr)
            Assert.Equal("TX1", tShift.Vehicle)
            Assert.Equal(5UI, tShift.Report.TransActSeqNrStart)
            Assert.Equal(9UI, tShift.Report.TransActSeqNrEnde)
            Assert.Equal(123.45D, tShift.Report.Container(1).TurnOver)
            Assert.Equal(19D, tShift.Report.Container(1).VatRate)
            Assert.Null(tShift.Report.Container(2))
            Assert.Equal("qrs=", tShift.Report.SigBase64)
        End Sub

        <Fact>
        Public Sub ShiftReport_MissingPartsFailWithTheirCode()
            ' The checks run request, response, item list: the first missing part gives the code.
            Dim tShift As New QuavitoTimShiftItem
            Assert.False(tShift.DecodeData(cItemList, cRequest, String.Empty))
            Assert.Equal(1306, tShift.Report.TimDecodeResult)

            ' A length byte that runs past the end of the request is an encoding error.
            Dim tBroken As New QuavitoTimShiftItem
            Assert.False(tBroken.DecodeData(cItemList, B64(&HCC, 5, 1), cResponse))
            Assert.Equal(&H2BC, tBroken.Report.TimDecodeResult)
        End Sub

        <Fact>
        Public Sub TexCommand_RoundTripsAsTextAndXml()
            Dim tCmd As New TmxCmdEmptyTrip
            Dim tSeq As New TmxNumeric With {.Value = 17}
            Dim tKm As New TmxNumeric With {.Value = 2350}
            Dim tSpan As New QuavitoTimeSpan
            Assert.True(tSpan.FromDataString("20240315100000 20240315103000"))
            tCmd.SequenceID = tSeq
            tCmd.TripEmptyKM = tKm
            tCmd.EventSpan = tSpan

            For Each tAsXml As Boolean In {False, True}
                Dim tOk As Boolean
                Dim tText As String = tCmd.ToDataString(tAsXml, tOk)
                Assert.True(tOk)

                Dim tBack As New TmxCmdEmptyTrip
                Dim tInfo As String = String.Empty
                Assert.True(tBack.FromDataString(tText, tInfo), tInfo)
                Assert.Equal(17D, tBack.SequenceID.Value)
                Assert.Equal(2350D, tBack.TripEmptyKM.Value)
                Assert.Equal(tSpan.ToDataString(), tBack.EventSpan.ToDataString())
            Next

            ' A field value that does not read fails the whole text.
            Assert.False(New TmxCmdEmptyTrip().FromDataString("SequenceID: 17" & vbCrLf & "EventSpan: 2024"))
        End Sub

    End Class

End Namespace
