' Reads and writes the header of a table backup file: a block of key:value table-info lines, then
' a schema block that describes each column. FromReader fills the column list from a live data
' reader's schema table. The FromTableFile overloads check the opening marker, load the info lines
' into the properties, skip ahead to the schema marker, and let each KsDbFieldInfo read its own
' entry. ToTableFile writes the same layout back, so the marker and key constants must match what
' the parser expects. Parsing stops once the schema entries end, which leaves any data rows for
' the caller.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO

Namespace Data.SqlServer

   ''' <summary>
   ''' A new instance holds -1 for its ordinals and row count, meaning "not set". It starts with
   ''' UTF-8/BASE64 coding defaults and has no columns until FromReader or FromTableFile runs.
   ''' </summary>
   Public Class KsDbTableFileInfo


      ' ##########################################################################################################

      ' - "<TableInfo>" Info-Zeile 1           ## Wird erfasst
      ' - string "Backup-Programm:
      ' - Date-string "Backup-Beginn:
      ' - string "Datenquelle:
      ' - string "Datenbank:
      ' - string "Tabelle:
      ' - string "Tabellentypus:
      ' - int "Reihenfolge:
      ' - int "DB-Tabellennr:
      ' - string "Zeichenkodierung:" 
      ' - string "Datumsformat:
      ' - string "Byte-Felder:
      ' - int "Datenzeilen:
      ' - int "Autoinkrement:" 
      ' - "</TableInfo>" Info-Zeile n         ## Wird erfasst
      ' - "<SchemaInfo>" Schema-Info 1         ## Wird erfasst
      ' - (Schema-Info n)                      ## Wird bei Aufruf von "FromTableFile(ByRef"
      '                                        ##     angegebenem Stream neu erfasst
      ' - "</SchemaInfo>" Schema-Info n        ## Wird erfasst
      ' - "<DataRow>" Datenzeile 1             ## Wird erfasst
      ' - (Datenzeile 1)                       ## Wird nicht automatisch neu erfasst
      ' - "</DataRow>" Datenzeile 1            ## Wird erfasst
      ' - "<DataRow>" Datenzeile 2
      ' - (Datenzeile 2)
      ' - "</DataRow>" Datenzeile 2
      ' - (Datenzeile n)
      ' - "</DataRow>" Datenzeile n
      '
      ' ##########################################################################################################

