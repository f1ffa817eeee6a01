Imports Xunit
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal

Namespace P015_DataTransport

    Public Class TlvRoundTripTests

        Private Shared Function RoundTrip(ByVal Item As Object, ByVal Fresh As Object) As Object
            Dim tOk As Boolean
            Dim tTlv() As Byte = TmxTlvHandler.ToTlv(Item, tOk)
            Assert.True(tOk)
            Assert.True(TmxTlvHandler.FromTlv(tTlv, Fresh))
            Return Fresh
        End Function

        <Fact>
        Public Sub ShiftTrips_TlvAndBackEqual()
            Dim tShift As New QuavitoShiftItem
            tShift.TripCol.Add(New QuavitoTripItem With {.fkIdShift = 5, .fkPersID = 815, .orgTaxiID = "TX1",
                .Start = New Date(2024, 3, 15, 6, 10, 0), .End = New Date(2024, 3, 15, 6, 40, 0),
                .kmOcc = 12.5D, .Price = 31.2D, .VatRate = 7D, .Tip = 1.8D, .SeatCon = True, .Comment = "Bahnhof"})
            tShift.TripCol.Add(New QuavitoTripItem With {.fkIdShift = 5, .fkPersID = 815, .orgTaxiID = "TX1",
                .Start = New Date(2024, 3, 15, 7, 0, 0), .End = New Date(2024, 3, 15, 7, 20, 0),
                .kmOcc = 8D, .Price = 19.4D, .VatRate = 7D})

            Dim tBack = DirectCast(RoundTrip(tShift.TripCol, New QuavitoTripCol), QuavitoTripCol)

            Assert.Equal(2, tBack.Count)
            For i As Integer = 0 To 1
                Dim tOrg As QuavitoTripItem = tShift.TripCol(i), tNew As QuavitoTripItem = tBack(i)
                Assert.Equal(tOrg.fkIdShift, tNew.fkIdShift)
                Assert.Equal(tOrg.fkPersID, tNew.fkPersID)
                Assert.Equal(tOrg.orgTaxiID, tNew.orgTaxiID)
                Assert.Equal(tOrg.Start, tNew.Start)
                Assert.Equal(tOrg.End, tNew.End)
                Assert.Equal(tOrg.kmOcc, tNew.kmOcc)
                Assert.Equal(tOrg.Price, tNew.Price)
                Assert.Equal(tOrg.VatRate, tNew.VatRate)
                Assert.Equal(tOrg.Tip, tNew.Tip)
                Assert.Equal(tOrg.SeatCon, tNew.SeatCon)
                Assert.Equal(tOrg.Comment, tNew.Comment)
            Next
        End Sub

        <Fact>
        Public Sub Comments_TlvAndBackKeepItems()
            Dim tCmts As New TmxCommentItemCol(7)
            tCmts.Add(New TmxCommentItem With {.ID = 11, .ChildOf = 7})
            tCmts.Add(New TmxCommentItem With {.ID = 12, .ChildOf = 7})
            Dim tBack = DirectCast(RoundTrip(tCmts, New TmxCommentItemCol(7)), TmxCommentItemCol)
            Assert.Equal(2, tBack.Count)
            Assert.Equal(12UI, tBack(1).ID)
        End Sub

        <Fact>
        Public Sub TimMonitors_TransportAndBackReadByIndex()
            Dim tMons As New Weltenor.Common.DataAcc.DataTransportClasses.TimMonitoring.TmxTimMonitorItemCol
            tMons.Add(New Weltenor.Common.DataAcc.DataTransportClasses.TimMonitoring.TmxTimMonitorItem With {.TIM = "TIM7", .Kennz = "B-TX 1"})
            Dim tBack As New Weltenor.Common.DataAcc.DataTransportClasses.TimMonitoring.TmxTimMonitorItemCol(tMons.MakeTransportData)
            Dim tItem As Object = tBack(0)
            Assert.Equal("B-TX 1", DirectCast(tItem, Weltenor.Common.DataAcc.DataTransportClasses.TimMonitoring.TmxTimMonitorItem).Kennz)
        End Sub

        <Fact>
        Public Sub PersonWithAddresses_TlvAndBackEqual()
            Dim tPers As New TmxPersonItem With {.PersNr = 4711, .PersID = "P4711", .Rufname = "Toni", .Nachname = "Muster", .Sex = 1}
            Dim tBackPers = DirectCast(RoundTrip(tPers, New TmxPersonItem), TmxPersonItem)
            Assert.Equal(4711, tBackPers.PersNr)
            Assert.Equal("P4711", tBackPers.PersID)
            Assert.Equal("Toni", tBackPers.Rufname)
            Assert.Equal("Muster", tBackPers.Nachname)
            Assert.Equal(1, tBackPers.Sex)

            Dim tAdrs As New TmxAddressItemCol
            tAdrs.Add(New QuavitoAddressItem With {.AddressOwner = 4711, .AddressName = "Toni Muster", .AddressStreet = "Hauptstr. 1", .AddressPostCode = "12345", .AddressLocal = "Musterstadt"})
            tAdrs.Add(New QuavitoAddressItem With {.AddressOwner = 4711, .AddressName = "Büro", .AddressStreet = "Ringweg 9", .AddressPostCode = "54321", .AddressLocal = "Beispielort"})
            Dim tBackAdrs = DirectCast(RoundTrip(tAdrs, New TmxAddressItemCol), TmxAddressItemCol)
            Assert.Equal(2, tBackAdrs.Count)
            For i As Integer = 0 To 1
                Assert.Equal(tAdrs(i).AddressOwner, tBackAdrs(i).AddressOwner)
                Assert.Equal(tAdrs(i).AddressName, tBackAdrs(i).AddressName)
                Assert.Equal(tAdrs(i).AddressStreet, tBackAdrs(i).AddressStreet)
                Assert.Equal(tAdrs(i).AddressPostCode, tBackAdrs(i).AddressPostCode)
                Assert.Equal(tAdrs(i).AddressLocal, tBackAdrs(i).AddressLocal)
            Next
        End Sub

