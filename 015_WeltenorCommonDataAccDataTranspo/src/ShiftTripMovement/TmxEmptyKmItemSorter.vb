' Orders empty-kilometre records for an IComparer-based sort. Compare first handles the NoSort
' mode, null items and pairs of different types. It then passes a pair of shift-gap records or a
' pair of trip records to a routine for that type, which picks keys by the mode set at
' construction. Most keys are strings made of a value followed by a fixed-width timestamp, so one
' string comparison orders by value and then by time. The key comparison is then multiplied by the
' direction factor.
Option Explicit On
Option Strict On

Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.Server.Utilies

Namespace ShiftTripMovement
  Public Class TmxEmptyKmItemSorter
    Implements System.Collections.IComparer

    ''' <summary>
    ''' Vehicle then date is the ascending default that the parameterless constructor keeps.
    ''' </summary>
    Private _SortMode As TmxEmptyKmSortModes = TmxEmptyKmSortModes.CarIDAndDate
    ''' <summary>
    ''' Factor of 1 or -1 applied to every key comparison; the null, type and NoSort answers in
    ''' Compare are not multiplied by it.
    ''' </summary>
    Private _SortAsc As Integer = 1

    Public Sub New()

    End Sub

    Public Sub New(ByVal SortMode As TmxEmptyKmSortModes, ByVal Asc As Boolean)
      _SortMode = SortMode
      If Asc Then _SortAsc = 1 Else _SortAsc = -1
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
      Try
        Select Case (_SortMode)
          ' NoSort answers 0 before any other check, so every pair counts as equal and the sort
          ' algorithm alone decides their order.
          Case TmxEmptyKmSortModes.NoSort : Return 0
        End Select

        ' Nothing sorts before any item in both directions, because this result is not multiplied
        ' by _SortAsc.
        If x Is Nothing Then
          If y Is Nothing Then Return 0
          Return -1
        End If

        If y Is Nothing Then Return 1

        If (TypeOf x Is TmxShiftEmptyKmBtwnShiftsData) And (TypeOf y Is TmxShiftEmptyKmBtwnShiftsData) Then
          Return Me.SortZwShtKm(CType(x, TmxShiftEmptyKmBtwnShiftsData), CType(y, TmxShiftEmptyKmBtwnShiftsData))

        ElseIf (TypeOf x Is TmxTripEmptyKmData) And (TypeOf y Is TmxTripEmptyKmData) Then
          Return Me.SortFahrtLeerKm(CType(x, TmxTripEmptyKmData), CType(y, TmxTripEmptyKmData))


        Else
          ' A shift-gap record paired with a trip record, or any other types, counts as equal.
          Return 0
        End If

      Catch oEx As Exception
        ' Any exception while comparing is swallowed and the pair counts as equal.
        Return 0
      End Try
    End Function

#Region " Interne Sorting-Routinen "

    Private Function SortZwShtKm(ByVal x As TmxShiftEmptyKmBtwnShiftsData, ByVal y As TmxShiftEmptyKmBtwnShiftsData) As Integer
      Dim CResult As Integer

      Try
        CResult = 0

        Select Case (_SortMode)

          Case TmxEmptyKmSortModes.CarIDAndDate
            ' Every mode here uses ShiftDateEnd as the tie-break, including the two Start person
            ' modes, which change only the person key.
            CResult = GetSortString(x.FzgID, x.ShiftDateEnd).CompareTo(GetSortString(y.FzgID, y.ShiftDateEnd))

          Case TmxEmptyKmSortModes.KonzIDAndDate
            CResult = CompareKonz(x.KonzNr, x.KonzID, x.ShiftDateEnd, y.KonzNr, y.KonzID, y.ShiftDateEnd)

          Case TmxEmptyKmSortModes.KennzAndDate
            CResult = GetSortString(x.Kennz, x.ShiftDateEnd).CompareTo(GetSortString(y.Kennz, y.ShiftDateEnd))

          Case TmxEmptyKmSortModes.PersNameAndDate
            CResult = GetSortString(x.PersNameEnd, x.ShiftDateEnd).CompareTo(GetSortString(y.PersNameEnd, y.ShiftDateEnd))
          Case TmxEmptyKmSortModes.PersNrAndDate
            CResult = GetSortString(x.PersNrEnd, x.ShiftDateEnd).CompareTo(GetSortString(y.PersNrEnd, y.ShiftDateEnd))

          Case TmxEmptyKmSortModes.PersNameAndDateStart
            CResult = GetSortString(x.PersNameStart, x.ShiftDateEnd).CompareTo(GetSortString(y.PersNameStart, y.ShiftDateEnd))
          Case TmxEmptyKmSortModes.PersNrAndDateStart
            CResult = GetSortString(x.PersNrStart, x.ShiftDateEnd).CompareTo(GetSortString(y.PersNrStart, y.ShiftDateEnd))

          Case TmxEmptyKmSortModes.KmAsc
            ' Kilometres are compared as numbers, and the direction factor still applies, so a
            ' descending sorter puts the largest KmDiff first.
            CResult = x.KmDiff.CompareTo(y.KmDiff)

          ' An unlisted mode leaves CResult at 0.
          Case Else
        End Select

        Return CResult * _SortAsc

      Catch oEx As Exception
        Return 0
      End Try
    End Function


    Private Function SortFahrtLeerKm(ByVal x As TmxTripEmptyKmData, ByVal y As TmxTripEmptyKmData) As Integer
      Dim CResult As Integer

      Try
        CResult = 0

        Select Case (_SortMode)

          Case TmxEmptyKmSortModes.CarIDAndDate
            CResult = GetSortString(x.FzgID, x.Start).CompareTo(GetSortString(y.FzgID, y.Start))

          Case TmxEmptyKmSortModes.KonzIDAndDate
            CResult = CompareKonz(x.KonzNr, x.KonzID, x.Start, y.KonzNr, y.KonzID, y.Start)

          Case TmxEmptyKmSortModes.KennzAndDate
            CResult = GetSortString(x.Kennz, x.Start).CompareTo(GetSortString(y.Kennz, y.Start))

          ' A trip record holds one person, so the End and Start person modes order trips the same
          ' way.
          Case TmxEmptyKmSortModes.PersNameAndDate, TmxEmptyKmSortModes.PersNameAndDateStart
            CResult = GetSortString(x.PersName, x.Start).CompareTo(GetSortString(y.PersName, y.Start))

          Case TmxEmptyKmSortModes.PersNrAndDate, TmxEmptyKmSortModes.PersNrAndDateStart
            CResult = GetSortString(x.PersNr, x.Start).CompareTo(GetSortString(y.PersNr, y.Start))

          Case TmxEmptyKmSortModes.KmAsc
            CResult = x.KmEmpty.CompareTo(y.KmEmpty)

          ' An unlisted mode leaves CResult at 0.
          Case Else
        End Select

        Return CResult * _SortAsc

      Catch oEx As Exception
        Return 0
      End Try
    End Function

    ''' <summary>
    ''' Records without a number are ordered by ID and sort before those with one.
    ''' </summary>
    Private Function CompareKonz(ByVal xNr As Integer, ByVal xID As String, ByVal xDate As DateTime, ByVal yNr As Integer, ByVal yID As String, ByVal yDate As DateTime) As Integer
      ' Example: xNr 0 against yNr 7 takes this branch and returns -1; callers multiply by
      ' _SortAsc, so a descending sort puts the record without a number last.
      If (xNr < 1) <> (yNr < 1) Then
        If xNr < 1 Then Return -1 Else Return 1
      ElseIf xNr < 1 Then
        Return GetSortString(xID, xDate).CompareTo(GetSortString(yID, yDate))
      Else
        ' Both numbers are positive here: 3 and 12 become "0000000003…" and "0000000012…", so
        ' padding keeps numeric order within a string comparison.
        Return GetSortString(xNr, xDate).CompareTo(GetSortString(yNr, yDate))
      End If
    End Function

    Private Function GetSortString(ByVal Data1 As Integer, ByVal Data2 As DateTime) As String
      ' Ten-digit zero padding makes string order match numeric order for non-negative Int32
      ' values, and the 14-digit yyyyMMddHHmmss suffix orders by time among equal values; FzgID 42
      ' gives "0000000042" followed by the timestamp.
      Return Data1.ToString("0000000000") + Data2.ToString("yyyyMMddHHmmss")
    End Function
    Private Function GetSortString(ByVal Data1 As String, ByVal Data2 As DateTime) As String
      ' Text keys are not padded, so the timestamp follows the text directly; String.CompareTo
      ' compares culture-sensitively.
      Return Data1 + Data2.ToString("yyyyMMddHHmmss")
    End Function

#End Region

  End Class
End Namespace
