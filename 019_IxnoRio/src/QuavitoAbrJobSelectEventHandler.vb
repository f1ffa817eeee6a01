''' <summary>
''' Declares a handler signature taking a sender and common GUI event args, plus event args that
''' carry a selected item fixed when they are built.
''' </summary>
Friend Delegate Sub QuavitoAbrToWorkSelectEventHandler(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld)

Friend Class QuavitoListSelectionEventArgs
    Inherits EventArgs
    Private _SelItem As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem
    Friend Sub New(ByVal SelItem As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem)
        ' Stores the result of MyClone rather than the caller's instance, and SelectedItem returns
        ' that stored object.
        _SelItem = SelItem.MyClone
    End Sub
    Friend ReadOnly Property SelectedItem() As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem
        Get
            Return _SelItem
        End Get
    End Property
End Class
