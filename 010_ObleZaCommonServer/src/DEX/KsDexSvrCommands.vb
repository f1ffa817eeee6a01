Imports System.Threading
Imports System.Net.Sockets
Imports System
Imports System.IO
Imports System.IO.Compression

Imports ObleZa.Common.Server.IO
Imports ObleZa.Common.Server.DEX

Namespace DEX
''' <summary>
''' Contains base class object as base for additional DEX server commands.
''' </summary>
Public Class KsDexSvrCommands
    ''' <summary>Command to start a server in a DEX server.</summary>
    Public Const DSVR_SvrStart As String = "svr_StartSvr"
    ''' <summary>Command to stop a server in a DEX server.</summary>
    Public Const DSVR_SvrStop As String = "svr_StopSvr"
    ''' <summary>Command to list servers of a DEX server.</summary>
    Public Const DSVR_SvrList As String = "svr_ListSvr"
    ''' <summary>Command to list client connections to a server of a DEX server.</summary>
    Public Const DSVR_SvrCltConnList As String = "svr_ListSvrClientConns"
    ''' <summary>Command to list control connections of a DEX server.</summary>
    Public Const DSVR_SvrCtrlConnList As String = "svr_ListSvrControlConns"
    ''' <summary>Command to close a client connection to a server of a DEX server.</summary>
    Public Const DSVR_SvrCloseConn As String = "svr_CloseConn"
    ''' <summary>Command to request configuration data of a server of a DEX server.</summary>
    Public Const DSVR_CnfRead As String = "svr_ReadConfig"
    ''' <summary>Command to write configuration of a server of a DEX server.</summary>
    Public Const DSVR_CnfWrite As String = "svr_WriteConfig"
    ''' <summary>Command to load configuration of a server of a DEX server.</summary>
    Public Const DSVR_CnfLoad As String = "svr_LoadConfig"
    ''' <summary>Command to request a list of log files of a DEX server.</summary>
    Public Const DSVR_LogList As String = "svr_LogList"
    ''' <summary>Command to download a log file of a DEX server.</summary>
    Public Const DSVR_LogDwnLoad As String = "svr_LogDownLoad"
    ''' <summary>Command to request a list of users in a corresponding user data file of a DEX server.</summary>
    Public Const DSVR_UserList As String = "svr_UsrList"
    ''' <summary>Command to lock a user in a server of a DEX server.</summary>
    Public Const DSVR_UserLock As String = "svr_UsrLock"
    ''' <summary>Command to add a user to a server of a DEX server.</summary>
    Public Const DSVR_UserAdd As String = "svr_UsrAdd"
    ''' <summary>Command to remove a user from a server of a DEX server.</summary>
    Public Const DSVR_UserRem As String = "svr_UsrRemove"
    ''' <summary>Command to edit a user of a server of a DEX server.</summary>
    Public Const DSVR_UserEdit As String = "svr_UsrEdit"
    ''' <summary>Command to request list of http client connectzions of a DEX server.</summary>
    Public Const DSVR_HttpConnList As String = "svr_LstHttpClientConns"
    ''' <summary>Command to close a http client connection of a DEX server.</summary>
    Public Const DSVR_HttpCloseConn As String = "svr_CloseHttpConn"
End Class
End Namespace
