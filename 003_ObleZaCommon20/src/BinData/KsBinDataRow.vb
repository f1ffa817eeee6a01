' Holds one record as an ordered list of named values plus a row key, and turns it into a
' length-prefixed binary block and back. It can also be filled from the current row of a SQL or
' generic data reader. Fields are matched by name without regard to case. The Add overloads refuse
' a second field with a name already present, and every lookup, indexer and remove goes through
' GetIndexOfName. On the wire a row is an Int32 length, the header id 21, the UTF-8 key with its
' byte count, and then each field's own serialized block. GetTotalLen has to agree with what
' GetBytes writes, because FromBytes uses that length to know where the fields stop.
Imports ObleZa.Common20.BinData
Namespace BinData
''' <summary>
''' Items in the inherited List are treated as KsBinNamedValue. The typed lookups cast each item,
''' and a cast that fails is caught by their Try blocks, which then return -1, False or Nothing
''' instead of throwing.
''' </summary>
Public Class KsBinDataRow
    Inherits System.Collections.CollectionBase
    Implements ObleZa.Common20.BinData.IKsBinSerial, ObleZa.Common20.DbHelper.IKsSqlReader, ObleZa.Common20.DbHelper.IKsDataReader

    ''' <summary>
    ''' The same UTF-8 encoder counts, writes and reads the key bytes, so the byte count written
    ''' before the key always matches the bytes that follow it.
    ''' </summary>
    Private _Enc As New System.Text.UTF8Encoding
    ''' <summary>
    ''' The serialization methods read and write this field directly, which skips the Trim done by
    ''' the RowKey setter.
    ''' </summary>
    Dim _MyKey As String = String.Empty

    ''' <summary>
    ''' Returns False for Nothing, for a name already present, or on any exception, and otherwise
    ''' appends to the end of the row. Existing fields are never replaced.
    ''' </summary>
    Public Overloads Function Add(ByVal Field As KsBinNamedValue) As Boolean
        Try
            Add = True
            If Field Is Nothing Then
                Add = False
                Exit Function
            End If
            ' Only named fields are checked for duplicates, so any number of fields with an empty
            ' name can sit in one row.
            If Not String.IsNullOrEmpty(Field.Name) Then
                ' GetIndexOfName compares lowercased names, so "Id" is refused when "ID" is
                ' already present.
                If GetIndexOfName(Field.Name) > -1 Then
                    Add = False
                    Exit Function
                Else
                    Me.List.Add(Field)
                End If
            Else
                Me.List.Add(Field)
            End If
        Catch ex As Exception
            Add = False
        End Try
    End Function

    ''' <summary>
    ''' Wraps the value in a new KsBinNamedValue and goes through the duplicate check above. A
    ''' repeated name therefore gives False and leaves the row as it was.
    ''' </summary>
    Public Overloads Function Add(ByVal Value As Object, ByVal Name As String) As Boolean
        Try
            Add = True
            Dim NewNamedValue As New Common20.BinData.KsBinNamedValue
            NewNamedValue.Name = Name
            NewNamedValue.Value = Value
            Add = Me.Add(NewNamedValue)
        Catch ex As Exception
            Add = False
        End Try
    End Function

    ''' <summary>
    ''' The field gets an empty name, so it skips the duplicate check and is appended whenever the
    ''' single-field Add succeeds.
    ''' </summary>
    Public Overloads Function Add(ByVal Value As Object) As Boolean
        Try
            Add = True
            Dim NewNamedValue As New Common20.BinData.KsBinNamedValue
            NewNamedValue.Name = String.Empty
            NewNamedValue.Value = Value
            Add = Me.Add(NewNamedValue)
        Catch ex As Exception
            Add = False
        End Try
    End Function

    ''' <summary>
    ''' Scans in list order and returns the first position whose lowercased name equals the
    ''' lowercased argument, or -1 if there is none. A Nothing argument throws on ToLower and ends
    ''' up as -1. An empty string matches the first unnamed field, if there is one.
    ''' </summary>
    Public Function GetIndexOfName(ByVal Name As String) As Integer
        Try
            Dim Pos As Integer = -1
            Name = Name.ToLower
            For i As Integer = 0 To Me.List.Count - 1
                If CType(List(i), KsBinNamedValue).Name.ToLower = Name Then
                    Pos = i
                    Exit For
                End If
            Next
            Return Pos
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Uses the same case-insensitive scan as GetIndexOfName, so it is True exactly when
    ''' GetIndexOfName would return 0 or more. A Nothing name gives False through the catch.
    ''' </summary>
    Public Function ContainsField(ByVal Name As String) As Boolean
        Try
            ContainsField = False
            Name = Name.ToLower
            For i As Integer = 0 To Me.List.Count - 1
                If CType(List(i), KsBinNamedValue).Name.ToLower = Name Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The getter returns Nothing for a null or empty name, or for a name not found, so unnamed
    ''' fields can't be reached through this indexer.
    ''' </summary>
    Default Public Property Field(ByVal Name As String) As KsBinNamedValue
        Get
            Try
                If String.IsNullOrEmpty(Name) Then
                    Return Nothing
                End If
                Dim Pos As Integer = GetIndexOfName(Name)
                If (Pos < 0) Or (Pos > (Me.List.Count - 1)) Then
                    Return Nothing
                End If
                Field = CType(List(Pos), KsBinNamedValue)
            Catch ex As Exception
                Field = Nothing
            End Try
        End Get
        Set(ByVal Value As KsBinNamedValue)
            ' Replaces the field in place only when the name is found and the new value is not
            ' Nothing, and otherwise does nothing silently. The replacement keeps its own Name,
            ' which is not checked against the other fields.
            Try
                Dim Pos As Integer = GetIndexOfName(Name)
                If (Pos > -1) And (Pos < Me.List.Count) Then
                    If Not (Value Is Nothing) Then
                        List(Pos) = Value
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Gives Nothing instead of throwing for any index outside 0 to Count-1.
    ''' </summary>
    Default Public Property Field(ByVal Index As Integer) As KsBinNamedValue
        Get
            Try
                If (Index < 0) Or (Index > (Me.List.Count - 1)) Then
                    Return Nothing
                End If
                Field = CType(List(Index), KsBinNamedValue)
            Catch ex As Exception
                Field = Nothing
            End Try
        End Get
        Set(ByVal Value As KsBinNamedValue)
            ' Writes are ignored for an index out of range or a Nothing value, so this setter
            ' never grows the row.
            Try
                If (Index > -1) And (Index < Me.List.Count) Then
                    If Not (Value Is Nothing) Then
                        List(Index) = Value
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The CollectionBase list throws for an item it doesn't hold, and that is reported as False.
    ''' </summary>
    Public Overloads Function Remove(ByVal Item As KsBinNamedValue) As Boolean
        Try
            Remove = True
            Me.List.Remove(Item)
        Catch ex As Exception
            Remove = False
        End Try
    End Function

    ''' <summary>
    ''' Removes only the first field matching the name without regard to case, and returns False
    ''' when none matches. An empty name removes the first unnamed field.
    ''' </summary>
    Public Overloads Function Remove(ByVal Name As String) As Boolean
        Try
            Remove = True
            Dim Pos As Integer = GetIndexOfName(Name)
            If Pos > -1 And Pos < Me.List.Count Then
                Me.RemoveAt(Pos)
                Exit Function
            Else
                Return False
            End If
        Catch ex As Exception
            Remove = False
        End Try
    End Function

    ''' <summary>
    ''' An index out of range makes RemoveAt throw, and that becomes False.
    ''' </summary>
    Public Overloads Function Remove(ByVal Index As Integer) As Boolean
        Try
            Remove = True
            Me.RemoveAt(Index)
        Catch ex As Exception
            Remove = False
        End Try
    End Function

    Public Property RowKey() As String
        Get
            Return _MyKey
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before trimming,
            ' so the key is never Nothing.
            _MyKey = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Reads one row that starts at Offset. The memory stream covers the length prefix plus the
    ''' number of bytes the prefix counts. If that runs past the end of Buffer, the stream
    ''' constructor throws and the result is False.
    ''' </summary>
    Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
        Try
            Dim ReturnValue As Boolean = True
            Const FLDOVERLAP As Integer = 4
            ' For a prefix value of 34, the stream spans 38 bytes: the 4-byte prefix and the 34
            ' bytes it counts.
            Dim PayloadEnd As Integer = BitConverter.ToInt32(Buffer, Offset) + FLDOVERLAP
            Dim bufStr As New System.IO.MemoryStream(Buffer, Offset, PayloadEnd)
            bufStr.Position = 0
            Dim bufStream As System.IO.Stream = bufStr
            ReturnValue = FromBytes(bufStream)
            Return ReturnValue
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Replaces the whole content of the row with one serialized row read from the current position
    ''' of Stream. The stream is left just after the last field read.
    ''' </summary>
    Public Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.FromBytes
        Try
            Dim ReturnValue As Boolean = True
            ' The row is emptied before anything is checked, so a failed read leaves it cleared or
            ' only partly filled.
            Me.Clear()
            Me.RowKey = String.Empty
            Dim bReader As New System.IO.BinaryReader(Stream)
            Dim PayloadRowLen As Integer = bReader.ReadInt32
            ' Pos marks the byte just after the prefix, and the prefix counts bytes from this
            ' point on, as GetBytes writes it.
            Dim Pos As Long = Stream.Position
            Dim RowKeyLen As Integer
            Dim HdrId As Integer = bReader.ReadInt32
            ' Only header id 21 is accepted as a row. Any other value ends the read with False.
            If HdrId <> 21 Then
                ReturnValue = False
                Exit Function
            End If
            RowKeyLen = bReader.ReadInt32
            ' The key is set directly and is not trimmed, so leading or trailing spaces written by
            ' GetBytes come back unchanged.
            Me._MyKey = String.Empty & _Enc.GetString(bReader.ReadBytes(RowKeyLen))
            Dim oneField As KsBinNamedValue = Nothing
            ' Fields are read one after another until the stream reaches the end given by the
            ' prefix. Each field's FromBytes must advance the stream for this loop to end.
            Do While Stream.Position < Pos + PayloadRowLen
                oneField = New KsBinNamedValue
                If oneField.FromBytes(Stream) Then
                    ' The result of Add is not checked, so a field whose name repeats an earlier
                    ' one is read but not kept.
                    Me.Add(oneField)
                Else
                    ReturnValue = False
                    Exit Function
                End If
            Loop
            Return ReturnValue
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Serializes into a fresh memory stream and returns its bytes. Any failure gives an empty
    ''' array instead of a partial block.
    ''' </summary>
    Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
        Try
            Dim bufStr As New System.IO.MemoryStream
            Dim bufStream As System.IO.Stream = bufStr
            Dim ReturnValue As Byte()
            If GetBytes(bufStream) Then
                ReturnValue = bufStr.ToArray
            Else
                ReturnValue = New Byte() {}
            End If
            bufStr.Dispose()
            Return ReturnValue
        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Writes the Int32 length, the Int32 header 21, the key's byte count, the key bytes and then
    ''' each field in list order. On failure it returns False, but the bytes already written stay in
    ''' Stream.
    ''' </summary>
    Public Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.GetBytes
        Try
            Dim ReturnValue As Boolean = True
            Dim bWriter As New System.IO.BinaryWriter(Stream)
            Dim RowPayloadLen As Integer
            Dim HdrWritten As Boolean
            Dim startpos As Long = Stream.Position
            ' The prefix is GetTotalLen, which counts every byte written after the prefix: the
            ' header id, the key length, the key, and each field's full block. FromBytes relies on
            ' exactly this.
            RowPayloadLen = GetTotalLen()
            HdrWritten = True
            bWriter.Write(RowPayloadLen)
            bWriter.Write(21)
            bWriter.Write(_Enc.GetByteCount(Me._MyKey))
            bWriter.Write(_Enc.GetBytes(Me._MyKey))
            ' Each field writes straight into the same stream through its own writer, so the
            ' fields follow the key with no padding.
            For Each one As KsBinNamedValue In Me
                If Not one.GetBytes(Stream) Then
                    ReturnValue = False
                    Return ReturnValue
                End If
            Next
            Return ReturnValue
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds 4 for the key byte count, the key bytes, and for each field its GetTotalLen plus 4 for
    ''' that field's own length prefix. With the key "A1" and one field whose GetTotalLen is 20,
    ''' this gives 4+2+24 = 30. It returns 0 if a field throws.
    ''' </summary>
    Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
        Try
            Dim ReturnValue As Integer = 0
            ReturnValue = 4 + _Enc.GetByteCount(Me._MyKey)
            For Each one As KsBinNamedValue In Me
                ReturnValue += (one.GetTotalLen + 4)
            Next
            Return ReturnValue
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' The extra 4 is the header id 21. In the example above this gives 34, the value written as
    ''' the prefix, and the whole serialized row is 38 bytes.
    ''' </summary>
    Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
        Return (GetPayLoadLen() + 4)
    End Function

    ''' <summary>
    ''' Rebuilds the row from the reader's current record, adding one field per column in column
    ''' order, named as the column is named. If IdFldName is given, RowKey becomes the text of that
    ''' column's value. The result is False for a null reader, for a failed Add, or for any
    ''' exception.
    ''' </summary>
    Public Overloads Function FromSqlReader(ByRef Reader As System.Data.SqlClient.SqlDataReader, ByVal IdFldName As String) As Boolean Implements DbHelper.IKsSqlReader.FromSqlReader
        Try
            Me.Clear()
            Me.RowKey = String.Empty
            If Reader Is Nothing Then
                Return False
            End If
            ' The id column name is trimmed and lowercased once, and each column name is
            ' lowercased before it is compared, so the match ignores case. A Nothing or empty
            ' IdFldName means no key is set.
            IdFldName = ("" & IdFldName).Trim.ToLower
            Dim HasError As Boolean = False
            With Reader
                Dim FldType As System.Type = Nothing
                For i As Integer = 0 To .FieldCount - 1
                    FldType = .GetFieldType(i)
                    ' Select Case True takes the first case that holds. A null column is therefore
                    ' stored as DBNull.Value whatever its type. A column whose type matches no
                    ' case adds no field at all.
                    Select Case True
                        Case .IsDBNull(i)
                            ' HasError only moves from False to True. A column whose name repeats
                            ' an earlier column's name makes Add fail, which stops the loop and
                            ' gives False.
                            HasError = HasError Or (Not Me.Add(DBNull.Value, .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    ' A null id column leaves the key empty.
                                    Me.RowKey = String.Empty
                                End If
                            End If
                        Case FldType.Equals(GetType(Boolean)), FldType.Equals(GetType(System.Data.SqlTypes.SqlBoolean))
                            HasError = HasError Or (Not Me.Add(.GetBoolean(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetBoolean(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Byte)), FldType.Equals(GetType(System.Data.SqlTypes.SqlByte))
                            HasError = HasError Or (Not Me.Add(.GetByte(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetByte(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Short)), FldType.Equals(GetType(System.Data.SqlTypes.SqlInt16))
                            HasError = HasError Or (Not Me.Add(.GetInt16(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetInt16(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Integer)), FldType.Equals(GetType(System.Data.SqlTypes.SqlInt32))
                            HasError = HasError Or (Not Me.Add(.GetInt32(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetInt32(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Long)), FldType.Equals(GetType(System.Data.SqlTypes.SqlInt64))
                            HasError = HasError Or (Not Me.Add(.GetInt64(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetInt64(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Single)), FldType.Equals(GetType(System.Data.SqlTypes.SqlSingle))
                            HasError = HasError Or (Not Me.Add(.GetFloat(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    ' Floating, decimal and date keys use the invariant culture,
                                    ' so the same value gives the same key text on any machine
                                    ' setting.
                                    Me.RowKey = .GetFloat(i).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            End If
                        Case FldType.Equals(GetType(Double)), FldType.Equals(GetType(System.Data.SqlTypes.SqlDouble))
                            HasError = HasError Or (Not Me.Add(.GetDouble(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetDouble(i).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            End If
                        Case FldType.Equals(GetType(Decimal)), FldType.Equals(GetType(System.Data.SqlTypes.SqlDecimal)), FldType.Equals(GetType(System.Data.SqlTypes.SqlMoney))
                            HasError = HasError Or (Not Me.Add(.GetDecimal(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetDecimal(i).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            End If
                        Case FldType.Equals(GetType(DateTime)), FldType.Equals(GetType(System.Data.SqlTypes.SqlDateTime))
                            HasError = HasError Or (Not Me.Add(.GetDateTime(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetDateTime(i).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            End If
                        Case FldType.Equals(GetType(String)), FldType.Equals(GetType(System.Data.SqlTypes.SqlString))
                            HasError = HasError Or (Not Me.Add(.GetString(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetString(i)
                                End If
                            End If
                        Case FldType.Equals((New Byte() {}).GetType), FldType.Equals(GetType(System.Data.SqlTypes.SqlBytes)), FldType.Equals(GetType(System.Data.SqlTypes.SqlBinary))
                            ' Binary columns are copied in chunks of 4096 bytes into a memory
                            ' stream, and the whole array is stored as the field value.
                            Dim bufStr As New System.IO.MemoryStream
                            Dim bytesLen As Int64 = 0
                            Dim totbytesLen As Integer = 0
                            Dim outbyte(4095) As Byte
                            Do
                                ' totbytesLen is the field offset for the next read. Reading stops
                                ' when the reader returns 0 bytes, so a 10000-byte column takes
                                ' reads of 4096, 4096, 1808 and then 0.
                                bytesLen = .GetBytes(i, totbytesLen, outbyte, 0, outbyte.Length)
                                If bytesLen > 0 Then
                                    totbytesLen += bytesLen
                                    bufStr.Write(outbyte, 0, bytesLen)
                                End If
                            Loop While bytesLen <> 0
                            HasError = HasError Or (Not Me.Add(bufStr.ToArray(), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    ' A binary id column is turned into a key as the Base64 text
                                    ' of its SHA-1 hash instead of its raw bytes.
                                    Me.RowKey = Convert.ToBase64String(New System.Security.Cryptography.SHA1Managed().ComputeHash(bufStr.ToArray))
                                End If
                            End If
                            bufStr.Dispose()
                    End Select
                    ' The loop stops at the first failure. Fields already added stay in the row,
                    ' and the result is False.
                    If HasError Then Exit For
                Next
            End With
            Return (Not HasError)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same as the three-argument overload with Add set to False, so the row is cleared before it
    ''' is filled.
    ''' </summary>
    Public Overloads Function FromDataReader(ByRef Reader As System.Data.Common.DbDataReader, ByVal IdFldName As String) As Boolean Implements DbHelper.IKsDataReader.FromDataReader
        Return (Me.FromDataReader(Reader, IdFldName, False))
    End Function

    ''' <summary>
    ''' When Add is True, the fields already present are kept and the reader's columns are appended
    ''' after them. A column name already present in the row then fails the duplicate check, which
    ''' gives False. Columns are handled exactly as in FromSqlReader.
    ''' </summary>
    Public Overloads Function FromDataReader(ByRef Reader As System.Data.Common.DbDataReader, ByVal IdFldName As String, ByVal Add As Boolean) As Boolean Implements DbHelper.IKsDataReader.FromDataReader
        Try
            If Not Add Then
                Me.Clear()
            End If
            ' The key is reset even when appending, so it ends up empty unless the id column is
            ' found in this reader.
            Me.RowKey = String.Empty
            If Reader Is Nothing Then
                Return False
            End If
            IdFldName = ("" & IdFldName).Trim.ToLower
            Dim HasError As Boolean = False
            With Reader
                Dim FldType As System.Type = Nothing
                For i As Integer = 0 To .FieldCount - 1
                    FldType = .GetFieldType(i)
                    Select Case True
                        Case .IsDBNull(i)
                            HasError = HasError Or (Not Me.Add(DBNull.Value, .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = String.Empty
                                End If
                            End If
                        Case FldType.Equals(GetType(Boolean)), FldType.Equals(GetType(System.Data.SqlTypes.SqlBoolean))
                            HasError = HasError Or (Not Me.Add(.GetBoolean(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetBoolean(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Byte)), FldType.Equals(GetType(System.Data.SqlTypes.SqlByte))
                            HasError = HasError Or (Not Me.Add(.GetByte(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetByte(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Short)), FldType.Equals(GetType(System.Data.SqlTypes.SqlInt16))
                            HasError = HasError Or (Not Me.Add(.GetInt16(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetInt16(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Integer)), FldType.Equals(GetType(System.Data.SqlTypes.SqlInt32))
                            HasError = HasError Or (Not Me.Add(.GetInt32(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetInt32(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Long)), FldType.Equals(GetType(System.Data.SqlTypes.SqlInt64))
                            HasError = HasError Or (Not Me.Add(.GetInt64(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetInt64(i).ToString
                                End If
                            End If
                        Case FldType.Equals(GetType(Single)), FldType.Equals(GetType(System.Data.SqlTypes.SqlSingle))
                            HasError = HasError Or (Not Me.Add(.GetFloat(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetFloat(i).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            End If
                        Case FldType.Equals(GetType(Double)), FldType.Equals(GetType(System.Data.SqlTypes.SqlDouble))
                            HasError = HasError Or (Not Me.Add(.GetDouble(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetDouble(i).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            End If
                        Case FldType.Equals(GetType(Decimal)), FldType.Equals(GetType(System.Data.SqlTypes.SqlDecimal)), FldType.Equals(GetType(System.Data.SqlTypes.SqlMoney))
                            HasError = HasError Or (Not Me.Add(.GetDecimal(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetDecimal(i).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            End If
                        Case FldType.Equals(GetType(DateTime)), FldType.Equals(GetType(System.Data.SqlTypes.SqlDateTime))
                            HasError = HasError Or (Not Me.Add(.GetDateTime(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetDateTime(i).ToString(System.Globalization.CultureInfo.InvariantCulture)
                                End If
                            End If
                        Case FldType.Equals(GetType(String)), FldType.Equals(GetType(System.Data.SqlTypes.SqlString))
                            HasError = HasError Or (Not Me.Add(.GetString(i), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    Me.RowKey = .GetString(i)
                                End If
                            End If
                        Case FldType.Equals((New Byte() {}).GetType), FldType.Equals(GetType(System.Data.SqlTypes.SqlBytes)), FldType.Equals(GetType(System.Data.SqlTypes.SqlBinary))
                            Dim bufStr As New System.IO.MemoryStream
                            Dim bytesLen As Int64 = 0
                            Dim totbytesLen As Integer = 0
                            Dim outbyte(4095) As Byte
                            Do
                                bytesLen = .GetBytes(i, totbytesLen, outbyte, 0, outbyte.Length)
                                If bytesLen > 0 Then
                                    totbytesLen += bytesLen
                                    bufStr.Write(outbyte, 0, bytesLen)
                                End If
                            Loop While bytesLen <> 0
                            HasError = HasError Or (Not Me.Add(bufStr.ToArray(), .GetName(i)))
                            If (Not String.IsNullOrEmpty(IdFldName) AndAlso Not HasError) Then
                                If .GetName(i).ToLower.Equals(IdFldName) Then
                                    ' As in FromSqlReader, the key of a binary id column is the
                                    ' Base64 SHA-1 hash of its bytes.
                                    Me.RowKey = Convert.ToBase64String(New System.Security.Cryptography.SHA1Managed().ComputeHash(bufStr.ToArray))
                                End If
                            End If
                            bufStr.Dispose()
                    End Select
                    If HasError Then Exit For
                Next
            End With
            Return (Not HasError)
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
End Namespace
