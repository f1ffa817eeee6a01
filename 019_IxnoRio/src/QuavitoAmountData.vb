' Keeps a price, a tip and their sum as Decimal values and derives the missing one when CalcClass
' is called with a mode that names the two given values. The setters only store values, so callers
' set the inputs first and then call CalcClass.
Option Explicit On
Option Strict On

Friend Class QuavitoAmountData


#Region "Declarations"
    Private _Price As Decimal
    Private _Tip As Decimal
    Private _Sum As Decimal
#End Region


    ''' <summary>
    ''' NoCalc matches no Case in CalcClass, so that mode leaves all three values unchanged.
    ''' </summary>
    Friend Enum CalcModes
        NoCalc
        CalcBasePriceSum
        CalcBasePriceTip
        CalcBaseSumTip
    End Enum

    Friend Sub New()
    End Sub
    Friend Sub New(ByVal xSum As Decimal)
        Sum = xSum
    End Sub
    ''' <summary>
    ''' Tip and price are stored before the calculation because CalcBasePriceTip reads both: Price
    ''' 10 and Tip 2 give Sum 12.
    ''' </summary>
    Friend Sub New(ByVal xPrice As Decimal, ByVal xTip As Decimal)
        Tip = xTip
        Price = xPrice
        CalcClass(CalcModes.CalcBasePriceTip)
    End Sub

#Region "Properties"
    Friend Property Price() As Decimal
        Get
            Return _Price
        End Get
        Set(ByVal value As Decimal)
            _Price = value
        End Set
    End Property
    Friend Property Sum() As Decimal
        Get
            Return _Sum
        End Get
        Set(ByVal value As Decimal)
            _Sum = value
        End Set
    End Property
    Friend Property Tip() As Decimal
        Get
            Return _Tip
        End Get
        Set(ByVal value As Decimal)
            _Tip = value
        End Set
    End Property

#End Region


    Friend Sub CalcClass(ByVal Mode As CalcModes)
        'ANMERKUNG:
        'Falls das Tip größer als der Verkaufspreis ist, wird grundsätzlich 
        'genau andersherum verfahren, wie bei der eigentlich angedachten Berechnung.
        Select Case Mode
            Case CalcModes.CalcBasePriceSum
                ' A sum below the price is raised to the price with no tip: Price 10 and Sum 8
                ' become Sum 10, Tip 0, while Sum 12 gives Tip 2.
                If _Sum < _Price Then
                    _Sum = _Price
                    _Tip = 0
                Else
                    _Tip = _Sum - _Price
                End If
            Case CalcModes.CalcBasePriceTip
                _Sum = _Price + _Tip
            Case CalcModes.CalcBaseSumTip
                ' When the tip exceeds the sum, the tip is recomputed from sum and price instead
                ' of the price from sum and tip: Sum 10, Tip 15 and Price 8 give Tip 2.
                If (_Sum - _Tip) < 0 Then
                    _Tip = _Sum - _Price
                Else
                    _Price = _Sum - _Tip
                End If
        End Select
    End Sub


End Class
