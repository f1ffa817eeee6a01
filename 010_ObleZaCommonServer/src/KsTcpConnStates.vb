Imports System.Runtime.InteropServices

Public Enum KsTcpConnStates

    TotalCount = 0

    Closed = 1
    Listen = 2
    Syn_Sent = 3
    Syn_Rcvd = 4
    Established = 5
    Fin_Wait1 = 6
    Fin_Wait2 = 7
    Close_Wait = 8
    Closing = 9
    Last_Ack = 10
    Time_Wait = 11
    Delete_TCB = 12

    Unknown = 99

End Enum

' Diese Werte sind in der Reihenfolge als Debug-Werte zu höhren und können eweilige Bedeutung als Debug-teil reflektieren....
' Die Werte gelten als UIL-Int32...
'
<StructLayout(LayoutKind.Sequential)> _
Structure TCPTableEntry
    ''' <summary>
    ''' Sequential layout of five Int32 fields gives 20 bytes per entry for marshalling.
    ''' </summary>
    Public State As Integer '/* see MIB_TCP_STATE_* */
    Public LocAdr As Integer '/* note: in network byte order */
    Public LocPrt As Integer '/* note: in network byte order */
    Public RemAdr As Integer '/* note: in network byte order */
    Public RemPrt As Integer '/* note: in network byte order */
End Structure
