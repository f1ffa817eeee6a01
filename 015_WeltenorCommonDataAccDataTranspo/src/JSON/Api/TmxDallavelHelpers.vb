' Converts the current row of a SQL Server data reader into a JSON object with one property per
' column, named after the column and typed by its field type. Both conversion methods return
' success as a Boolean and keep any caught exception in _LastExcpt, which HasException and
' LastException expose. Each call clears that field first, so these properties only describe the
' most recent call.
Imports ObleZa.Common.Json
Namespace JSON.Api
Public Class TmxDallavelHelpers
 Private _LastExcpt As Exception

 Public Sub New()
  _LastExcpt = Nothing
 End Sub

 Public ReadOnly Property HasException() As Boolean
  Get
   Return Not _LastExcpt Is Nothing
  End Get
 End Property

 Public ReadOnly Property LastException() As Exception
  Get
   Return _LastExcpt
  End Get
 End Property
 Public Function GetJsonObjFromReaderRow(ByRef Reader As SqlClient.SqlDataReader, _
                                         ByRef JsnObj As ObleZa.Common.Json.KsJsnObject, _
                                         ByVal DteFmt As String) As Boolean
  Dim _RetVal As Boolean = Nothing
  Try
   _LastExcpt = Nothing
   _RetVal = True
   Dim JsnObjs As New KsJsnObject
   Dim obHndlr As New KsJsnObjHandler
   ' The returned flag, and whether JsnObj gets assigned, both come from lSet.Value after the
   ' loop; each handler call updates that value.
   Dim lSet As New FlgBoolean(True)
   lSet.TriggerTrue = False
   With Reader
    Dim RowType As Type = Nothing
    Dim RowName As String = String.Empty

    ' The caller must already have moved the reader onto a row; otherwise the Get calls throw, and
    ' the method returns False with JsnObj unchanged.
    For i = 0 To Reader.FieldCount - 1
     RowType = .GetFieldType(i)
     RowName = .GetName(i)

     ' A column whose type matches no case, such as Boolean, Guid or binary, is left out of the
     ' object without an error.
     Select Case True
      ' DBNull is tested first, so a null column becomes a JSON null whatever its declared type;
      ' the typed getters would throw on it.
      Case .IsDBNull(i)
       lSet.Value = obHndlr.SetValOfObjJsNULL(JsnObjs, RowName)
      Case RowType.Equals(GetType(System.Byte)), _
            RowType.Equals(GetType(System.Data.SqlTypes.SqlByte))
       lSet.Value = obHndlr.SetValOfObjInt08(JsnObjs, RowName, .GetByte(i))
      Case RowType.Equals(GetType(System.Int16)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlInt16))
       lSet.Value = obHndlr.SetValOfObjInt16(JsnObjs, RowName, .GetInt16(i))
      Case RowType.Equals(GetType(System.Int32)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlInt32))
       lSet.Value = obHndlr.SetValOfObjInt32(JsnObjs, RowName, .GetInt32(i))
      Case RowType.Equals(GetType(System.Int64)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlInt64))
       lSet.Value = obHndlr.SetValOfObjInt64(JsnObjs, RowName, .GetInt64(i))
      Case RowType.Equals(GetType(System.Single)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlSingle))
       ' Single values are widened to Double, so a float column becomes a double property.
       lSet.Value = obHndlr.SetValOfObjDouble(JsnObjs, RowName, CDbl(.GetFloat(i)))
      Case RowType.Equals(GetType(System.Double)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlDouble))
       lSet.Value = obHndlr.SetValOfObjDouble(JsnObjs, RowName, .GetDouble(i))
      Case RowType.Equals(GetType(System.Decimal)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlDecimal)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlMoney))
       lSet.Value = obHndlr.SetValOfObjDecimal(JsnObjs, RowName, .GetDecimal(i))
      Case RowType.Equals(GetType(System.DateTime)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlDateTime))
       ' DteFmt decides how every date column is written into the JSON.
       lSet.Value = obHndlr.SetValOfObjDate(JsnObjs, RowName, DteFmt, .GetDateTime(i))
      Case RowType.Equals(GetType(System.String)), _
           RowType.Equals(GetType(System.Data.SqlTypes.SqlString))
       lSet.Value = obHndlr.SetValOfObjString(JsnObjs, RowName, .GetString(i))
     End Select

    Next
   End With
   If lSet.Value Then
    JsnObj = JsnObjs
   Else
    JsnObj = Nothing
   End If
   _RetVal = lSet.Value
  Catch ex As Exception
   _LastExcpt = ex
   _RetVal = False
  End Try

  Return _RetVal
 End Function

 Public Function GetJsonObjFromReader(ByRef Reader As SqlClient.SqlDataReader, _
                                        ByRef JsnObj As ObleZa.Common.Json.KsJsnObject, _
                                        ByVal DteFmt As String) As Boolean
  Dim _RetVal As Boolean = Nothing
  Try
   ' Only clears the previous exception; the reader is never read, so the method returns True and
   ' leaves JsnObj as the caller passed it.
   _LastExcpt = Nothing
   _RetVal = True
   Dim JsnObjs As New KsJsnObject
   Dim obHndlr As New KsJsnObjHandler
   With Reader
   End With
  Catch ex As Exception
   _LastExcpt = ex
   _RetVal = False
  End Try

  Return _RetVal
 End Function

End Class
End Namespace
