' Carries either a QuavitoShiftItem or a KsDataRow as payload, together with two flags that say
' whether moving to the next and to the previous item is enabled. Each constructor fills at most
' one payload and leaves the other Nothing, and every member stays writable after construction.
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports ObleZa.Common.Server.Data

Friend Class ShiftNavEventArgs
    Inherits EventArgs

    Private _ShiftData As QuavitoShiftItem
    Private _RowData As KsDataRow
    Private _NextEnabled As Boolean
    Private _PrevEnabled As Boolean

    ''' <summary>
    ''' With no arguments, both payloads stay Nothing and both flags stay False. The payload-only
    ''' constructors do the opposite and enable both directions.
    ''' </summary>
    Friend Sub New()
    End Sub

    Friend Sub New(ByVal xShift As QuavitoShiftItem)
        _ShiftData = xShift
        _NextEnabled = True
        _PrevEnabled = True
    End Sub

    ''' <summary>
    ''' The argument order is next, then previous, and swapping the arguments silently swaps the
    ''' flags.
    ''' </summary>
    Friend Sub New(ByVal xShift As QuavitoShiftItem, _
                   ByVal xNext As Boolean, _
                   ByVal xPrev As Boolean)
        _ShiftData = xShift
        _NextEnabled = xNext
        _PrevEnabled = xPrev
    End Sub

    Friend Sub New(ByVal xRow As KsDataRow)
        _RowData = xRow
        _NextEnabled = True
        _PrevEnabled = True
    End Sub

    Friend Sub New(ByVal xRow As KsDataRow, _
                   ByVal xNext As Boolean, _
                   ByVal xPrev As Boolean)
        _RowData = xRow
        _NextEnabled = xNext
        _PrevEnabled = xPrev
    End Sub

    ''' <summary>
    ''' Sets only the flags, so both payloads stay Nothing.
    ''' </summary>
    Friend Sub New(ByVal xNext As Boolean, _
                   ByVal xPrev As Boolean)
        _NextEnabled = xNext
        _PrevEnabled = xPrev
    End Sub

    Friend Property Shift() As QuavitoShiftItem
        Get
            Return _ShiftData
        End Get
        Set(ByVal value As QuavitoShiftItem)
            _ShiftData = value
        End Set
    End Property

    Friend Property RowData() As KsDataRow
        Get
            Return _RowData
        End Get
        Set(ByVal value As KsDataRow)
            _RowData = value
        End Set
    End Property

    Friend Property NextEnabled() As Boolean
        Get
            Return _NextEnabled
        End Get
        Set(ByVal value As Boolean)
            _NextEnabled = value
        End Set
    End Property

    Friend Property PrevEnabled() As Boolean
        Get
            Return _PrevEnabled
        End Get
        Set(ByVal value As Boolean)
            _PrevEnabled = value
        End Set
    End Property
End Class
