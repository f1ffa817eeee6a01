' Typed list over CollectionBase whose Add, Remove and RemoveAt report failure as False instead of
' throwing, while the indexer casts stored items back to T.
Imports System
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Collections
Imports System.Collections.Generic

Namespace TlvBinary
    ' Simple typed collection
    Public Class KsGenericCollection(Of T)
        Inherits CollectionBase

        Public Overloads Function Add(ByVal Item As T) As Boolean
            Try
                List.Add(Item)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' CollectionBase raises ArgumentException when Item is not in the list, so removing an
        ''' absent item returns False rather than True.
        ''' </summary>
        Public Overloads Function Remove(ByVal Item As T) As Boolean
            Try
                List.Remove(Item)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Overloads Function RemoveAt(ByVal Index As Int32) As Boolean
            Try
                List.RemoveAt(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Unlike the mutators, an Index outside the list throws here instead of returning a
        ''' default.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Int32) As T
            Get
                Return CType(List(Index), T)
            End Get
        End Property


    End Class
End Namespace
