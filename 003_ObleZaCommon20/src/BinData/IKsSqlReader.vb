' Contract for loading an object from a SqlDataReader, given an id field name.
Imports System.Data.SqlClient
Namespace DbHelper
Public Interface IKsSqlReader
    Function FromSqlReader(ByRef Reader As SqlDataReader, ByVal IdFldName As String) As Boolean


End Interface
End Namespace
