' Holds one data record as an ordered set of KsDataField objects keyed by field name, filled from
' a SqlDataReader or DbDataReader row, from single fields, or by parsing a line-based text form.
' Every field lives in one VB Collection keyed by the lowercased field name, so lookup by name
' ignores case and lookup by number is 1-based in the order fields were added. ToDataLine writes
' the fields one per line, optionally framed by start, number, key and end marker lines, and by
' default Base64-encodes the whole text. FromDataLine clears the row and reads that form back. The
' typed FieldValue properties create a missing field on first read or write.
#Region "Imports"

Imports System.Text
Imports System.IO
Imports ObleZa.Common20.Utils

Imports ObleZa.Common20.Json

#End Region

Namespace Data

    ''' <summary>
    ''' Definiert einen Daten-Satz zusammengesetzt aus Datenfeldern
    ''' </summary>
    Public Class KsDataRow

#Region "Declarations"

        ''' <summary>
        ''' Storage for all fields: keys are the lowercased names, items are KsDataField objects,
        ''' and positions count from 1 in insertion order. ToDataLine enumerates it, so that order
        ''' is also the written order.
        ''' </summary>
        Private _Collection As New Collection

        ''' <summary>
        ''' Marker lines of the text form, written by ToDataLine and recognized by FromDataLine; a
        ''' number line is cRowNbr followed by the decimal number, e.g. "$NOR:12", and a key line is
        ''' cRowKey followed by the key text.
        ''' </summary>
        Private Const cRowStart As String = "$BOR$"
        Private Const cRowEnd As String = "$EOR$"
        Private Const cRowNbr As String = "$NOR:"
        Private Const cRowKey As String = "$KOR:"

        ''' <summary>
        ''' Zero means no row number: ToDataLine omits the number line for 0, and ClearRow resets it
        ''' to 0.
        ''' </summary>
        Private _RowNr As Integer = 0
        ''' <summary>
        ''' Empty means no key; the RowKey setter stores trimmed text, while FromDataLine stores the
        ''' text after the marker as it stands.
        ''' </summary>
        Private _RowKey As String = String.Empty

#End Region

#Region "Constructors"

        ''' <summary>
        ''' Standard-Initialisierung - ohne Datenfelder
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Initialisiert den Satz - ohne Datenfelder
        ''' </summary>
        ''' <param name="RowNr">Der Samt-Index der Zeile</param>
        Public Sub New(ByVal RowNr As Integer)
            Me.RowNumber = RowNr
        End Sub

        ''' <summary>
        ''' Erstellt eine Satz-Instanz und übernimmt die Werte aus dem Reader
        ''' </summary>
        ''' <param name="Reader">Der Daten-Reader welcher den Satz liefert</param>
        Public Sub New(ByRef Reader As SqlClient.SqlDataReader)
            ' Values come from the reader's current row, so Read must have returned True first.
            ' The Boolean result of AddField is dropped here, so the row may hold only the columns
            ' before the first failing one.
            Me.AddField(Reader)
        End Sub

        ''' <summary>
        ''' Erstellt eine Satz-Instanz und übernimmt die Werte aus der Zeile
        ''' </summary>
        ''' <param name="Line">Die Daten-Zeile mit Werten des Satzes</param>
        Public Sub New(ByVal Line As String)
            ' The line is decoded as Base64, unlike the one-argument FromDataLine overload, so
            ' this constructor reads what the parameterless ToDataLine writes. No exception
            ' escapes; after a parse error the row keeps the fields read before it.
            Me.FromDataLine(Line, True, False)
        End Sub

        ''' <summary>
        ''' Erstellt eine Satz-Instanz und übernimmt die Werte aus dem Reader
        ''' </summary>
        ''' <param name="RowNr">Der Samt-Index der Zeile</param>
        ''' <param name="Reader">Der Daten-Reader welcher den Satz liefert</param>
        Public Sub New(ByVal RowNr As Integer, ByRef Reader As SqlClient.SqlDataReader)
            Me.RowNumber = RowNr
            Me.AddField(Reader)
        End Sub

        ''' <summary>
        ''' Erstellt eine Satz-Instanz und übernimmt die Werte aus der Zeile
        ''' </summary>
        ''' <param name="RowNr">Der Samt-Index der Zeile</param>
        ''' <param name="Line">Die Daten-Zeile mit Werten des Satzes</param>
        Public Sub New(ByVal RowNr As Integer, ByVal Line As String)
            ' The number is assigned after parsing, so it replaces any "$NOR:" value found in the
            ' line.
            Me.FromDataLine(Line, True, False)
            Me.RowNumber = RowNr
        End Sub

        ''' <summary>
        ''' Erstellt eine Satz-Instanz und übernimmt die Werte aus dem Reader
        ''' </summary>
        ''' <param name="RowKey">Der Satz-Schlüssel</param>
        ''' <param name="Reader">Der Daten-Reader welcher den Satz liefert</param>
        Public Sub New(ByVal RowKey As String, ByRef Reader As SqlClient.SqlDataReader)
            Me.RowKey = RowKey
            Me.AddField(Reader)
        End Sub

        ''' <summary>
        ''' Erstellt eine Satz-Instanz und übernimmt die Werte aus der Zeile
        ''' </summary>
        ''' <param name="RowKey">Der Satz-Schlüssel</param>
        ''' <param name="Line">Die Daten-Zeile mit Werten des Satzes</param>
        Public Sub New(ByVal RowKey As String, ByVal Line As String)
            ' The key is likewise set after parsing, so it overrides any "$KOR:" line and is
            ' trimmed by the setter.
            Me.FromDataLine(Line, True, False)
            Me.RowKey = RowKey
        End Sub

        ''' <summary>
        ''' Erstellt eine Satz-Instanz und übernimmt die Werte aus dem Reader
        ''' </summary>
        ''' <param name="RowNr">Der Samt-Index der Zeile</param>
        ''' <param name="RowKey">Der Satz-Schlüssel</param>
        ''' <param name="Reader">Der Daten-Reader welcher den Satz liefert</param>
        Public Sub New(ByVal RowNr As Integer, ByVal RowKey As String, ByRef Reader As SqlClient.SqlDataReader)
            Me.RowNumber = RowNr
            Me.RowKey = RowKey
            Me.AddField(Reader)
        End Sub

        ''' <summary>
        ''' Erstellt eine Satz-Instanz und übernimmt die Werte aus der Zeile
        ''' </summary>
        ''' <param name="RowNr">Der Samt-Index der Zeile</param>
        ''' <param name="RowKey">Der Satz-Schlüssel</param>
        ''' <param name="Line">Die Daten-Zeile mit Werten des Satzes</param>
        Public Sub New(ByVal RowNr As Integer, ByVal RowKey As String, ByVal Line As String)
            ' Both given values win over markers in the line because they are assigned after
            ' FromDataLine.
            Me.FromDataLine(Line, True, False)
            Me.RowKey = RowKey
            Me.RowNumber = RowNr
        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Liefert die Anzahl der in der Klasse gespeicherten Felder
        ''' </summary>
        ''' <value>Die Anzahl der Felder im Satz</value>
        ''' <returns>Die Anzahl der Felder der Zeile</returns>
        Public ReadOnly Property FieldCount() As Integer
            Get
                ' Counts fields only; the row number and key are not included.
                Return _Collection.Count()
            End Get
        End Property

        ''' <summary>
        ''' Removes all fields and resets the number to 0 but keeps the key, so FromDataLine on a
        ''' line without a key marker leaves the previous key in place.
        ''' </summary>
        Public Sub ClearRow()
            _Collection.Clear()
            _RowNr = 0
        End Sub

