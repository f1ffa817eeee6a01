' Keeps running TCP traffic statistics for one channel: bytes sent and received, a count of
' connections opened, and the times of the latest open and close. Callers report events through
' the Synchronized mutators, which lock on the instance so that concurrent callers do not lose
' increments. The read-only properties read the fields without taking that lock. The object can be
' copied, or turned into bytes and back, with BinaryFormatter. Each of those three methods turns
' any exception into Nothing.
Imports System.Runtime.CompilerServices

<Serializable()> Public Class KsTcpTotalValues
    Private _BytesSent As Long
    Private _BytesRec As Long
    ''' <summary>
    ''' Both times keep DateTime's default (MinValue) until the first NewConnection or ConnClosed
    ''' call, so any real time compares later than an unused counter.
    ''' </summary>
    Private _LastNewConn As Date
    Private _LastConnClosed As Date
    ''' <summary>
    ''' Only NewConnection changes this value, and only upward, so it is a lifetime total rather
    ''' than a count of open connections.
    ''' </summary>
    Private _TotalConnCount As Long

    Public Sub New()
        _BytesSent = 0
        _BytesRec = 0
    End Sub
    Public ReadOnly Property BytesSent As Long
        Get
            Return _BytesSent
        End Get
    End Property
    Public ReadOnly Property BytesRec As Long
        Get
            Return _BytesRec
        End Get
    End Property

    Public ReadOnly Property LastNewConnAt As DateTime
        Get
            Return _LastNewConn
        End Get
    End Property
    Public ReadOnly Property LastConnClosedAt As DateTime
        Get
            Return _LastConnClosed
        End Get
    End Property

    Public ReadOnly Property TotalConnCount As Long
        Get
            Return _TotalConnCount
        End Get
    End Property


    ''' <summary>
    ''' Synchronized locks on Me for the whole call, so every mutator below runs one at a time per
    ''' instance.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub ConnClosed()
        ' Now() gives local time, not UTC.
        _LastConnClosed = Now()
    End Sub
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub NewConnection()
        _LastNewConn = Now()
        _TotalConnCount += 1
    End Sub

    ''' <summary>
    ''' Integer overloads widen the argument to Long before adding, so a caller can pass a socket's
    ''' Integer byte count directly.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub SentBytes(ByVal Bytes As Integer)
        _BytesSent += Bytes
    End Sub
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub SentBytes(ByVal Bytes As Long)
        _BytesSent += Bytes
    End Sub
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub ReceivedBytes(ByVal Bytes As Integer)
        _BytesRec += Bytes
    End Sub
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub ReceivedBytes(ByVal Bytes As Long)
        _BytesRec += Bytes
    End Sub

    ''' <summary>
    ''' Both counters change under one lock, so no other mutator on this instance can run between
    ''' the two additions.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub HandledBytes(ByVal BytesSnt As Integer, ByVal BytesRec As Integer)
        _BytesSent += BytesSnt
        _BytesRec += BytesRec
    End Sub
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub HandledBytes(ByVal BytesSnt As Long, ByVal BytesRec As Long)
        _BytesSent += BytesSnt
        _BytesRec += BytesRec
    End Sub

    ''' <summary>
    ''' Makes a deep copy by serializing to memory and reading it back; unlike Deserialize, this
    ''' path sets no binder.
    ''' </summary>
    Public Function MyClone() As KsTcpTotalValues
        Try
            Dim BF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim MS As New System.IO.MemoryStream
            BF.Serialize(MS, Me)
            ' Rewinding is required because Serialize leaves the position at the end, where
            ' Deserialize would find no data.
            MS.Position = 0
            Return CType(BF.Deserialize(MS), KsTcpTotalValues)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function Serialize() As Byte()
        Try
            Dim BF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim MS As New System.IO.MemoryStream
            BF.Serialize(MS, Me)
            ' ToArray copies the whole buffer whatever the current Position is.
            Return MS.ToArray
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' A Nothing array makes the MemoryStream constructor throw, and that exception is caught and
    ''' returned as Nothing.
    ''' </summary>
    Public Shared Function Deserialize(ByVal Data() As Byte) As KsTcpTotalValues
        Try
            Dim BF As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            BF.Binder = New KsTcpTotalValuesBinder
            Dim MS As New System.IO.MemoryStream(Data)
            MS.Position = 0
            Return CType(BF.Deserialize(MS), KsTcpTotalValues)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class

''' <summary>
''' The binder checks typeName only and ignores assemblyName, so data from either class resolves to
''' the types loaded here.
''' </summary>
Friend NotInheritable Class KsTcpTotalValuesBinder
    Inherits System.Runtime.Serialization.SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        If typeName = GetType(KsTcpTotalValues).FullName Then Return GetType(KsTcpTotalValues)
        If typeName = GetType(KsTcpTotalValuesHandler).FullName Then Return GetType(KsTcpTotalValuesHandler)
        ' This exception passes out of BF.Deserialize into the caller's Catch, which returns
        ' Nothing.
        Throw New System.Runtime.Serialization.SerializationException("Unexpected type: " & typeName)
    End Function
End Class
