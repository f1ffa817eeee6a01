' Keeps an ordered list of DAP_SICompInfo items and converts it to and from one TLV character
' stream. EncodeData joins each item's ToTLV output in list order. DecodeData clears the list
' first and then walks the stream record by record, so a decode replaces the contents rather than
' merging into them.
Imports ObleZa.Common.DAP.TLV

Namespace Server

  Public Class DAPSICompInfoCollection
    Inherits CollectionBase

    ''' <summary>
    ''' DecodeData accepts only this tag. DAP_SICompInfo passes the same value to its base
    ''' constructor, so items encoded here decode back into this list.
    ''' </summary>
    Const SIC_CompCONTAINER As Integer = 301

#Region " PUBLIC "

    ''' <summary>
    ''' Add, Remove and RemoveAt report failure as False instead of throwing. The indexer likewise
    ''' returns Nothing for an index it cannot read.
    ''' </summary>
    Public Function Add(ByVal SicCompInfo As DAP_SICompInfo) As Boolean
      Try
        Me.List.Add(SicCompInfo)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function Remove(ByVal SicCompInfo As DAP_SICompInfo) As Boolean
      Try
        Me.List.Remove(SicCompInfo)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function RemoveAt(ByVal Index As Integer) As Boolean
      Try
        Me.List.RemoveAt(Index)
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    Default Public ReadOnly Property SicCompInfoCont(ByVal Index As Integer) As DAP_SICompInfo
      Get
        Try
          Return CType(Me.List(Index), DAP_SICompInfo)
        Catch ex As Exception
          Return Nothing
        End Try
      End Get
    End Property

#End Region

#Region " DEFAULT "

    Friend Function EncodeData() As String

      Dim myValue As String
      Dim mvarSicCompInfo As DAP_SICompInfo

      myValue = ""

      'Encode containers
      For Each mvarSicCompInfo In Me.List
        myValue &= mvarSicCompInfo.ToTLV()
      Next

      Return myValue

    End Function

    Friend Function DecodeData(ByVal Data As String) As Boolean
      Return DecodeData(Data, False)
    End Function

    ''' <summary>
    ''' The loop runs only while at least one 18-character header remains. Empty data therefore
    ''' gives an empty list and True, and a tail shorter than 18 characters is ignored. An unknown
    ''' tag throws only when WithExceptions is True. Otherwise the unknown tag, like a failed record
    ''' read, stops the loop with False and keeps the items decoded before it.
    ''' </summary>
    Friend Function DecodeData(ByVal Data As String, ByVal WithExceptions As Boolean) As Boolean

      'Local Variables
      Dim bRet As Boolean
      Dim tmpTlv As DAPTlvInfo
      Dim i As Integer
      Dim ReadPos As Integer
      Dim NewItem As DAP_SICompInfo
      Dim TLVoK As Boolean

      ReadPos = 0
      i = 0
      tmpTlv = New DAPTlvInfo
      bRet = True

      'Clear old datas
      Me.List.Clear()

      'Decode Datenstream
      While i >= 0 AndAlso Data.Length - ReadPos >= 18
        'Infos dazu aus dem Paket holen
        tmpTlv.GetInfos(Data.Substring(ReadPos, 18))

        Select Case tmpTlv.TAGdec
          Case SIC_CompCONTAINER
            NewItem = New DAP_SICompInfo()
            NewItem.FromTLV(TLV_Factory.GetDATAofStream(Data, ReadPos, i, TLVoK))
            If TLVoK = True Then Me.Add(NewItem)

          Case Else
            If WithExceptions = True Then
              Throw New GeneralExceptions.DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" & tmpTlv.TAGhex, "DAPSICompInfoCollection.DecodeData")
            Else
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

#End Region

  End Class

End Namespace