#End Region

#Region "PublicMethods"

        ''' <summary>
        ''' Relies on the name indexer returning Nothing for an unknown name, so the test ignores
        ''' case like every name lookup: "ID" is found when the field was added as "Id".
        ''' </summary>
        Public Function ContainsField(ByVal FieldName As String) As Boolean

            Try

                Return Not (Me.Field(FieldName) Is Nothing)

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Fügt ein neues Datenfeld hinzu
        ''' </summary>
        ''' <param name="Field">Das zu speichernde Datenfeld</param>
        ''' <returns>TRUE, bei angefügt sonst FALSE</returns>
        Public Function AddField(ByVal Field As KsDataField) As Boolean

            Try

                ' A field without a name is refused, since it could neither be keyed nor looked
                ' up.
                If String.IsNullOrEmpty(Field.Name) Then Return False
                ' A second field with the same name is refused, either here or by Collection.Add
                ' throwing on the existing key, which the Catch turns into False; the first field
                ' stays unchanged.
                If _Collection.Contains(Field.Name) Then Return False

                _Collection.Add(Field, Field.Name.ToLower)

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Fügt ein neues Datenfeld hinzu
        ''' </summary>
        ''' <param name="Name">Der Name des Datenfeldes</param>
        ''' <param name="Value">Der Wert des Datenfeldes</param>
        ''' <returns>TRUE, bei angefügt sonst FALSE</returns>
        Public Function AddField(ByVal Name As String, ByVal Value As Object) As Boolean

            Try


                ' Wraps name and value in a new KsDataField and passes through the same empty-name
                ' and duplicate checks.
                Return AddField(New KsDataField(Name, Value))

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Ermittelt die Datenfelder aus einer Zeile
        ''' </summary>
        ''' <param name="DataLine">Die Daten-Zeile, aus welcher die Felder zu besetzen sind</param>
        ''' <returns>TRUE, falls angefügt sonst FALSE</returns>
        Public Function AddField(ByVal DataLine As String) As Boolean

            Try


                Dim FieldDta As New KsDataField

                ' DataLine holds a single field line, not a whole row; nothing is added when
                ' KsDataField.FromDataLine returns False.
                If FieldDta.FromDataLine(DataLine) Then
                    Return AddField(FieldDta)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Fügt ein Datenfeld beruhend auf dem gelieferten Direkt-Reader hinzu
        ''' </summary>
        ''' <param name="FieldNr">Index des zu schreibenden Datenfeldes</param>
        ''' <returns>TRUE, falls angefügt sonst FALSE</returns>
        Public Function AddField(ByRef DataReader As SqlClient.SqlDataReader, ByVal FieldNr As Integer) As Boolean

            Try

                Dim ThisField As New KsDataField
                Dim HasError As Boolean

                ThisField.Name = DataReader.GetName(FieldNr)
                ' A column whose name is already in the row returns False before any value is
                ' read.
                If _Collection.Contains(ThisField.Name) Then
                    Return False
                End If

                With DataReader

                    Dim objType = .GetFieldType(FieldNr)

                    ' Select Case True runs the first Case that evaluates to True, so the DBNull
                    ' test must stay first: typed getters such as GetInt32 throw on a NULL value.
                    ' A NULL column, or a column whose type is not listed here, still becomes a
                    ' field with its name, without SetValue being called.
                    Select Case True

                        Case .IsDBNull(FieldNr)
                            ' NOP

                        Case (objType.Equals(GetType(Boolean)) Or
                              objType.Equals(GetType(SqlTypes.SqlBoolean)))
                            ThisField.SetValue(.GetBoolean(FieldNr), HasError)

                        Case (objType.Equals(GetType(Byte)) Or
                              objType.Equals(GetType(SqlTypes.SqlByte)))
                            ThisField.SetValue(.GetByte(FieldNr), HasError)

                        Case (objType.Equals(GetType(Short)) Or
                              objType.Equals(GetType(SqlTypes.SqlInt16)))
                            ThisField.SetValue(.GetInt16(FieldNr), HasError)

                        Case (objType.Equals(GetType(Integer)) Or
                              objType.Equals(GetType(SqlTypes.SqlInt32)))
                            ThisField.SetValue(.GetInt32(FieldNr), HasError)

                        Case (objType.Equals(GetType(Long)) Or
                              objType.Equals(GetType(SqlTypes.SqlInt64)))
                            ThisField.SetValue(.GetInt64(FieldNr), HasError)

                        Case (objType.Equals(GetType(Single)) Or
                              objType.Equals(GetType(SqlTypes.SqlSingle)))
                            ' Single columns are read with GetFloat, the reader's getter for the
                            ' 32-bit floating type.
                            ThisField.SetValue(.GetFloat(FieldNr), HasError)

                        Case (objType.Equals(GetType(Double)) Or
                              objType.Equals(GetType(SqlTypes.SqlDouble)))
                            ThisField.SetValue(.GetDouble(FieldNr), HasError)

                        Case (objType.Equals(GetType(Decimal)) Or
                              objType.Equals(GetType(SqlTypes.SqlDecimal)) Or
                              objType.Equals(GetType(SqlTypes.SqlMoney)))
                            ' SqlMoney values are read as Decimal too.
                            ThisField.SetValue(.GetDecimal(FieldNr), HasError)

                        Case (objType.Equals(GetType(DateTime)) Or
                              objType.Equals(GetType(SqlTypes.SqlDateTime)))
                            ThisField.SetValue(.GetDateTime(FieldNr), HasError)

                        Case (objType.Equals(GetType(String)) Or
                              objType.Equals(GetType(SqlTypes.SqlString)))
                            ThisField.SetValue(.GetString(FieldNr), HasError)

                        Case (objType.Equals(GetType(Byte())) Or
                              objType.Equals(GetType(SqlTypes.SqlBytes)) Or
                              objType.Equals(GetType(SqlTypes.SqlBinary)))

                            ' Binary values are copied in 4096-byte chunks: GetBytes is called
                            ' with the running offset startIndex and returns how many bytes it put
                            ' into buffer, and the loop ends when it returns 0. For a 10000-byte
                            ' value the reads return 4096, 4096, 1808 and 0, leaving startIndex at
                            ' 10000.
                            Dim memStream As New MemoryStream
                            Dim retVal As Long
                            Dim startIndex As Integer = 0
                            Dim buffer(4095) As Byte

                            ' Reset das Stream
                            memStream.Seek(0, SeekOrigin.Begin)

                            ' Lees den Byte-Stream
                            Do
                                retVal = .GetBytes(FieldNr, startIndex, buffer, 0, buffer.Length)

                                If (retVal > 0) Then

                                    startIndex += Convert.ToInt32(retVal)
                                    memStream.Write(buffer, 0, Convert.ToInt32(retVal))

                                End If

                            Loop Until (retVal = 0)

                            ' ToArray returns only the written bytes; an empty binary value gives
                            ' a zero-length array.
                            ThisField.SetValue(memStream.ToArray, HasError)

                    End Select

                End With

                ' If SetValue reported an error, the column is dropped and the caller sees False;
                ' otherwise AddField(KsDataField) adds it under its lowercased name.
                If Not HasError Then
                    Return AddField(ThisField)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Fügt Datenfelder aus dem gelieferten Daten-Reader hinzu
        ''' </summary>
        ''' <param name="DataReader">Der Daten-Reader, der die Felder liefert</param>
        ''' <returns>TRUE, falls angefügt sonst FALSE</returns>
        Public Function AddField(ByRef DataReader As SqlClient.SqlDataReader) As Boolean

            Try

                ' Columns are added in reader order, and the loop stops at the first one that
                ' fails, so earlier columns remain in the row. With columns Id, Name, Id the first
                ' two are added and the third returns False as a duplicate.
                For i As Integer = 0 To DataReader.FieldCount - 1
                    If Not AddField(DataReader, i) Then
                        Return False
                    End If
                Next

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Fügt ein Datenfeld beruhend auf dem gelieferten Direkt-Reader hinzu
        ''' </summary>
        ''' <param name="FieldNr">Index des zu schreibenden Datenfeldes</param>
        ''' <returns>TRUE, falls angefügt sonst FALSE</returns>
        Public Function AddField(ByRef DataReader As System.Data.Common.DbDataReader, ByVal FieldNr As Integer) As Boolean

            Try

                ' Same conversion as the SqlDataReader overload, for any DbDataReader; a variable
                ' typed SqlDataReader binds to that overload as the more specific type, while one
                ' typed DbDataReader comes here.
                Dim ThisField As New KsDataField
                Dim HasError As Boolean

                ThisField.Name = DataReader.GetName(FieldNr)
                If _Collection.Contains(ThisField.Name) Then
                    Return False
                End If

                With DataReader

                    Dim objType = .GetFieldType(FieldNr)

                    Select Case True

                        Case .IsDBNull(FieldNr)
                            ' NOP

                        Case (objType.Equals(GetType(Boolean)) Or
                              objType.Equals(GetType(SqlTypes.SqlBoolean)))
                            ThisField.SetValue(.GetBoolean(FieldNr), HasError)

                        Case (objType.Equals(GetType(Byte)) Or
                              objType.Equals(GetType(SqlTypes.SqlByte)))
                            ThisField.SetValue(.GetByte(FieldNr), HasError)

                        Case (objType.Equals(GetType(Short)) Or
                              objType.Equals(GetType(SqlTypes.SqlInt16)))
                            ThisField.SetValue(.GetInt16(FieldNr), HasError)

                        Case (objType.Equals(GetType(Integer)) Or
                              objType.Equals(GetType(SqlTypes.SqlInt32)))
                            ThisField.SetValue(.GetInt32(FieldNr), HasError)

                        Case (objType.Equals(GetType(Long)) Or
                              objType.Equals(GetType(SqlTypes.SqlInt64)))
                            ThisField.SetValue(.GetInt64(FieldNr), HasError)

                        Case (objType.Equals(GetType(Single)) Or
                              objType.Equals(GetType(SqlTypes.SqlSingle)))
                            ThisField.SetValue(.GetFloat(FieldNr), HasError)

                        Case (objType.Equals(GetType(Double)) Or
                              objType.Equals(GetType(SqlTypes.SqlDouble)))
                            ThisField.SetValue(.GetDouble(FieldNr), HasError)

                        Case (objType.Equals(GetType(Decimal)) Or
                              objType.Equals(GetType(SqlTypes.SqlDecimal)) Or
                              objType.Equals(GetType(SqlTypes.SqlMoney)))
                            ThisField.SetValue(.GetDecimal(FieldNr), HasError)

                        Case (objType.Equals(GetType(DateTime)) Or
                              objType.Equals(GetType(SqlTypes.SqlDateTime)))
                            ThisField.SetValue(.GetDateTime(FieldNr), HasError)

                        Case (objType.Equals(GetType(String)) Or
                              objType.Equals(GetType(SqlTypes.SqlString)))
                            ThisField.SetValue(.GetString(FieldNr), HasError)

                        Case (objType.Equals(GetType(Byte())) Or
                              objType.Equals(GetType(SqlTypes.SqlBytes)) Or
                              objType.Equals(GetType(SqlTypes.SqlBinary)))

                            ' Same chunked copy as above: 4096 bytes per GetBytes call, advancing
                            ' startIndex until a call returns 0.
                            Dim memStream As New MemoryStream
                            Dim retVal As Long
                            Dim startIndex As Integer = 0
                            Dim buffer(4095) As Byte

                            ' Reset das Stream
                            memStream.Seek(0, SeekOrigin.Begin)

                            ' Lees den Byte-Stream
                            Do
                                retVal = .GetBytes(FieldNr, startIndex, buffer, 0, buffer.Length)

                                If (retVal > 0) Then

                                    startIndex += Convert.ToInt32(retVal)
                                    memStream.Write(buffer, 0, Convert.ToInt32(retVal))

                                End If

                            Loop Until (retVal = 0)

                            ThisField.SetValue(memStream.ToArray, HasError)

                    End Select

                End With

                If Not HasError Then
                    Return AddField(ThisField)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Fügt Datenfelder aus dem gelieferten Daten-Reader hinzu
        ''' </summary>
        ''' <param name="DataReader">Der Daten-Reader, der die Felder liefert</param>
        ''' <returns>TRUE, falls angefügt sonst FALSE</returns>
        Public Function AddField(ByRef DataReader As System.Data.Common.DbDataReader) As Boolean

            Try

                ' Stops at the first failing column like the SqlDataReader version, keeping the
                ' columns added before it.
                For i As Integer = 0 To DataReader.FieldCount - 1
                    If Not AddField(DataReader, i) Then
                        Return False
                    End If
                Next

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Eliminiert ein bestehendes Datenfeld
        ''' </summary>
        ''' <param name="Index">Der Array-Index des Datenfeldes</param>
        ''' <returns>TRUE, falls erfolgreich sonst FALSE</returns>
        Public Function RemoveField(ByVal Index As Integer) As Boolean

            Try


                ' Index is 1-based as in the Collection; 0 or a number above FieldCount throws and
                ' gives False. Fields after the removed one move down one position.
                _Collection.Remove(Index)

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Eliminiert ein bestehendes Datenfeld
        ''' </summary>
        ''' <param name="Name">Der Name des Datenfeldes</param>
        ''' <returns>TRUE, falls erfolgreich sonst FALSE</returns>
        Public Function RemoveField(ByVal Name As String) As Boolean

            Try


                ' Removes by lowercased key; an unknown or Nothing name throws and gives False.
                _Collection.Remove(Name.ToLower)

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Liefert den Namen eines Datenfeldes beruhend auf dessen Index ab
        ''' </summary>
        ''' <param name="Index">Der Array-Index des Datenfeldes</param>
        ''' <returns>Der Name oder leer bei Fehler (keine Exception)</returns>
        Public Function GetNameOfField(ByVal Index As Integer) As String

            Try

                ' Index is 1-based; out of range, Field returns Nothing, reading Name from it
                ' throws, and the Catch turns that into an empty string.
                Return Me.Field(Index).Name

            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

        ''' <summary>
        ''' Liefert den Array-Index des benannten Feldes
        ''' </summary>
        ''' <param name="FieldName">Der Name des Datenfeldes, bzw. des zu suchenden Datenfeldes</param>
        ''' <returns>Der Array-Index oder Null bei Fehler/Nicht gefunden (keine Exception)</returns>
        ''' <remarks>Groß-/Kleinschreibung wird NICHT berücksichtigt</remarks>
        Public Function GetIndexOfName(ByVal FieldName As String) As Integer

            Try

                ' 0 doubles as "not found", since valid positions start at 1; the scan is linear
                ' and returns the first match. With fields Id and Name, GetIndexOfName("NAME")
                ' compares "name" with each lowercased name and returns 2.
                GetIndexOfName = 0

                FieldName = FieldName.ToLower
                For i As Integer = 1 To _Collection.Count
                    If Me.Field(i).Name.ToLower.Equals(FieldName) Then
                        GetIndexOfName = i
                        Exit For
                    End If
                Next

            Catch ex As Exception
                ' Nothing converts to 0 for an Integer result, so a Nothing FieldName also gives
                ' 0.
                Return Nothing
            End Try

        End Function

        ''' <summary>
        ''' Liefert das Datenfeld beruhend auf der gelieferten Bezeichnung
        ''' </summary>
        ''' <param name="Name">Eindeutige Bezeichnung des Datenfeldes</param>
        ''' <value>Datenfeld von NULL beruhend auf der gelieferten Bezeichnung</value>
        ''' <returns>Das gefundene Datenfeld bzw. NULL</returns>
        Default Public ReadOnly Property Field(ByVal Name As String) As KsDataField
            Get
                Try

                    ' Default property, so row("Name") works; the lowercased key makes lookup
                    ' ignore case, and the exception Collection.Item raises for an unknown key
                    ' becomes Nothing.
                    Return DirectCast(_Collection.Item(Name.ToLower), KsDataField)

                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Liefert das Datenfeld beruhend auf dem gelieferten Index
        ''' </summary>
        ''' <param name="Index">Samt-Index des Datenfeldes</param>
        ''' <value>Datenfeld von NULL beruhend auf dem gelieferten Index</value>
        ''' <returns>Das gefundene Datenfeld bzw. NULL</returns>
        Default Public ReadOnly Property Field(ByVal Index As Integer) As KsDataField
            Get
                Try

                    ' Position counts from 1 in insertion order, and out-of-range indices give
                    ' Nothing. A numeric argument picks this overload, so row(1) means the first
                    ' field, not a field named "1".
                    Return DirectCast(_Collection.Item(Index), KsDataField)

                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Definiert den Samt-Index der Daten-Zeile
        ''' </summary>
        ''' <value>Samt-Index der Daten-Zeile</value>
        ''' <returns>Der gespeicherte Index</returns>
        Public Property RowNumber() As Integer
            Get
                Return _RowNr
            End Get
            Set(ByVal Value As Integer)
                _RowNr = Value
            End Set
        End Property

        ''' <summary>
        ''' Definiert den Schlüssel zur Zeile
        ''' </summary>
        ''' <value>Satz-Schlüssel</value>
        ''' <returns>Der gespeicherte Schlüssel</returns>
        Public Property RowKey() As String
            Get
                Return _RowKey
            End Get
            Set(ByVal Value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim, so the stored
                ' key is never Nothing; "  A7 " is stored as "A7".
                _RowKey = (String.Empty + Value).Trim
            End Set
        End Property

        Public Property FieldValueBoolean(Name As String) As Boolean
            Get
                ' Reading a missing name first adds it with the Boolean value False, so a read can
                ' grow the row, and later output includes that field. With an empty name the field
                ' is refused, Field returns Nothing, and the Get call raises a
                ' NullReferenceException.
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetBoolean
            End Get
            Set(ByVal value As Boolean)
                ' A write either adds a field holding the given value or replaces Value of the
                ' existing one; the existing field is found regardless of case and keeps its
                ' original name spelling.
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueByte(Name As String) As Byte
            Get
                ' As in FieldValueBoolean, a missing field is created holding Boolean False, and
                ' GetByte is asked for the value from that field.
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetByte
            End Get
            Set(ByVal value As Byte)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueByteArray(Name As String) As Byte()
            Get
                ' A missing field is created holding Boolean False here as well, and GetBytes is
                ' called on it.
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetBytes
            End Get
            Set(ByVal value As Byte())
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueByteSigned(Name As String) As SByte
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetSByte
            End Get
            Set(ByVal value As SByte)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueInt16(Name As String) As Int16
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetInt16
            End Get
            Set(ByVal value As Int16)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueUInt16(Name As String) As UInt16
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                ' Same pattern: a missing name is added with Boolean False before GetUInt16 reads
                ' it.
                Return Me.Field(Name).GetUInt16
            End Get
            Set(ByVal value As UInt16)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueInt32(Name As String) As Int32
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetInt32
            End Get
            Set(ByVal value As Int32)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueUInt32(Name As String) As UInt32
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetUInt32
            End Get
            Set(ByVal value As UInt32)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueInt64(Name As String) As Int64
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetInt64
            End Get
            Set(ByVal value As Int64)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueUInt64(Name As String) As UInt64
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetUInt64
            End Get
            Set(ByVal value As UInt64)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueSingle(Name As String) As Single
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetSingle
            End Get
            Set(ByVal value As Single)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueDouble(Name As String) As Double
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetDouble
            End Get
            Set(ByVal value As Double)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueDecimal(Name As String) As Decimal
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetDecimal
            End Get
            Set(ByVal value As Decimal)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueDateTime(Name As String) As DateTime
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                ' Same pattern: a missing name is added with Boolean False before GetDateTime
                ' reads it.
                Return Me.Field(Name).GetDateTime
            End Get
            Set(ByVal value As DateTime)
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueString(Name As String) As String
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetString
            End Get
            Set(ByVal value As String)
                ' On a new name a Nothing value is passed to AddField as is; on an existing name
                ' it replaces Value.
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Property FieldValueObject(Name As String) As Object
            Get
                If Not Me.ContainsField(Name) Then Me.AddField(Name, False)
                Return Me.Field(Name).GetObject
            End Get
            Set(ByVal value As Object)
                ' Any object is handed to AddField or Value unchanged, leaving type handling to
                ' KsDataField.
                If Not Me.ContainsField(Name) Then
                    Me.AddField(Name, value)
                Else
                    Me.Field(Name).Value = value
                End If
            End Set
        End Property


        Public Function ToDataLine() As String
            ' The parameterless form writes Base64 and adds marker lines only when a row number or
            ' key is present. Text from it is read back by New(Line) or FromDataLine(Line, True),
            ' since FromDataLine(Line) expects plain text.
            Return ToDataLine(False, True, False)
        End Function

        Public Function ToDataLine(ByVal UseExtended As Boolean) As String
            Return ToDataLine(UseExtended, True, False)
        End Function

        Public Function ToDataLine(ByVal UseExtended As Boolean, IsBase64 As Boolean) As String
            Return ToDataLine(UseExtended, IsBase64, False)
        End Function

        Public Function ToDataLine(ByVal UseExtended As Boolean, IsBase64 As Boolean, ByRef HasError As Boolean) As String

            Try


                Dim ReturnVal As New Text.StringBuilder

                If Not UseExtended Then
                    ' Markers are forced whenever the row carries a number or key, since only
                    ' marker lines carry those values back through FromDataLine. Example: RowNr 5,
                    ' no key, fields A and B gives $BOR$, $NOR:5, A's line, B's line and $EOR$;
                    ' RowNr 0 and no key gives only the two field lines.
                    UseExtended = (_RowNr <> 0) Or (Not String.IsNullOrEmpty(_RowKey))
                End If

                If UseExtended Then

                    ReturnVal.AppendLine(cRowStart)
                    If _RowNr <> 0 Then
                        ReturnVal.AppendLine(cRowNbr & _RowNr.ToString)
                    End If
                    If Not String.IsNullOrEmpty(_RowKey) Then
                        ReturnVal.AppendLine(cRowKey & Me.RowKey)
                    End If

                End If

                ' Fields are written in Collection order, one line each; the first field whose
                ' ToDataLine reports an error stops the loop, and the whole result becomes an
                ' empty string.
                For Each Field As KsDataField In _Collection
                    ReturnVal.AppendLine(Field.ToDataLine(HasError))
                    If HasError Then Exit For
                Next

                If UseExtended Then
                    ReturnVal.AppendLine(cRowEnd)
                End If

                ' Callers of the shorter overloads cannot see HasError, so an empty string is
                ' their only sign of failure.
                If Not HasError Then
                    If IsBase64 Then
                        ' The text is encoded as UTF-8, which gives the same bytes as ASCII for
                        ' characters up to 127. FromDataLine also decodes with UTF-8.
                        Return System.Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(ReturnVal.ToString))
                    Else
                        Return ReturnVal.ToString
                    End If
                Else
                    Return String.Empty
                End If


            Catch ex As Exception
                ' Exceptions are reported through HasError as well as through the empty result.
                HasError = True
                Return String.Empty
            End Try

        End Function

        Public Function FromDataLine(ByVal Line As String) As Boolean
            ' Without the flag the input is taken as plain text, unlike the default of ToDataLine.
            Return FromDataLine(Line, False, False)
        End Function

        Public Function FromDataLine(ByVal Line As String, ByVal IsBase64 As Boolean) As Boolean
            Return FromDataLine(Line, IsBase64, False)
        End Function

        Public Function FromDataLine(ByVal DataLine As String, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As Boolean

            Try


                Dim SourceReader As StringReader = Nothing
                If IsBase64 Then
                    ' Base64 input is decoded as UTF-8, reversing ToDataLine; malformed Base64
                    ' makes Convert.FromBase64String throw a FormatException, which the Catch
                    ' turns into False.
                    SourceReader = New StringReader(Text.Encoding.UTF8.GetString(Convert.FromBase64String(DataLine)))
                Else
                    SourceReader = New StringReader(DataLine)
                End If

                Dim TextLine As String = Nothing
                Dim ThisField As KsDataField = Nothing

                ' The row is emptied before parsing, so a failed parse leaves only the fields read
                ' up to the failure; the key survives ClearRow and changes only if a key line
                ' appears.
                ClearRow()
                Do

                    TextLine = SourceReader.ReadLine

                    ' Blank lines are skipped; the marker tests run before the field case, so any
                    ' line starting with a marker text is handled as that marker.
                    If Not String.IsNullOrEmpty(TextLine) Then
                        Select Case True
                            Case TextLine.StartsWith(cRowStart)
                                ' NOP
                            Case TextLine.StartsWith(cRowNbr)
                                ' Int32.Parse throws on a non-numeric number, which ends parsing
                                ' through the Catch with False.
                                _RowNr = Int32.Parse(TextLine.Substring(cRowNbr.Length))
                            Case TextLine.StartsWith(cRowKey)
                                ' The key is taken verbatim after the marker, without the trimming
                                ' the RowKey setter applies.
                                _RowKey = TextLine.Substring(cRowKey.Length)
                            Case TextLine.StartsWith(cRowEnd)
                                ' Setting TextLine to Nothing ends the loop, so lines after the
                                ' end marker are ignored.
                                TextLine = Nothing
                            Case Else
                                ThisField = New KsDataField
                                ' Every other line is one field; if its parse reports an error,
                                ' the loop ends with HasError set, while a parsed field whose name
                                ' is already present is dropped silently because AddField's result
                                ' is ignored.
                                ThisField.FromDataLine(TextLine, HasError)
                                If Not HasError Then
                                    AddField(ThisField)
                                End If
                        End Select
                    End If

                Loop Until (TextLine Is Nothing Or HasError)

                ' True when no field line reported an error; a missing end marker is accepted,
                ' since end of input also stops the loop.
                Return Not HasError

            Catch ex As Exception
                ' Exceptions return False without changing HasError.
                Return False
            End Try

        End Function

        ''' <summary>
        ''' The marker texts are exposed read-only so code outside the class can recognize the line
        ''' format.
        ''' </summary>
        Public Shared ReadOnly Property TokkenRowStart As String
            Get
                Return cRowStart
            End Get
        End Property

        Public Shared ReadOnly Property TokkenRowEnd As String
            Get
                Return cRowEnd
            End Get
        End Property

        Public Shared ReadOnly Property TokkenRowNumber As String
            Get
                Return cRowNbr
            End Get
        End Property

        Public Shared ReadOnly Property TokkenRowKey As String
            Get
                Return cRowKey
            End Get
        End Property

#End Region

#Region "JsonMethods"

        ''' <summary>
        ''' The base implementation reports that no special object exists, setting IsOk to False and
        ''' returning Nothing; derived classes can override it.
        ''' </summary>
        Protected Overridable Function ToSpecialObj(ByRef IsOk As Boolean) As Object
            IsOk = False
            Return Nothing
        End Function

        ''' <summary>
        ''' The base implementation returns False without looking at DtaObj; derived classes can
        ''' override it.
        ''' </summary>
        Protected Overridable Function FromSpecialObj(DtaObj As Object) As Boolean
            Return False
        End Function

#End Region

    End Class

End Namespace
