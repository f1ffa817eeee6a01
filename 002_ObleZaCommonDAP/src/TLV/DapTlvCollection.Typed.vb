' Typed collection of TLV elements that turns a payload string into a list of T and back.
' EncodeData concatenates each item's ToTLV in list order. DecodeData cuts the payload into whole
' elements with TLV_Factory.GetDATAofStream and lets a fresh T parse each one.
Imports ObleZa.Common.DAP.Interfaces


Namespace TLV
    Public Class DapTlvCollection(Of T As {ObleZa.Common.DAP.TLV.DAP_BASE_TVL, New})
        Inherits CollectionBase

        ''' <summary>
        ''' Any exception from the underlying list, such as a rejected Nothing item, is reported as
        ''' False instead of thrown.
        ''' </summary>
        Public Overridable Function Add(ByVal DAPTLV As T) As Boolean

            Try

                List.Add(DAPTLV)
                Return True

            Catch ex As Exception
                Return False

            End Try

        End Function

        Public Overridable Function Remove(ByVal DAPTLV As T) As Boolean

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

        ''' <summary>
        ''' Returns Nothing instead of throwing for an index outside the list.
        ''' </summary>
        Default Public Overridable ReadOnly Property DAPTLVitem(ByVal Index As Integer) As T
            Get

                Try

                    Return CType(CType(List.Item(Index), DAP_BASE_TVL), T)

                Catch ex As Exception
                    Return Nothing

                End Try

            End Get

        End Property

        Friend Overridable Function EncodeData() As String

            Dim Ergebnis As String = ""
            Dim Item As T

            For Each Item In List
                Ergebnis &= Item.ToTLV()
            Next

            Return Ergebnis

        End Function

        ''' <summary>
        ''' Replaces the contents with the decoded elements and always returns True. Each element
        ''' is read into a new T, so its own FromTLV splits the element's payload.
        ''' </summary>
        Friend Overridable Function DecodeData(ByVal Data As String) As Boolean


            Dim IsOK As Boolean
            Dim TlvInf As ObleZa.Common.DAP.TLV.DAPTlvInfo = New ObleZa.Common.DAP.TLV.DAPTlvInfo
            Dim StartPos As Integer = 0
            Dim NextPos As Integer = 0
            Dim Result As Boolean = True

            ' Because the list is cleared first, a rejected header leaves only the elements read
            ' before it.
            List.Clear()

            While NextPos >= 0
                ' The payload needs at least 18 characters here; an empty payload makes Substring
                ' throw rather than yield an empty list.
                TlvInf.GetInfos((Data.Substring(StartPos, 18)))
                Dim itemout As New T
                Dim Element As String = ObleZa.Common.DAP.TLV.TLV_Factory.GetDATAofStream(Data, StartPos, NextPos, IsOK)
                ' A header that GetInfos rejects ends the loop quietly, and the T created for it
                ' is discarded.
                If Not IsOK Then Exit While
                itemout.FromTLV(Element)

                Add(itemout)

                StartPos = NextPos
            End While

            Return Result

        End Function

    End Class
End Namespace