#Region "- - -   C o n s t a n t s   - - -"

      ' *************************************************************
      ' Datamarker for table-info
      Private Const cTknInfoStart As String = "<TableInfo>"
      ''' <summary>
      ''' Loop exits and the first-line check use Equals, while the Select Case tests use
      ''' StartsWith. A marker must therefore stand alone on its line, with no leading or trailing
      ''' text, to end a section.
      ''' </summary>
      Private Const cTknInfoEnde As String = "</TableInfo>"
      ' Datamarker for scheme-info
      Private Const cTknSchemaStart As String = "<SchemaInfo>"
      Private Const cTknSchemaEnde As String = "</SchemaInfo>"
      ' Datamarker for data
      Private Const cTknDataRowStart As String = "<DataRow>"
      Private Const cTknDataRowEnd As String = "</DataRow>"

      ''' <summary>
      ''' The same format writes the Backup-Beginn stamp and parses it back with ParseExact under
      ''' the invariant culture. It carries six fractional-second digits, so the text must match
      ''' exactly or parsing throws.
      ''' </summary>
      Public Const cDateTimeFormat As String = "dd/MM/yyyy HH:mm:ss.ffffff"

      ''' <summary>
      ''' Each key is a line prefix that includes its colon, and the value is the rest of the line.
      ''' No key is a prefix of another key, so the order of the Select Case branches in
      ''' FromTableFile does not change which branch matches.
      ''' </summary>
      Private Const cBckTknProg As String = "Backup-Programm:"
      Private Const cBckTknStart As String = "Backup-Beginn:"
      Private Const cBckTknSource As String = "Datenquelle:"
      Private Const cBckTknDataBase As String = "Datenbank:"
      Private Const cBckTknTable As String = "Tabelle:"
      Private Const cBckTknTblTyp As String = "Tabellentypus:"
      Private Const cBckTknTableOrd As String = "Reihenfolge:"
      Private Const cBckTknCharCode As String = "Zeichenkodierung:"
      Private Const cBckTknDateFmt As String = "Datumsformat:"
      Private Const cBckTknBinCoding As String = "Byte-Felder:"
      Private Const cBckTknAutoIncr As String = "Autoinkrement:"
      Private Const cBckTknDbTblOrd As String = "DB-Tabellennr:"
      Private Const cBckTknRowCount As String = "Datenzeilen:"

#End Region

#Region "- - -   M e m b e r s   - - -"

      ''' <summary>
      ''' The invariant culture makes numbers and the time stamp read back the same way regardless
      ''' of the machine's regional settings.
      ''' </summary>
      Private _CI As CultureInfo = CultureInfo.InvariantCulture

      Private _BckProg As String = String.Empty
      Private _BckStart As DateTime
      Private _BckSource As String = String.Empty
      Private _BckDataBase As String = String.Empty
      Private _BckTable As String = String.Empty
      Private _BckTblTyp As String = String.Empty
      ''' <summary>
      ''' A value of -1 means unknown. The TableOrdinal setter turns any negative input into -1.
      ''' </summary>
      Private _BckTableOrdinal As Integer = -1
      ''' <summary>
      ''' These defaults are written as-is by ToTableFile unless a parsed file or a caller replaces
      ''' them.
      ''' </summary>
      Private _BckCharCode As String = "UTF-8;BASE64"
      Private _BckDateFmt As String = cDateTimeFormat
      Private _BckBinCoding As String = "BASE64"
      Private _BckAutoInctr As Boolean = False
      ''' <summary>
      ''' The RowCount setter clamps negatives to -1, and ToTableFile writes this value as the
      ''' Datenzeilen line.
      ''' </summary>
      Private _BckRowCount As Long = -1

      Private _DbTableOrdinal As Integer = -1
      Private _TableFile As FileInfo = Nothing

      ' Filled by 'FromReader' and 'FromTableFile'
      Private _Fields As New List(Of KsDbFieldInfo)
      Private _DataRows As Long = -1

#End Region

#Region "- - -   F i e l d - C o m p a r e r   - - -"

      ''' <summary>
      ''' Orders column descriptions by their Ordinal so the list position follows the column order
      ''' of a data row.
      ''' </summary>
      Private Class FieldComparer
         Implements IComparer(Of KsDbFieldInfo)

         Public Function Compare(ByVal x As ObleZa.Common20.Data.SqlServer.KsDbFieldInfo, _
                                 ByVal y As ObleZa.Common20.Data.SqlServer.KsDbFieldInfo) As Integer _
                     Implements System.Collections.Generic.IComparer(Of ObleZa.Common20.Data.SqlServer.KsDbFieldInfo).Compare
            ' Select Case True runs the first Case whose expression is True. Two Nothing entries
            ' compare equal, and Nothing sorts before any field. Otherwise fields sort by
            ' ascending Ordinal: ordinals 3, 0, 1 end up as 0, 1, 3.
            Select Case True
               Case x Is Nothing And y Is Nothing : Return 0
               Case x Is Nothing And (Not y Is Nothing) : Return -1
               Case (Not x Is Nothing) And y Is Nothing : Return 1
               Case Else : Return x.Ordinal.CompareTo(y.Ordinal)
            End Select
         End Function

      End Class

#End Region

#Region "- - -   C o n s t r u c t o r s   - - -"

      Public Sub New()

      End Sub

#End Region

