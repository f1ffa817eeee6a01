' Wraps a list of return-message containers as one outer tag-240 record, the same tag each
' contained DAP_RetMsgCont uses. The list holds the state. ToTLV encodes the list into the base
' value just before wrapping, while FromTLV and the Value setter decode into the list.
Imports ObleZa.Common.DAP.TLV

Namespace Server

  'ReturnMsgConts
  Public Class DAP_RetMsgContEnum
    Inherits ObleZa.Common.DAP.TLV.DAP_BASE_TVL

    Private mColRCs As New DAPRetMsgContCollection

#Region "CONSTRUCTORS"

    Public Sub New()
      MyBase.New()
      Me.DataType = DapTlvDataTypes.AsciiString
      MyBase.TAGdec = 240 'TLV_RETMGSCONT
    End Sub

#End Region

#Region "PROPERTIES"

#Region " Value "

    Public Overloads Sub Clear()
      MyBase.Clear()
      mColRCs.Clear()
    End Sub

    Public Overloads Property Value() As String
      Get
        Return mColRCs.EncodeData()
      End Get
      Set(ByVal value As String)
        'Check valueString
        If value Is Nothing Then
          ' Nothing and empty text reset both the base record and the list. Other text goes to the
          ' non-throwing DecodeData overload, so a bad stream keeps only the containers read
          ' before the stop.
          Clear()
        ElseIf value.Length = 0 Then
          Clear()
        Else
          mColRCs.DecodeData(value)
        End If
      End Set
    End Property

#End Region

#End Region

#Region "METHODS"

#Region " FromTLV "
    Public Overrides Function FromTLV(ByVal Data As String) As Boolean

      'Decode Data
      FromTLV = MyBase.FromTLV(Data)
      mColRCs.DecodeData(New System.Text.ASCIIEncoding().GetString(MyBase.Value))

    End Function
#End Region

#Region " ToTLV "
    Public Overrides Function ToTLV() As String

      MyBase.Value = New System.Text.ASCIIEncoding().GetBytes(mColRCs.EncodeData())
      Return MyBase.ToTLV()

    End Function
#End Region

#End Region


  End Class

End Namespace
