Partial Public Class ucFzgAuswUmsPrn

    ''' <summary>
    ''' First and last moment of a period of the work year, numbered as ucMonSel names them: 1 to 12
    ''' the months, 13 to 16 the quarters, 17 and 18 the half years, 19 (and any other) the year.
    ''' </summary>
    Private Sub GetTimeSpanBorders(ByVal Month As Integer, ByRef dtFrom As DateTime, ByRef dtTill As DateTime)
        Dim Yr As Integer = _GtwAcc.WorkYear
        Dim Months As Integer
        Select Case Month
            Case 1 To 12
                dtFrom = New DateTime(Yr, Month, 1) : Months = 1
            Case 13 To 16
                dtFrom = New DateTime(Yr, (Month - 13) * 3 + 1, 1) : Months = 3
            Case 17, 18
                dtFrom = New DateTime(Yr, (Month - 17) * 6 + 1, 1) : Months = 6
            Case Else
                dtFrom = New DateTime(Yr, 1, 1) : Months = 12
        End Select
        dtTill = dtFrom.AddMonths(Months).AddMilliseconds(-1)
    End Sub

End Class
