Partial Public Class ccQuavitoSideBar

    ''' <summary>
    ''' Draws every item of the bar in its current state (normal, hovered or selected).
    ''' </summary>
    Private Sub quavitoDrawItems(ByVal Grf As Graphics)
        For Each Itm As QuavitoCcNavSelectItem In Me._BtnCol
            quavitoDrawItem(Grf, Itm)
        Next
    End Sub

End Class
