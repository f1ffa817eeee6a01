' Shows one shift's counter readings as label text: start, end and difference for distances,
' hirings, price and surcharge, plus time spans and a combined total. A caller fills the form
' through TmxInitControl; Enter, Execute, Escape or the button closes it.
Imports tmxglobaldtc
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Public Class frmShtZhlr

    Private Sub frmShtZhlr_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter and Execute have an empty branch, so like Escape they fall through to mark the key
        ' handled and close the form; any other key returns early.
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Execute
            Case Keys.Escape
                Exit Select
            Case Else
                Exit Sub
        End Select
        e.Handled = True
        Me.Close()
    End Sub

    Friend Function TmxInitControl(Shift As TmxShiftItem) As Boolean
        Try
            TmxInitControl = True

            With Shift
                lblEnde.Text = .EndDate.Date.ToString("dd/MM/ HH:mm")
                lblKmBesB.Text = .KmBes.Start.ToString("#,##0.0")
                lblKmBesE.Text = .KmBes.End.ToString("#,##0.0")
                lblKmBesS.Text = .KmBes.Difference.ToString("#,##0.0")
                lblKmTotB.Text = .KmTot.Start.ToString("#,##0.0")
                lblKmTotE.Text = .KmTot.End.ToString("#,##0.0")
                lblKmTotS.Text = .KmTot.Difference.ToString("#,##0.0")
                lblStart.Text = .StartDate.Date.ToString("dd/MM/ HH:mm")

                ' These spans come from End minus Start rather than a Difference member, e.g. End
                ' 12.5 and Start 10.25 show as 2.25.
                lblTimUst1.Text = (.UmsU1.End - .UmsU1.Start).ToString("#,##0.00")
                lblTimUst2.Text = (.UmsU2.End - .UmsU2.Start).ToString("#,##0.00")
                lblTimUst4.Text = (.UmsU4.End - .UmsU4.Start).ToString("#,##0.00")

                lblTourB.Text = .Hirings.Start.ToString("#,##0")
                lblTourE.Text = .Hirings.End.ToString("#,##0")
                lblTourS.Text = .Hirings.Difference.ToString("#,##0")

                lblUmsB.Text = .Price.Start.ToString("#,##0.00")
                lblUmsE.Text = .Price.End.ToString("#,##0.00")
                lblUmsS.Text = .Price.Difference.ToString("#,##0.00")
                ' The grand total adds both differences, e.g. price 40.00 plus surcharge 5.50
                ' shows 45.50.
                lblUmsG.Text = (.Price.Difference + .SurCharge.Difference).ToString("#,##0.00")

                lblZschlB.Text = .SurCharge.Start.ToString("#,##0.00")
                lblZschlE.Text = .SurCharge.End.ToString("#,##0.00")
                lblZschlS.Text = .SurCharge.Difference.ToString("#,##0.00")
            End With

            ' Only direct children of the form are recoloured, so labels inside containers keep
            ' their colours; the name check ignores case.
            For Each ct As Control In Me.Controls
                If TypeOf ct Is Label AndAlso ct.Name.ToLower.StartsWith("lbl") Then
                    ct.BackColor = tmxGuiColors.CtrlLabelDisplBack
                    ct.ForeColor = tmxGuiColors.CtrlLabelDisplFore
                End If
            Next

        Catch ex As Exception
            ' Any exception returns False; labels filled before the failure keep their new text
            ' and no colouring is applied.
            TmxInitControl = False
        End Try
    End Function

    Private Sub tmxBtnZhl_Click(sender As System.Object, e As System.EventArgs) Handles tmxBtnZhl.Click
        Me.Close()
    End Sub

    Private Sub tmxBtnZhl_TmxCtrlEvent(ByVal Sender As System.Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles tmxBtnZhl.QuavitoCtrlEvent
        Me.Close()
    End Sub
End Class
