Namespace Forwarding
    ''' <summary>
    ''' Second half of KsHttpForwarder20: resetting the statistics.
    ''' </summary>
    Partial Public Class KsHttpForwarder20

        ''' <summary>
        ''' Clears the statistics of the thread (slot 1) and, with Total, also those of the whole
        ''' instance (slot 0). Start and stop dates are set to now.
        ''' </summary>
        Private Sub InitStat(ByVal Total As Boolean)
            Dim First As Integer = If(Total, 0, 1)
            For Slot As Integer = First To 1
                _StatStart(Slot) = Date.UtcNow
                _StatStop(Slot) = _StatStart(Slot)
                _StatItmsTotl(Slot) = 0
                _StatItmsErfg(Slot) = 0
                _StatItmsFehl(Slot) = 0
                _StatItmsEmpf(Slot) = 0
                _StatBytsSndn(Slot) = 0
                _StatBytsEmpf(Slot) = 0
                _StatSndgErfg(Slot) = 0
                _StatSndgFehl(Slot) = 0
                _StatSndgTotl(Slot) = 0
            Next
        End Sub

    End Class
End Namespace
