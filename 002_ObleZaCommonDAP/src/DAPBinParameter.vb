' Keeps a parameter's tag ID, name and target type as binary TLV children under element tag 4369,
' using the same tag numbers as DAPfParamter. Each property reads or writes its child's value
' directly.
Imports ObleZa.Common.DAP.TlvBinary

<Serializable> _
Public Class DapBinParameter(Of ValType) : Inherits KsTlvBinBase

    Private mBooUseTagID As Boolean = True
    ''' <summary>
    ''' The children get their tags when they are created, so the constructor only sets the outer
    ''' tag.
    ''' </summary>
    Private mClsTagID As New KsTlvBinInt32(4370)
    Private mClsName As New KsTlvBinString(4371)
    Private mClsTargetType As New KsTlvBinString(4372)

    Public Sub New()

        MyBase.TagID = 4369

    End Sub

    Public Property ParamTagID As Int32
        Get
            Return mClsTagID.Value
        End Get
        Set(ByVal value As Int32)
            mClsTagID.Value = value
        End Set
    End Property

    Public Property ParamName As String
        Get
            Return mClsName.value
        End Get
        Set(ByVal value As String)
            mClsName.value = value
        End Set
    End Property

    Public Property ParamTargetType As String
        Get
            Return mClsTargetType.value
        End Get
        Set(ByVal value As String)
            mClsTargetType.value = value
        End Set
    End Property


End Class
