Namespace Global.Weltenor.Common

    ''' <summary>
    ''' Date limits of the stored data: every date that goes into a data-transport object is kept
    ''' between TmxBeginOfTime (1900-01-01) and TmxEndOfTime (2100-01-01), the range the database
    ''' columns and the DATEMIN/DATEMAX constants of the items use.
    ''' </summary>
    Public NotInheritable Class QuavitoGlobalConsts

        Public Shared ReadOnly TmxBeginOfTime As Date = New Date(1900, 1, 1)
        Public Shared ReadOnly TmxEndOfTime As Date = New Date(2100, 1, 1)
        Public Const MinPerDay As Integer = 24 * 60

        ''' <summary> The date moved into the stored range: earlier dates become TmxBeginOfTime,
        ''' later ones TmxEndOfTime. </summary>
        Public Shared Function DateConditioning(ByVal Value As Date) As Date
            If Value < TmxBeginOfTime Then Return TmxBeginOfTime
            If Value > TmxEndOfTime Then Return TmxEndOfTime
            Return Value
        End Function

    End Class

End Namespace
