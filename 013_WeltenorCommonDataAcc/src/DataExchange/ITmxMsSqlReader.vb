' Contract for objects that load their state from a SqlDataReader and write it into SQL
' parameters, reporting failure through Boolean results plus an exception record.
Namespace DataExchange

    Public Interface ITmxMsSqlReader

        Function GetDataFromReader(ByVal Reader As SqlClient.SqlDataReader) As Boolean

        Function SetDataToParams(ByRef Params As SqlClient.SqlParameterCollection) As Boolean

        Function SetDataToParams(ByRef Params As SqlClient.SqlParameterCollection, ByVal ParamsPropsMap As Dictionary(Of String, String)) As Boolean

        ReadOnly Property HasException() As Boolean

        ReadOnly Property LastException() As Exception

    End Interface

End Namespace