#Region "- - -   P r o p e r t i e s   - - -"

      Public Property DataRows() As Long
         Get
            Return _DataRows
         End Get
         Set(ByVal value As Long)
            _DataRows = value
         End Set
      End Property

      Public Property BackupProgram() As String
         Get
            Return _BckProg
         End Get
         Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' the field never holds Nothing. The other trimming setters use the same pattern.
            _BckProg = (String.Empty & value).Trim
         End Set
      End Property

      Public Property BackupStart() As DateTime
         Get
            Return _BckStart
         End Get
         Set(ByVal value As DateTime)
            _BckStart = value
         End Set
      End Property

      Public Property BackupSource() As String
         Get
            Return _BckSource
         End Get
         Set(ByVal value As String)
            _BckSource = (String.Empty & value).Trim
         End Set
      End Property

      Public Property DataBase() As String
         Get
            Return _BckDataBase
         End Get
         Set(ByVal value As String)
            _BckDataBase = (String.Empty & value).Trim
         End Set
      End Property

      Public Property TableName() As String
         Get
            Return _BckTable
         End Get
         Set(ByVal value As String)
            _BckTable = (String.Empty & value).Trim
         End Set
      End Property

      Public Property TableType() As String
         Get
            Return _BckTblTyp
         End Get
         Set(ByVal value As String)
            _BckTblTyp = (String.Empty & value).Trim
         End Set
      End Property

      Public Property TableOrdinal() As Integer
         Get
            Return _BckTableOrdinal
         End Get
         Set(ByVal value As Integer)
            ' Any negative input collapses to -1, so -7 is stored as -1.
            If value < 0 Then value = -1
            _BckTableOrdinal = value
         End Set
      End Property

      Public Property DbTableOrdinal() As Integer
         Get
            Return _DbTableOrdinal
         End Get
         Set(ByVal value As Integer)
            _DbTableOrdinal = value
         End Set
      End Property

      Public Property CharCoding() As String
         Get
            Return _BckCharCode
         End Get
         Set(ByVal value As String)
            ' Unlike the other string setters, this stores the value untrimmed and may keep
            ' Nothing.
            _BckCharCode = value
         End Set
      End Property

      Public Property DateFormat() As String
         Get
            Return _BckDateFmt
         End Get
         Set(ByVal value As String)
            _BckDateFmt = (String.Empty & value).Trim
         End Set
      End Property

      Public Property BinaryCoding() As String
         Get
            Return _BckBinCoding
         End Get
         Set(ByVal value As String)
            _BckBinCoding = (String.Empty & value).Trim
         End Set
      End Property

      Public Property TableHasAutoIncr() As Boolean
         Get
            Return _BckAutoInctr
         End Get
         Set(ByVal value As Boolean)
            _BckAutoInctr = value
         End Set
      End Property

      Public Property RowCount() As Long
         Get
            Return _BckRowCount
         End Get
         Set(ByVal value As Long)
            ' Any negative input is stored as -1, the same "unknown" marker as the default.
            If value < 0 Then value = -1
            _BckRowCount = value
         End Set
      End Property

      Public Property TableFile() As FileInfo
         Get
            Return _TableFile
         End Get
         Set(ByVal value As FileInfo)
            _TableFile = value
         End Set
      End Property

      Public ReadOnly Property FieldCount() As Integer
         Get
            Return _Fields.Count
         End Get
      End Property

      ''' <summary>
      ''' The default indexer returns Nothing for an index outside 0 to FieldCount-1 instead of
      ''' throwing.
      ''' </summary>
      Default Public ReadOnly Property GetField(Index As Integer) As KsDbFieldInfo
         Get
            Try

               ' Prüfen, ob Index-Wert gültig
               If Index > -1 And Index < _Fields.Count Then
                  GetField = _Fields(Index)
               Else
                  GetField = Nothing
               End If

            Catch ex As Exception
               GetField = Nothing
            End Try
         End Get

      End Property

      ''' <summary>
      ''' Returns the internal list itself, so changes made by other code in the assembly alter this
      ''' object's columns directly.
      ''' </summary>
      Friend ReadOnly Property Fields() As List(Of KsDbFieldInfo)
         Get
            Return _Fields
         End Get
      End Property

#End Region

