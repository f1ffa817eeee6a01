' Turns SqlDataReader data into KsJsn JSON structures: one column becomes a named KsJsnElement
' holding a KsJsnValue, one row becomes a KsJsnObject, and a whole result set becomes a Collection
' or a KsJsnArray of row objects. Control runs from GetObjectsOfDataReader through
' GetObjectOfDataRow down to the ordinal-based GetElementFromDbField, while the name-based
' overloads serve single columns on their own. The reader methods report failure by returning
' False and set their ByRef output to Nothing when an exception is caught. The shorter overloads
' pass "O" as the date format. The shared TypeConvert and MakeObjOfType methods move data between
' IKsJsnConvert and IKsJsnItem implementations by writing the source to JSON text and parsing that
' text into the target.
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Runtime.CompilerServices

'=======================================================*
' Tilkoblings-objekt for bruk av DataReader
Public Class KsJsnObjTools01
    '-------------------------------------------------------

    '=============================================================
    ' Get  D A T A B A S E   F I E L D   V A L U E
    ' using the DataReader Reader and Fieldname FieldName
    ' if an Error occurs, NewElement is Nothing & return value = False
    Public Function GetElementFromDbField(ByVal Reader As SqlDataReader,
                                          ByVal FieldName As String,
                                          ByVal FmtDate As String,
                                          ByRef NewElement As KsJsnElement) As Boolean
        ' The Select below fills at most one slot of NewValue, and a column type that matches no
        ' Case leaves NewValue as it was constructed.
        Dim NewValue As KsJsnValue
        '
        Try
            ' Only the Catch sets the result to False, so a column whose type matches no Case
            ' still returns True and still yields a named element.
            GetElementFromDbField = True
            NewValue = New KsJsnValue
            NewElement = New KsJsnElement
            '
            If String.IsNullOrEmpty(FmtDate) Then
                ' An empty or Nothing format falls back to "O", the same value the shorter
                ' overloads pass, and it is handed only to FromDateTime below.
                FmtDate = "O"
            End If
            With Reader
                ' GetOrdinal throws for a name that the reader does not know, and the Catch turns
                ' that into a False result with NewElement set to Nothing.
                Dim FieldOrdinal As Integer = .GetOrdinal(FieldName)
                ' GetFieldType returns the column's .NET type, for example Int32 for an SQL int,
                ' and each Case below compares against it by exact type equality.
                Dim FieldType As System.Type = .GetFieldType(FieldOrdinal)
                '
                Select Case True
                    Case .IsDBNull(FieldOrdinal) ' is field Null ?
                        NewValue.IsNull = True
                        '
                    Case FieldType.Equals(GetType(System.Boolean)),
                     FieldType.Equals(GetType(SqlBoolean))
                        NewValue.ValBool = .GetBoolean(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(System.Byte)),
                     FieldType.Equals(GetType(SqlByte))
                        NewValue.ValByte = .GetByte(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(Int16)),
                     FieldType.Equals(GetType(SqlInt16))
                        NewValue.ValInt16 = .GetInt16(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(Int32)),
                     FieldType.Equals(GetType(SqlInt32))
                        NewValue.ValInt32 = .GetInt32(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(Int64)),
                     FieldType.Equals(GetType(SqlInt64))
                        NewValue.ValInt64 = .GetInt64(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(Single)),
                     FieldType.Equals(GetType(SqlSingle))
                        ' SQL real arrives as Single, which the reader exposes through GetFloat.
                        NewValue.ValSingle = .GetFloat(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(Double)),
                     FieldType.Equals(GetType(SqlDouble))
                        NewValue.ValDouble = .GetDouble(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(Decimal)),
                     FieldType.Equals(GetType(SqlDecimal)),
                     FieldType.Equals(GetType(SqlMoney))
                        ' Decimal and money columns share the decimal slot, because GetDecimal
                        ' also reads money values.
                        NewValue.ValDecimal = .GetDecimal(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(DateTime)),
                     FieldType.Equals(GetType(SqlDateTime))
                        NewValue.FromDateTime(.GetDateTime(FieldOrdinal), FmtDate)
                        '
                    Case FieldType.Equals(GetType(System.String)),
                     FieldType.Equals(GetType(SqlString))
                        NewValue.ValStr = .GetString(FieldOrdinal)
                        '
                    Case FieldType.Equals(GetType(System.Byte())),
                     FieldType.Equals(GetType(System.Data.SqlTypes.SqlBinary)),
                     FieldType.Equals(GetType(System.Data.SqlTypes.SqlBytes))
                        ' Binary data is read in chunks of 4096 bytes, collected in a
                        ' MemoryStream, and stored in ValStr as Base64 text, so a binary column
                        ' ends up as a JSON string.
                        Dim ms As New System.IO.MemoryStream
                        Dim Retval As Int64 = 0
                        Dim BufferSize As Integer = 4096
                        Dim startIndex As Integer = 0
                        Dim outbyte(BufferSize - 1) As Byte
                        Do
                            ' GetBytes returns the number of bytes it actually copied and returns
                            ' 0 once startIndex is past the end. For a column of 10000 bytes the
                            ' reads return 4096, 4096, 1808 and then 0, which ends the loop with
                            ' 10000 bytes in the stream.
                            Retval = .GetBytes(FieldOrdinal, startIndex, outbyte, 0, outbyte.Length)
                            If Retval > 0 Then
                                startIndex += CInt(Retval)
                                ms.Write(outbyte, 0, CInt(Retval))
                            End If
                        Loop While Retval <> 0
                        NewValue.ValStr = System.Convert.ToBase64String(ms.ToArray)
                        ms.Dispose()
                End Select
                ' The element name comes from GetName, so it is the column name or alias as the
                ' reader reports it, not the FieldName argument as the caller typed it.
                NewElement.Name = .GetName(FieldOrdinal)
                NewElement.Value = NewValue
            End With
            '
        Catch ex As Exception 'Return Error
            NewElement = Nothing
            GetElementFromDbField = False
        End Try
    End Function
    '
    Public Function GetElementFromDbField(ByVal Reader As SqlDataReader,
                                          ByVal FieldName As String,
                                          ByRef NewElement As KsJsnElement) As Boolean
        Try
            NewElement = New KsJsnElement
            ' Delegates with the "O" date format, and the callee catches its own errors, so this
            ' Catch covers only what happens outside that call.
            Return GetElementFromDbField(Reader, FieldName, "O", NewElement)
        Catch ex As Exception
            NewElement = Nothing
            Return False
        End Try
    End Function
    '=============================================================
    ' Get D A T A B A S E   F I E L D   V A L U E
    ' using the DataReader Reader and Fieldnumber FieldNbr
    ' if an Error occurs, NewElement is Nothing & retval = False
    Public Function GetElementFromDbField(ByVal Reader As SqlDataReader,
                                          ByVal FieldNbr As Integer,
                                          ByVal FmtDate As String,
                                          ByRef NewElement As KsJsnElement) As Boolean
        Dim NewValue As KsJsnValue
        '
        Try
            GetElementFromDbField = True
            NewValue = New KsJsnValue
            ' Works the same way as the name-based overload, but takes a zero-based column index
            ' directly instead of looking it up with GetOrdinal.
            NewElement = New KsJsnElement
            '
            If String.IsNullOrEmpty(FmtDate) Then
                FmtDate = "O"
            End If
            With Reader
                ' An index outside 0 to FieldCount-1 throws here, and the Catch turns that into a
                ' False result with NewElement set to Nothing.
                Dim FieldType As System.Type = .GetFieldType(FieldNbr)
                '
                Select Case True
                    Case .IsDBNull(FieldNbr) ' is field Null ?
                        NewValue.IsNull = True
                        '
                    Case FieldType.Equals(GetType(System.Boolean)),
                     FieldType.Equals(GetType(SqlBoolean))
                        NewValue.ValBool = .GetBoolean(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(System.Byte)),
                     FieldType.Equals(GetType(SqlByte))
                        NewValue.ValByte = .GetByte(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(Int16)),
                     FieldType.Equals(GetType(SqlInt16))
                        NewValue.ValInt16 = .GetInt16(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(Int32)),
                     FieldType.Equals(GetType(SqlInt32))
                        NewValue.ValInt32 = .GetInt32(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(Int64)),
                     FieldType.Equals(GetType(SqlInt64))
                        NewValue.ValInt64 = .GetInt64(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(Single)),
                     FieldType.Equals(GetType(SqlSingle))
                        NewValue.ValSingle = .GetFloat(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(Double)),
                     FieldType.Equals(GetType(SqlDouble))
                        NewValue.ValDouble = .GetDouble(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(Decimal)),
                     FieldType.Equals(GetType(SqlDecimal)),
                     FieldType.Equals(GetType(SqlMoney))
                        NewValue.ValDecimal = .GetDecimal(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(DateTime)),
                     FieldType.Equals(GetType(SqlDateTime))
                        NewValue.FromDateTime(.GetDateTime(FieldNbr), FmtDate)
                        '
                    Case FieldType.Equals(GetType(System.String)),
                     FieldType.Equals(GetType(SqlString))
                        NewValue.ValStr = .GetString(FieldNbr)
                        '
                    Case FieldType.Equals(GetType(System.Byte())),
                     FieldType.Equals(GetType(System.Data.SqlTypes.SqlBinary)),
                     FieldType.Equals(GetType(System.Data.SqlTypes.SqlBytes))
                        Dim ms As New System.IO.MemoryStream
                        Dim Retval As Int64 = 0
                        Dim BufferSize As Integer = 4096
                        Dim startIndex As Integer = 0
                        Dim outbyte(BufferSize - 1) As Byte
                        Do
                            Retval = .GetBytes(FieldNbr, startIndex, outbyte, 0, outbyte.Length)
                            If Retval > 0 Then
                                startIndex += CInt(Retval)
                                ms.Write(outbyte, 0, CInt(Retval))
                            End If
                        Loop While Retval <> 0
                        NewValue.ValStr = System.Convert.ToBase64String(ms.ToArray)
                        ms.Dispose()
                End Select
                ' As in the name-based overload, the element name is read back from the reader.
                NewElement.Name = .GetName(FieldNbr)
                NewElement.Value = NewValue
            End With
            '
        Catch ex As Exception 'Return Error
            NewElement = Nothing
            GetElementFromDbField = False
        End Try
    End Function
    '
    Public Function GetElementFromDbField(ByVal Reader As SqlDataReader,
                                          ByVal FieldNbr As Integer,
                                          ByRef NewElement As KsJsnElement) As Boolean
        Try
            NewElement = New KsJsnElement
            ' Passes "O" as the date format to the ordinal overload.
            Return GetElementFromDbField(Reader, FieldNbr, "O", NewElement)
        Catch ex As Exception
            NewElement = Nothing
            Return False
        End Try
    End Function
    '=============================================================
    ' Get one DataRow as One KsJsnObject
    ' if an Error occurs, retval = False
    Public Function GetObjectOfDataRow(ByVal Reader As SqlDataReader,
                                       ByVal FmtDate As String,
                                       ByRef NewObject As KsJsnObject) As Boolean
        ' This one variable is reused for every column, but each GetElementFromDbField call
        ' assigns a new instance to it, so each Add receives a distinct element.
        Dim NewElement As KsJsnElement
        '
        Try
            GetObjectOfDataRow = True
            NewObject = New KsJsnObject
            NewElement = Nothing
            '
            For i As Integer = 0 To Reader.FieldCount - 1
                If GetElementFromDbField(Reader, i, FmtDate, NewElement) Then ' OK
                    ' When a field or an Add fails, the function exits with False but leaves
                    ' NewObject holding the columns added so far; only an exception sets it to
                    ' Nothing.
                    If Not NewObject.Add(NewElement) Then ' Error
                        GetObjectOfDataRow = False
                        Exit Function
                    End If
                Else ' Error
                    GetObjectOfDataRow = False
                    Exit Function
                End If
            Next
            '
        Catch ex As Exception 'Return Error
            NewObject = Nothing
            GetObjectOfDataRow = False
        End Try
    End Function
    '
    Public Function GetObjectOfDataRow(ByVal Reader As SqlDataReader,
                                       ByRef NewObject As KsJsnObject) As Boolean
        Try
            ' Uses "O" as the date format, as the other short overloads do.
            GetObjectOfDataRow = GetObjectOfDataRow(Reader, "O", NewObject)
        Catch ex As Exception
            NewObject = Nothing
            GetObjectOfDataRow = False
        End Try
    End Function
    '=============================================================
    ' Get all DataRows from a DataReader in a Collection of KsJsnObjects
    ' if an Error occurs, retval = False
    Public Function GetObjectsOfDataReader(ByVal Reader As SqlDataReader,
                                           ByVal FmtDate As String,
                                           ByRef ObjColl As Collection) As Boolean
        Dim NewObject As KsJsnObject
        '
        Try
            GetObjectsOfDataReader = True
            ' ObjColl is always replaced by a new Collection, so a reader with no rows gives the
            ' caller an empty collection and True, not Nothing.
            ObjColl = New Collection
            NewObject = Nothing
            '
            If Not Reader.HasRows Then
                GetObjectsOfDataReader = True
                Exit Function
            End If
            ' Each Read advances by one row, and GetObjectOfDataRow converts the current row. The
            ' loop consumes the current result set to its end and never calls NextResult. Three
            ' rows produce three objects, stored in the 1-based Collection at indexes 1 to 3.
            Do While Reader.Read
                ' GetObjectOfDataRow assigns a new KsJsnObject for every row, so the collection
                ' never holds the same instance twice.
                If GetObjectOfDataRow(Reader, FmtDate, NewObject) Then
                    ObjColl.Add(NewObject)
                Else ' Error
                    ' On a row failure ObjColl keeps the rows added before it; only an exception
                    ' sets it to Nothing.
                    GetObjectsOfDataReader = False
                    Exit Function
                End If
            Loop
            '
        Catch ex As Exception 'Return Error
            ObjColl = Nothing
            GetObjectsOfDataReader = False
        End Try
    End Function
    '
    Public Function GetObjectsOfDataReader(ByVal Reader As SqlDataReader,
                                           ByRef ObjColl As Collection) As Boolean
        Try
            GetObjectsOfDataReader = GetObjectsOfDataReader(Reader, "O", ObjColl)
        Catch ex As Exception
            ObjColl = Nothing
            GetObjectsOfDataReader = False
        End Try
    End Function
    '=============================================================
    ' Get all DataRows from a DataReader in an KsJsnArray
    ' if an Error occurs, retval = False
    Public Function GetObjectsOfDataReader(ByVal Reader As SqlDataReader,
                                           ByVal FmtDate As String,
                                           ByRef ObjArray As KsJsnArray) As Boolean
        Dim NewObject As KsJsnObject
        '
        Try
            GetObjectsOfDataReader = True
            ' This overload works like the Collection version above, but collects the rows into a
            ' KsJsnArray, which starts empty so that a reader with no rows returns an empty array
            ' and True.
            ObjArray = New KsJsnArray
            NewObject = Nothing
            '
            If Not Reader.HasRows Then
                GetObjectsOfDataReader = True
                Exit Function
            End If
            Do While Reader.Read
                If GetObjectOfDataRow(Reader, FmtDate, NewObject) Then
                    ' Unlike Collection.Add, KsJsnArray.Add reports success, and a refusal stops
                    ' the read with False while keeping the rows already added.
                    If Not ObjArray.Add(NewObject) Then
                        GetObjectsOfDataReader = False
                        Exit Function
                    End If
                Else ' Error
                    GetObjectsOfDataReader = False
                    Exit Function
                End If
            Loop
            '
        Catch ex As Exception 'Return Error
            ObjArray = Nothing
            GetObjectsOfDataReader = False
        End Try
    End Function
    '
    Public Function GetObjectsOfDataReader(ByVal Reader As SqlDataReader,
                                           ByRef ObjArray As KsJsnArray) As Boolean
        Try
            ' Uses "O" as the date format and builds a KsJsnArray instead of a Collection.
            GetObjectsOfDataReader = GetObjectsOfDataReader(Reader, "O", ObjArray)
        Catch ex As Exception
            ObjArray = Nothing
            GetObjectsOfDataReader = False
        End Try
    End Function
    '=============================================================
    ' Convert an Item to JsonString and simultaniously convert it to another Item-Type
    ' 2 functions: depending on the Target Type
    ' if an Error occurs, retval = False
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function TypeConvert(ByVal Source As IKsJsnConvert,
                                       ByRef Target As IKsJsnItem) As Boolean
        ' The Synchronized attribute on a Shared method takes a lock on the class type, so calls
        ' to all four shared converters are serialized against one another. The result is True
        ' only when the source writes its JSON text and the target then parses that text.
        Try
            Dim JsonText As String = String.Empty
            TypeConvert = False
            ' IKsJsnConvert writes through ToJson while IKsJsnItem reads through FromJsonText, and
            ' the overload below pairs the opposite two methods for the other direction.
            If Source.ToJson(JsonText, False) Then
                ' Target is passed ByRef, but only its FromJsonText method is called, so the
                ' caller's reference is never replaced.
                TypeConvert = Target.FromJsonText(JsonText)
            End If
            '
        Catch ex As Exception
            TypeConvert = False
        End Try
    End Function
    '
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function TypeConvert(ByVal Source As IKsJsnItem,
                                       ByRef Target As IKsJsnConvert) As Boolean
        Try
            Dim JsonText As String = String.Empty
            TypeConvert = False
            ' The same flow as the overload above, in the opposite direction: the item writes
            ' through ToJsonText and the convertible target parses through FromJson.
            If Source.ToJsonText(JsonText, False) Then
                TypeConvert = Target.FromJson(JsonText)
            End If
            '
        Catch ex As Exception
            TypeConvert = False
        End Try
    End Function
    '
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function MakeObjOfType(ByVal Source As IKsJsnConvert,
                                         ByVal Result As KsJsnObject) As Boolean
        Try
            MakeObjOfType = True
            ' Result is passed ByVal, so the caller's instance is filled in place. A new
            ' instance made when Result is Nothing stays local to the call.
            If Result Is Nothing Then Result = New KsJsnObject
            '
            Dim JsonText As String = String.Empty
            ' The True set earlier is overwritten on both branches, so the outcome is the result
            ' of Result.FromJson, or False when the source cannot produce its JSON text.
            If Source.ToJson(JsonText, False) Then
                MakeObjOfType = Result.FromJson(JsonText)
            Else
                Return False
            End If
            '
        Catch ex As Exception
            MakeObjOfType = False
        End Try
    End Function
    ' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - 
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function MakeObjOfType(ByVal Source As IKsJsnItem,
                                         ByVal Result As KsJsnObject) As Boolean
        Try
            MakeObjOfType = True
            ' As in the overload above, Result is ByVal and the caller's instance is filled
            ' in place.
            If Result Is Nothing Then Result = New KsJsnObject
            '
            Dim JsonText As String = String.Empty
            ' The only difference from the overload above is that the source is an IKsJsnItem and
            ' writes its JSON text through ToJsonText.
            If Source.ToJsonText(JsonText, False) Then
                MakeObjOfType = Result.FromJson(JsonText)
            Else
                Return False
            End If
            '
        Catch ex As Exception
            ' Any exception from the source or from parsing returns False, and Result may already
            ' hold whatever FromJson set before the exception.
            MakeObjOfType = False
        End Try
    End Function
End Class
