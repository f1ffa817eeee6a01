' Groups four separate KsTcpTotalValues counters and combines them into totals: summed byte counts
' and the latest connection open and close times. Callers update each inner counter through the
' property that exposes it, using that object's own locked mutators. The handler's Synchronized
' methods lock the handler, not the four inner objects. Serialization covers the whole object
' graph, including the four nested counters, and Deserialize uses the same binder.
Imports System.Runtime.CompilerServices

<Serializable()> Public Class KsTcpTotalValuesHandler
    ''' <summary>
    ''' Each field is created once and never reassigned, so every property call returns the same
    ''' instance and its updates collect here.
    ''' </summary>
    Private _Main As New KsTcpTotalValues
    Private _BrdCst As New KsTcpTotalValues
    Private _SvrCtrl As New KsTcpTotalValues
    Private _SvrCtrlBrdCst As New KsTcpTotalValues

    Public Sub New()

    End Sub
    Public ReadOnly Property Main As KsTcpTotalValues
        Get
            Return _Main
        End Get
    End Property
    Public ReadOnly Property BrdCst As KsTcpTotalValues
        Get
            Return _BrdCst
        End Get
    End Property
    Public ReadOnly Property SvrCtrl As KsTcpTotalValues
        Get
            Return _SvrCtrl
        End Get
    End Property
    Public ReadOnly Property SvrCtrlBrdCst As KsTcpTotalValues
        Get
            Return _SvrCtrlBrdCst
        End Get
    End Property

    ''' <summary>
    ''' The lock is on the handler only, so an inner mutator can still run while the four values are
    ''' being read and summed.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetTotalBytesSent() As Long
        ' With VB's default overflow checking, a sum past Long.MaxValue throws OverflowException.
        Return _Main.BytesSent + _BrdCst.BytesSent + _SvrCtrl.BytesSent + _SvrCtrlBrdCst.BytesSent
    End Function
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetTotalBytesReceived() As Long
        Return _Main.BytesRec + _BrdCst.BytesRec + _SvrCtrl.BytesRec + _SvrCtrlBrdCst.BytesRec
    End Function

    ''' <summary>
    ''' Returns the largest of the four close times. For example, Main 10:00 and BrdCst 09:00 give
    ''' 10:00, then SvrCtrl 10:05 raises it to 10:05, and an unused SvrCtrlBrdCst (MinValue) leaves
    ''' it there. If no counter has ever closed a connection, the result is MinValue.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetLastConnectionClosed() As DateTime
        Dim RValue As DateTime = Nothing
        ' On a tie the Else branch takes Main's value, which is the same time anyway.
        If _Main.LastConnClosedAt < _BrdCst.LastConnClosedAt Then
            RValue = _BrdCst.LastConnClosedAt
        Else
            RValue = _Main.LastConnClosedAt
        End If

        If RValue < _SvrCtrl.LastConnClosedAt Then
            RValue = _SvrCtrl.LastConnClosedAt
        End If
        If RValue < _SvrCtrlBrdCst.LastConnClosedAt Then
            RValue = _SvrCtrlBrdCst.LastConnClosedAt
        End If
        Return RValue
    End Function

    ''' <summary>
    ''' Uses the same pairwise maximum as GetLastConnectionClosed, applied to the open times.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetLastNewConnection() As DateTime
        Dim RValue As DateTime = Nothing
        If _Main.LastNewConnAt < _BrdCst.LastNewConnAt Then
            RValue = _BrdCst.LastNewConnAt
        Else
            RValue = _Main.LastNewConnAt
        End If
        If RValue < _SvrCtrl.LastNewConnAt Then
            RValue = _SvrCtrl.LastNewConnAt
        End If
        If RValue < _SvrCtrlBrdCst.LastNewConnAt Then
            RValue = _SvrCtrlBrdCst.LastNewConnAt
        End If
        Return RValue
    End Function

    ''' <summary>
    ''' The round trip creates new copies of all four inner counters, so updates to the clone do not
    ''' affect the original.
    ''' </summary>
    Public Function MyClone() As KsTcpTotalValuesHandler
        Try
            Dim BF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim MS As New System.IO.MemoryStream
            BF.Serialize(MS, Me)
            MS.Position = 0
            Return CType(BF.Deserialize(MS), KsTcpTotalValuesHandler)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Serialize() As Byte()
        Try
            Dim BF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim MS As New System.IO.MemoryStream
            BF.Serialize(MS, Me)
            Return MS.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' The stream holds both the handler and the nested KsTcpTotalValues objects, so the binder has
    ''' to accept both type names.
    ''' </summary>
    Public Shared Function Deserialize(ByVal Data() As Byte) As KsTcpTotalValuesHandler
        Try
            Dim BF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            BF.Binder = New KsTcpTotalValuesBinder
            Dim MS As New System.IO.MemoryStream(Data)
            MS.Position = 0
            Return CType(BF.Deserialize(MS), KsTcpTotalValuesHandler)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
