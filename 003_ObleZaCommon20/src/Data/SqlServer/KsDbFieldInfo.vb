' Describes one column of a result schema and moves it between a schema-table DataRow and a
' line-based text block. FromDataTable fills the fields from a row. ToFile writes a <FieldInfo>
' block of "Token:value" lines, with numbers in invariant culture and flags as 1 or 0. FromFile
' reads such a block back, or stops at a </SchemaInfo> line and reports the end of the enclosing
' list through EndOfInfo. All three methods return False instead of letting an exception escape,
' and hand the details back through ByRef Excpt and, in the two readers, Msg. Numeric fields start
' at -1 and string fields start empty.
Imports System.Globalization

Namespace Data.SqlServer

    Public Class KsDbFieldInfo
        ''' <summary>
        ''' The start and end markers must match a whole line in FromFile, while the field tokens
        ''' below are matched only as line prefixes.
        ''' </summary>
        Private Const cTknFldInfoStart As String = "<FieldInfo>"
        Private Const cTknFldInfoEnde As String = "</FieldInfo>"
        Private Const cTknSchemaStart As String = "<SchemaInfo>"
        Private Const cTknSchemaEnde As String = "</SchemaInfo>"
        Private Const cFldTknName As String = "Name:"
        Private Const cFldTknOrdinal As String = "Ordinal:"
        Private Const cFldTknSize As String = "Size:"
        Private Const cFldTknPrecision As String = "Precision:"
        Private Const cFldTknScale As String = "Scale:"
        Private Const cFldTknDataType As String = "DataType:"
        Private Const cFldTknDbTypeName As String = "DbTypeName:"
        Private Const cFldTknDbType As String = "DbType:"
        Private Const cFldTknNullable As String = "Nullable:"
        Private Const cFldTknAutoInc As String = "AutoInc:"

        ''' <summary>
        ''' Invariant culture makes numbers round-trip the same way whatever the machine locale is.
        ''' </summary>
        Private _CI As CultureInfo = CultureInfo.InvariantCulture
        Private _Name As String = String.Empty
        ''' <summary>
        ''' -1 marks an ordinal, size, precision or scale that is unknown or does not apply.
        ''' </summary>
        Private _Ordinal As Integer = -1
        Private _Size As Integer = -1
        Private _Precision As Short = -1
        Private _Scale As Short = -1
        Private _DataType As String = String.Empty
        Private _DbTypeName As String = String.Empty
        Private _DbType As String = String.Empty
        Private _Nullable As Boolean = False
        Private _AutoIncr As Boolean = False

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = (String.Empty & value).Trim
            End Set
        End Property
        Public Property Ordinal() As Integer
            Get
                Return _Ordinal
            End Get
            Set(ByVal value As Integer)
                _Ordinal = value
            End Set
        End Property
        Public Property Size() As Integer
            Get
                Return _Size
            End Get
            Set(ByVal value As Integer)
                _Size = value
            End Set
        End Property
        Public Property Presision() As Short
            Get
                Return _Precision
            End Get
            Set(ByVal value As Short)
                ' Every negative value collapses to -1: -5 is stored as -1, and 0 stays 0.
                If (value < 0) Then value = -1S
                _Precision = value
            End Set
        End Property
        Public Property Scale() As Short
            Get
                Return _Scale
            End Get
            Set(ByVal value As Short)
                If (value < 0) Then value = -1S
                _Scale = value
            End Set
        End Property
        Public Property DataType() As String
            Get
                Return _DataType
            End Get
            Set(ByVal value As String)
                _DataType = (String.Empty & value).Trim
            End Set
        End Property
        Public Property DbTypeName() As String
            Get
                Return _DbTypeName
            End Get
            Set(ByVal value As String)
                _DbTypeName = (String.Empty & value).Trim
            End Set
        End Property
        Public Property DbType() As String
            Get
                Return _DbType
            End Get
            Set(ByVal value As String)
                _DbType = (String.Empty & value).Trim
            End Set
        End Property
        Public Property IsNullable() As Boolean
            Get
                Return _Nullable
            End Get
            Set(ByVal value As Boolean)
                _Nullable = value
            End Set
        End Property
        Public Property IsAutoIncr() As Boolean
            Get
                Return _AutoIncr
            End Get
            Set(ByVal value As Boolean)
                _AutoIncr = value
            End Set
        End Property

        Public Function ToFile(ByRef SW As System.IO.StreamWriter, ByRef Excpt As System.Exception) As Boolean
            Try
                ' Sets the return value up front, so reaching End Function after the writes yields
                ' True.
                ToFile = True
                ' A missing writer is reported through Excpt and a False result, not by throwing.
                If (SW Is Nothing) Then
                    Excpt = New ApplicationException("Kein gültiger Dateizugriff!")
                    Return False
                End If
                ' Writes a start marker, ten field lines and an end marker. String fields are
                ' written exactly as stored.
                SW.WriteLine(cTknFldInfoStart)
                SW.WriteLine(cFldTknName & _Name)
                SW.WriteLine(cFldTknOrdinal & _Ordinal.ToString(_CI))
                SW.WriteLine(cFldTknSize & _Size.ToString(_CI))
                SW.WriteLine(cFldTknPrecision & _Precision.ToString(_CI))
                SW.WriteLine(cFldTknScale & _Scale.ToString(_CI))
                SW.WriteLine(cFldTknDataType & _DataType)
                SW.WriteLine(cFldTknDbTypeName & _DbTypeName)
                SW.WriteLine(cFldTknDbType & _DbType)
                If (_Nullable) Then
                    ' Matches cFldTknNullable & "1". FromFile treats only an exact "1" after the
                    ' token as true.
                    SW.WriteLine("Nullable:1")
                Else
                    SW.WriteLine("Nullable:0")
                End If
                If (_AutoIncr) Then
                    SW.WriteLine("AutoInc:1")
                Else
                    SW.WriteLine("AutoInc:0")
                End If
                SW.WriteLine(cTknFldInfoEnde)
            Catch ex As System.Exception
                Excpt = ex
                Return False
            End Try
        End Function

        Public Function FromFile(ByRef SR As System.IO.StreamReader, _
                                 ByRef EndOfInfo As Boolean, _
                                 ByRef Msg As String, ByRef Excpt As System.Exception) As Boolean
            Try
                FromFile = True
                If (SR Is Nothing) Then
                    Return False
                End If
                ' v is the last line read. It is Nothing only when the stream is exhausted, and
                ' that is what ends the loop.
                Dim v As String = Nothing
                Dim vEndF As Boolean = False
                Dim vStartF As Boolean = False
                Dim p As Long = SR.BaseStream.Position
                Do
                    p = SR.BaseStream.Position
                    v = SR.ReadLine()
                    ' Blank lines are skipped. At end of stream v is Nothing, so Continue Do jumps
                    ' to the Loop Until test, which then exits.
                    If (String.IsNullOrEmpty(v)) Then Continue Do
                    Select Case True
                        Case v.Equals(cTknFldInfoStart)
                            ' The first start marker only sets vStartF. A second one before an end
                            ' marker fails.
                            If vStartF = False Then vStartF = True : Continue Do
                            Msg = "Unerwarteter Kennzeichner: """ & v & """"
                            SR.BaseStream.Position = p
                            Return False
                        Case v.Equals(cTknFldInfoEnde)
                            ' An end marker counts only after a start marker and stops reading
                            ' right after it.
                            If vStartF = True Then vEndF = True : Exit Do
                            Msg = "Unerwarteter Kennzeichner (Ende): """ & v & """, kein vorheriger Beginn"
                            SR.BaseStream.Position = p
                            Return False

                        ' Every field token ends in ':', so none is a prefix of another. For
                        ' example, "DbTypeName:int" fails the "DbType:" test at its seventh
                        ' character, so the order of these cases does not matter.
                        Case v.StartsWith(cFldTknAutoInc)
                            ' Only the exact text "1" gives True; "0", "true" or " 1" all give
                            ' False.
                            _AutoIncr = v.Substring(cFldTknAutoInc.Length).Equals("1")
                        Case v.StartsWith(cFldTknDataType)
                            _DataType = v.Substring(cFldTknDataType.Length).Trim
                        Case v.StartsWith(cFldTknDbType)
                            _DbType = v.Substring(cFldTknDbType.Length).Trim
                        Case v.StartsWith(cFldTknDbTypeName)
                            _DbTypeName = v.Substring(cFldTknDbTypeName.Length).Trim
                        Case v.StartsWith(cFldTknName)
                            ' Fields are assigned directly, bypassing the setters. Strings are
                            ' trimmed here by hand, and negative precision or scale values are
                            ' kept as read.
                            _Name = v.Substring(cFldTknName.Length).Trim
                        Case v.StartsWith(cFldTknNullable)
                            _Nullable = v.Substring(cFldTknNullable.Length).Equals("1")
                        Case v.StartsWith(cFldTknOrdinal)
                            ' Parse throws on text that is not a number. The Catch below turns
                            ' that into a False result with Msg and Excpt filled.
                            _Ordinal = Int32.Parse(v.Substring(cFldTknOrdinal.Length), _CI)
                        Case v.StartsWith(cFldTknPrecision)
                            _Precision = Int16.Parse(v.Substring(cFldTknPrecision.Length), _CI)
                        Case v.StartsWith(cFldTknScale)
                            _Scale = Int16.Parse(v.Substring(cFldTknScale.Length), _CI)
                        Case v.StartsWith(cFldTknSize)
                            _Size = Int32.Parse(v.Substring(cFldTknSize.Length), _CI)

                        ' A line starting with </SchemaInfo> returns True with EndOfInfo set, even
                        ' if no <FieldInfo> block was started.
                        Case v.StartsWith(cTknSchemaEnde)
                            EndOfInfo = True
                            Return True
                        ' Any other non-blank line fails, including a field line that comes before
                        ' the start marker.
                        Case Else
                            Msg = "Unerwarteter Kennzeichner: """ & v & """"
                            Return False
                    End Select
                Loop Until v Is Nothing

                ' Reached after an end marker or at end of stream. It is True only when both a
                ' start and an end marker were seen, so a truncated block gives False.
                Return (vEndF And vStartF)
            Catch ex As System.Exception
                Excpt = ex
                Msg = "FEHLER: " & ex.ToString
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Maps a row of a schema table, using the column names found in tables such as
        ''' DbDataReader.GetSchemaTable returns.
        ''' </summary>
        Public Function FromDataTable(Columns As DataColumnCollection, Row As DataRow, ByRef Msg As String, ByRef Excpt As System.Exception) As Boolean

            Try
                ' Preset to True, so a row that has none of the known columns still succeeds and
                ' leaves the fields at their defaults.
                FromDataTable = True
                Dim j As Integer
                ' Columns(j) is taken to describe Row item j. Names are compared in lower case on
                ' both sides, so matching ignores case, and unknown columns are skipped.
                For j = 0 To Row.ItemArray.Count - 1
                    Dim s As String = Columns(j).ColumnName.ToLower
                    Select Case True
                        Case s = "ColumnName".ToLower
                            If (Row.IsNull(j)) Then
                                Msg = "FEHLER: DbNULL darf nicht beim Spaltennamen vorkommen!"
                                Return False
                            End If
                            ' Assigned through the property setters, so strings are trimmed and
                            ' negative precision or scale values are turned into -1.
                            Name = Row.Field(Of String)(j)
                        Case s = "ColumnOrdinal".ToLower
                            If (Row.IsNull(j)) Then
                                Msg = "FEHLER: DbNULL darf nicht bei der Spaltenfolge vorkommen!"
                                Return False
                            End If
                            Ordinal = Row.Field(Of Integer)(j)
                        Case s = "ColumnSize".ToLower
                            If (Row.IsNull(j)) Then
                                Msg = "FEHLER: DbNULL darf nicht bei der Spaltengröße vorkommen!"
                                Return False
                            End If
                            Size = Row.Field(Of Integer)(j)
                        Case s = "NumericPrecision".ToLower
                            If (Row.IsNull(j)) Then
                                ' A null precision or scale means it does not apply, and is stored
                                ' as -1.
                                Presision = -1
                            Else
                                Presision = Row.Field(Of Short)(j)
                            End If
                        Case s = "NumericScale".ToLower
                            If (Row.IsNull(j)) Then
                                Scale = -1
                            Else
                                Scale = Row.Field(Of Short)(j)
                            End If
                        Case s = "DataType".ToLower
                            If (Row.IsNull(j)) Then
                                Msg = "FEHLER: DbNULL darf nicht beim nativen Datentyp vorkommen!"
                                Return False
                            End If
                            ' Keeps only Type.Name without its namespace, so System.Int32 becomes
                            ' "Int32".
                            DataType = Row.Field(Of Type)(j).Name
                        Case s = "DataTypeName".ToLower
                            If (Row.IsNull(j)) Then
                                Msg = "FEHLER: DbNULL darf nicht bei der Datentypbezeichnung vorkommen!"
                                Return False
                            End If
                            DbTypeName = Row.Field(Of String)(j)
                        Case s = "ProviderSpecificDataType".ToLower
                            If (Row.IsNull(j)) Then
                                Msg = "FEHLER: DbNULL darf nicht bei der Datenbank-Typbezeichnung vorkommen!"
                                Return False
                            End If
                            DbType = Row.Field(Of Type)(j).Name
                        Case s = "AllowDBNull".ToLower
                            If (Row.IsNull(j)) Then
                                ' A null AllowDBNull or IsAutoIncrement value is treated as False.
                                IsNullable = False
                            Else
                                IsNullable = Row.Field(Of Boolean)(j)
                            End If
                        Case s = "IsAutoIncrement".ToLower
                            If (Row.IsNull(j)) Then
                                IsAutoIncr = False
                            Else
                                IsAutoIncr = Row.Field(Of Boolean)(j)
                            End If
                    End Select
                Next
            Catch ex As System.Exception
                ' This also catches InvalidCastException from Row.Field when a column holds a
                ' different type, for example an Int32 read as Short.
                Excpt = ex
                Msg = "FEHLER: " & ex.ToString
                Return False
            End Try
        End Function

    End Class
End Namespace