#Region "Borrow-cab info clone"
        <Fact>
        Public Sub BorrowCabInfoCol_MyCloneKeepsItems()
            Dim tCol As New Weltenor.Common.DataAcc.DataTransportClasses.BorrowCabs.TmxBorrowCabInfoCol
            tCol.Add(New Weltenor.Common.DataAcc.DataTransportClasses.BorrowCabs.QuavitoBorrowCabInfoItem With {.ID = 7, .TrafficLicence = "B-TX 42"})
            Dim tCopy As Object = tCol.MyClone()
            Assert.NotNull(tCopy)
            Assert.Equal("B-TX 42", DirectCast(tCopy, Weltenor.Common.DataAcc.DataTransportClasses.BorrowCabs.TmxBorrowCabInfoCol)(0).TrafficLicence)
        End Sub
#End Region

        ''' <summary>Each collection reads back the items that its ToTlv wrote under the item class's own tag.</summary>
        <Fact>
        Public Sub Collections_TlvAndBackKeepItems()
            Dim tComms As New TmxCommItemCol
            tComms.Add(New TmxCommItem(4711) With {.EntryName = "Mobil", .CommData = "0171 123456"})
            tComms.Add(New TmxCommItem(4711) With {.EntryName = "Büro", .CommData = "030 98765"})
            Dim tBackComms = DirectCast(RoundTrip(tComms, New TmxCommItemCol), TmxCommItemCol)
            Assert.Equal(2, tBackComms.Count)
            Assert.Equal("030 98765", tBackComms(1).CommData)

            Dim tPersons As New QuavitoPersonCol
            tPersons.Add(New TmxPersonItem With {.PersNr = 4711, .Nachname = "Muster"})
            tPersons.Add(New TmxPersonItem With {.PersNr = 4712, .Nachname = "Beispiel"})
            Dim tBackPersons = DirectCast(RoundTrip(tPersons, New QuavitoPersonCol), QuavitoPersonCol)
            Assert.Equal(2, tBackPersons.Count)
            Assert.Equal("Beispiel", tBackPersons(1).Nachname)

            Dim tLics As New Weltenor.Common.DataAcc.DataTransportClasses.Licences.TmxLicenceCol
            tLics.Add(New Weltenor.Common.DataAcc.DataTransportClasses.Licences.TmxLicenceItem(7) With {.LicenceID = "K-101"})
            tLics.Add(New Weltenor.Common.DataAcc.DataTransportClasses.Licences.TmxLicenceItem(7) With {.LicenceID = "K-102"})
            Dim tBackLics = DirectCast(RoundTrip(tLics, New Weltenor.Common.DataAcc.DataTransportClasses.Licences.TmxLicenceCol), Weltenor.Common.DataAcc.DataTransportClasses.Licences.TmxLicenceCol)
            Assert.Equal(2, tBackLics.Count)
            Assert.Equal("K-102", tBackLics(1).LicenceID)

            Dim tShifts As New TmxShiftCol
            tShifts.Add(New QuavitoShiftItem With {.ID = 21})
            tShifts.Add(New QuavitoShiftItem With {.ID = 22})
            Dim tBackShifts = DirectCast(RoundTrip(tShifts, New TmxShiftCol), TmxShiftCol)
            Assert.Equal(2, tBackShifts.Count)
            Assert.Equal(22UI, tBackShifts(1).ID)
            Dim tBooks As New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.AllItems)
            tBooks.Add(New QuavitoShiftAddBookItem(5, 0) With {.ID = 31})
            Dim tBackBooks = DirectCast(RoundTrip(tBooks, New TmxShiftAddBookItemCol(TmxShiftAddBookItemCol.TmxBookItemColMode.AllItems)), TmxShiftAddBookItemCol)
            Assert.Equal(1, tBackBooks.Count)
            Assert.Equal(31UI, tBackBooks(0).ID)
        End Sub

    End Class

End Namespace
