' Looks up the operating-system TCP state of a connected TcpClient. GetMyTcpState turns the
' client's remote endpoint into an "address:port" key, mapping IPv4-mapped IPv6 addresses to plain
' IPv4 first. It then scans the system's active TCP connections for an entry with the same key. On
' a match it writes the state into Result and returns True; no match or any exception returns
' False and leaves Result unchanged.
Imports System.Net.Sockets
Imports System.Net.NetworkInformation

Namespace TCP
    Public Class KsTcpHelpers

        Public Function GetMyTcpState(ByVal Clt As TcpClient, ByRef Result As TcpState) As Boolean
            Try
                Dim IfFound As Boolean = False
                Dim IpGlobProps As IPGlobalProperties = IPGlobalProperties.GetIPGlobalProperties()
                Dim ConnTcpInfos() As TcpConnectionInformation = IpGlobProps.GetActiveTcpConnections()
                Dim Count As Integer = 0 : Dim RemoteEp As System.Net.IPEndPoint = CType(Clt.Client.RemoteEndPoint, System.Net.IPEndPoint)
                Dim RemoteAddr As System.Net.IPAddress = If(RemoteEp.Address.IsIPv4MappedToIPv6, RemoteEp.Address.MapToIPv4(), RemoteEp.Address)
                Dim SearchMe As String = RemoteAddr.ToString().ToLower() & ":" & RemoteEp.Port.ToString()
                Dim CurString As String = String.Empty
                For Each Info As TcpConnectionInformation In ConnTcpInfos
                    ' Matching uses only the remote address and port, so the first connection to
                    ' that remote endpoint wins, even if it belongs to another local socket.
                    CurString = If(Info.RemoteEndPoint.Address.IsIPv4MappedToIPv6, Info.RemoteEndPoint.Address.MapToIPv4(), Info.RemoteEndPoint.Address).ToString().ToLower() & ":" & Info.RemoteEndPoint.Port.ToString()
                    If SearchMe.Equals(CurString) _
                                                Then Result = Info.State : IfFound = True : Exit For
                Next
                Return IfFound
            Catch myEx As Exception
            End Try
            Return False
        End Function


    End Class
End Namespace
