' Edits one deadline row: its description, its expiry date, and two warning lead times in days,
' yellow and red. SetValue reads the row and turns the stored warning dates into day counts before
' the expiry. GetValue turns the day counts back into dates and writes them into the same row. An
' expiry year after 2099 is handled apart: lead times read as zero and both warning dates are
' stored as 1 Jan 2100. SetValue must succeed before GetValue, which edits the row SetValue kept.
Imports Weltenor.Common.Gui.QuavitoDateTime
Imports ObleZa.Common.Server.Data

Public Class ucChildTermin

    Private Const cTAGBEZ As String = "Bez"
    Private Const cTAGEDT As String = "ToEdit"

    Private Const cABLAUF As String = "Ablauf"
    Private Const cWARNGB As String = "WarnGelb"
    Private Const cWARNRT As String = "WarnRot"

    Private Const cTRMIDX As String = "TermIDX"

    ''' <summary>
    ''' Row kept by SetValue and changed in place by GetValue.
    ''' </summary>
    Private _Termin As KsDataRow = Nothing

    ''' <summary>
    ''' Returns the Bez field read as an integer, or -1 when no row is set or the conversion throws.
    ''' </summary>
    Public ReadOnly Property TerminTyp() As Integer
        Get
            If _Termin IsNot Nothing Then
                Try
                    Return _Termin.Field(cTAGBEZ).GetInt32()
                Catch ex As Exception
                    Return -1
                End Try
            Else
                Return -1
            End If
        End Get
    End Property

    Public Function SetValue(ByVal Term As KsDataRow) As Boolean
        Try
            SetValue = True
            If Term IsNot Nothing Then
                _Termin = Term

                txtBez.Text = Term.Field(cTAGBEZ).GetString()
                ' Whether the description can be edited comes from the row's ToEdit flag.
                txtBez.Enabled = Term.Field(cTAGEDT).GetBoolean()

                Dim gelbe As Int32 = 0
                Dim rote As Int32 = 0

                If Term.Field(cABLAUF).GetDateTime().Year > 2099 Then
                    txtDte.Value = New Date(2100, 1, 1)
                    gelbe = 0
                    rote = 0
                Else
                    txtDte.Value = Term.Field(cABLAUF).GetDateTime()
                    ' Lead time is expiry minus warning date in days: expiry on day 40 and yellow
                    ' warning on day 26 give 14.
                    gelbe = CInt(Term.Field(cABLAUF).GetDateTime().Subtract(Term.Field(cWARNGB).GetDateTime()).TotalDays)
                    rote = CInt(Term.Field(cABLAUF).GetDateTime().Subtract(Term.Field(cWARNRT).GetDateTime()).TotalDays)
                End If
                ' A warning date after the expiry gives a negative count, which is shown as 0.
                If gelbe < 0 Then gelbe = 0
                If rote < 0 Then rote = 0

                txtWrn1.Value = gelbe
                txtWrn2.Value = rote
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetValue(ByRef Term As KsDataRow) As Boolean
        Try
            ' Writes into the kept row, not into the Term argument; without an earlier SetValue
            ' this throws and returns False.
            _Termin.Field(cTAGBEZ).Value = txtBez.Text
            _Termin.Field(cABLAUF).Value = txtDte.Value

            If CType(txtDte.Value, Date).Year > 2099 Then
                _Termin.Field(cWARNGB).Value = New Date(2100, 1, 1)
                _Termin.Field(cWARNRT).Value = New Date(2100, 1, 1)
            Else
                ' Swaps the lead times so yellow is at least red, so the yellow warning date is
                ' never after the red one; the swap also shows in the spin boxes.
                If txtWrn1.Value < txtWrn2.Value Then
                    Dim tmp As Int32 = txtWrn1.Value
                    txtWrn1.Value = txtWrn2.Value
                    txtWrn2.Value = tmp
                End If

                ' Expiry on day 40 with lead times 14 and 7 gives a yellow date on day 26 and a
                ' red date on day 33.
                Dim Tmp1 As Date = CType(txtDte.Value, Date).AddDays(txtWrn1.Value * -1)
                Dim Tmp2 As Date = CType(txtDte.Value, Date).AddDays(txtWrn2.Value * -1)

                _Termin.Field(cWARNGB).Value = Tmp1
                _Termin.Field(cWARNRT).Value = Tmp2
            End If

            ' The caller receives the kept row object itself.
            Term = _Termin

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
