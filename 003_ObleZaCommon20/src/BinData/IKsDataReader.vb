' Contract for loading an object from a DbDataReader given an id field name, with an optional Add
' flag.
Imports System.Data.Common

Namespace DbHelper
Public Interface IKsDataReader
    Function FromDataReader(ByRef Reader As DbDataReader, ByVal IdFldName As String) As Boolean
    Function FromDataReader(ByRef Reader As DbDataReader, ByVal IdFldName As String, ByVal Add As Boolean) As Boolean


End Interface
End Namespace
