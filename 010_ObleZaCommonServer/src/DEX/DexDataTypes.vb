Imports ObleZa.Common.Server.DEX
Imports System.Security.Cryptography

Namespace DEX
''' <summary>
''' Contains DEX user type text constants.
''' </summary>
Public Class DexDataTypes
    ''' <summary>Data type for DEX connection state parameters.</summary>
    Public Const DDT_ConnState As String = "ddt_connstate"
    ''' <summary>Data type for DEX user parameters.</summary>
    Public Const DDT_User As String = "ddt_user"
    ''' <summary>Data type for DEX remote endpoint parameters.</summary>
    Public Const DDT_RemEP As String = "ddt_remep"
    ''' <summary>Data type for DEX log data parameters.</summary>
    Public Const DDT_LogData As String = "ddt_log"
    ''' <summary>Data type for DEX request parameters.</summary>
    Public Const DDT_Request As String = "ddt_req"
    ''' <summary>Data type for DEX error description parameters.</summary>
    Public Const DDT_ErrDesc As String = "ddt_errdesc"
    ''' <summary>Data type for DEX configuration file parameters.</summary>
    Public Const DDT_CnfFile As String = "ddt_cnffile"
    ''' <summary>Data type for DEX log file parameters.</summary>
    Public Const DDT_LogFile As String = "ddt_logfile"
    ''' <summary>Data type for DEX user data parameters.</summary>
    Public Const DDT_UsrData As String = "ddt_userdata"
    ''' <summary>Data type for DEX special user administration data parameters.</summary>
    Public Const DDT_UsrDataAdm As String = "ddt_userdataadm"
    ''' <summary>Data type for DEX special user administration database parameters.</summary>
    Public Const DDT_UsrDB As String = "ddt_userdatabase"
End Class
End Namespace
