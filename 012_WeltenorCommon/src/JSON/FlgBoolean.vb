' A Boolean whose setter moves it in one direction only: with TriggerTrue it can only become True,
' otherwise only False.
Namespace JSON
Public Structure FlgBoolean
    Private _BoolVal As Boolean

    Friend TriggerTrue As Boolean

    Friend Sub New(ByVal InitVal As Boolean)
        _BoolVal = InitVal
    End Sub

    Friend Property BoolVal() As Boolean
        Get
            Return _BoolVal
        End Get
        Set(ByVal value As Boolean)
            If Me.TriggerTrue Then
                If value Then _BoolVal = True
            Else
                If Not value Then _BoolVal = False
            End If
        End Set
    End Property

End Structure
End Namespace
