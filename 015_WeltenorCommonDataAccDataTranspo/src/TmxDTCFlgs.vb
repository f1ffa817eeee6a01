''' <summary> Boolean-Module </summary>
''' <remarks>Klasse, damit BoolVal in With New FlgBoolean(...)-Blöcken gesetzt werden kann</remarks>
Public Class FlgBoolean
    ''' <summary> Boolean-Item </summary>
    ''' <remarks></remarks>
    Private _BoolVal As Boolean
    ''' <summary> Trigger true boolean Notiz </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal InitVal As Boolean)
        _BoolVal = InitVal
    End Sub

    ''' <summary> Boolean-Wert </summary>
    ''' <remarks></remarks>
    Public Property BoolVal() As Boolean
        Get
            Return _BoolVal
        End Get
        Set(ByVal value As Boolean)
            ' Darf erst gesetzt werden, wenn FALSE und Set mit TRUE passiert, oder
            ' TRUE und Set mit FALSE
            If TriggerTrue Then
                If value Then _BoolVal = True
            Else
                If Not value Then _BoolVal = False
            End If
        End Set
    End Property

    ''' <summary> Wert nur emulieren, wenn True DirektSet ist True </summary>
    ''' <remarks></remarks>
    Public TriggerTrue As Boolean

    ''' <summary> Boolean-Wert (wie BoolVal) </summary>
    Public Property Value() As Boolean
        Get
            Return BoolVal
        End Get
        Set(ByVal value As Boolean)
            BoolVal = value
        End Set
    End Property
End Class
