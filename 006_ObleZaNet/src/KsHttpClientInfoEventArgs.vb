''' <summary>
''' Snapshot of receive statistics passed with the Receive event. Only Abort is writable, so a
''' handler can use it to ask the sending thread to stop.
''' </summary>
Public Class KsHttpClientInfoEventArgs
    Inherits EventArgs

    Private _LastRecSpan As Integer = 0
    Private _LastRecRate As Decimal = 0
    Private _TotalRecRate As Decimal = 0
    Private _LastRecBytes As Integer = 0
    Private _TotalRecBytes As Long = 0
    Private _RecBufferLvel As Decimal = 0
    Private _RecLastTimeUTC As Date
    Private _Abort As Boolean = False

    ''' <summary>
    ''' This overload leaves the last-loop values at zero and the time at Date's default value.
    ''' </summary>
    Sub New(ByVal xTotRecRte As Decimal, ByVal xTotRecByt As Long, ByVal xRecBffLvl As Decimal)
        '----------------------------------------------------------------------------------------------------
        'Init KsHttpClientInfoEventArgs
        '* xTotRecRte: Total Receiving Rate in KB/s
        '* xTotRecByt: Total Receiving Bytes since start
        '* xRecBffLvl: Receiveing Bufferlevel in % (0.00 to 100.00)
        '----------------------------------------------------------------------------------------------------
        If xTotRecRte < 0 Then xTotRecRte = 0
        ' Negative inputs are clamped to zero, but no upper bound is enforced, so a buffer level
        ' above 100 passes through unchanged.
        _TotalRecRate = xTotRecRte
        If xTotRecByt < 0 Then xTotRecByt = 0
        _TotalRecBytes = xTotRecByt
        If xRecBffLvl < 0 Then xRecBffLvl = 0
        _RecBufferLvel = xRecBffLvl
    End Sub
    Sub New(ByVal xTotRecRte As Decimal, ByVal xTotRecByt As Long, ByVal xRecBffLvl As Decimal, ByVal xRecLstTme As Date)
        '----------------------------------------------------------------------------------------------------
        'Init KsHttpClientInfoEventArgs
        '* xTotRecRte: Total Receiving Rate in KB/s
        '* xTotRecByt: Total Receiving Bytes since start
        '* xRecBffLvl: Receiveing Bufferlevel in % (0.00 to 100.00)
        '* xRecLstTme: Date and Time UTC of last received data
        '----------------------------------------------------------------------------------------------------
        If xTotRecRte < 0 Then xTotRecRte = 0
        _TotalRecRate = xTotRecRte
        If xTotRecByt < 0 Then xTotRecByt = 0
        _TotalRecBytes = xTotRecByt
        If xRecBffLvl < 0 Then xRecBffLvl = 0
        _RecBufferLvel = xRecBffLvl
        _RecLastTimeUTC = xRecLstTme
    End Sub
    Sub New(ByVal xLstRecSpn As Integer, ByVal xLstRecRte As Decimal, ByVal xTotRecRte As Decimal, ByVal xLstRecByt As Integer, ByVal xTotRecByt As Long, ByVal xRecBffLvl As Decimal, ByVal xRecLstTme As Date)
        '----------------------------------------------------------------------------------------------------
        'Init KsHttpClientInfoEventArgs
        '* xLstRecSpn: Last loop span in ms of receiving-loop
        '* xLstRecRte: Last receiving rate in KB/s
        '* xTotRecRte: Total Receiving Rate in KB/s
        '* xLstRecByt: Read data in Byte of last loop
        '* xTotRecByt: Total Receiving Bytes since start
        '* xRecBffLvl: Receiveing Bufferlevel in % (0.00 to 100.00)
        '* xRecLstTme: Date and Time UTC of last received data
        '----------------------------------------------------------------------------------------------------
        If xLstRecSpn < 0 Then xLstRecSpn = 0
        _LastRecSpan = xLstRecSpn
        If xLstRecRte < 0 Then xLstRecRte = 0
        _LastRecRate = xLstRecRte
        If xTotRecRte < 0 Then xTotRecRte = 0
        _TotalRecRate = xTotRecRte
        If xLstRecByt < 0 Then xLstRecByt = 0
        _LastRecBytes = xLstRecByt
        If xTotRecByt < 0 Then xTotRecByt = 0
        _TotalRecBytes = xTotRecByt
        If xRecBffLvl < 0 Then xRecBffLvl = 0
        _RecBufferLvel = xRecBffLvl
        _RecLastTimeUTC = xRecLstTme
    End Sub
    ''' <summary>
    ''' Copies the receiver's values as they are at this moment, without the clamping the other
    ''' overloads apply. A Nothing receiver yields all zeros and the default time.
    ''' </summary>
    Sub New(ByVal Data As IKsTcpTrnsmReceiver)
        If Data IsNot Nothing Then
            With Data
                _LastRecSpan = .LastReceivingSpan
                _LastRecRate = .LastRecRate
                _TotalRecRate = .TotalRecRate
                _LastRecBytes = .LastRecBytes
                _TotalRecBytes = .TotalRecBytes
                _RecBufferLvel = .RecBufferLevel
                _RecLastTimeUTC = .RecLastTimeUTC
            End With
        End If
    End Sub

    Public ReadOnly Property LastReceivingSpan() As Integer
        Get
            Return _LastRecSpan
        End Get
    End Property
    Public ReadOnly Property LastReceivingRate() As Decimal
        Get
            Return _LastRecRate
        End Get
    End Property
    Public ReadOnly Property TotalReceivingRate() As Decimal
        Get
            Return _TotalRecRate
        End Get
    End Property
    Public ReadOnly Property LastReceivingBytes() As Integer
        Get
            Return _LastRecBytes
        End Get
    End Property
    Public ReadOnly Property TotalReceivingBytes() As Long
        Get
            Return _TotalRecBytes
        End Get
    End Property
    Public ReadOnly Property ReceiveBufferLevel() As Decimal
        Get
            Return _RecBufferLvel
        End Get
    End Property
    Public ReadOnly Property ReceiveLastTimeUTC() As Date
        Get
            Return _RecLastTimeUTC
        End Get
    End Property
    ''' <summary>
    ''' The sending thread reads this right after the handler returns; setting True ends the
    ''' transmission loop.
    ''' </summary>
    Public Property Abort() As Boolean
        Get
            Return _Abort
        End Get
        Set(ByVal value As Boolean)
            _Abort = value
        End Set
    End Property
End Class
