Partial Public Class ucShiftInfoSel

    ''' <summary>
    ''' Takes the choice of the shown selector: on the driver tab the person chosen in PersSel, on
    ''' the vehicle tab the vehicle chosen in FzgSel (the other key is cleared). The tab bar names
    ''' the choice and the period of MonSel; the shift tab opens only with a choice.
    ''' </summary>
    Private Sub SetSelectText()
        Dim Txt As String = "Keine Auswahl"
        _FzgDbID = -1
        _PersDbID = -1
        Try
            If FzgSel.Visible Then
                Dim Sel As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection = FzgSel.QuavitoGetSelectedItems()
                If Sel.Count > 0 Then
                    _FzgDbID = Sel(0).IDint32
                    Txt = "Fahrzeug: " & Sel(0).ListLabel
                End If
            ElseIf PersSel.Visible Then
                Dim Sel As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection = PersSel.QuavitoGetSelectedItems()
                If Sel.Count > 0 Then
                    _PersDbID = Sel(0).IDint32
                    Txt = "Fahrer: " & Sel(0).ListLabel
                End If
            End If
            If _FzgDbID > -1 OrElse _PersDbID > -1 Then
                Txt &= " / " & MonSel.GetMonthName() & " " & _GtwAcc.WorkYear.ToString
                tmxTab.QuavitoEnable("3")
            Else
                tmxTab.QuavitoDisable("3")
            End If
        Catch ex As Exception
        End Try
        tmxTab.Text = Txt
        tmxTab.Refresh()
    End Sub

End Class
