' Untyped collection of TLV elements whose add, remove and encode behaviour matches the generic
' version. The difference is in decoding, where TLV_Factory.GetTLVofStream picks each element's
' concrete class from the type in its header. Items therefore come back as whichever DAP_BASE_TVL
' subclass matches, or as DAPTLVUniversal for unmatched types.
Namespace TLV
	Public Class DapTlvCollection
		Inherits CollectionBase

		Public Overridable Function Add(ByVal DAPTLV As DAP_BASE_TVL) As Boolean

			Try

				List.Add(DAPTLV)
				Return True

			Catch ex As Exception
                Return False

			End Try

		End Function

		Public Overridable Function Remove(ByVal DAPTLV As DAP_BASE_TVL) As Boolean

			Try
				List.Remove(DAPTLV)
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

        Default Public Overridable ReadOnly Property DAPTLVitem(ByVal Index As Integer) As DAP_BASE_TVL
            Get

                Try

                    Return CType(List.Item(Index), DAP_BASE_TVL)

                Catch ex As Exception
                    Return Nothing

                End Try

            End Get

        End Property

        ''' <summary>
        ''' Produces each item's complete TLV text back to back, in list order; an empty list gives
        ''' an empty string.
        ''' </summary>
        Friend Overridable Function EncodeData() As String

            Dim Ergebnis As String = ""
            Dim Item As DAP_BASE_TVL

            For Each Item In List
                Ergebnis &= Item.ToTLV()
            Next

            Return Ergebnis

        End Function

        Friend Overridable Function DecodeData(ByVal Data As String) As Boolean

            Dim IsOK As Boolean
            Dim TlvInf As ObleZa.Common.DAP.TLV.DAPTlvInfo = New ObleZa.Common.DAP.TLV.DAPTlvInfo
            Dim StartPos As Integer = 0
            Dim NextPos As Integer = 0
            Dim Result As Boolean = True

            List.Clear()

            While NextPos >= 0
                ' At least 18 characters must remain at StartPos; an empty payload throws here
                ' instead of producing an empty list.
                TlvInf.GetInfos((Data.Substring(StartPos, 18)))
                Dim itemout As DAP_BASE_TVL = ObleZa.Common.DAP.TLV.TLV_Factory.GetTLVofStream(Data, StartPos, NextPos, IsOK)
                If Not IsOK Then Exit While

                Add(itemout)

                StartPos = NextPos
            End While

            ' Always True; a rejected header only stops the loop.
            Return Result

        End Function

    End Class
End Namespace
