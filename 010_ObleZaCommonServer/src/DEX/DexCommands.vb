Imports ObleZa.Common.Server.DEX

Namespace DEX
''' <summary>
''' Contains base class object as base for DEX server commands.
''' </summary>
Public Class DexCommands
    ''' <summary>Command to connect to a DEX server.</summary>
    Public Const DCMD_Connect As String = "dex_connect"
    ''' <summary>Command to disconnect from a DEX server.</summary>
    Public Const DCMD_Disconn As String = "dex_disconn"
    ''' <summary>Command to perform DEX heart beat.</summary>
    Public Const DCMD_HeartBeat As String = "dex_heartbeat"
    ''' <summary>Command to answer a DEX heart beat.</summary>
    Public Const DCMD_HeartBeatAck As String = "dex_heartbeatack"
    ''' <summary>Command to login a DEX user at a DEX server.</summary>
    Public Const DCMD_UserLogIn As String = "dex_userlogin"
    ''' <summary>Command to logout a DEX user at a DEX server.</summary>
    Public Const DCMD_UserLogOut As String = "dex_userlogout"
    ''' <summary>Command to test data connection at a DEX server.</summary>
    Public Const DCMD_Echo As String = "dex_echo"
    ''' <summary>Command to request list of all commands of the actual command interface.</summary>
    Public Const DCMD_CmdList As String = "dex_commandlist"
    ''' <summary>Command funtionality to broadcast a message.</summary>
    Public Const DCMD_BroadCast As String = "dex_broadcast"
End Class
End Namespace
