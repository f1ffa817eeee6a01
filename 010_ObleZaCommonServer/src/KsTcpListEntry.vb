Imports System.Runtime.InteropServices

''' <summary>
''' Row of the IPv6 TCP table (MIB_TCP6ROW): state, local address, scope and port, remote
''' address, scope and port. Ports are in network byte order.
''' </summary>
<StructLayout(LayoutKind.Sequential)> _
Structure TCPv6TableEntry
    Public State As Integer
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Public LocAdr As Byte()
    Public LocScopeId As Integer
    Public LocPrt As Integer
    <MarshalAs(UnmanagedType.ByValArray, SizeConst:=16)> Public RemAdr As Byte()
    Public RemScopeId As Integer
    Public RemPrt As Integer
End Structure

''' <summary>One connection of a KsTcpNetStat reading (see TcpResult).</summary>
Public Class KsTcpListEntry

    Private ReadOnly _Protocol As String
    Private ReadOnly _State As Integer

    Friend Sub New(ByVal Protocol As String, ByVal Entry As TCPTableEntry)
        _Protocol = Protocol
        _State = Entry.State
    End Sub

    Friend Sub New(ByVal Protocol As String, ByVal Entry As TCPv6TableEntry)
        _Protocol = Protocol
        _State = Entry.State
    End Sub

    ''' <summary>"tcp" or "udp".</summary>
    Public ReadOnly Property Protocol() As String
        Get
            Return _Protocol
        End Get
    End Property

    ''' <summary>State of the connection, numbered as KsTcpConnStates.</summary>
    Public ReadOnly Property State() As KsTcpConnStates
        Get
            Return CType(_State, KsTcpConnStates)
        End Get
    End Property

End Class
