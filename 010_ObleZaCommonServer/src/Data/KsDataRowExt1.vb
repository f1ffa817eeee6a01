' Holds one data row as a keyed collection of KsDataFieldExt1 fields and converts it to and from a
' line-based text form, optionally Base64-encoded. Fields come from a SqlDataReader, from single
' field lines, or from a whole encoded row. ToDataLine writes optional row markers, then one line
' per field. FromDataLine clears the row and rebuilds it from that same text. Names are stored as
' lowercased keys, so every lookup by name lowercases its argument first.
Imports System.Data.SqlClient

Namespace Data
   Public Class KsDataRowExt1
      ''' <summary>
      ''' A 1-based VB Collection of KsDataFieldExt1 items. Each item is keyed by its lowercased
      ''' field name, so insertion order is kept and integer indexes start at 1.
      ''' </summary>
      Private _Collection As New Collection
      ''' <summary>
      ''' Marker lines written around a row in extended format. The number and key prefixes are
      ''' followed directly by their value, e.g. "$NOR:5".
      ''' </summary>
      Private Const cRowStart As String = "$BOR$"
      Private Const cRowEnd As String = "$EOR$"
      Private Const cRowNbr As String = "$NOR:"
      Private Const cRowKey As String = "$KOR:"

      Private _RowNr As Integer = 0
      Private _RowKey As String = String.Empty

      Public Sub New()

      End Sub

      Public Sub New(ByVal RowNr As Integer)
         RowNumber = RowNr
      End Sub

      Public Sub New(ByRef Reader As SqlDataReader)
         AddField(Reader)
      End Sub

      Public Sub New(ByVal Line As String)
         FromDataLine(Line)
      End Sub

      Public Sub New(ByVal RowNr As Integer, ByRef Reader As SqlDataReader)
         RowNumber = RowNr
         AddField(Reader)
      End Sub

      ''' <summary>
      ''' FromDataLine runs before the row number is assigned because it calls ClearRow, which
      ''' resets _RowNr to 0 and would erase a number set earlier. The same order holds in the other
      ''' Line constructors.
      ''' </summary>
      Public Sub New(ByVal RowNr As Integer, ByVal Line As String)
         FromDataLine(Line)
         RowNumber = RowNr
      End Sub

      Public Sub New(ByVal RowKey As String, ByRef Reader As SqlDataReader)
         Me.RowKey = RowKey
         AddField(Reader)
      End Sub

      Public Sub New(ByVal RowKey As String, ByVal Line As String)
         FromDataLine(Line)
         Me.RowKey = RowKey
      End Sub

      Public Sub New(ByVal RowNr As Integer, ByVal RowKey As String, ByRef Reader As SqlDataReader)
         RowNumber = RowNr
         Me.RowKey = RowKey
         AddField(Reader)
      End Sub

      Public Sub New(ByVal RowNr As Integer, ByVal RowKey As String, ByVal Line As String)
         FromDataLine(Line)
         Me.RowKey = RowKey
         RowNumber = RowNr
      End Sub

      Public ReadOnly Property FieldCount() As Integer
         Get
            Return _Collection.Count
         End Get
      End Property

      ''' <summary>
      ''' Resets only the fields and the row number. _RowKey keeps its old value until something
      ''' assigns it again.
      ''' </summary>
      Public Sub ClearRow()
         _Collection.Clear()
         _RowNr = 0
      End Sub

      ''' <summary>
      ''' Relies on the name indexer returning Nothing for an unknown name rather than throwing.
      ''' </summary>
      Public Function ContainsField(ByVal FieldName As String) As Boolean
         Try
            Return Not Me.Field(FieldName) Is Nothing
         Catch ex As Exception
            Return False
         End Try
      End Function

      Public Function GetNameOfField(ByVal Index As Integer) As String
         Try
            Return Field(Index).Name
         Catch ex As Exception
            Return String.Empty
         End Try
      End Function

      ''' <summary>
      ''' Returns the 1-based position of the first field whose name matches ignoring case, or 0
      ''' when none matches. For example, with fields "Id" and "Name", the argument "NAME" gives 2
      ''' and "x" gives 0.
      ''' </summary>
      Public Function GetIndexOfName(ByVal FieldName As String) As Integer
         Try
            Dim Idx As Integer = 0
            FieldName = FieldName.ToLower
            For I As Integer = 1 To _Collection.Count
               If Me.Field(I).Name.ToLower.Equals(FieldName) Then
                  Idx = I
                  Exit For
               End If
            Next
            Return Idx
         Catch ex As Exception
            Return 0
         End Try
      End Function

      ''' <summary>
      ''' Rejects a field with an empty name and a field whose name is already present. Returns
      ''' False in those cases and on any exception, so callers learn of a duplicate only through
      ''' the return value.
      ''' </summary>
      Public Function AddField(ByVal Field As KsDataFieldExt1) As Boolean
         Try
            If String.IsNullOrEmpty(Field.Name) Then Return False
            If _Collection.Contains(Field.Name) Then Return False
            _Collection.Add(Field, Field.Name.ToLower)
            Return True
         Catch ex As Exception
            Return False
         End Try
      End Function

      Public Function AddField(ByVal Name As String, ByVal Value As Object) As Boolean
         Try
            Return AddField(New KsDataFieldExt1(Name, Value))
         Catch ex As Exception
            Return False
         End Try
      End Function

      Public Function AddField(ByVal DataLine As String) As Boolean
         Try
            Dim NewField As New KsDataFieldExt1
            If NewField.FromDataLine(DataLine) Then
               Return AddField(NewField)
            Else
               Return False
            End If
         Catch ex As Exception
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Builds a field from column FieldNr of the reader's current row. The duplicate check runs
      ''' before any value is read. A DBNull column, or a column of a type not listed below, is
      ''' still added but without any SetValue call, so it keeps whatever value a new
      ''' KsDataFieldExt1 starts with.
      ''' </summary>
      Public Function AddField(ByRef DataReader As SqlDataReader, ByVal FieldNr As Integer) As Boolean
         Try
            Dim NewField As New KsDataFieldExt1
            NewField.Name = DataReader.GetName(FieldNr)

            If _Collection.Contains(NewField.Name) Then Return False

            With DataReader
               Dim FieldType As Type = .GetFieldType(FieldNr)
               Dim HasError As Boolean
               ' The empty True branch is deliberate, so null columns skip the typed getters,
               ' which would throw on DBNull.
               Select Case .IsDBNull(FieldNr)
                  Case True
                  Case Else
                     Select Case True
                        Case FieldType.Equals(GetType(System.Boolean)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlBoolean))
                           NewField.SetValue(.GetBoolean(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.Byte)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlByte))
                           NewField.SetValue(.GetByte(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.Int16)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlInt16))
                           NewField.SetValue(.GetInt16(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.Int32)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlInt32))
                           NewField.SetValue(.GetInt32(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.Int64)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlInt64))
                           NewField.SetValue(.GetInt64(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.Single)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlSingle))
                           NewField.SetValue(.GetFloat(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.Double)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlDouble))
                           NewField.SetValue(.GetDouble(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.Decimal)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlDecimal)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlMoney))
                           NewField.SetValue(.GetDecimal(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.DateTime)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlDateTime))
                           NewField.SetValue(.GetDateTime(FieldNr), HasError)
                        Case FieldType.Equals(GetType(System.String)), FieldType.Equals(GetType(System.Data.SqlTypes.SqlString))
                           NewField.SetValue(.GetString(FieldNr), HasError)
                     End Select
               End Select

               ' A conversion failure reported through HasError keeps the field out of the row.
               If Not HasError Then
                  Return AddField(NewField)
               Else
                  Return False
               End If
            End With
         Catch ex As Exception
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Adds the columns in order and stops at the first one that fails, such as a repeated column
      ''' name. Fields added before the failure stay in the row.
      ''' </summary>
      Public Function AddField(ByRef DataReader As SqlDataReader) As Boolean
         Try
            For I As Integer = 0 To DataReader.FieldCount - 1
               If Not AddField(DataReader, I) Then
                  Return False
               End If
            Next
            Return True
         Catch ex As Exception
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Index is 1-based, as in the underlying Collection. An out-of-range index is caught and
      ''' reported as False.
      ''' </summary>
      Public Function RemoveField(ByVal Index As Integer) As Boolean
         Try
            _Collection.Remove(Index)
            Return True
         Catch ex As Exception
            Return False
         End Try
      End Function

      Public Function RemoveField(ByVal Name As String) As Boolean
         Try
            _Collection.Remove(Name.ToLower)
            Return True
         Catch ex As Exception
            Return False
         End Try
      End Function

      ''' <summary>
      ''' Returns Nothing for an unknown name, which ContainsField depends on.
      ''' </summary>
      Default Public ReadOnly Property Field(ByVal Name As String) As KsDataFieldExt1
         Get
            Try
               Return CType(_Collection.Item(Name.ToLower), KsDataFieldExt1)
            Catch ex As Exception
               Return Nothing
            End Try
         End Get
      End Property

      Default Public ReadOnly Property Field(ByVal Index As Integer) As KsDataFieldExt1
         Get
            Try
               Return CType(_Collection.Item(Index), KsDataFieldExt1)
            Catch ex As Exception
               Return Nothing
            End Try
         End Get
      End Property

      ''' <summary>
      ''' Like Field, but returns a new empty field instead of Nothing, so callers can read members
      ''' without a null check. That substitute is not added to the row, so changes to it are lost.
      ''' </summary>
      Public ReadOnly Property FieldSave(ByVal Name As String) As KsDataFieldExt1
         Get
            Try
               Return CType(_Collection.Item(Name.ToLower), KsDataFieldExt1)
            Catch ex As Exception
               Return New KsDataFieldExt1
            End Try
         End Get
      End Property

      Public ReadOnly Property FieldSave(ByVal Index As Integer) As KsDataFieldExt1
         Get
            Try
               Return CType(_Collection.Item(Index), KsDataFieldExt1)
            Catch ex As Exception
               Return New KsDataFieldExt1
            End Try
         End Get
      End Property

      Public Property RowNumber() As Integer
         Set(ByVal Value As Integer)
            _RowNr = Value
         End Set
         Get
            Return _RowNr
         End Get
      End Property

      Public Property RowKey() As String
         Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into "" before trimming, so the key is
            ' never Nothing. A key of only spaces becomes empty and is then left out by
            ' ToDataLine.
            _RowKey = (String.Empty & value).Trim
         End Set
         Get
            Return _RowKey
         End Get
      End Property

      ''' <summary>
      ''' The shorter overloads default to non-extended output (unless a row number or key forces
      ''' extended), Base64 encoding and no error flag.
      ''' </summary>
      Public Function ToDataLine() As String
         Return ToDataLine(False)
      End Function

      Public Function ToDataLine(ByVal UseExtended As Boolean) As String
         Return ToDataLine(UseExtended, True)
      End Function

      Public Function ToDataLine(ByVal UseExtended As Boolean, ByVal IsBase64 As Boolean) As String
         Return ToDataLine(UseExtended, IsBase64, False)
      End Function

      Public Function ToDataLine(ByVal UseExtended As Boolean, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As String
         Try
            Dim Result As New Text.StringBuilder

            ' Extended format is switched on automatically when there is row metadata to keep. For
            ' example, RowNumber 5 and RowKey "A" produce the lines $BOR$, $NOR:5, $KOR:A, one
            ' line per field, then $EOR$. A row with neither produces only the field lines.
            If Not UseExtended Then UseExtended = _RowNr <> 0 Or Not String.IsNullOrEmpty(_RowKey)

            If UseExtended Then
               Result.AppendLine(cRowStart)
               If _RowNr <> 0 Then
                  Result.AppendLine(cRowNbr & _RowNr.ToString)
               End If

               If Not String.IsNullOrEmpty(_RowKey) Then
                  Result.AppendLine(cRowKey & RowKey)
               End If
            End If

            ' Stops at the first field that reports an error. The method then returns an empty
            ' string rather than a partial row.
            For Each Fld As KsDataFieldExt1 In _Collection
               Result.AppendLine(Fld.ToDataLine(HasError))
               If HasError Then Exit For
            Next

            If UseExtended Then Result.AppendLine(cRowEnd)

            If Not HasError Then
               If IsBase64 Then
                  ' UTF-8 gives the same bytes as ASCII for characters up to 127; FromDataLine
                  ' also decodes with UTF-8.
                  Return Convert.ToBase64String(New Text.UTF8Encoding().GetBytes(Result.ToString))
               Else
                  Return Result.ToString
               End If
            Else
               Return String.Empty
            End If
         Catch ex As Exception
            HasError = True
            Return String.Empty
         End Try
      End Function

      ''' <summary>
      ''' The single-argument form expects Base64 input, matching ToDataLine's default output, so
      ''' plain text must go through the overload with IsBase64 False.
      ''' </summary>
      Public Function FromDataLine(ByVal Line As String) As Boolean
         Return FromDataLine(Line, True)
      End Function

      Public Function FromDataLine(ByVal Line As String, ByVal IsBase64 As Boolean) As Boolean
         Return FromDataLine(Line, IsBase64, False)
      End Function

      Public Function FromDataLine(ByVal DataLine As String, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As Boolean
         Try
            ' Base64 is decoded with UTF-8, the same encoding ToDataLine uses, so the round trip
            ' keeps characters outside ASCII.
            Dim DecodeReader As IO.StringReader = Nothing
            If IsBase64 Then
               DecodeReader = New IO.StringReader(New Text.UTF8Encoding().GetString(Convert.FromBase64String(DataLine)))
            Else
               DecodeReader = New IO.StringReader(DataLine)
            End If

            Dim DecodeLine As String = Nothing

            Dim DataField As KsDataFieldExt1 = Nothing
            ' Existing fields and the row number are discarded first, so the result holds only
            ' what this text contains. The row key is not cleared.
            ClearRow()

            Do
               DecodeLine = DecodeReader.ReadLine()
               ' Blank lines are skipped. A null line, returned at end of input, ends the loop
               ' through the While condition.
               If Not String.IsNullOrEmpty(DecodeLine) Then
                  Select Case True
                     ' The start marker carries no data and is accepted but ignored, so text
                     ' without it parses the same way.
                     Case DecodeLine.StartsWith(cRowStart)
                     Case DecodeLine.StartsWith(cRowNbr)
                        ' A number that Integer.Parse cannot read throws, and the catch returns
                        ' False without setting HasError.
                        _RowNr = Integer.Parse(DecodeLine.Substring(cRowNbr.Length))
                     Case DecodeLine.StartsWith(cRowKey)
                        Me.RowKey = DecodeLine.Substring(cRowKey.Length)
                     Case DecodeLine.StartsWith(cRowEnd)
                        ' Setting the line to Nothing ends the loop at the end marker, so any
                        ' lines after $EOR$ are ignored.
                        DecodeLine = Nothing
                     Case Else
                        DataField = New KsDataFieldExt1
                        DataField.FromDataLine(DecodeLine, HasError)
                        If Not HasError Then
                           ' A field whose name is already present is silently dropped here,
                           ' because AddField's False result is not checked.
                           AddField(DataField)
                        End If
                  End Select
               End If
            Loop While Not (DecodeLine Is Nothing Or HasError)

            ' On success the row holds every field parsed before the end marker or end of input.
            Return Not HasError
         Catch ex As Exception
            Return False
         End Try
      End Function

      ''' <summary>
      ''' These shared properties expose the marker strings so other code can recognise row
      ''' boundaries in the text without parsing it.
      ''' </summary>
      Public Shared ReadOnly Property TokkenRowStart() As String
         Get
            Return cRowStart
         End Get
      End Property

      Public Shared ReadOnly Property TokkenRowEnd() As String
         Get
            Return cRowEnd
         End Get
      End Property

      Public Shared ReadOnly Property TokkenRowNumber() As String
         Get
            Return cRowNbr
         End Get
      End Property
   End Class
End Namespace
