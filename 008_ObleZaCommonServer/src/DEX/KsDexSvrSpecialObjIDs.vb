' Gathers fixed string keys as public constants: keys for loggers, pending and active connections,
' settings, user lists, child servers, HTTP settings, totals and a log wrapper. Each key is
' spelled in one place, and the class holds no state of its own.
Option Strict On
Option Explicit On
Option Infer Off

Namespace DEX
    Public Class KsDexSvrSpecialObjIDs
        Public Const LoggerMainBrdCst As String = "BrdCstLog"
        Public Const LoggerMain As String = "MainLog"
        Public Const LoggerCtrl As String = "SvrCtrlLog"
        Public Const LoggerCtrlBrdCst As String = "SvrBrdCstLog"
        Public Const ConnPendMainBrdCst As String = "ConnPendMain"
        Public Const ConnPendCtrlBrdCst As String = "ConnPendCtrl"
        Public Const ConnMain As String = "ConnMain"
        Public Const ConnCtrl As String = "ConnCtrl"
        Public Const Settings As String = "SvrSettObj"
        Public Const UserList As String = "SvrUserList"
        Public Const UserAdmin As String = "SvrUserAdmin"
        Public Const ChildServerList As String = "SvrChildList"
        Public Const CrntMainUsrList As String = "SvrCrntMainUsrLst"
        Public Const CrntCtrlUsrList As String = "SvrCrntCtrlUsrLst"
        Public Const HttpSetting As String = "SvrHttpSetting"
        Public Const TotalValues As String = "SvrTotalValues"
        Public Const LogWrapper As String = "SvrLogWrapper"

        ''' <summary>
        ''' The constructor adds nothing, because the constants are reached through the type name.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub
    End Class
End Namespace
