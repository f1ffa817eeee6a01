Namespace Data.SqlServer
''' <summary>
''' Constructor and counter notification of the connection.
''' </summary>
Partial Public Class KsSqlConn

    ''' <summary>Connection state last passed to the counters</summary>
    Private _CnnState As Boolean = False

    Public Sub New()
        ' The instance id keys this connection in pools and counters, so it must be unique.
        _InternID = Guid.NewGuid().ToString()
        _CntrColl = New Collection
        cxPROGRAM = AppDomain.CurrentDomain.FriendlyName
        _StartTime = DateTime.UtcNow
        _LastAccess = _StartTime
        ' A start time in the future marks "not connected" for ConnDurationActual/-Total.
        _LastCnnStart = DateTime.MaxValue
    End Sub

    ''' <summary>
    ''' Passes the connection state to every registered counter (no add, no remove). On a change
    ''' of state the connection times are kept: a new connection starts ConnStart, a lost one
    ''' adds its duration to the total.
    ''' </summary>
    ''' <param name="IsConnected">Current connection state</param>
    Private Sub HandleCounterConnState(ByVal IsConnected As Boolean)
        Try
            If IsConnected And Not _CnnState Then
                _LastCnnStart = DateTime.UtcNow
            ElseIf _CnnState And Not IsConnected Then
                _CnnDurLast = DateTime.UtcNow.Subtract(_LastCnnStart).Ticks
                _CnnDurTotal += _CnnDurLast
                _LastCnnStart = DateTime.MaxValue
            End If
            _CnnState = IsConnected
            SyncLock _CntrColl
                For Each o As Object In _CntrColl
                    CType(o, KsSqlServerCounterDelegate).Invoke(_InternID, False, False, IsConnected)
                Next
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
