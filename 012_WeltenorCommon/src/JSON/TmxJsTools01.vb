' Turns the current row, or all remaining rows, of a SqlDataReader into the project's JSON object
' model, and copies data between JSON-capable types by round-tripping through JSON text. The
' ordinal-based GetElementFromDbField does the per-column type mapping, GetObjectOfDataRow calls
' it for every column of one row, and GetObjectsOfDataReader advances the reader and gathers one
' object per row into a Collection or a KsJsnArray. Overloads without a date format pass "O" down
' the same chain. Every method reports failure by returning False instead of throwing.
Option Strict On
Option Explicit On
Imports ObleZa.Common.Json
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Namespace JSON
  Public Class TmxJsTools01

    ''' <summary>
    ''' Maps one column of the current row, found by name, to a named JSON element, so Read must
    ''' already have positioned the reader. The column's CLR type picks which typed slot of the
    ''' KsJsnValue is filled. A type that matches no branch, such as a Guid or binary column, still
    ''' gives an element with its name but no typed value set. An unknown field name makes
    ''' GetOrdinal throw, which is caught and reported as False with NewElement set to Nothing.
    ''' </summary>
    Public Function GetElementFromDbField(ByVal Reader As SqlClient.SqlDataReader _
                                        , ByVal FieldName As String _
                                        , ByVal FmtDate As String _
                                        , ByRef NewElement As KsJsnElement) As Boolean

      Dim RetCode As Boolean = True
      Dim Item As New KsJsnValue

      Try
        NewElement = New KsJsnElement

        ' An empty or missing format falls back to "O", the .NET round-trip date format string,
        ' before it reaches FromDateTime.
        If (String.IsNullOrEmpty(FmtDate)) = True Then
          FmtDate = "O"
        End If

        With Reader
          Dim Ordinal As Integer = .GetOrdinal(FieldName)
          Dim FieldType As Type = .GetFieldType(Ordinal)
          Dim IsTrue As Boolean = True

          ' The null test must come first because the typed getters throw on DBNull. Each later
          ' branch accepts both the CLR type and its SqlTypes counterpart.
          If .IsDBNull(Ordinal) = IsTrue Then
            Item.IsNull = True
          ElseIf (FieldType.Equals(GetType(Boolean)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlBoolean)) = IsTrue) Then
            Item.ValBool = .GetBoolean(Ordinal)
          ElseIf (FieldType.Equals(GetType(Byte)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlByte)) = IsTrue) Then
            Item.ValByte = .GetByte(Ordinal)
          ElseIf (FieldType.Equals(GetType(Int16)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlInt16)) = IsTrue) Then
            Item.ValInt16 = .GetInt16(Ordinal)
          ElseIf (FieldType.Equals(GetType(Int32)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlInt32)) = IsTrue) Then
            Item.ValInt32 = .GetInt32(Ordinal)
          ElseIf (FieldType.Equals(GetType(Int64)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlInt64)) = IsTrue) Then
            Item.ValInt64 = .GetInt64(Ordinal)
          ElseIf (FieldType.Equals(GetType(Single)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlSingle)) = IsTrue) Then
            Item.ValSingle = .GetFloat(Ordinal)
          ElseIf (FieldType.Equals(GetType(Double)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlDouble)) = IsTrue) Then
            Item.ValDouble = .GetDouble(Ordinal)
          ElseIf (FieldType.Equals(GetType(Decimal)) = IsTrue OrElse _
                  FieldType.Equals(GetType(SqlTypes.SqlDecimal)) = IsTrue OrElse _
                  FieldType.Equals(GetType(SqlTypes.SqlMoney)) = IsTrue) Then

            ' SqlMoney is read through GetDecimal, so money columns come out as Decimal values.
            Item.ValDecimal = .GetDecimal(Ordinal)

          ElseIf (FieldType.Equals(GetType(DateTime)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlDateTime)) = IsTrue) Then
            Item.FromDateTime(.GetDateTime(Ordinal), FmtDate)
          ElseIf (FieldType.Equals(GetType(String)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlString)) = IsTrue) Then
            Item.ValStr = .GetString(Ordinal)
          End If

          ' The key is the column name the reader reports, so column aliases in the query become
          ' the JSON keys.
          NewElement.Name = .GetName(Ordinal)
          NewElement.Value = Item
        End With

      Catch ex As Exception
        NewElement = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function

    ''' <summary>
    ''' Name-based form with the "O" date format; the element created here is replaced by the one
    ''' the called overload builds.
    ''' </summary>
    Public Function GetElementFromDbField(ByVal Reader As SqlClient.SqlDataReader _
                                        , ByVal FieldName As String _
                                        , ByRef NewElement As KsJsnElement) As Boolean

      Dim RetCode As Boolean = True

      Try
        NewElement = New KsJsnElement
        RetCode = GetElementFromDbField(Reader, FieldName, "O", NewElement)

      Catch ex As Exception
        NewElement = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function

    ''' <summary>
    ''' Same type mapping as the name-based overload, but addressed by zero-based ordinal; a change
    ''' to the mapping has to be made in both. An ordinal outside 0 to FieldCount - 1 throws inside
    ''' the Try and gives False with NewElement set to Nothing.
    ''' </summary>
    Public Function GetElementFromDbField(ByVal Reader As SqlClient.SqlDataReader _
                                        , ByVal FieldNbr As Integer _
                                        , ByVal FmtDate As String _
                                        , ByRef NewElement As KsJsnElement) As Boolean

      Dim RetCode As Boolean = True
      Dim Item As New KsJsnValue

      Try
        NewElement = New KsJsnElement

        If (String.IsNullOrEmpty(FmtDate)) = True Then
          FmtDate = "O"
        End If

        With Reader
          Dim FieldType As Type = .GetFieldType(FieldNbr)
          Dim IsTrue As Boolean = True

          If .IsDBNull(FieldNbr) = IsTrue Then
            Item.IsNull = True
          ElseIf (FieldType.Equals(GetType(Boolean)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlBoolean)) = IsTrue) Then
            Item.ValBool = .GetBoolean(FieldNbr)
          ElseIf (FieldType.Equals(GetType(Byte)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlByte)) = IsTrue) Then
            Item.ValByte = .GetByte(FieldNbr)
          ElseIf (FieldType.Equals(GetType(Int16)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlInt16)) = IsTrue) Then
            Item.ValInt16 = .GetInt16(FieldNbr)
          ElseIf (FieldType.Equals(GetType(Int32)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlInt32)) = IsTrue) Then
            Item.ValInt32 = .GetInt32(FieldNbr)
          ElseIf (FieldType.Equals(GetType(Int64)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlInt64)) = IsTrue) Then
            Item.ValInt64 = .GetInt64(FieldNbr)
          ElseIf (FieldType.Equals(GetType(Single)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlSingle)) = IsTrue) Then
            Item.ValSingle = .GetFloat(FieldNbr)
          ElseIf (FieldType.Equals(GetType(Double)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlDouble)) = IsTrue) Then
            Item.ValDouble = .GetDouble(FieldNbr)

          ElseIf (FieldType.Equals(GetType(Decimal)) = IsTrue OrElse _
                  FieldType.Equals(GetType(SqlTypes.SqlDecimal)) = IsTrue OrElse _
                  FieldType.Equals(GetType(SqlTypes.SqlMoney)) = IsTrue) Then

            Item.ValDecimal = .GetDecimal(FieldNbr)

          ElseIf (FieldType.Equals(GetType(DateTime)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlDateTime)) = IsTrue) Then
            Item.FromDateTime(.GetDateTime(FieldNbr), FmtDate)
          ElseIf (FieldType.Equals(GetType(String)) = IsTrue OrElse FieldType.Equals(GetType(SqlTypes.SqlString)) = IsTrue) Then
            Item.ValStr = .GetString(FieldNbr)
          End If

          NewElement.Name = .GetName(FieldNbr)
          NewElement.Value = Item
        End With

      Catch ex As Exception
        NewElement = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function

    Public Function GetElementFromDbField(ByVal Reader As SqlClient.SqlDataReader _
                                        , ByVal FieldNbr As Integer _
                                        , ByRef NewElement As KsJsnElement) As Boolean

      Dim RetCode As Boolean = True

      Try
        NewElement = New KsJsnElement
        RetCode = GetElementFromDbField(Reader, FieldNbr, "O", NewElement)

      Catch ex As Exception
        NewElement = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function

    ''' <summary>
    ''' Builds one JSON object from every column of the current row, in column order. It stops at
    ''' the first column that fails to convert or that Add rejects. It then returns False, but
    ''' NewObject keeps the elements added so far; only an exception sets it to Nothing. With three
    ''' columns where the second fails, the result is False and an object holding just the first
    ''' element.
    ''' </summary>
    Public Function GetObjectOfDataRow(ByVal Reader As SqlClient.SqlDataReader _
                                      , ByVal FmtDate As String _
                                      , ByRef NewObject As KsJsnObject) As Boolean

      Dim RetCode As Boolean = True
      Dim Element As KsJsnElement = Nothing

      Try
        NewObject = New KsJsnObject

        For i As Integer = 0 To Reader.FieldCount - 1
          If GetElementFromDbField(Reader, i, FmtDate, Element) Then
            If NewObject.Add(Element) = False Then
              RetCode = False
              Exit For
            End If
          Else
            RetCode = False
            Exit For
          End If
        Next

      Catch ex As Exception
        NewObject = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function


    Public Function GetObjectOfDataRow(ByVal Reader As SqlClient.SqlDataReader _
                                     , ByRef NewObject As KsJsnObject) As Boolean

      Dim RetCode As Boolean = True

      Try
        RetCode = GetObjectOfDataRow(Reader, "O", NewObject)

      Catch ex As Exception
        NewObject = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function

    ''' <summary>
    ''' Consumes the reader, turning each remaining row into its own new KsJsnObject in a fresh
    ''' Collection. After a failed row the reader is left past that row, and the earlier objects
    ''' stay in ObjColl. Reusing oJsObj is harmless because GetObjectOfDataRow creates a new object
    ''' on every call.
    ''' </summary>
    Public Function GetObjectsOfDataReader(ByVal Reader As SqlClient.SqlDataReader _
                                         , ByVal FmtDate As String _
                                         , ByRef ObjColl As Collection) As Boolean

      Dim RetCode As Boolean = True
      Dim oJsObj As KsJsnObject = Nothing

      Try
        ObjColl = New Collection

        ' A reader with no rows returns True with an empty collection, not Nothing.
        If Reader.HasRows = False Then
          Return True
        End If

        While Reader.Read

          If GetObjectOfDataRow(Reader, FmtDate, oJsObj) Then
            ObjColl.Add(oJsObj)
          Else
            RetCode = False
            Exit While
          End If

        End While

      Catch ex As Exception
        ObjColl = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function

    Public Function GetObjectsOfDataReader(ByVal Reader As SqlClient.SqlDataReader _
                                         , ByRef ObjColl As Collection) As Boolean

      Dim RetCode As Boolean = True

      Try
        RetCode = GetObjectsOfDataReader(Reader, "O", ObjColl)

      Catch ex As Exception
        ObjColl = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function


    ''' <summary>
    ''' Same walk as the Collection overload, but a KsJsnArray's Add can also refuse an object and
    ''' stop the walk with False.
    ''' </summary>
    Public Function GetObjectsOfDataReader(ByVal Reader As SqlClient.SqlDataReader _
                                         , ByVal FmtDate As String _
                                         , ByRef ObjArray As KsJsnArray) As Boolean

      Dim RetCode As Boolean = True
      Dim oJsObj As KsJsnObject = Nothing

      Try
        ObjArray = New KsJsnArray

        If Reader.HasRows = False Then
          Return True
        End If

        While Reader.Read

          If GetObjectOfDataRow(Reader, FmtDate, oJsObj) Then
            If ObjArray.Add(oJsObj) = False Then
              RetCode = False
              Exit While
            End If
          Else
            RetCode = False
            Exit While
          End If

        End While

      Catch ex As Exception
        ObjArray = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function

    Public Function GetObjectsOfDataReader(ByVal Reader As SqlClient.SqlDataReader _
                                         , ByRef ObjArray As KsJsnArray) As Boolean

      Dim RetCode As Boolean = True

      Try
        RetCode = GetObjectsOfDataReader(Reader, "O", ObjArray)

      Catch ex As Exception
        ObjArray = Nothing
        RetCode = False
      End Try

      Return RetCode

    End Function

    ''' <summary>
    ''' Serializes Source to text and parses it into the existing Target, which is never replaced,
    ''' so it must already be an instance or the call throws and returns False. Synchronized on a
    ''' Shared method locks on the type, so the four shared helpers run one at a time across
    ''' threads.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Shared Function TypeConvert(ByVal Source As IKsJsnConvert, ByRef Target As IKsJsnItem) As Boolean
      Try
        Dim Result As String = String.Empty
        TypeConvert = False

        If Source.ToJson(Result, False) = True Then
          TypeConvert = Target.FromJsonText(Result)
        End If

      Catch ex As Exception
        TypeConvert = False
      End Try

    End Function

    ''' <summary>
    ''' Reverse direction: the JSON item writes its text and the convertible target loads it.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Shared Function TypeConvert(ByVal Source As IKsJsnItem, ByRef Target As IKsJsnConvert) As Boolean
      Try
        Dim Result As String = String.Empty
        TypeConvert = False

        If Source.ToJsonText(Result, False) = True Then
          TypeConvert = Target.FromJson(Result)
        End If

      Catch ex As Exception
        TypeConvert = False
      End Try

    End Function

    ''' <summary>
    ''' A Nothing Result is created here. An existing one is loaded in place, so the caller's object
    ''' receives the new content. Failed serialization returns False without calling FromJson.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Shared Function MakeObjOfType(ByVal Source As IKsJsnConvert, ByRef Result As KsJsnObject) As Boolean
      Try
        Dim Text As String = String.Empty
        MakeObjOfType = True
        If Result Is Nothing Then Result = New KsJsnObject

        If Source.ToJson(Text, False) = True Then
          MakeObjOfType = Result.FromJson(Text)
        Else
          MakeObjOfType = False
        End If

      Catch ex As Exception
        MakeObjOfType = False
      End Try

    End Function

    ''' <summary>
    ''' Same as the overload above, with ToJsonText producing the text from a JSON item.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Shared Function MakeObjOfType(ByVal Source As IKsJsnItem, ByRef Result As KsJsnObject) As Boolean
      Try
        Dim Text As String = String.Empty
        MakeObjOfType = True
        If Result Is Nothing Then Result = New KsJsnObject

        If Source.ToJsonText(Text, False) = True Then
          MakeObjOfType = Result.FromJson(Text)
        Else
          MakeObjOfType = False
        End If

      Catch ex As Exception
        MakeObjOfType = False
      End Try

    End Function

  End Class
End Namespace
