' Defines an attribute that tags a method parameter with a short type key, plus string constants
' holding the key values.
Namespace FktHdl
<Serializable()>
<AttributeUsage(AttributeTargets.Parameter)>
Public Class TmxParamTypeAttribute
    Inherits Attribute

    Private _TmxTyp As String

    Public Sub New(TmxParamType As String)
        Try
            ' Concatenating with String.Empty turns a Nothing argument into "" before Trim, so the
            ' stored key is never Nothing; " Tag " is stored as "Tag".
            _TmxTyp = (String.Empty + TmxParamType).Trim
        Catch ex As Exception
            _TmxTyp = String.Empty
        End Try
    End Sub

    Public ReadOnly Property TmxParamType As String
        Get
            Return _TmxTyp
        End Get
    End Property
End Class


''' <summary>
''' Some values differ from their constant names; for example, UserInfo holds "UsrInf" and KsTskHdlr
''' holds "TaskHdlr".
''' </summary>
Public Class TmxParamTypeAttrConsts
    Public Const SqlConn As String = "SqlCnn"
    Public Const ReConnFlag As String = "ReConn"
    Public Const Logger As String = "Logger"
    Public Const RcColl As String = "RcColl"
    Public Const UserInfo As String = "UsrInf"
    Public Const TmxParams As String = "TmxPrm"
    Public Const CltDbInf As String = "DbInfo"
    Public Const KsTskHdlr As String = "TaskHdlr"
    Public Const InstID As String = "InstanceID"
    Public Const TaskID As String = "TaskID"
    Public Const TskObjDex2 As String = "Dex2TaskObj"
    Public Const TskPrgObjColl As String = "TmxPrgObjColl"
    Public Const TskPrgObj As String = "TmxPrgObj"
    Public Const TmxSettObj As String = "TmxSetts"
End Class


End Namespace
