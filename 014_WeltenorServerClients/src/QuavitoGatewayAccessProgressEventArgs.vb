''' <summary>
''' Carries the progress of a transfer: CurrentValue of StartValue (the bar's maximum).
''' </summary>
Public Class QuavitoGatewayAccessProgressEventArgs
    Inherits EventArgs

    Private _CurrentValue As Integer = 0
    Private _StartValue As Integer = 0

    Public Sub New(ByVal CurrentValue As Integer, ByVal StartValue As Integer)
        _CurrentValue = CurrentValue
        _StartValue = StartValue
    End Sub

    Public ReadOnly Property CurrentValue() As Integer
        Get
            Return _CurrentValue
        End Get
    End Property

    Public ReadOnly Property StartValue() As Integer
        Get
            Return _StartValue
        End Get
    End Property
End Class