#Region "- - -   M e t h o d e n   - - -"

      ''' <summary>
      ''' Joins database and table with a dot: database Sales and table Orders give "Sales.Orders".
      ''' Empty parts leave a bare dot.
      ''' </summary>
      Public Function GetLogInfoName() As String

         Return _BckDataBase & "." & _BckTable

      End Function

      ''' <summary>
      ''' Looks up a column by its Ordinal value rather than its list position. It returns Nothing
      ''' when no column matches.
      ''' </summary>
      Public Function GetFieldByOrdinal(ByVal Ordinal As Integer) As KsDbFieldInfo

         Dim N As Integer

         Try
            ' The first check assumes the sorted list is dense, so position equals ordinal. If
            ' Ordinal is outside the list bounds, the indexer throws, and the Catch returns
            ' Nothing without running the full scan.
            GetFieldByOrdinal = Nothing

            ' 1st try: field with same index exists
            If _Fields(Ordinal).Ordinal = Ordinal Then
               GetFieldByOrdinal = _Fields(Ordinal)
               Exit Function
            End If

            ' Check all fields
            For N = 0 To _Fields.Count - 1

               ' Check ordinal value  (equals data-row index)
               If _Fields(N).Ordinal = Ordinal Then
                  GetFieldByOrdinal = _Fields(N)
                  Exit Function
               End If

            Next


         Catch ex As Exception
            GetFieldByOrdinal = Nothing
         End Try

      End Function

      ''' <summary>
      ''' Rebuilds the column list from the reader's schema table. Each schema row becomes one
      ''' KsDbFieldInfo, and the list is then sorted by Ordinal. On an error from the reader, Msg
      ''' receives the text and the method returns False.
      ''' </summary>
      Public Function FromReader(ByRef Reader As DbDataReader,
                                 ByRef Msg As String,
                                 ByRef Excpt As Exception) As Boolean

         Dim SchemaTbl As DataTable = Nothing
         Dim SchemaRow As DataRow
         Dim DbField As KsDbFieldInfo

         Try
            FromReader = True

            ' Schemtable aus Reader auslesen
            SchemaTbl = Reader.GetSchemaTable

            ' Table initialisieren
            _Fields.Clear()

            ' Schemarow auslesen und Feld-Objekte erzeugen
            DbField = Nothing
            ' Each row is converted by FromDataTable. After the loop, FieldComparer sorts the list
            ' so later lookups by position can match ordinals.
            For Each SchemaRow In SchemaTbl.Rows

               ' Neues Feldobjekt anlegen
               DbField = New KsDbFieldInfo

               ' Feld mit Werten aus Reader füllen
               If DbField.FromDataTable(SchemaTbl.Columns, SchemaRow, Msg, Excpt) Then
                  _Fields.Add(DbField)
               Else
                  ' Stops at the first row that fails to convert. Fields added so far stay in the
                  ' list unsorted, and Msg and Excpt carry what FromDataTable reported.
                  Return False
               End If
            Next

            ' Feldliste sortieren
            _Fields.Sort(New FieldComparer)

         Catch ex As Exception
            Msg = "FEHLER: " & ex.Message
            FromReader = False
         End Try
      End Function

      ''' <summary>
      ''' Parses the file held in the TableFile property. If that property is Nothing, the FileInfo
      ''' overload reports the missing file object.
      ''' </summary>
      Public Function FromTableFile(ByRef Excpt As Exception) As Boolean

         FromTableFile = FromTableFile(_TableFile, Excpt)

      End Function

      ''' <summary>
      ''' Validates the file, opens it as text, delegates the parsing to the StreamReader overload,
      ''' and always closes the reader afterwards.
      ''' </summary>
      Public Function FromTableFile(ByVal TableFile As FileInfo,
                                    ByRef Excpt As Exception) As Boolean

         Dim SR As StreamReader = Nothing

         Try
            FromTableFile = True

            ' Check "TableFile"
            If TableFile Is Nothing Then
               Excpt = New ApplicationException("Kein gültiges Dateiobjekt übergeben!")
               Return False
            End If

            ' Check if file exists
            TableFile.Refresh()
            ' The Refresh just before this check re-reads the file system, so Exists reflects the
            ' disk now and not when the FileInfo was created.
            If Not TableFile.Exists Then
               Excpt = New ApplicationException("Die angegebene Tabellendatei """ & TableFile.FullName & """ existiert nicht")
               Return False
            End If

            ' Set property
            Me.TableFile = TableFile

            ' Get table description from file
            SR = TableFile.OpenText
            ' The TableFile property is already stored at this point, so it keeps the path even
            ' when parsing fails.
            FromTableFile = FromTableFile(SR, Excpt)

         Catch ex As Exception
            Excpt = ex
            FromTableFile = False
         Finally
            ' Close and Dispose each have their own Try so that a failure in one cannot skip the
            ' other or replace the result already set.
            If Not SR Is Nothing Then
               Try
                  SR.Close()
               Catch ex As Exception
               End Try
               Try
                  SR.Dispose()
               Catch ex As Exception
               End Try
            End If
         End Try
      End Function

      ''' <summary>
      ''' Parses from the current stream position. The first line must be exactly &lt;TableInfo&gt;.
      ''' Info lines are then read up to &lt;/TableInfo&gt;, anything is skipped up to
      ''' &lt;SchemaInfo&gt;, and the column list is refilled from the schema entries.
      ''' </summary>
      Public Function FromTableFile(ByRef SR As StreamReader,
                                    ByRef Excpt As Exception) As Boolean

         Dim SchemaEnd As Boolean
         Dim SchemaStart As Boolean
         Dim Line As String
         Dim Field As KsDbFieldInfo

         Try
            FromTableFile = True

            ' Lesen der ersten Zeile: Line = "<TableInfo>" => Klasse aufgerufen
            Line = Nothing
            ' If the stream ends early, ReadLine returns Nothing. The following Equals or
            ' StartsWith call then throws, and the Catch returns False with that exception in
            ' Excpt.
            Line = SR.ReadLine

            ' Prüfen, ob erste Zeile = Beginn Tabellen-Kurzinfo
            If Not Line.Equals(cTknInfoStart) Then
               Excpt = New ApplicationException("Kein gültiger Anfang für eine Tabellendatei!")
               Return False
            End If

            ' Parse Table-Info except "<SchemaInfo>"
            Do

               ' Lesen der nächsten Zeile
               Line = SR.ReadLine

               ' Lines that match no key or marker, such as blank lines, are ignored here. Values
               ' pass through the property setters, so strings are trimmed and negative ordinals
               ' or counts become -1.
               Select Case True

                  ' Only the exact text "1" means True. "Autoinkrement:0" or "Autoinkrement:true"
                  ' both give False.
                  Case Line.StartsWith(cBckTknAutoIncr) : Me.TableHasAutoIncr = (Line.Substring(cBckTknAutoIncr.Length).Equals("1"))

                  Case Line.StartsWith(cBckTknBinCoding) : Me.BinaryCoding = Line.Substring(cBckTknBinCoding.Length)

                  Case Line.StartsWith(cBckTknCharCode) : Me.CharCoding = Line.Substring(cBckTknCharCode.Length)

                  Case Line.StartsWith(cBckTknDataBase) : Me.DataBase = Line.Substring(cBckTknDataBase.Length)

                  Case Line.StartsWith(cBckTknDateFmt) : Me.DateFormat = Line.Substring(cBckTknDateFmt.Length)

                  Case Line.StartsWith(cBckTknProg) : Me.BackupProgram = Line.Substring(cBckTknProg.Length)

                  Case Line.StartsWith(cBckTknSource) : Me.BackupSource = Line.Substring(cBckTknSource.Length)

                  ' The stamp is parsed with the fixed cDateTimeFormat, not with the DateFormat
                  ' value read from the file. Any other layout throws FormatException, which the
                  ' Catch reports.
                  Case Line.StartsWith(cBckTknStart) : Me.BackupStart = DateTime.ParseExact(Line.Substring(cBckTknStart.Length), cDateTimeFormat, _CI)

                  Case Line.StartsWith(cBckTknTable) : Me.TableName = Line.Substring(cBckTknTable.Length)

                  Case Line.StartsWith(cBckTknTblTyp) : Me.TableType = Line.Substring(cBckTknTblTyp.Length)

                  ' Integer.Parse throws on an empty or non-numeric value, which ends the parse
                  ' through the Catch.
                  Case Line.StartsWith(cBckTknTableOrd) : Me.TableOrdinal = Integer.Parse(Line.Substring(cBckTknTableOrd.Length), _CI)

                  Case Line.StartsWith(cBckTknDbTblOrd) : Me.DbTableOrdinal = Integer.Parse(Line.Substring(cBckTknDbTblOrd.Length), _CI)

                  Case Line.StartsWith(cBckTknRowCount) : Me.RowCount = Long.Parse(Line.Substring(cBckTknRowCount.Length), _CI)

                  ' A data-row, schema or second table-info marker inside the info block means the
                  ' file structure is broken, so parsing stops with a named error.
                  Case Line.StartsWith(cTknDataRowEnd)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""</DataRow>""")
                     Return False

                  Case Line.StartsWith(cTknDataRowStart)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""<DataRow>""")
                     Return False

                  ' No action is needed here, because the Loop Until test that follows ends the
                  ' info block on this exact line.
                  Case Line.StartsWith(cTknInfoEnde)
                     ' Formal Endemarkierung: Info über 'do...while'-bedingung erledigt

                  Case Line.StartsWith(cTknInfoStart)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""<TableInfo>""")
                     Return False

                  Case Line.StartsWith(cTknSchemaEnde)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""</SchemaInfo>""")
                     Return False

                  Case Line.StartsWith(cTknSchemaStart)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""<SchemaInfo>""")
                     Return False

               End Select

               ' do...while-bedingung
            Loop Until Line.Equals(cTknInfoEnde)

            ' Lesen bis "<SchemaInfo>" gefunden wurde und Leerzeilen überwunden sind
            SchemaStart = False
            ' Skips any lines, blank ones included, between </TableInfo> and <SchemaInfo>. Markers
            ' that belong elsewhere abort the parse.
            Do

               ' Lesen der nächsten Zeile
               Line = SR.ReadLine

               Select Case True
                  Case Line.StartsWith(cTknDataRowEnd)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""</DataRow>""")
                     Return False

                  Case Line.StartsWith(cTknDataRowStart)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""<DataRow>""")
                     Return False

                  Case Line.StartsWith(cTknInfoEnde)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""</TableInfo>""")
                     Return False

                  Case Line.StartsWith(cTknInfoStart)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""<TableInfo>""")
                     Return False

                  Case Line.StartsWith(cTknSchemaEnde)
                     Excpt = New ApplicationException("Unerwarteter Kennzeichner: ""</SchemaInfo>""")
                     Return False

                  Case Line.StartsWith(cTknSchemaStart)
                     SchemaStart = True

               End Select
               ' do...while-bedingung
            Loop Until Line.Equals(cTknSchemaStart)

            ' Prüfen, ob Lesekopf auf Beginn der Schema-Informationen positioniert ist
            If Not SchemaStart Then
               Excpt = New ApplicationException("Kein Beginn der Schema-Informationen gefunden!")
               Return False
            End If

            ' Parsen der Schema-Informationen
            _Fields.Clear()
            Field = Nothing
            ' Each pass lets a new KsDbFieldInfo read one schema entry from the stream. An entry
            ' is kept only when FromFile succeeds and SchemaEnd is still False. The loop ends once
            ' SchemaEnd is True or FromFile fails.
            Do
               Field = New KsDbFieldInfo
               If Field.FromFile(SR, SchemaEnd, "", Excpt) And _
                  Not SchemaEnd Then
                  _Fields.Add(Field)
               Else : Exit Do
               End If
            Loop Until SchemaEnd

            ' Prüfen, ob Lesekopf auf Endekennung (</SchemaInfo>) positioniert ist
            If Not SchemaEnd Then
               ' When FromFile fails before reaching the end marker, its exception in Excpt is
               ' replaced by this missing-end error.
               Excpt = New ApplicationException("Kein gültiges Ende des Informations-Schemas gefunden!")
               Return False
            End If
            FromTableFile = True

         Catch ex As Exception
            Excpt = ex
            FromTableFile = False
         End Try
      End Function

      ''' <summary>
      ''' Writes the info block and the schema block in the order FromTableFile reads them, then
      ''' flushes the writer. The Backup-Beginn line is stamped with the current UTC time rather
      ''' than BackupStart. The auto-increment flag is recomputed from the columns before writing.
      ''' </summary>
      Public Function ToTableFile(ByRef SW As StreamWriter,
                                  ByRef Msg As String,
                                  ByRef Excpt As Exception) As Boolean

         Dim Field As KsDbFieldInfo

         Try
            ToTableFile = True
            ' The flag is reset and then set if any column reports IsAutoIncr, so a value read
            ' from an earlier file is not carried over.
            TableHasAutoIncr = False

            ' fill table-info-properties by call method
            For Each Field In _Fields
               If Field.IsAutoIncr Then TableHasAutoIncr = True
            Next

            ' - "<TableInfo>" Info-Zeile 1           ## Wird erfasst
            SW.WriteLine(cTknInfoStart)
            ' - string "Backup-Programm:
            If String.IsNullOrEmpty(Me.BackupProgram) Then
               ' An empty program name is written as a fixed placeholder text, so the line never
               ' has an empty value.
               SW.WriteLine(cBckTknProg & "Keine Angabe")
            Else
               SW.WriteLine(cBckTknProg & Me.BackupProgram)
            End If
            ' - Date-string "Backup-Beginn:
            SW.WriteLine(cBckTknStart & DateTime.UtcNow.ToString(cDateTimeFormat, _CI))
            ' - string "Datenquelle:
            SW.WriteLine(cBckTknSource & Me.BackupSource)
            ' - string "Datenbank:
            SW.WriteLine(cBckTknDataBase & Me.DataBase)
            ' - string "Tabelle:
            SW.WriteLine(cBckTknTable & Me.TableName)
            ' - string "Tabellentypus:
            SW.WriteLine(cBckTknTblTyp & Me.TableType)
            ' - int "Reihenfolge:
            SW.WriteLine(cBckTknTableOrd & Me.TableOrdinal.ToString(_CI))
            ' - int "DB-Tabellennr:
            SW.WriteLine(cBckTknDbTblOrd & Me.DbTableOrdinal.ToString(_CI))
            ' - string "Zeichenkodierung:
            SW.WriteLine(cBckTknCharCode & Me.CharCoding)
            ' - string "Datumsformat:
            SW.WriteLine(cBckTknDateFmt & Me.DateFormat)
            ' - string "Byte-Felder:
            SW.WriteLine(cBckTknBinCoding & Me.BinaryCoding)
            ' - int "Datenzeilen:
            SW.WriteLine(cBckTknRowCount & Me.RowCount.ToString(_CI))
            ' - int "Autoinkrement:"
            If Me.TableHasAutoIncr Then SW.WriteLine("Autoinkrement:1") Else SW.WriteLine("Autoinkrement:0")
            ' - "</TableInfo>" Info-Zeile n         ## Wird erfasst
            SW.WriteLine(cTknInfoEnde)

            ' Write scheme-info
            SW.WriteLine(cTknSchemaStart)
            For Each Field In _Fields
               ' A column that fails to serialize ends the method before </SchemaInfo> is written.
               ' Lines already written stay in the stream.
               If Not Field.ToFile(SW, Excpt) Then Return False
            Next
            SW.WriteLine(cTknSchemaEnde)
            ' Flushing pushes the buffered header to the underlying stream before the caller
            ' writes data rows after it.
            SW.Flush()

         Catch ex As Exception
            Excpt = ex
            ' Both Msg and Excpt receive the failure, so callers can use either one.
            Msg = "FEHLER: " & ex.Message
            ToTableFile = False
         End Try
      End Function

#End Region

   End Class

End Namespace
