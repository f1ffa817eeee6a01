Imports ObleZa.Common.DAP.TlvBinary

Namespace TControling.TmxKdCtrl.DataTransfObj

  ''' <summary>
  ''' The TLV tags and data types of TmxTimControlItem's properties. The tags run from &amp;H10001
  ''' in the order of the fields (as their hash order), like the other TControling items; the
  ''' base class (QuavitoDbAccBase) keeps its own tags from &amp;H30001.
  ''' </summary>
  Partial Public Class TmxTimControlItem

    Private Const C_TLV_fkClientID As Integer = &H10001
    Private Const C_TLV_TimSerNr As Integer = &H10002
    Private Const C_TLV_TimTpId As Integer = &H10003
    Private Const C_TLV_TimTpIdNr As Integer = &H10004
    Private Const C_TLV_TimPubKey As Integer = &H10005
    Private Const C_TLV_TimKeyFile As Integer = &H10006
    Private Const C_TLV_TimCert As Integer = &H10007
    Private Const C_TLV_TimCertFile As Integer = &H10008
    Private Const C_TLV_TimFrom As Integer = &H10009
    Private Const C_TLV_TimUpTo As Integer = &H1000A
    Private Const C_TLV_CertUpTo As Integer = &H1000B
    Private Const C_TLV_CertLocked As Integer = &H1000C
    Private Const C_TLV_TimLocked As Integer = &H1000D
    Private Const C_TLV_TmxLock As Integer = &H1000E
    Private Const C_TLV_DataRowDeleted As Integer = &H1000F
    Private Const C_TLV_TransfKey As Integer = &H10010
    Private Const C_TLV_TimProfilNr As Integer = &H10011

    ''' <summary>The TLV data type for each kind of property value.</summary>
    Private NotInheritable Class HandleTlv
      Friend NotInheritable Class Deep
        Friend Const HandleTypeInt As KsTlvBinDataTypes = KsTlvBinDataTypes.Int32
        Friend Const HandleTypeText_L1 As KsTlvBinDataTypes = KsTlvBinDataTypes.UCStr
        Friend Const HandleTypeDateTime As KsTlvBinDataTypes = KsTlvBinDataTypes.DateTime
        Friend Const HandleTypeBoolean As KsTlvBinDataTypes = KsTlvBinDataTypes.Boolean
      End Class
    End Class

  End Class

End Namespace
