''' <summary>
''' Raised by ucTmxCheck when its checked state changes: the new state, and whether code (True)
''' or a mouse click (False) made the change.
''' </summary>
Public Class TmxCheckChangedEventArgs
    Inherits EventArgs

    Private _Checked As Boolean = False
    Private _InternalAction As Boolean = True

    Public Sub New(ByVal xChecked As Boolean, ByVal xInternalAction As Boolean)
        _Checked = xChecked
        _InternalAction = xInternalAction
    End Sub

    ReadOnly Property Checked() As Boolean
        Get
            Return _Checked
        End Get
    End Property

End Class
