Imports Weltenor.Common

Partial Public Class ucChldFzgStdInfo

    ''' <summary>
    ''' Writes a date into a label as dd.MM.yyyy. A start date at or before the beginning of the
    ''' stored range shows "--", an end date at or after its end "unbegrenzt".
    ''' </summary>
    Private Sub DateToControl(ByVal Ctrl As Control, ByVal Value As Date, ByVal IsStart As Boolean)
        If IsStart AndAlso Value <= QuavitoGlobalConsts.TmxBeginOfTime Then
            Ctrl.Text = "--"
        ElseIf Not IsStart AndAlso Value >= QuavitoGlobalConsts.TmxEndOfTime Then
            Ctrl.Text = "unbegrenzt"
        Else
            Ctrl.Text = Value.ToString("dd.MM.yyyy")
        End If
    End Sub

End Class
