Imports Xunit
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Namespace P015_DataTransport

    Public Class EmptyKmSorterTests

        Private Shared Function Trip(ByVal ID As Integer, ByVal KonzNr As Integer, ByVal KonzID As String, ByVal Start As Date, ByVal KmEmpty As Decimal) As TmxTripEmptyKmData
            Return New TmxTripEmptyKmData With {.ID = ID, .KonzNr = KonzNr, .KonzID = KonzID, .Start = Start, .KmEmpty = KmEmpty}
        End Function

        Private Shared Function SortedIDs(ByVal Mode As TmxEmptyKmSortModes, ByVal Asc As Boolean, ParamArray Items() As TmxTripEmptyKmData) As Integer()
            Dim tList As New ArrayList(Items)
            tList.Sort(New TmxEmptyKmItemSorter(Mode, Asc))
            Return tList.Cast(Of TmxTripEmptyKmData).Select(Function(t) t.ID).ToArray()
        End Function

        <Fact>
        Public Sub TripEmptyKm_SortedByLicenceNumberThenStart()
            Dim tA = Trip(1, 12, "K-12", New Date(2024, 3, 15, 8, 0, 0), 3D)
            Dim tB = Trip(2, 3, "K-3", New Date(2024, 3, 15, 9, 0, 0), 1D)
            Dim tC = Trip(3, 12, "K-12", New Date(2024, 3, 15, 7, 0, 0), 2D)

            ' Licence numbers compare as numbers (3 before 12), equal numbers by start time.
            Assert.Equal({2, 3, 1}, SortedIDs(TmxEmptyKmSortModes.KonzIDAndDate, True, tA, tB, tC))
            Assert.Equal({1, 3, 2}, SortedIDs(TmxEmptyKmSortModes.KonzIDAndDate, False, tA, tB, tC))
            Assert.Equal({2, 3, 1}, SortedIDs(TmxEmptyKmSortModes.KmAsc, True, tA, tB, tC))
        End Sub

        <Fact>
        Public Sub TripEmptyKm_WithoutLicenceNumberSortedByLicenceText()
            ' No licence number: the licence text decides, as text ("K-12" before "K-3").
            Dim tA = Trip(1, 0, "K-3", New Date(2024, 3, 15, 8, 0, 0), 0D)
            Dim tB = Trip(2, 0, "K-12", New Date(2024, 3, 15, 9, 0, 0), 0D)
            Dim tC = Trip(3, 0, "K-12", New Date(2024, 3, 15, 7, 0, 0), 0D)

            Assert.Equal({3, 2, 1}, SortedIDs(TmxEmptyKmSortModes.KonzIDAndDate, True, tA, tB, tC))
            ' Records of another kind count as equal to a trip.
            Assert.Equal(0, New TmxEmptyKmItemSorter(TmxEmptyKmSortModes.KonzIDAndDate, True).Compare(tA, New TmxShiftEmptyKmBtwnShiftsData))
        End Sub

    End Class

End Namespace
