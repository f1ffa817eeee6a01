Partial Public Class ccQuavitoCombo

    ''' <summary>
    ''' Lays out the text part and the square drop button inside a 2-pixel inset, as DrawComboMain
    ''' draws them, so that a click can be placed before the first paint.
    ''' </summary>
    Private Sub RecalcSizes()
        Dim LenBtn As Integer = Math.Max(0, ClientSize.Height - 4)
        _RectMain = New Rectangle(2, 2, Math.Max(0, (ClientSize.Width - 4) - LenBtn), LenBtn)
        _RectArrow = New Rectangle(_RectMain.Right, 2, LenBtn, LenBtn)
    End Sub

End Class
