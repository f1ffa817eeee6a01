' Turns rows of a DbDataReader into JSON node objects, and moves data between the two JSON
' interfaces by writing text and parsing it back. GetElementFromDbField maps one column to a named
' KsJsnElement. GetObjectOfDataRow collects the columns of the current row into a KsJsnObject.
' GetObjectsOfDataReader advances the reader and gathers one object per row into a Collection or a
' KsJsnArray. Each overload without a date format delegates with "O", the .NET round-trip format
' specifier. Every method catches exceptions and returns False instead of throwing.
Imports System.Text
Imports System.IO
Imports System.Data.Common
Imports System.Data.SqlTypes
Imports System.Runtime.CompilerServices

''' <summary>
''' The class has no fields, so its reader conversion methods share nothing between calls.
''' </summary>
Public Class KsJsnObjTools02
#Region "Public"
#Region "Methods"
#Region "DB convert module"
#Region " ** Convert record from IData to JSON "
    ''' <summary>
    ''' Reads the column named FieldName from the reader's current row, so Read must already have
    ''' positioned the reader. An unknown name makes GetOrdinal throw, and the Catch turns that into
    ''' False with NewElement set to Nothing. The element is named from GetName, so it carries the
    ''' column name as the reader reports it.
    ''' </summary>
    Public Function GetElementFromDbField(ByVal Reader As DbDataReader, ByVal FieldName As String, ByVal FmtDate As String, ByRef NewElement As KsJsnElement) As Boolean
        Try
            Dim Result As Boolean = True
            Dim NewValue As New KsJsnValue()

            NewElement = New KsJsnElement()

            ' An empty or Nothing format falls back to "O", so FromDateTime always receives a
            ' format string.
            If String.IsNullOrEmpty(FmtDate) Then
                FmtDate = "O"
            End If

            With Reader
                Dim FieldNbr = .GetOrdinal(FieldName)
                Dim DataType As Type = .GetFieldType(FieldNbr)

                ' Select Case True runs only the first branch whose condition holds, so the DBNull
                ' test must stay first, because typed getters such as GetInt32 throw on a null
                ' field. A field type that matches no branch, such as Guid, leaves NewValue as
                ' constructed and the method still returns True.
                Select Case True
                    Case .IsDBNull(FieldNbr)
                        NewValue.IsNull = True

                    ' Each branch accepts both the CLR type and its SqlTypes counterpart, then
                    ' reads the field with the matching typed getter.
                    Case DataType.Equals(GetType(Boolean)) OrElse DataType.Equals(GetType(SqlBoolean))
                        NewValue.ValBool = .GetBoolean(FieldNbr)

                    Case DataType.Equals(GetType(Byte)) OrElse DataType.Equals(GetType(SqlByte))
                        NewValue.ValByte = .GetByte(FieldNbr)

                    Case DataType.Equals(GetType(Int16)) OrElse DataType.Equals(GetType(SqlInt16))
                        NewValue.ValInt16 = .GetInt16(FieldNbr)

                    Case DataType.Equals(GetType(Int32)) OrElse DataType.Equals(GetType(SqlInt32))
                        NewValue.ValInt32 = .GetInt32(FieldNbr)

                    Case DataType.Equals(GetType(Int64)) OrElse DataType.Equals(GetType(SqlInt64))
                        NewValue.ValInt64 = .GetInt64(FieldNbr)

                    ' GetFloat is the DbDataReader getter for 32-bit floating point.
                    Case DataType.Equals(GetType(Single)) OrElse DataType.Equals(GetType(SqlSingle))
                        NewValue.ValSingle = .GetFloat(FieldNbr)

                    Case DataType.Equals(GetType(Double)) OrElse DataType.Equals(GetType(SqlDouble))
                        NewValue.ValDouble = .GetDouble(FieldNbr)

                    ' SqlMoney columns are grouped with the decimals and read through GetDecimal.
                    Case DataType.Equals(GetType(Decimal)) OrElse DataType.Equals(GetType(SqlDecimal)) _
                            OrElse DataType.Equals(GetType(SqlMoney))
                        NewValue.ValDecimal = .GetDecimal(FieldNbr)

                    ' The date is not stored raw; FromDateTime receives it together with FmtDate.
                    Case DataType.Equals(GetType(DateTime)) OrElse DataType.Equals(GetType(SqlDateTime))
                        NewValue.FromDateTime(.GetDateTime(FieldNbr), FmtDate)

                    Case DataType.Equals(GetType(String)) OrElse DataType.Equals(GetType(SqlString))
                        NewValue.ValStr = .GetString(FieldNbr)

                    ' Binary columns are copied in chunks and stored in ValStr as Base64 text, so
                    ' the JSON value holds a string, not raw bytes.
                    Case DataType.Equals(GetType(Byte())) OrElse DataType.Equals(GetType(SqlBinary)) _
                            OrElse DataType.Equals(GetType(SqlBytes))
                        ' Read into an output MemoryStream.
                        ' Create an output MemoryStream to hold the output.
                        Dim BlobStream As New MemoryStream()

                        ' Initialize the buffer and pointer variables.
                        Dim length As Long = 0
                        Dim position As Integer = 0
                        ' VB array bounds are inclusive, so upper bound 4095 gives a 4096-byte
                        ' buffer.
                        Dim Buf() As Byte = New Byte(4095) {}
                        ' GetBytes copies up to Buf.Length bytes starting at field offset position
                        ' and returns the count copied, and 0 means the field is exhausted. For a
                        ' 10000-byte field the calls return 4096, 4096, 1808 and then 0, which
                        ' leaves position at 10000. CInt(length) cannot overflow because no count
                        ' exceeds 4096.
                        Do
                            ' Read the field from the current dataRecord into
                            ' the buffer starting at index 0.

                            ' Returns the actual length of the data read.
                            length = .GetBytes(FieldNbr, position, Buf, 0, Buf.Length)

                            If length > 0 Then
                                ' Go to the next position in the field.
                                position += CInt(length)
                                BlobStream.Write(Buf, 0, CInt(length))
                            End If

                            ' Continue until all data is read.
                        Loop While (length <> 0)

                        ' ToArray returns only the bytes written, so the Base64 text covers
                        ' exactly the field; an empty field gives an empty string.
                        NewValue.ValStr = Convert.ToBase64String(BlobStream.ToArray())
                        BlobStream.Dispose()
                End Select

                ' Name and value are set after every branch, including the null one, so a null
                ' column still yields a named element.
                NewElement.Name = .GetName(FieldNbr)
                NewElement.Value = NewValue
            End With

            Return Result
        Catch ex As Exception
            NewElement = Nothing
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Name-based overload using the "O" date format; the result and NewElement come from the full
    ''' overload.
    ''' </summary>
    Public Function GetElementFromDbField(ByVal Reader As DbDataReader, ByVal FieldName As String, ByRef NewElement As KsJsnElement) As Boolean
        Try
            NewElement = New KsJsnElement()
            Return GetElementFromDbField(Reader, FieldName, "O", NewElement)
        Catch ex As Exception
            NewElement = Nothing
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Same mapping as the name-based overload, but addressed by ordinal, which is the form
    ''' GetObjectOfDataRow uses. An ordinal outside 0 to FieldCount - 1 throws inside the Try,
    ''' giving False with NewElement Nothing.
    ''' </summary>
    Public Function GetElementFromDbField(ByVal Reader As DbDataReader, ByVal FieldNbr As Integer, ByVal FmtDate As String, ByRef NewElement As KsJsnElement) As Boolean
        Try
            Dim Result As Boolean = True
            Dim NewValue As New KsJsnValue()

            NewElement = New KsJsnElement()

            If String.IsNullOrEmpty(FmtDate) Then
                FmtDate = "O"
            End If

            With Reader
                Dim DataType As Type = .GetFieldType(FieldNbr)

                Select Case True
                    Case .IsDBNull(FieldNbr)
                        NewValue.IsNull = True

                    Case DataType.Equals(GetType(Boolean)) OrElse DataType.Equals(GetType(SqlBoolean))
                        NewValue.ValBool = .GetBoolean(FieldNbr)

                    Case DataType.Equals(GetType(Byte)) OrElse DataType.Equals(GetType(SqlByte))
                        NewValue.ValByte = .GetByte(FieldNbr)

                    Case DataType.Equals(GetType(Int16)) OrElse DataType.Equals(GetType(SqlInt16))
                        NewValue.ValInt16 = .GetInt16(FieldNbr)

                    Case DataType.Equals(GetType(Int32)) OrElse DataType.Equals(GetType(SqlInt32))
                        NewValue.ValInt32 = .GetInt32(FieldNbr)

                    Case DataType.Equals(GetType(Int64)) OrElse DataType.Equals(GetType(SqlInt64))
                        NewValue.ValInt64 = .GetInt64(FieldNbr)

                    Case DataType.Equals(GetType(Single)) OrElse DataType.Equals(GetType(SqlSingle))
                        NewValue.ValSingle = .GetFloat(FieldNbr)

                    Case DataType.Equals(GetType(Double)) OrElse DataType.Equals(GetType(SqlDouble))
                        NewValue.ValDouble = .GetDouble(FieldNbr)

                    Case DataType.Equals(GetType(Decimal)) OrElse DataType.Equals(GetType(SqlDecimal)) _
                            OrElse DataType.Equals(GetType(SqlMoney))
                        NewValue.ValDecimal = .GetDecimal(FieldNbr)

                    Case DataType.Equals(GetType(DateTime)) OrElse DataType.Equals(GetType(SqlDateTime))
                        NewValue.FromDateTime(.GetDateTime(FieldNbr), FmtDate)

                    Case DataType.Equals(GetType(String)) OrElse DataType.Equals(GetType(SqlString))
                        NewValue.ValStr = .GetString(FieldNbr)

                    Case DataType.Equals(GetType(Byte())) OrElse DataType.Equals(GetType(SqlBinary)) _
                            OrElse DataType.Equals(GetType(SqlBytes))
                        ' Read into an output MemoryStream.
                        ' Create an output MemoryStream to hold the output.
                        Dim BlobStream As New MemoryStream()

                        ' Initialize the buffer and pointer variables.
                        Dim length As Long = 0
                        Dim position As Integer = 0
                        Dim Buf() As Byte = New Byte(4095) {}
                        Do
                            ' Read the field from the current dataRecord into
                            ' the buffer starting at index 0.

                            ' Returns the actual length of the data read.
                            length = .GetBytes(FieldNbr, position, Buf, 0, Buf.Length)

                            If length > 0 Then
                                ' Go to the next position in the field.
                                position += CInt(length)
                                BlobStream.Write(Buf, 0, CInt(length))
                            End If

                            ' Continue until all data is read.
                        Loop While (length <> 0)

                        NewValue.ValStr = Convert.ToBase64String(BlobStream.ToArray())
                        BlobStream.Dispose()
                End Select

                NewElement.Name = .GetName(FieldNbr)
                NewElement.Value = NewValue
            End With

            Return Result
        Catch ex As Exception
            NewElement = Nothing
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Ordinal overload using the "O" date format.
    ''' </summary>
    Public Function GetElementFromDbField(ByVal Reader As DbDataReader, ByVal FieldNbr As Integer, ByRef NewElement As KsJsnElement) As Boolean
        Try
            NewElement = New KsJsnElement()
            Return GetElementFromDbField(Reader, FieldNbr, "O", NewElement)
        Catch ex As Exception
            NewElement = Nothing
            Return False
        End Try

    End Function
    ' --- DbDataReader 2 JsnObject
    Public Function GetObjectOfDataRow(ByVal Reader As DbDataReader, ByVal FmtDate As String, ByRef NewObject As KsJsnObject) As Boolean
        ' Visits columns in ordinal order, so the object's members follow the column order. The
        ' first column that fails to convert, or that NewObject.Add rejects, stops the loop. The
        ' method then returns False, and NewObject keeps the members added before that column.
        ' NewElement can be reused because each GetElementFromDbField call replaces it.
        Try
            Dim Result As Boolean = True
            NewObject = New KsJsnObject()
            Dim NewElement As KsJsnElement = Nothing

            For nFld As Integer = 0 To Reader.FieldCount - 1
                If GetElementFromDbField(Reader, nFld, FmtDate, NewElement) Then
                    ' An Add result of False ends the row with Result False; True falls through to
                    ' the next column.
                    Select Case NewObject.Add(NewElement)
                        Case True
                        Case Else
                            Result = False
                            Exit For
                    End Select
                Else
                    Result = False
                    Exit For
                End If
            Next

            Return Result
        Catch ex As Exception
            NewObject = Nothing
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Row conversion using the "O" date format.
    ''' </summary>
    Public Function GetObjectOfDataRow(ByVal Reader As DbDataReader, ByRef NewObject As KsJsnObject) As Boolean
        Try
            Return GetObjectOfDataRow(Reader, "O", NewObject)
        Catch ex As Exception
            NewObject = Nothing
            Return False
        End Try

    End Function
    ' --- DbDataReader 2 Collection
    Public Function GetObjectsOfDataReader(ByVal Reader As DbDataReader, ByVal FmtDate As String, ByRef ObjColl As Collection) As Boolean
        ' Calls Read until it returns False, so conversion starts at the reader's current position
        ' and consumes the remaining rows of the current result set. ObjColl is the 1-based
        ' Microsoft.VisualBasic Collection and holds one KsJsnObject per row in read order. A
        ' reader with no rows gives an empty collection and True. A row that fails conversion
        ' stops the loop and returns False, and the rows already added are kept.
        Try
            Dim Result As Boolean = True
            ObjColl = New Collection()
            Dim RowObj As KsJsnObject = Nothing

            If Reader.HasRows() = False Then
                Result = True
                Return Result
            End If

            ' Reusing RowObj is fine, because GetObjectOfDataRow creates a new KsJsnObject on
            ' every call.
            Do While Reader.Read()
                If GetObjectOfDataRow(Reader, FmtDate, RowObj) Then
                    ObjColl.Add(RowObj)
                Else
                    Result = False
                    Exit Do
                End If
            Loop

            Return Result
        Catch ex As Exception
            ObjColl = Nothing
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Collection form using the "O" date format.
    ''' </summary>
    Public Function GetObjectsOfDataReader(ByVal Reader As DbDataReader, ByRef ObjColl As Collection) As Boolean
        Try
            Return GetObjectsOfDataReader(Reader, "O", ObjColl)
        Catch ex As Exception
            ObjColl = Nothing
            Return False
        End Try

    End Function
    ' --- DbDataReader 2 JsnObjekt
    Public Function GetObjectsOfDataReader(ByVal Reader As DbDataReader, ByVal FmtDate As String, ByRef ObjArray As KsJsnArray) As Boolean
        ' Same row loop as the Collection overload, but rows go into a KsJsnArray, whose Add can
        ' refuse an object. A refusal ends the loop with False and keeps the rows already added.
        Try
            Dim Result As Boolean = True
            ObjArray = New KsJsnArray()
            Dim RowObj As KsJsnObject = Nothing

            If Reader.HasRows() = False Then
                Result = True
                Return Result
            End If

            Do While Reader.Read()
                If GetObjectOfDataRow(Reader, FmtDate, RowObj) Then
                    If ObjArray.Add(RowObj) Then
                        ' continue
                    Else
                        Result = False
                        Exit Do
                    End If
                Else
                    Result = False
                    Exit Do
                End If
            Loop

            Return Result
        Catch ex As Exception
            ObjArray = Nothing
            Return False
        End Try

    End Function
    ''' <summary>
    ''' KsJsnArray form using the "O" date format.
    ''' </summary>
    Public Function GetObjectsOfDataReader(ByVal Reader As DbDataReader, ByRef ObjArray As KsJsnArray) As Boolean
        Try
            Return GetObjectsOfDataReader(Reader, "O", ObjArray)
        Catch ex As Exception
            ObjArray = Nothing
            Return False
        End Try

    End Function
