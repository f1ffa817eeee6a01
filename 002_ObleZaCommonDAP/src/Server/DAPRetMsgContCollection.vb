Imports ObleZa.Common.DAP.TLV

Namespace Server

  ''' <summary>
  ''' Ordered list of DAP_RetMsgCont. It is encoded as the containers' TLVs back to back, in list
  ''' order.
  ''' </summary>
  Public Class DAPRetMsgContCollection
    Inherits CollectionBase

    Private Const TLV_RETMGSCONT As Integer = 240

    '#############
    '   PUBLIC   
    '#############

    Public Function Add(ByVal RetMsgCont As DAP_RetMsgCont) As Boolean
      ' Failures come back as False instead of an exception, so callers must check the result.
      Try
        List.Add(RetMsgCont)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function Remove(ByVal RetMsgCont As DAP_RetMsgCont) As Boolean
      Try
        List.Remove(RetMsgCont)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function RemoveAt(ByVal Index As Integer) As Boolean
      Try
        List.RemoveAt(Index)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' An index out of range yields Nothing, not an exception.
    ''' </summary>
    Default Public ReadOnly Property ReturnMessageContainer(ByVal Index As Integer) As DAP_RetMsgCont
      Get
        Try
          Return CType(Me.List(Index), DAP_RetMsgCont)
        Catch ex As Exception
          Return Nothing
        End Try
      End Get
    End Property

    '#############
    '   DEFAULT  
    '#############

    Friend Function EncodeData() As String
      Dim myValue As String
      Dim mvarRetMsgCont As DAP_RetMsgCont

      ' An empty list encodes to an empty string.
      myValue = ""
      'Encode containers
      For Each mvarRetMsgCont In Me.List
        myValue &= mvarRetMsgCont.ToTLV()
      Next

      Return myValue
    End Function

    Friend Function DecodeData(ByVal Data As String) As Boolean
      Return DecodeData(Data, False)
    End Function

    ''' <summary>
    ''' WithExceptions chooses between throwing on an unknown tag and returning False.
    ''' </summary>
    Friend Function DecodeData(ByVal Data As String, ByVal WithExceptions As Boolean) As Boolean
      Dim bRet As Boolean
      Dim tmpTlv As DAPTlvInfo
      Dim i As Integer
      Dim ReadPos As Integer
      Dim NewItem As DAP_RetMsgCont
      Dim TLVoK As Boolean

      ReadPos = 0
      i = 0
      tmpTlv = New DAPTlvInfo
      ' Old entries are cleared first, so after a stop the list holds only the containers decoded
      ' before it. Each header read takes 18 characters at the current offset. Empty data decodes
      ' to an empty list; a shorter tail returns False, or throws when WithExceptions is True.
      bRet = True

      'Clear old datas
      Me.List.Clear()
      'Decode Datenstream
      While i >= 0
        If Data.Length - ReadPos < 18 Then
          If Data.Length = 0 Then Exit While
          If WithExceptions = False Then
            bRet = False
            Exit While
          End If
        End If
        'Take infos out of package
        tmpTlv.GetInfos(Data.Substring(ReadPos, 18))
        Select Case tmpTlv.TAGdec
          Case TLV_RETMGSCONT
            NewItem = New DAP_RetMsgCont()
            ' DAP_RetMsgCont.FromTLV decodes its inner fields and throws on a bad inner tag, even
            ' when WithExceptions is False.
            NewItem.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))
            ' A container whose read failed is dropped, not added half-filled.
            If TLVoK = True Then Me.Add(NewItem)
          Case Else
            If WithExceptions = True Then
              Throw New GeneralExceptions.DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & tmpTlv.TAGhex, "DAPRetMsgContCollection.DecodeData")
            Else
              ' On an unknown tag decoding stops with False, and entries decoded so far stay in
              ' the list.
              bRet = False
              Exit While
            End If
        End Select
        'Check result of GetTLVofStream
        If TLVoK = True Then
          'Increase "NullStellen" for next iteration
          ReadPos = i
        Else
          'Exit loop -> error
          bRet = False
          Exit While
        End If
      End While
      Return bRet
    End Function

  End Class

End Namespace
