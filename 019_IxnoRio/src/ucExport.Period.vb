Partial Public Class ucExport

    ''' <summary>
    ''' First and last moment of the period chosen in MonSel within the work year, with the same
    ''' periods as the INSIKA export: index 0 to 11 the months, 12 to 15 the quarters, 16 and 17 the
    ''' half years, 18 (and any other) the whole year. None runs past 31 December of the work year.
    ''' </summary>
    Private Sub GetStartEndOfSel(ByRef StrtDat As DateTime, ByRef EndeDat As DateTime)
        Dim Yr As Integer = _GtwAcc.WorkYear
        Dim Idx As Integer = MonSel.lvwSel.SelectedIndex
        Select Case Idx
            Case 0 To 10
                StrtDat = New DateTime(Yr, Idx + 1, 1)
                EndeDat = New DateTime(Yr, Idx + 2, 1).AddDays(-1)
            Case 11
                StrtDat = New DateTime(Yr, 12, 1)
                EndeDat = New DateTime(Yr, 12, 31)
            Case 12 To 15
                StrtDat = New DateTime(Yr, (Idx - 12) * 3 + 1, 1)
                EndeDat = StrtDat.AddMonths(3).AddDays(-1)
            Case 16
                StrtDat = New DateTime(Yr, 1, 1)
                EndeDat = New DateTime(Yr, 6, 30)
            Case 17
                StrtDat = New DateTime(Yr, 7, 1)
                EndeDat = New DateTime(Yr, 12, 31)
            Case Else
                StrtDat = New DateTime(Yr, 1, 1)
                EndeDat = New DateTime(Yr, 12, 31)
        End Select
        EndeDat = EndeDat.AddHours(23).AddMinutes(59).AddSeconds(59).AddMilliseconds(900)
    End Sub

End Class