#End Region '
#Region "From/To doc"
    ' --- IKsJsnConvert -> IKsJsnItem
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function TypeConvert(ByVal Source As IKsJsnConvert, ByRef Target As IKsJsnItem) As Boolean
        ' Copies Source into Target by writing Source as compact text (WithFormat False) and
        ' parsing that text back. Only what survives the JSON round trip is transferred. Target is
        ' filled in place and never replaced, so it must already be an instance; Nothing throws
        ' and yields False. Synchronized on a Shared method locks on the class type, so these
        ' converters run one at a time across threads.
        Try
            Dim JsnStr As String = String.Empty

            If Source.ToJson(JsnStr, False) Then
                Return Target.FromJsonText(JsnStr)
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function
    ' --- IKsJsnItem -> IKsJsnConvert
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function TypeConvert(ByVal Source As IKsJsnItem, ByRef Target As IKsJsnConvert) As Boolean
        ' Reverse direction: the item writes its JSON text and the node parses it, under the same
        ' in-place and locking rules.
        Try
            Dim JsnStr As String = String.Empty

            If Source.ToJsonText(JsnStr, False) Then
                Return Target.FromJson(JsnStr)
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function
    ' --- convert objekt to json object
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function MakeObjOfType(ByVal Source As IKsJsnConvert, ByVal Result As KsJsnObject) As Boolean
        ' Source is written as compact text and parsed into Result, or into a new KsJsnObject when Result is Nothing.
        Try
            MakeObjOfType = True
            If Result Is Nothing Then
                Result = New KsJsnObject()
            End If
            Dim JsnString As String = String.Empty

            ' The outcome is False when Source cannot produce text, otherwise whatever
            ' Result.FromJson reports.
            If Source.ToJson(JsnString, False) Then
                Return Result.FromJson(JsnString)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Same as the overload above, except that the source is an IKsJsnItem, which writes its text
    ''' with ToJsonText before KsJsnObject.FromJson parses it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Shared Function MakeObjOfType(ByVal Source As IKsJsnItem, ByVal Result As KsJsnObject) As Boolean
        Try
            MakeObjOfType = True
            If Result Is Nothing Then
                Result = New KsJsnObject()
            End If
            Dim JsnString As String = String.Empty

            If Source.ToJsonText(JsnString, False) Then
                Return Result.FromJson(JsnString)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region '
#End Region
#End Region
#End Region
End Class
