Imports System.Data.Common

Namespace Data.SqlServer
    ''' <summary>
    ''' Basisklasse für die Datensicherung von Datenbanken für SQL-Server
    ''' </summary>
    ''' <remarks>
    ''' Die Datensicherung erfolgt mit ADO.NET und Textdateien im UTF-8 Format.
    ''' </remarks>
    Public Class KsDbBackupTextFormat
        Implements Data.SqlServer.IKsDbBackup
        ''' <summary>
        ''' Name of the per-folder hash list. TableBackup appends one line per data file to it, in
        ''' the form "name : hash|rowcount", through AddFileHash. pvtTableRestore looks for it next
        ''' to the data file it restores, and CheckFileHash parses it. Database backups do not use
        ''' this file; they keep their hashes in the database info object instead.
        ''' </summary>
        Private Const cHashFileName As String = "tblHashcodes.TXT"
        ''' <summary>
        ''' Header block markers. Of the header markers, the restore loops in this class match only
        ''' the schema end marker, and they compare it literally. A header line must therefore equal
        ''' that text exactly, with no surrounding spaces, or the header skip runs to the end of the
        ''' file and reports a format error.
        ''' </summary>
        Private Const cTknInfoStart As String = "<TableInfo>"  'Kennzeichnung Start des Tabelleninfoblocks
        Private Const cTknInfoEnde As String = "</TableInfo>"  'Kennzeichnung Ende des Tabelleninfoblocks
        Private Const cTknSchemaStart As String = "<SchemaInfo>" 'Kennzeichnung Start des Schemainnfoblocks
        Private Const cTknSchemaEnde As String = "</SchemaInfo>" 'Kennzeichnung Ende des Schemainnfoblocks
        Private Const cTknFldInfoStart As String = "<FieldInfo>" 'Kennzeichnung Start des Feldinfoblocks
        Private Const cTknFldInfoEnde As String = "</FieldInfo>" 'Kennzeichnung Ende des Feldinfoblocks
        ''' <summary>
        ''' Every row is written between these two lines. On restore, lines before the start marker
        ''' are ignored. Lines inside a block become parameters. The end marker triggers the INSERT
        ''' for the collected parameters.
        ''' </summary>
        Private Const cTknDataRowStart As String = "<DataRow>"
        Private Const cTknDataRowEnd As String = "</DataRow>"
        ''' <summary>
        ''' Custom format for Date values in DataToString, applied with the invariant culture. Day
        ''' comes before month, and six fractional digits are kept, so a time with seven fractional
        ''' digits loses the last one. The restore side receives TableInfo.DateFormat rather than
        ''' this constant, so both must agree for dates to round-trip.
        ''' </summary>
        Private Const cFmtTime As String = "dd/MM/yyyy HH:mm:ss.ffffff"
        ''' <summary>
        ''' Program identification stored as BackupProgram in table headers and in the database
        ''' info. It carries the four-part application version of the running executable.
        ''' </summary>
        Private cProgID As String = "OBLEZA Db-Backup, Version 2.0.0, Programmversion " & _
            My.Application.Info.Version.ToString(4)
        ''' <summary>
        ''' Invariant culture for numeric and date text, so files written on machines with different
        ''' regional settings use the same decimal point and no digit grouping. For example, 1.5 is
        ''' always written as "1.5", never "1,5".
        ''' </summary>
        Private _CI As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        ''' <summary>
        ''' Used only by DataToString to turn String values into bytes before Base64 encoding.
        ''' Because of that encoding, text containing line breaks or colons cannot break the
        ''' line-based row format.
        ''' </summary>
        Private _Enc As New System.Text.UTF8Encoding
        Private _LogFile As System.IO.FileInfo
        ''' <summary>
        ''' Progress events are off by default. While this stays False, DbBackupProgress is never
        ''' raised, and event-driven aborts through the argument's Abort flag cannot happen.
        ''' </summary>
        Private _FireEvents As Boolean = False
        ''' <summary>
        ''' Pending log entries. AddLogEntry enqueues under SyncLock on this queue, and WriteLogs
        ''' dequeues them into LogFile. An entry that contains line breaks stays one queue item, so
        ''' its lines are written together.
        ''' </summary>
        Private _LogData As New Queue(Of String)
        ''' <summary>
        ''' Flush threshold for the log queue. As soon as an enqueue brings the count to 500 or
        ''' more, AddLogEntry calls WriteLogs.
        ''' </summary>
        Private _LogEntries As Integer = 500
        ''' <summary>
        ''' Last exception caught by a backup or restore step. The public methods set it back to
        ''' Nothing at their start. TableRestore also passes it ByRef to FromTableFile to receive
        ''' header read errors.
        ''' </summary>
        Private _LastExcept As Exception = Nothing
        ''' <summary>
        ''' Database-specific handler, set through DbSpecialHandler. It supplies commands and every
        ''' SQL-specific step used by the backup and restore methods.
        ''' </summary>
        Private _DbHandler As Data.SqlServer.IKsDbBackupSysInterface
        ''' <summary>
        ''' Both delegates point at the AddLogEntry overloads, one for text and one for exceptions.
        ''' They are handed to the handler and to every KsDbDataBaseFileInfo created here, so their
        ''' messages land in the same queue and log file.
        ''' </summary>
        Private _DlgtLog1 As Data.SqlServer.KsDbAddToLogDelegate1 = Nothing
        Private _DlgtLog2 As Data.SqlServer.KsDbAddToLogDelegate2 = Nothing
        ''' <summary>Arbeitsinfo-Objekt</summary>
        Private _InfoClass As New Data.SqlServer.KsDbBackupInfos
        ''' <summary>Anzahl der zusammengefassten Schreibvorgänge</summary>
        Private _TransActItems As Integer = 100
        ''' <summary>Anzahl der Schreibvorgänge nach denen das Event ausgelöst wird</summary>
        Private _EventInterv As Integer = 500
        ''' <summary>Liste von Tabellentypen, welche bei der Sicherung behandelt werden sollen</summary>
        Private _TableTypeList As String = String.Empty
        ''' <summary>Ereignis zum Informieren über den Arbeitsfortschritt</summary>
        Public Event DbBackupProgress As KsDbBackupProgressEventHandler Implements IKsDbBackup.DbBackupProgress

        ''' <summary>Erstellt ein neues Objekt</summary>
        Public Sub New()
            ' The delegates are created once, in the constructor. DbSpecialHandler and the info
            ' objects can then receive the same instances without building new ones each time.
            _DlgtLog1 = New KsDbAddToLogDelegate1(AddressOf AddLogEntry)
            _DlgtLog2 = New KsDbAddToLogDelegate2(AddressOf AddLogEntry)
        End Sub

        ''' <summary>Setzt das datenbankspezifische Behandlungsobjekt</summary>
        ''' <value>Das Objekt</value>
        ''' <remarks>Die Eigenschaft ist Write-Only</remarks>
        Public WriteOnly Property DbSpecialHandler() As IKsDbBackupSysInterface Implements IKsDbBackup.DbSpecialHandler
            Set(ByVal value As IKsDbBackupSysInterface)
                ' Storing Nothing is allowed. TableBackup, DatabaseBackup, DatabaseRestore and the
                ' private restore methods then stop at their handler check and log a message
                ' instead of running.
                _DbHandler = value
                If _DbHandler IsNot Nothing Then
                    ' The handler receives both log delegates as soon as it is assigned, so
                    ' anything it logs during later calls appears in this object's log.
                    _DbHandler.LogDelegate1 = _DlgtLog1
                    _DbHandler.LogDelegate2 = _DlgtLog2
                End If
            End Set
        End Property

        ''' <summary>Sollen Ereignisse ausgelöst werden oder nicht?</summary>
        ''' <value><c>true</c> um Ereignisse zu feuern, sonst <c>false</c></value>
        ''' <returns>Den aktuellen Wert der Eigenschaft</returns>
        Public Property FireEvents() As Boolean Implements IKsDbBackup.FireEvents
            Get
                Return _FireEvents
            End Get
            Set(ByVal value As Boolean)
                ' When True, events are raised at table start, every EventInterval rows, once per
                ' 1 MiB block while hashing, and at the end of database operations. A handler can
                ' stop the work by setting Abort on the event arguments.
                _FireEvents = value
            End Set
        End Property

        ''' <summary>Anzahl der zusammengefassten Schreibvorgänge</summary>
        ''' <value>Der gewünschte Wert als Integer</value>
        ''' <returns>Die Anzahl der Schreibvorgänge</returns>
        ''' <remarks>Gültige Werte sind Zahlen die größer oder gleich Null sind</remarks>
        Public Property TransActionCounter() As Integer Implements IKsDbBackup.TransActionCounter
            Get
                Return _TransActItems
            End Get
            Set(ByVal value As Integer)
                ' Negative values are stored as 0. During DatabaseRestore and the raw fallback of
                ' TableRestore, 0 means no explicit transaction is opened and each INSERT stands
                ' alone. With 100, the restore loops commit after rows 100, 200 and so on.
                If value < 0 Then value = 0
                _TransActItems = value
            End Set
        End Property

        ''' <summary>Anzahl der Schreibvorgänge nach denen das Event ausgelöst wird</summary>
        ''' <value>Der gewünschte Wert als Integer</value>
        ''' <returns>Die Anzahl der Schreibvorgänge für ein Event</returns>
        ''' <remarks>Gültige Werte sind Zahlen die größer oder gleich Null sind</remarks>
        Public Property EventInterval() As Integer Implements IKsDbBackup.EventInterval
            Get
                Return _EventInterv
            End Get
            Set(ByVal value As Integer)
                ' Negative values are stored as 0. In the restore loops, 0 turns off the per-row
                ' progress events, because they test EventCnt > 0. TableBackup skips its per-row
                ' events when this is 0.
                If value < 0 Then value = 0
                _EventInterv = value
            End Set
        End Property

        ''' <summary>Protokolldatei</summary>
        ''' <value>Dateiinfo-Objekt der Protokoll-Datei</value>
        ''' <returns>Dateiinfo-Objekt der Protokoll-Datei</returns>
        Public Property LogFile() As System.IO.FileInfo Implements IKsDbBackup.LogFile
            Get
                Return _LogFile
            End Get
            Set(ByVal value As System.IO.FileInfo)
                ' The log file may be Nothing. In that case WriteLogs returns without writing or
                ' dequeuing, and entries remain in memory.
                _LogFile = value
            End Set
        End Property

        ''' <summary>Liste der zu verwendenden Tabellentypen</summary>
        ''' <value>Die zu verwendenden Tabellentypen, getrennt durch Semikolon</value>
        ''' <returns>Die Liste der Tabellentypen</returns>
        Public Property TableTypeList() As String Implements IKsDbBackup.TableTypeList
            Get
                Return _TableTypeList
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so the stored list is never Nothing. An empty list makes pvtSetTablesToUse keep
                ' every table.
                _TableTypeList = (String.Empty & value).Trim
            End Set
        End Property

        ''' <summary>Weitere Informationen zum Fortschritt der Datensicherung</summary>
        ''' <value>Das Objekt mit den Arbeitsinformationen</value>
        ''' <returns>Das Objekt mit den Arbeitsinformationen</returns>
        Public ReadOnly Property WorkInfos() As KsDbBackupInfos Implements IKsDbBackup.WorkInfos
            Get
                ' The same object is returned for the whole lifetime of this instance. Callers can
                ' read its progress values or set Abort on it; the loops check Abort between their
                ' steps.
                Return _InfoClass
            End Get
        End Property

        ''' <summary>Aktuellen Log-Inhalt in die Datei schreiben</summary>
        Public Sub FlushLog() Implements IKsDbBackup.FlushLog
            ' Entries below the 500-entry threshold stay in memory, so calling this at the end of
            ' a run is needed to get the final messages into LogFile.
            WriteLogs()
        End Sub

        ''' <summary>Sichert eine Tabelle im Textformat</summary>
        ''' <param name="CNN">Gültige Datenbankverbindung (Zieldatenbank)</param>
        ''' <param name="TableName">Name der Ziel-/Quelltabelle</param>
        ''' <param name="TableOrdinal">Laufende Nummer dieser Tabelle</param>
        ''' <param name="TargetFile">Gewünschte Datei für die Sicherung</param>
        ''' <returns><c>true</c> wenn ohne Probleme gesichert werden konnte, sonst <c>false</c></returns>
        Public Function TableBackup(ByRef CNN As DbConnection, _
                                    ByVal TableName As String, _
                                    ByVal TableOrdinal As Integer, _
                                    ByVal TargetFile As System.IO.FileInfo) As Boolean Implements IKsDbBackup.TableBackup
            ' Backs up one table into a new file: first the header block, then one "<DataRow>"
            ' block per row with one "index:value" line per column. On success it appends
            ' "filename : hash|rowcount" to tblHashcodes.TXT in the target folder. On any failure
            ' or abort after the file is created, it is deleted in Finally and no hash line is written.
            Dim xReturn As Boolean
            ' The writer, reader and command are declared outside the Try so that Finally can
            ' close them on every exit path, including early failures.
            Dim xWriter As System.IO.StreamWriter = Nothing
            Dim xErrOccured As Boolean = False
            Dim xReader As DbDataReader = Nothing
            Dim xCmd As DbCommand = Nothing
            Try
                ' Abort is cleared before any other step, so an abort left over from a previous
                ' operation does not stop this one immediately.
                _InfoClass.Abort = False
                xReturn = True
                _LastExcept = Nothing
                ' Any negative ordinal is normalized to -1 before it goes into the header. For
                ' example, -7 is stored as -1.
                If TableOrdinal < 0 Then TableOrdinal = -1
                ' Prefixing String.Empty lets a Nothing table name pass into Trim without an
                ' exception. Names that are empty or only spaces are rejected.
                If String.IsNullOrEmpty((String.Empty & TableName).Trim) Then
                    AddLogEntry("Kein Tabellenname angegeben!")
                    xReturn = False
                    Exit Try
                End If
                If CNN Is Nothing Then
                    AddLogEntry("Keine Datenbankverbindung angegeben!")
                    xReturn = False
                    Exit Try
                End If
                If _DbHandler Is Nothing Then
                    AddLogEntry("Es ist kein Datenbank-Behandlungsobjekt vorhanden!")
                    xReturn = False
                    Exit Try
                End If
                ' The handler creates the command. It is used first for row counting and then for
                ' the SELECT, and it is disposed in Finally.
                xCmd = _DbHandler.GetCommand
                If xCmd Is Nothing Then
                    AddLogEntry("Es konnte kein Kommando-Objekt erzeugt werden!")
                    xReturn = False
                    Exit Try
                End If
                ' This start event is raised before the target file is checked, so listeners see
                ' the table name even when the backup then stops because the file exists.
                If _FireEvents Then
                    RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs(KsDbBackupActionTypes.TableAction, _
                                                                                    "Sichere Tabelle """ & TableName & """..."))
                End If
                AddLogEntry("Starte Sicherung der Tabelle """ & TableName & """")
                ' Refresh updates the cached state of the FileInfo, so Exists reflects the disk at
                ' this moment and not the moment the object was created.
                TargetFile.Refresh()
                If TargetFile.Exists Then
                    AddLogEntry("ABBRUCH: Die Zieldatei """ & TargetFile.FullName & """ für die Tabelle """ & TableName & _
                                """ existiert bereits")
                    ' This Return leaves with xReturn still True, so the cleanup in Finally does
                    ' not delete the file that already existed. The method still returns False.
                    Return False
                Else
                    ' A missing target folder is created, including missing parent folders, before
                    ' the file is opened.
                    If Not TargetFile.Directory.Exists Then
                        AddLogEntry("Erstelle Zielverzeichnis """ & TargetFile.Directory.FullName & """")
                        TargetFile.Directory.Create()
                    End If
                    ' AppendText creates the new file. From this point on, every failure or abort
                    ' path relies on Finally to close the writer and delete this partial file.
                    xWriter = TargetFile.AppendText
                End If
                ' Abort is checked between the expensive steps: after the file is opened, after
                ' counting rows, and after starting the reader. This lets a request set through
                ' WorkInfos end the backup early.
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle")
                    xReturn = False
                    Exit Try
                End If
                Dim xException As Exception = Nothing
                ' Header metadata comes from the live connection and the arguments. BackupStart is
                ' recorded in UTC.
                Dim xTabInfo As New KsDbTableFileInfo : With xTabInfo
                    .BackupProgram = cProgID
                    .BackupStart = Date.UtcNow
                    .BackupSource = CNN.DataSource
                    .DataBase = CNN.Database
                    .TableName = TableName
                    .TableOrdinal = TableOrdinal
                End With
                ' The row count stays -1 if the handler does not set it. That -1 then goes into
                ' the header, the progress maximum and the hash list line.
                Dim xRowcount As Long = -1
                With xCmd
                    .CommandType = CommandType.Text
                    .Connection = CNN
                    If Not _DbHandler Is Nothing Then
                        ' Counting runs on the same command before the SELECT, so the count is
                        ' taken before the reader is open.
                        _DbHandler.BackupRowCounter(xCmd, TableName, xRowcount)
                        xTabInfo.RowCount = xRowcount
                    End If
                End With
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle")
                    xReturn = False
                    Exit Try
                End If
                With xCmd
                    .CommandType = CommandType.Text
                    .Connection = CNN
                    ' SELECT * returns the columns in table order. The numeric prefix on each
                    ' written value is that ordinal, and restore relies on the same order.
                    .CommandText = "SELECT * FROM " & TableName
                    xReader = .ExecuteReader
                End With
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle")
                    xReturn = False
                    Exit Try
                End If
                Dim xStr As String = String.Empty
                ' FromReader derives the column descriptions from the open reader. On failure,
                ' xStr holds a message and xException the cause, and both are logged.
                If Not xTabInfo.FromReader(xReader, xStr, xException) Then
                    AddLogEntry(xStr)
                    AddLogEntry(xException)
                    xReturn = False
                    Exit Try
                End If
                xStr = String.Empty
                ' The header is written before any row, so the schema end marker comes ahead of
                ' the first row start marker. The restore loops depend on that order.
                If xTabInfo.ToTableFile(xWriter, xStr, xException) = False Then
                    AddLogEntry(xStr)
                    AddLogEntry(xException)
                    xReturn = False
                    Exit Try
                End If
                Dim tmpFldVal As String = String.Empty
                Dim lngStep As Long = 1
                ' Progress starts at step 1 with the counted rows as maximum.
                _InfoClass.SetInfos(lngStep, xRowcount, "Sichere Tabelle """ & TableName & """")
                With xReader
                    ' Read is called before Abort is tested on each pass, because VB's And
                    ' evaluates both operands. The loop ends when the reader is exhausted or Abort
                    ' has been set.
                    Do While .Read And Not _InfoClass.Abort
                        'Feldreihenfolge muss der aktuellen Reihnfolge der Felder in der Tabelle übereinstimmen!
                        xWriter.WriteLine(cTknDataRowStart)
                        Dim x As Integer
                        ' Each column produces one line, in the form "ordinal:text", inside the
                        ' row block.
                        For x = 0 To .FieldCount - 1
                            ' Columns whose provider type name ends in ".byte[]" are read in
                            ' chunks with GetBytes instead of GetValue, then Base64-encoded
                            ' through the Byte() branch of DataToString.
                            If .GetDataTypeName(x).ToLower.EndsWith(".byte[]") Then
                                ' Binärdaten in Größeren Blöcken einlesen und in Dateien schreiben !
                                Dim tmpStream As New System.IO.MemoryStream
                                Dim tmpBytesRead As Long = 0
                                Dim tmpOffset As Integer = 0
                                Dim tmpBuffSize As Integer = 4096 ' in Größeren Blöcken einlesen
                                Dim tmpBuffer(tmpBuffSize - 1) As Byte
                                ' GetBytes copies at most 4096 bytes from the current offset, and
                                ' the loop ends when it copies 0. For example, a 10,000-byte value
                                ' is read as 4096, 4096 and 1808 bytes, then a final call returns
                                ' 0.
                                Do
                                    'Bytes in  die Datei einlesen bis alles eingelesen ist
                                    tmpBytesRead = .GetBytes(x, tmpOffset, tmpBuffer, 0, tmpBuffer.Length)
                                    If tmpBytesRead > 0 Then
                                        tmpOffset += CInt(tmpBytesRead)
                                        tmpStream.Write(tmpBuffer, 0, CInt(tmpBytesRead))
                                    End If
                                Loop While Not tmpBytesRead = 0
                                ' The collected bytes become one Base64 string. An 8-byte value,
                                ' for instance, gives a 12-character line body.
                                If DataToString(tmpStream.ToArray, tmpFldVal) Then
                                    ' The ordinal is formatted with the invariant culture. Column
                                    ' 3 holding "abc" therefore becomes the line "3:" followed by
                                    ' the Base64 text of "abc".
                                    tmpFldVal = x.ToString(_CI) & ":" & tmpFldVal
                                    xWriter.WriteLine(tmpFldVal)
                                Else
                                    AddLogEntry("ABBRUCH: Die Daten von Zeile " & lngStep.ToString("#,##0") & ", Feld " & _
                                                x.ToString & " (" & .GetName(x) & ") konnten nicht verarbeitet werden!")
                                    xReturn = False
                                    Exit Try
                                End If
                            Else
                                ' Non-binary values go through DataToString. Any type it does not
                                ' know makes it return False, which aborts the whole table backup.
                                If DataToString(.GetValue(x), tmpFldVal) Then
                                    tmpFldVal = x.ToString(_CI) & ":" & tmpFldVal
                                    xWriter.WriteLine(tmpFldVal)
                                Else
                                    AddLogEntry("ABBRUCH: Die Daten von Zeile " & lngStep.ToString("#,##0") & ", Feld " & _
                                                x.ToString & " (" & .GetName(x) & ") konnten nicht verarbeitet werden!")
                                    xReturn = False
                                    Exit Try
                                End If
                            End If
                            ' Abort is checked after every column, so even a very wide row can be
                            ' interrupted partway through.
                            If _InfoClass.Abort Then
                                AddLogEntry("ABBRUCH: Anforderung über Schnittstelle")
                                xReturn = False
                                Exit Try
                            End If
                        Next x
                        ' The end marker is written only after every column of the row succeeded.
                        ' Any earlier exit leaves an unfinished block, but Finally deletes that
                        ' file.
                        xWriter.WriteLine(cTknDataRowEnd)
                        ' lngStep is one ahead of the rows written: after n rows it holds n+1.
                        lngStep += 1
                        _InfoClass.ValueCurrent = lngStep
                        ' The event fires when lngStep is a multiple of EventInterval. With 500,
                        ' that happens when lngStep reaches 500, 1000 and so on, which is after
                        ' rows 499, 999 and so on.
                        If _FireEvents AndAlso _EventInterv > 0 AndAlso lngStep Mod _EventInterv = 0 Then
                            Dim xArgs As New KsDbBackupProgressEventArgs(KsDbBackupActionTypes.TableAction, _
                                                                          "Schreibe Tabellendaten " & lngStep.ToString("#,##0"), _
                                                                          lngStep, xRowcount)
                            RaiseEvent DbBackupProgress(Me, xArgs)
                            ' A listener can request a stop by setting Abort on the arguments. The
                            ' flag is copied into _InfoClass, and the partial file is removed in
                            ' Finally.
                            If xArgs.Abort Then
                                _InfoClass.Abort = True
                                AddLogEntry("ABBRUCH: Anforderung über Ereignis")
                                xReturn = False
                                Exit Try
                            End If
                        End If
                    Loop
                End With
                ' This point is reached after an abort set through WorkInfos during Read. The
                ' writer is still closed below, but xReturn ends up False and Finally deletes the
                ' file.
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Abbruch erfolgt auf Grund extener Anforderung")
                Else
                    AddLogEntry("ERFOLG: Tabellendaten in Datei geschrieben")
                End If

                ' The writer must be closed before hashing, because MakeFileHash opens the file
                ' with FileShare.None and would fail while this handle is open.
                xWriter.Flush()
                xWriter.Close()
                xWriter.Dispose()
                xWriter = Nothing
                If Not _InfoClass.Abort Then
                    Dim xHash As String = String.Empty
                    ' The hash line uses only the file name and the row count from the handler,
                    ' not the number of rows actually written. It goes into the hash list in the
                    ' same folder as the data file.
                    If MakeFileHash(TargetFile, xHash) Then
                        Dim xHashFile As New System.IO.FileInfo _
                            (TargetFile.Directory.FullName & System.IO.Path.DirectorySeparatorChar & cHashFileName)
                        ' When the hash cannot be stored, the data file is deleted in Finally. A
                        ' data file therefore remains only after a hash line for it was written.
                        If Not AddFileHash(xHashFile, TargetFile.Name, xHash, xRowcount) Then
                            AddLogEntry("ABBRUCH: Hashcode konnte nicht gespeichert werden")
                            xReturn = False
                            Exit Try
                        End If
                    Else
                        AddLogEntry("ABBRUCH: Hashcode konnte nicht erstellt werden")
                        xReturn = False
                        Exit Try
                    End If
                End If
                ' The result is True only when no abort was requested at any point.
                xReturn = Not _InfoClass.Abort
                Exit Try
            Catch xEx As Exception
                ' Any exception is kept for the caller, logged, and marked, so that Finally
                ' removes the partial file.
                _LastExcept = xEx
                AddLogEntry(xEx)
                xErrOccured = True
                xReturn = False
                AddLogEntry("ABBRUCH: Sicherung der Tabelle " & TableName & """ nicht erfolgreich!")
                Exit Try
            Finally
                ' The writer is closed first so the file is no longer locked when it may be
                ' deleted below. Each close step is wrapped on its own so one failure does not
                ' skip the others.
                If Not xWriter Is Nothing Then
                    Try : xWriter.Flush()
                    Catch : End Try
                    Try : xWriter.Close()
                    Catch : End Try
                    Try : xWriter.Dispose()
                    Catch : End Try
                End If
                ' The reader is closed before the command is disposed.
                If Not xReader Is Nothing Then xReader.Close()
                If Not xCmd Is Nothing Then xCmd.Dispose()
                ' On failure or abort the target file is deleted if it exists. On the "file
                ' already exists" path xReturn is still True, so that file is kept.
                If xErrOccured Or Not xReturn Then
                    TargetFile.Refresh()
                    If TargetFile.Exists Then
                        Try
                            AddLogEntry("Lösche Datei """ & TargetFile.FullName & """ nach Fehler!")
                            TargetFile.Delete()
                        Catch xInExc As Exception
                            AddLogEntry(xInExc)
                        End Try
                    End If
                End If
                ' Resetting to -1/-1 with empty text tells observers of WorkInfos that no table is
                ' in progress.
                _InfoClass.SetInfos(-1, -1, "")
            End Try
            Return xReturn
        End Function

        ''' <summary>Sichert alle Tabellen einer Datenbank in Textdateien</summary>
        ''' <param name="CNN">Gültige Datenbankverbindung (Quelldatenbank)</param>
        ''' <param name="Directory">Verzeichnis für die Sicherungsdateien</param>
        ''' <param name="DisableTrigger"><c>true</c> um die Trigger während der Sicherung auszuschalten</param>
        ''' <returns><c>true</c> wenn alle Daten erfolgreich gesichert wurden, <c>false</c> bei Fehlern</returns>
        Public Function DatabaseBackup(ByRef CNN As DbConnection, _
                                       ByVal Directory As System.IO.DirectoryInfo, _
                                       ByVal DisableTrigger As Boolean) As Boolean Implements IKsDbBackup.DatabaseBackup
            Dim xReturn As Boolean
            Try
                ' Success is the starting assumption. Every check below sets False and leaves
                ' through Exit Try, so Finally still sends the final event.
                xReturn = True
                _InfoClass.Abort = False
                _InfoClass.Action = "Starte Datenbanksicherung..."
                Dim xDatabaseName As String = String.Empty
                If CNN Is Nothing Then
                    AddLogEntry(New ApplicationException("Kein gültiges Verbindungsobjekt"))
                    xReturn = False
                    Exit Try
                Else
                    ' The database name is required, because it becomes the name of the backup
                    ' subfolder.
                    If String.IsNullOrEmpty(CNN.Database) Then
                        AddLogEntry(New ApplicationException("Datenbankverbindung ist auf keine Datenbank festgelegt!"))
                        xReturn = False
                        Exit Try
                    Else
                        xDatabaseName = CNN.Database
                    End If
                End If
                AddLogEntry("Starte Sicherung Datenbank """ & xDatabaseName & """")
                _InfoClass.Action = "Starte Sicherung Datenbank """ & xDatabaseName & """"
                ' Without a handler, neither the database info nor the table data can be read, so
                ' the method stops here.
                If _DbHandler Is Nothing Then
                    AddLogEntry(New ApplicationException("Keine gültige Datenbankbehandlung vorhanden"))
                    xReturn = False
                    Exit Try
                End If
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                    xReturn = False
                    Exit Try
                End If
                If Directory Is Nothing Then
                    AddLogEntry(New ApplicationException("Kein gültiges Ausgabeverzeichnis angegeben"))
                    xReturn = False
                    Exit Try
                Else
                    ' The database name is appended as a subfolder unless the path already ends
                    ' with it, compared case-insensitively. For a database named Sales,
                    ' "...\Backup" becomes "...\Backup\Sales", while "...\backup\sales" is left
                    ' unchanged.
                    If Not Directory.FullName.ToLower.EndsWith _
                        (System.IO.Path.DirectorySeparatorChar & xDatabaseName.ToLower) Then
                        Directory = New System.IO.DirectoryInfo _
                            (Directory.FullName & System.IO.Path.DirectorySeparatorChar & xDatabaseName)
                    End If
                End If
                ' Refresh is needed because the DirectoryInfo may be new or cached. Create then
                ' builds any missing folders in the path.
                Directory.Refresh()
                If Not Directory.Exists Then
                    AddLogEntry("Das Verzeichnis """ & Directory.FullName & """ existiert noch nicht")
                    Directory.Create()
                    AddLogEntry("Verzeichnis ERSTELLT (""" & Directory.FullName & """)")
                End If
                ' The info object receives the log delegates so that its own messages land in this
                ' log.
                Dim xDbInfo As New KsDbDataBaseFileInfo(_DlgtLog1, _DlgtLog2)
                _InfoClass.Action = "Erstelle DB-Informationen (Datenbank """ & xDatabaseName & """)"
                ' The handler fills the table list of the info object from the open connection.
                If Not _DbHandler.BackupGetDBaseInfo(CNN, xDatabaseName, xDbInfo) Then
                    AddLogEntry("Erstellen der DB-Informationen fehlgeschlagen (Datenbank: """ & xDatabaseName & """)")
                    xReturn = False
                    Exit Try
                End If
                xDbInfo.BackupProgram = cProgID
                ' Two separate checks: the first catches a database with no tables at all, the
                ' second catches the case where the TableTypeList filter removed every table.
                If xDbInfo.TblInfCount = 0 Then
                    AddLogEntry("ABBRUCH: KEINE TABELLEN GEFUNDEN (Datenbank: """ & xDatabaseName & """)")
                    xReturn = False
                    Exit Try
                Else
                    If Not pvtSetTablesToUse(xDbInfo) Then
                        AddLogEntry(New ApplicationException("Fehler beim setzen der zu bearbeitenden Tabellentypen!"))
                        xReturn = False
                        Exit Try
                    End If
                    If xDbInfo.TblInfCount = 0 Then
                        AddLogEntry("ABBRUCH: KEINE TABELLEN MEHR ZU BEARBEITEN (TYP-AUSSCHLUSS) (Datenbank: """ & _
                                    xDatabaseName & """)")
                        xReturn = False
                        Exit Try
                    End If
                End If
                ' The output folder is stored in the info object after filtering, before any table
                ' is written.
                xDbInfo.DbDirectory = Directory
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                    xReturn = False
                    Exit Try
                End If
                Dim xErrOccured As Boolean = False
                Dim xRawErrOccured As Boolean = False
                _InfoClass.Action = "Triggerbehandlung Datenbank """ & xDatabaseName & """"
                ' Triggers are disabled before the table loop. They are re-enabled after the loop,
                ' even when a table failed or an abort ended the loop, but not when an exception
                ' jumps to Catch.
                If DisableTrigger Then
                    If Not _DbHandler.TriggerHandler(CNN, False) Then
                        AddLogEntry("ABBRUCH: Trigger konnten nicht deaktiviert werden!")
                        xReturn = False
                        Exit Try
                    End If
                End If
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                    xReturn = False
                    Exit Try
                End If
                Dim xHash As String = String.Empty
                ' One handler command object is passed to every table backup in the loop.
                Dim xCmd As DbCommand = _DbHandler.GetCommand
                Dim x As Integer
                ' Tables are processed in the order of the info object, and the loop stops at the
                ' first failure, abort, or hash error.
                For x = 0 To xDbInfo.TblInfCount - 1
                    _InfoClass.Action = "Beginne Sicherung Tabelle """ & xDbInfo.Item(x).GetLogInfoName & """"
                    If _FireEvents Then
                        Dim xArgs As New KsDbBackupProgressEventArgs _
                            (KsDbBackupActionTypes.TableAction, "Sichere Tabelle """ & xDbInfo.Item(x).GetLogInfoName & """")
                        RaiseEvent DbBackupProgress(Me, xArgs)
                        If xArgs.Abort Then
                            _InfoClass.Abort = True
                            AddLogEntry("ABBRUCH: Anforderungen über Ereignis")
                            Exit For
                        End If
                    End If
                    ' The event interval is fixed at 100 rows here, independent of the
                    ' EventInterval property.
                    If Not pvtTableRawBackup(CNN, xCmd, xDbInfo.Item(x), 100) Then
                        AddLogEntry("ABBRUCH: Sichern der Tabelle """ & xDbInfo.Item(x).GetLogInfoName & """ fehlgeschlagen!")
                        xRawErrOccured = True
                        Exit For
                    End If
                    xCmd.Parameters.Clear()
                    ' Hashes for a database backup are stored in the info object, not in the hash
                    ' list file. DatabaseRestore later compares against these values.
                    If MakeFileHash(xDbInfo.Item(x).TableFile, xHash) Then
                        xDbInfo.Item(x).HashCode = xHash
                    Else
                        AddLogEntry("ABBRUCH: Hashcode konnte nicht erstellt werden")
                        xRawErrOccured = True
                        Exit For
                    End If
                    If _InfoClass.Abort Then
                        AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                        Exit For
                    End If
                Next x
                ' A failure to re-enable triggers is recorded but does not stop the info file from
                ' being written. The method still returns False in that case.
                If DisableTrigger Then
                    If Not _DbHandler.TriggerHandler(CNN, True) Then
                        AddLogEntry("ABBRUCH: Trigger konnten nicht wieder aktiviert werden!")
                        xErrOccured = True
                    End If
                End If
                ' After an abort, no info file is written. Any table files written so far stay on
                ' disk.
                If _InfoClass.Abort Then
                    xReturn = False
                    Exit Try
                End If
                If Not xRawErrOccured Then
                    xDbInfo.BackupEnd = Date.UtcNow
                    ' The info file is written only when every selected table was saved and
                    ' hashed. BackupEnd is stamped in UTC just before.
                    If Not xDbInfo.WriteToFile Then
                        AddLogEntry("ABBRUCH: Die DB-Infodatei zur Datenbank """ & xDatabaseName & """ konnte nicht geschrieben werden!")
                        xReturn = False
                        Exit Try
                    End If
                    ' Reaching the success message needs both a clean table loop and trigger
                    ' re-enabling. Otherwise the result is False even though the info file exists.
                    If Not xErrOccured Then
                        AddLogEntry("ERFOLG: Datenbank """ & xDatabaseName & """ erfolgreich gesichert!")
                    Else
                        AddLogEntry("FEHLER: Beim Sichern der Datenbank """ & xDatabaseName & """ traten Fehler auf!")
                        xReturn = False
                        Exit Try
                    End If
                    Exit Try
                Else
                    AddLogEntry("FEHLER: Beim Sichern der Datenbank """ & xDatabaseName & """ traten Fehler auf!")
                    xReturn = False
                    Exit Try
                End If
            Catch xEx As Exception
                AddLogEntry(xEx)
                xReturn = False
                Exit Try
            Finally
                ' Finally clears progress and, when events are on, raises one closing DbAction
                ' event with 0/0 whose text depends on xReturn.
                _InfoClass.SetInfos(-1, -1, "")
                If _FireEvents Then
                    If xReturn Then
                        RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs _
                                                        (KsDbBackupActionTypes.DbAction, "Sicherung erfolgreich abgeschlossen!", 0, 0))
                    Else
                        RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs _
                                                        (KsDbBackupActionTypes.DbAction, "Sicherung MIT FEHLERN abgeschlossen!", 0, 0))
                    End If
                End If
            End Try
            Return xReturn
        End Function

        ''' <summary>Daten aus Sicherungsdateien wieder in die Datenbank zurückschreiben</summary>
        ''' <param name="CNN">Gültige Datenbankverbindung (Zieldatenbank)</param>
        ''' <param name="DBBackInfoFile">Info-Datei einer zuvor gesicherten Datenbank</param>
        ''' <param name="DisableTrigger"><c>true</c> um die Trigger während des Rückschreibens auszuschalten</param>
        ''' <returns><c>true</c> wenn alle Daten erfolgreich zurückgeschrieben wurden, <c>false</c> bei Fehlern</returns>
        Public Function DatabaseRestore(ByRef CNN As DbConnection, _
                                        ByVal DBBackInfoFile As System.IO.FileInfo, _
                                        ByVal DisableTrigger As Boolean) As Boolean Implements IKsDbBackup.DatabaseRestore
            Dim xReturn As Boolean
            Try
                ' Abort is cleared at the start so a previous request does not stop this restore.
                _InfoClass.Abort = False
                _InfoClass.Action = "Beginne Wiederherstellung einer Datenbank ..."
                Dim xDatabaseName As String = String.Empty
                If CNN Is Nothing Then
                    AddLogEntry(New ApplicationException("Kein gültiges Verbindungsobjekt"))
                    xReturn = False
                    Exit Try
                Else
                    ' Only the database name is checked on the connection. It appears in log text
                    ' and progress messages.
                    If String.IsNullOrEmpty(CNN.Database) Then
                        AddLogEntry(New ApplicationException("Die Datenbankverbindung wurde auf keine Datenbank festgelegt"))
                        xReturn = False
                        Exit Try
                    Else
                        xDatabaseName = CNN.Database
                    End If
                End If
                AddLogEntry("Starte Rückschreibung Datenbank """ & xDatabaseName & """")
                _InfoClass.Action = "Starte Rückschreibung Datenbank """ & xDatabaseName & """"
                If _DbHandler Is Nothing Then
                    AddLogEntry(New ApplicationException("Keine gültige Datenbankbehandlung vorhanden"))
                    xReturn = False
                    Exit Try
                End If
                Dim xBackupDirectory As System.IO.DirectoryInfo = Nothing
                ' The info file must exist before anything is read. Its folder is noted at this
                ' point.
                If DBBackInfoFile Is Nothing Then
                    AddLogEntry(New ApplicationException("Kein gültiges Dateiobjekt für die DB-Info-Datei angegeben"))
                    xReturn = False
                    Exit Try
                Else
                    DBBackInfoFile.Refresh()
                    If Not DBBackInfoFile.Exists Then
                        AddLogEntry(New ApplicationException("Die angegebene DB-Info-Datei """ & DBBackInfoFile.FullName & """ existiert nicht"))
                        xReturn = False
                        Exit Try
                    Else
                        xBackupDirectory = DBBackInfoFile.Directory
                    End If
                End If
                ' ReadFromFile loads the table list with their file references, stored hashes and
                ' types. That list drives both passes below.
                Dim xDbInfo As New KsDbDataBaseFileInfo(_DlgtLog1, _DlgtLog2)
                If Not xDbInfo.ReadFromFile(DBBackInfoFile) Then
                    AddLogEntry(New ApplicationException("FEHLER: Einlesen der DB-Info-Datei """ & DBBackInfoFile.FullName & """ fehlgeschlagen"))
                    xReturn = False
                    Exit Try
                Else
                    ' The same TableTypeList filter as during backup is applied, so a restore can
                    ' be limited to some table types.
                    If Not pvtSetTablesToUse(xDbInfo) Then
                        AddLogEntry(New ApplicationException("Fehler beim setzen der zu bearbeitenden Tabellentypen!"))
                        xReturn = False
                        Exit Try
                    End If
                    If xDbInfo.TblInfCount = 0 Then
                        AddLogEntry("ABBRUCH: KEINE TABELLEN MEHR ZU BEARBEITEN (TYP-AUSSCHLUSS) (Datenbank: """ & _
                                    xDatabaseName & """)")
                        xReturn = False
                        Exit Try
                    End If
                End If

                'Erstmal Hashcodes prüfen, sonst Abbruch
                _InfoClass.SetInfos(0, xDbInfo.TblInfCount, _
                                    "Prüfe Datenkonsistenz der Sicherungsdateien" & _
                                    " (Datenbank: """ & xDatabaseName & """)")
                ' First pass: every remaining table file is hashed and compared before any row is
                ' written. A missing file or a mismatch ends the restore with the database
                ' untouched.
                Dim xI As Integer
                For xI = 0 To xDbInfo.TblInfCount - 1
                    ' Progress counts tables in this pass, from 1 to TblInfCount.
                    _InfoClass.ValueCurrent = xI + 1
                    If _InfoClass.Abort Then
                        AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                        Exit For
                    Else
                        ' Events may abort the check. After an Abort the loop exits, and the code
                        ' below returns False before touching triggers.
                        If _FireEvents Then
                            Dim xArgs As New KsDbBackupProgressEventArgs(KsDbBackupActionTypes.CheckAction, _
                                                                         "Konsistenzprüfung """ & xDbInfo.Item(xI).GetLogInfoName & _
                                                                         """)", xI + 1, xDbInfo.TblInfCount)
                            RaiseEvent DbBackupProgress(Me, xArgs)
                            If xArgs.Abort Then
                                AddLogEntry("ABBRUCH: Anforderung über Ereignissteuerung!")
                                _InfoClass.Abort = True
                                Exit For
                            End If
                        End If
                    End If
                    ' The short info holds the file reference and the hash stored at backup time.
                    Dim x As KsDbTableShortInfo = xDbInfo.Item(xI)
                    If _FireEvents Then
                        RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs _
                                                   (KsDbBackupActionTypes.CheckAction, _
                                                    "Prüfe Dateikonsistenz für Tabelle """ & x.GetLogInfoName & """"))
                    End If
                    ' The file object must be set and the file must exist; otherwise hashing is
                    ' impossible and the restore stops.
                    If x.TableFile Is Nothing Then
                        AddLogEntry(New ApplicationException("ABBRUCH: Kein gültiges Dateiobjekt für Tabelle """ & x.GetLogInfoName & """"))
                        xReturn = False
                        Exit Try
                    Else
                        x.TableFile.Refresh()
                        If Not x.TableFile.Exists Then
                            AddLogEntry(New ApplicationException("ABBRUCH: Die Datendatei für Tabelle """ & x.GetLogInfoName & _
                                                                 """ existiert nicht (""" & x.TableFile.FullName & """)"))
                            xReturn = False
                            Exit Try
                        End If
                    End If
                    Dim xHash As String = String.Empty
                    If Not MakeFileHash(x.TableFile, xHash) Then
                        AddLogEntry(New ApplicationException("ABBRUCH: Hash für Datei """ & x.TableFile.FullName & _
                                                             """ konnte nicht erstellt werden."))
                        xReturn = False
                        Exit Try
                    End If
                    ' The comparison is exact and case-sensitive on the Base64 text produced by
                    ' MakeFileHash.
                    If Not xHash = x.HashCode Then
                        AddLogEntry(New ApplicationException("ABBRUCH: Hashes für Tabelle """ & _
                                                             x.GetLogInfoName & """ stimmen nicht überein (Datei: """ & xHash & _
                                                             """, Info: """ & x.HashCode & """)"))
                        xReturn = False
                        Exit Try
                    End If
                Next xI
                Dim xErrOccured As Boolean = False
                Dim xRawErrOccured As Boolean = False
                Dim xDataWritten As Boolean = False
                ' An abort raised during the check pass stops here, before triggers are touched or
                ' data is written.
                If _InfoClass.Abort Then
                    xReturn = False
                    Exit Try
                End If
                ' If disabling triggers fails, no data is written. The re-enable step below is
                ' still attempted.
                If DisableTrigger Then
                    _InfoClass.Action = "Schalte Trigger aus (Datenbank """ & xDatabaseName & """)"
                    If Not _DbHandler.TriggerHandler(CNN, False) Then
                        AddLogEntry("FEHLER: DB-Trigger konnten nicht ausgeschaltet werden!")
                        xErrOccured = True
                    End If
                End If
                ' xDataWritten marks that the write loop started, so that messages can later tell
                ' the two kinds of trigger error apart.
                If Not xErrOccured Then
                    xDataWritten = True
                    Dim x As Integer
                    For x = 0 To xDbInfo.TblInfCount - 1
                        ' The maximum is the table count plus one. With 3 tables, progress reads
                        ' 1/4, 2/4 and 3/4.
                        _InfoClass.SetInfos(x + 1, xDbInfo.TblInfCount + 1, _
                                            "Wiederherstellung von Tabelle """ & xDbInfo.Item(x).GetLogInfoName & """")
                        ' Hashes were already verified in the first pass, so CheckHash is False.
                        ' Commit and event intervals come from TransActionCounter and
                        ' EventInterval.
                        If Not pvtTableRawRestore(CNN, xDbInfo.Item(x), _
                                                  False, _TransActItems, _EventInterv) Then
                            AddLogEntry("ABBRUCH: Fehler beim Rückschreiben der Tabelle """ & xDbInfo.Item(x).GetLogInfoName & """)")
                            xRawErrOccured = True
                            Exit For
                        End If
                    Next x
                End If
                ' Triggers are re-enabled whether or not the write loop succeeded, as long as
                ' disabling was requested.
                If DisableTrigger Then
                    _InfoClass.Action = "Reaktiviere Trigger (Datenbank """ & xDatabaseName & """)"
                    If Not _DbHandler.TriggerHandler(CNN, True) Then
                        AddLogEntry("FEHLER: DB-Trigger konnten nicht reaktiviert werden!")
                        xErrOccured = True
                    End If
                End If
                ' An abort gives False even when earlier tables were restored and committed.
                If _InfoClass.Abort Then
                    xReturn = False
                    Exit Try
                End If
                ' The outcome is chosen in order: a table failure first, then a trigger error
                ' (split by whether data was written), then plain success.
                If xRawErrOccured Then
                    AddLogEntry("FEHLER: Rückschreiben der Datenbank fehlgeschlagen!")
                    xReturn = False
                    Exit Try
                Else
                    If xErrOccured Then
                        If xDataWritten Then
                            AddLogEntry("FEHLER/HINWEIS: Triggerfehler! Trigger prüfen! Die Datenbank wurde zurückgeschrieben!")
                            xReturn = False
                            Exit Try
                        Else
                            AddLogEntry("FEHLER: Die Datenbank wurde aufgrund von Triggerfehlern NICHT(!) zurückgeschrieben!")
                            xReturn = False
                            Exit Try
                        End If
                    Else
                        If xDataWritten Then
                            AddLogEntry("ERFOLG: Datenbank wurde zurückgeschrieben!")
                            xReturn = True
                            Exit Try
                        Else
                            AddLogEntry("FEHLER: Datenbank wurde NICHT(!) zurückgeschrieben!")
                            xReturn = False
                            Exit Try
                        End If
                    End If
                    Exit Try
                End If
            Catch xEx As Exception
                AddLogEntry(xEx)
                xReturn = False
                Exit Try
            Finally
                ' The closing event uses the same texts as DatabaseBackup. Only xReturn decides
                ' which one is sent.
                _InfoClass.SetInfos(-1, -1, "")
                If _FireEvents Then
                    If xReturn Then
                        RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs _
                                                        (KsDbBackupActionTypes.DbAction, "Sicherung erfolgreich abgeschlossen!", 0, 0))
                    Else
                        RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs _
                                                        (KsDbBackupActionTypes.DbAction, "Sicherung MIT FEHLERN abgeschlossen!", 0, 0))
                    End If
                End If
            End Try
            Return xReturn
        End Function

        ''' <summary>Stellt eine einzelne Tabelle aus einer Sicherungsdatei wieder her</summary>
        ''' <param name="CNN">Gültiges Datenbank-Verbindungsobjekt</param>
        ''' <param name="TableName">Name der wiederherzustellenden Tabelle</param>
        ''' <param name="DisableTrigger"><c>true</c> um Trigger vorher auszuschalten</param>
        ''' <param name="SourceFile">Quelldatei, welche die wiederherzustellende Tabelle enthält</param>
        ''' <param name="TransCntr">Anzahl der zusammen abzusetzenden Datenänderungen (Commit-Intervall)</param>
        ''' <param name="EventCnt">Anzahl der Änderungen oder Vorgänge bis ein Event gefeuert wird</param>
        ''' <returns><c>true</c> wenn die Tabelle erfolgreich wiederhergestellt wurde, <c>false</c> bei Fehlern</returns>
        Public Function TableRestore(ByRef CNN As DbConnection, _
                                     ByVal TableName As String, _
                                     ByVal DisableTrigger As Boolean, _
                                     ByVal SourceFile As System.IO.FileInfo, _
                                     ByVal TransCntr As Integer, ByVal EventCnt As Integer) As Boolean Implements IKsDbBackup.TableRestore

            Dim xCmd As DbCommand = Nothing
            Dim xReturn As Boolean
            Try
                ' Abort and the last exception are cleared, and progress is set to unknown (-1/-1)
                ' with the table name.
                _InfoClass.Abort = False
                xReturn = True
                _LastExcept = Nothing
                _InfoClass.SetInfos(-1, -1, "Rückschreiben von Tabelle """ & TableName & """")
                If SourceFile Is Nothing Then
                    AddLogEntry(New ApplicationException("Kein gültiges Tabellen-Dateiobjekt übergeben!"))
                    xReturn = False
                    Exit Try
                End If
                SourceFile.Refresh()
                If Not SourceFile.Exists Then
                    AddLogEntry(New ApplicationException("Die Datendatei """ & SourceFile.FullName & """ exisitert nicht!"))
                    xReturn = False
                    Exit Try
                End If
                Dim xTblInfo As New KsDbTableFileInfo
                ' The header of the data file is read first. It provides the fields, the date
                ' format, the table name and the auto-increment flag. A read error is stored in
                ' _LastExcept.
                If Not xTblInfo.FromTableFile(SourceFile, _LastExcept) Then
                    AddLogEntry(_LastExcept)
                    AddLogEntry("Tabelleninformationen nicht gelesen")
                    xReturn = False
                    Exit Try
                End If
                ' An empty argument means the table name comes from the file header.
                If String.IsNullOrEmpty(TableName) Then TableName = xTblInfo.TableName
                ' This command is the one handed to pvtTableRestore. It is disposed again in
                ' Finally.
                xCmd = _DbHandler.GetCommand
                ' Triggers are disabled before any insert. Each early exit below re-enables them
                ' when disabling was requested.
                If DisableTrigger Then
                    If Not _DbHandler.TriggerHandler(CNN, False) Then
                        AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Ausschalten der Trigger fehlgeschlagen."))
                        xReturn = False
                        Exit Try
                    End If
                End If
                ' First attempt: restore with the hash list check. If it fails, the fallback looks
                ' for a .KDI info file in the same folder and restores the matching table from it
                ' without a hash check.
                If Not pvtTableRestore(CNN, xCmd, TableName, xTblInfo, TransCntr, EventCnt) Then
                    AddLogEntry(New ApplicationException("Rückschreiben (I) fehlgeschlagen. Versuche Rohdaten-Rückschreibung ..."))
                    ' Only the top folder is searched, and the first file GetFiles returns is used
                    ' when several match.
                    Dim xKdiFiles() As System.IO.FileInfo = SourceFile.Directory.GetFiles("*.KDI", System.IO.SearchOption.TopDirectoryOnly)
                    If xKdiFiles.Length > 0 Then
                        Dim xDbInfo As New KsDbDataBaseFileInfo(_DlgtLog1, _DlgtLog2)
                        If Not xDbInfo.ReadFromFile(xKdiFiles(0)) Then
                            AddLogEntry(New ApplicationException("FEHLER: Einlesen der DB-Info-Datei """ & xKdiFiles(0).FullName & """ fehlgeschlagen"))
                            xReturn = False
                            If DisableTrigger Then _DbHandler.TriggerHandler(CNN, True)
                            Exit Try
                        End If
                        If Not pvtSetTablesToUse(xDbInfo) Then
                            AddLogEntry(New ApplicationException("Fehler beim setzen der zu bearbeitenden Tabellentypen!"))
                            xReturn = False
                            If DisableTrigger Then _DbHandler.TriggerHandler(CNN, True)
                            Exit Try
                        Else
                            If xDbInfo.TblInfCount = 0 Then
                                AddLogEntry("ABBRUCH: KEINE TABELLEN MEHR ZU BEARBEITEN (TYP-AUSSCHLUSS)")
                                xReturn = False
                                If DisableTrigger Then _DbHandler.TriggerHandler(CNN, True)
                                Exit Try
                            End If
                        End If
                        Dim x As Integer
                        ' The result is False until a table with the requested name is found and
                        ' restored. A name that is not in the info file therefore gives False.
                        xReturn = False
                        For x = 0 To xDbInfo.TblInfCount - 1
                            ' Names are compared case-insensitively through ToUpper, so "orders"
                            ' matches "ORDERS".
                            If xDbInfo.Item(x).TableName.ToUpper = TableName.ToUpper Then
                                _InfoClass.SetInfos(x + 1, xDbInfo.TblInfCount + 1, _
                                            "Wiederherstellung von Tabelle """ & xDbInfo.Item(x).GetLogInfoName & """")
                                ' The fallback uses the TransActionCounter and EventInterval
                                ' properties, not the TransCntr and EventCnt arguments of this
                                ' call.
                                If Not pvtTableRawRestore(CNN, xDbInfo.Item(x), _
                                                          False, _TransActItems, _EventInterv) Then
                                    AddLogEntry("ABBRUCH: Fehler beim Rückschreiben der Tabelle """ & xDbInfo.Item(x).GetLogInfoName & """)")
                                    xReturn = False
                                    Exit For
                                End If
                                xReturn = True
                                Exit For
                            End If

                        Next x
                    Else
                        AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Rohdaten-Rückschreibung fehlgeschlagen. Keine KDI-Datei."))
                        xReturn = False
                        If DisableTrigger Then _DbHandler.TriggerHandler(CNN, True)
                        Exit Try
                    End If
                Else
                    ' The direct restore succeeded, so no fallback runs.
                    xReturn = True
                End If
                ' After either path, triggers are turned back on if they were disabled. A failure
                ' there makes the whole call False.
                If DisableTrigger Then
                    If Not _DbHandler.TriggerHandler(CNN, True) Then
                        AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Ausschalten der Trigger fehlgeschlagen."))
                        xReturn = False
                        Exit Try
                    End If
                End If
                Exit Try
            Catch xEx As Exception
                _LastExcept = xEx
                AddLogEntry(xEx)
                xReturn = False
                Exit Try
            Finally
                ' Any error from disposing the command is discarded here.
                If Not xCmd Is Nothing Then
                    Try
                        xCmd.Dispose()
                    Catch xInEx As Exception
                        'xInEx verwerfen!
                    End Try
                End If

                _InfoClass.SetInfos(-1, -1, "")
            End Try
            Return xReturn
        End Function

        ''' <summary>Daten einer einzelnen Tabelle aus einer Text-Datei mit "INSERT" zurückschreiben, mit Prüfung über die Hashdatei.</summary>
        ''' <param name="Cmd">Kommando-Objekt</param>
        ''' <param name="CNN">Datenbank-Verbindungsobjekt</param>
        ''' <param name="TableName">In Name der wiederherzustellenden Tabelle</param>
        ''' <param name="TableInfo">Info-Objekt der zu erstellenden Tabelle</param>
        ''' <param name="TransCntr">Anzahl der mit anderen Datenänderungen (Commit-Intervall)</param>
        ''' <param name="EventCnt">Anzahl der Datensätze für Events </param>
        ''' <returns><c>true</c> wenn das Tabellenrückschreiben erfolgreich war, ansonsten <c>false</c></returns>
        Private Function pvtTableRestore(ByRef CNN As DbConnection, _
                                         ByRef Cmd As DbCommand, _
                                         ByVal TableName As String, _
                                         ByVal TableInfo As KsDbTableFileInfo, _
                                         ByVal TransCntr As Integer, ByVal EventCnt As Integer) As Boolean
            Dim xReturn As Boolean
            Dim oSR As System.IO.StreamReader = Nothing
            Dim xErrOccured As Boolean = False
            Try
                xReturn = True
                _LastExcept = Nothing
                ' -1 stands for an unknown row count until CheckFileHash reads it from the hash
                ' list. It is then used as the progress maximum.
                Dim lngRowCount As Long = -1
                If TableInfo Is Nothing Then
                    AddLogEntry(New ApplicationException("Kein gültiges Tabellen-Informationsobjekt übergeben!"))
                    xReturn = False
                    Exit Try
                End If
                If _DbHandler Is Nothing Then
                    AddLogEntry(New ApplicationException("Keine gültige Datenbankbehandlung übergebenen!"))
                    xReturn = False
                    Exit Try
                End If
                ' The hash list is expected in the same folder as the data file, under the fixed
                ' name.
                Dim xFiHashFile As New System.IO.FileInfo _
                    (TableInfo.TableFile.Directory.FullName & System.IO.Path.DirectorySeparatorChar & cHashFileName)

                If Not xFiHashFile Is Nothing Then
                    ' If the hash list is missing, this method returns False. TableRestore then
                    ' turns to its .KDI fallback.
                    If Not xFiHashFile.Exists Then
                        AddLogEntry("Hashdatei vorhanden! (""" & xFiHashFile.FullName & """)")
                        xReturn = False
                        Exit Try
                    Else
                        AddLogEntry("Prüfe Hash von Datei """ & TableInfo.TableFile.FullName & """")
                        ' CheckFileHash compares the recomputed hash with the listed one and
                        ' passes back the stored row count.
                        If Not CheckFileHash(TableInfo.TableFile, xFiHashFile, lngRowCount) Then
                            If Not _InfoClass.Abort Then
                                AddLogEntry("Hash stimmt nicht überein!")
                            End If
                            xReturn = False
                            Exit Try
                        Else
                            AddLogEntry("Hash OK von Datei """ & TableInfo.TableFile.FullName & """")
                        End If
                    End If
                Else
                    AddLogEntry("Keine HASH-Datei vorhanden.")
                End If

                ' The table name falls back to the header value. A name that is still empty stops
                ' the restore.
                If String.IsNullOrEmpty(TableName) Then TableName = TableInfo.TableName
                If String.IsNullOrEmpty(TableName) Then
                    AddLogEntry(New ApplicationException("Kein gültiger Tabellenname angegeben"))
                    xReturn = False
                    Exit Try
                End If
                Dim xException As Exception = Nothing

                Dim xInsertStmnt As String = String.Empty
                ' The handler builds the INSERT text from the header field list. The parameters
                ' added per row must match it in count and order.
                If Not _DbHandler.RestoreInsertStringGen(TableInfo, xInsertStmnt) Then
                    AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Erstellen der INSERT-Zeichenfolge FEHLGESCHLAGEN!"))
                    xReturn = False
                    Exit Try
                End If
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                    xReturn = False
                    Exit Try
                End If
                ' The header is skipped line by line up to the exact schema end marker. If the
                ' file ends first, it is treated as damaged.
                oSR = TableInfo.TableFile.OpenText
                Dim xVal As String = Nothing
                Dim xFndSchemaEnd As Boolean = False
                Do
                    xVal = oSR.ReadLine
                    xFndSchemaEnd = If(xVal IsNot Nothing AndAlso xVal.Equals(cTknSchemaEnde), True, False)
                Loop Until xFndSchemaEnd Or xVal Is Nothing
                If Not xFndSchemaEnd Then
                    AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Fehler im Datenformat (kein Ende des Informationsblocks!)"))
                    xReturn = False
                    Exit Try
                End If
                Dim xFndDataRowStart As Boolean = False 'True wenn eine neue Daten-Datenzeile anfängt
                Dim xFndDataRowEnd As Boolean = False 'True wenn eine Datendatenzeile zu Ende ist
                xVal = Nothing
                Dim xParameter As DbParameter = Nothing 'Parameterfeld für den Schreibvorgang
                Dim xFields As List(Of KsDbFieldInfo) = TableInfo.Fields
                Dim lngCurrentRow As Long = 0
                _InfoClass.Action = "Rückschreiben von Tabelle """ & TableInfo.GetLogInfoName & """"
                With Cmd
                    .CommandText = xInsertStmnt
                    .CommandType = CommandType.Text
                    .Connection = CNN
                    ' With TransCntr above 0, the first transaction is opened before any row. With
                    ' 0, every INSERT runs without an explicit transaction.
                    If TransCntr > 0 Then .Transaction = CNN.BeginTransaction
                    ' For tables with an auto-increment column, the handler switches on explicit
                    ' identity inserts through the same command, inside the current transaction,
                    ' before any row is inserted.
                    If TableInfo.TableHasAutoIncr Then
                        If Not _DbHandler.IdentityHandler(Cmd, TableName, True) Then
                            AddLogEntry(xException)
                            AddLogEntry(New ApplicationException _
                                        ("ABBRUCH des Rückschreibens: Autonummerierung konnte nicht ausgeschaltet werden."))
                            If Not .Transaction Is Nothing Then
                                AddLogEntry("Transaktion wird zurückgenommen!")
                                .Transaction.Rollback()
                                AddLogEntry("Transaktion wird abgeräumt!")
                                .Transaction.Dispose()
                            End If
                            AddLogEntry("Befehlsobjekt wird abgeräumt!")
                            .Dispose()
                            xReturn = False
                            Exit Try
                        End If
                    End If
                End With
                Dim xrows As Integer = 0
                ' Progress uses the row count from the hash list, or -1 when unknown.
                _InfoClass.ValueMaximum = lngRowCount
                _InfoClass.ValueCurrent = lngCurrentRow
                ' Line state machine: before a row start marker, lines are ignored. Inside a
                ' block, empty lines are skipped, the end marker executes the INSERT, and every
                ' other line becomes one parameter.
                Do
                    'Schleife über alle Zeilen, die einzulesen sind
                    Cmd.CommandText = xInsertStmnt
                    ' The INSERT text is set again on every pass, because the same command object
                    ' also goes to IdentityHandler. The loop runs until ReadLine returns Nothing
                    ' at end of file.
                    xVal = oSR.ReadLine()
                    ' A row start marker switches into row mode. Any other text outside a block is
                    ' ignored.
                    If Not xFndDataRowStart Then
                        'Solange warten bis der Tabellen-Infoblock zu Ende ist
                        xFndDataRowStart = If(xVal IsNot Nothing AndAlso xVal.Equals(cTknDataRowStart), True, False)
                    Else
                        ' Empty lines inside a block are skipped and produce no parameter.
                        If Not String.IsNullOrEmpty(xVal) Then
                            'Nur wenn die Zeichenfolge nicht leer ist, auswerten
                            xFndDataRowEnd = xVal.Equals(cTknDataRowEnd)

                            If xFndDataRowEnd Then
                                'Ende der Datensatzdaten erreicht, Daten absetzen
                                xFndDataRowStart = False
                                xFndDataRowEnd = False
                                ' The INSERT runs with every parameter gathered since the row
                                ' start. lngCurrentRow then counts the inserted rows.
                                xrows = Cmd.ExecuteNonQuery
                                lngCurrentRow += 1
                                _InfoClass.ValueCurrent = lngCurrentRow
                                ' A transaction segment closes after every TransCntr rows, or when
                                ' Abort is set. With 100, commits follow rows 100, 200 and so on.
                                ' Identity inserts are switched off before the commit, because
                                ' they were switched on inside that segment.
                                If Not Cmd.Transaction Is Nothing AndAlso (lngCurrentRow Mod TransCntr = 0 Or _InfoClass.Abort) Then
                                    If TableInfo.TableHasAutoIncr Then
                                        If Not _DbHandler.IdentityHandler(Cmd, TableName, False) Then
                                            AddLogEntry(xException)
                                            AddLogEntry(New ApplicationException _
                                                        ("ABBRUCH des Rückschreibens: Rücksetzen des!"))
                                            If Not Cmd.Transaction Is Nothing Then
                                                AddLogEntry("Transaktion wird zurückgenommen!")
                                                Cmd.Transaction.Rollback()
                                                AddLogEntry("Transaktion wird abgeräumt!")
                                                Cmd.Transaction.Dispose()
                                            End If
                                            AddLogEntry("Befehlsobjekt wird abgeräumt!")
                                            Cmd.Dispose()
                                            xReturn = False
                                            Exit Try
                                        End If
                                    End If
                                    ' On abort, the open segment is rolled back. Segments
                                    ' committed earlier stay in the table.
                                    If _InfoClass.Abort Then
                                        AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                                        Cmd.Transaction.Rollback()
                                    Else
                                        Cmd.Transaction.Commit()
                                    End If
                                    If Not Cmd.Transaction Is Nothing Then
                                        Try
                                            Cmd.Transaction.Dispose()
                                        Catch xInnEx As Exception
                                            'Fehler verwerfen!
                                        End Try
                                    End If
                                    ' Clearing the reference makes the check below open a fresh
                                    ' transaction for the next segment.
                                    Cmd.Transaction = Nothing
                                End If
                                If _InfoClass.Abort Then
                                    Exit Do
                                End If
                                ' Parameters are cleared only after a row was executed, so the
                                ' next block starts with an empty list.
                                Cmd.Parameters.Clear()
                                ' Progress events use the EventCnt argument. With 500, they come
                                ' after rows 500, 1000 and so on.
                                If _FireEvents And EventCnt > 0 Then
                                    If lngCurrentRow Mod EventCnt = 0 Then
                                        Dim xDbProgressArgs As _
                                            New KsDbBackupProgressEventArgs(KsDbBackupActionTypes.TableAction, _
                                                                            "Wiederherstellung", lngCurrentRow, lngRowCount)
                                        RaiseEvent DbBackupProgress(Me, xDbProgressArgs)
                                        If xDbProgressArgs.Abort Then
                                            _InfoClass.Abort = True
                                            AddLogEntry("ABBRUCH: Anforderung über Ereignisbehandlung!")
                                            Exit Do
                                        End If
                                    End If
                                End If
                                ' A new segment opens right after a commit, even when no further
                                ' rows follow. The block after the loop then commits that segment.
                                If TransCntr > 0 And Cmd.Transaction Is Nothing Then
                                    Cmd.Transaction = CNN.BeginTransaction
                                    If TableInfo.TableHasAutoIncr Then
                                        If Not _DbHandler.IdentityHandler(Cmd, TableName, True) Then
                                            AddLogEntry(xException)
                                            AddLogEntry(New ApplicationException _
                                                        ("ABBRUCH des Rückschreibens: Autonummerierung konnte nicht ausgeschaltet werden."))
                                            If Not Cmd.Transaction Is Nothing Then
                                                AddLogEntry("Transaktion wird zurückgenommen!")
                                                Cmd.Transaction.Rollback()
                                                AddLogEntry("Transaktion wird abgeräumt!")
                                                Cmd.Transaction.Dispose()
                                            End If
                                            AddLogEntry("Befehlsobjekt wird abgeräumt!")
                                            Cmd.Dispose()
                                            xReturn = False
                                            Exit Try
                                        End If
                                    End If
                                End If
                            Else
                                ' The handler turns one "ordinal:text" line into a parameter,
                                ' using the header fields, the file's date format and the
                                ' invariant culture.
                                If Not _DbHandler.RestoreParamHandler _
                                    (xVal, xFields, TableInfo.DateFormat, _CI, xParameter) Then
                                    AddLogEntry(xException)
                                    AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Erstellen eines Parameters FEHLGESCHLAGEN!"))
                                    If Not Cmd.Transaction Is Nothing Then
                                        AddLogEntry("Transaktion wird zurückgenommen!")
                                        Cmd.Transaction.Rollback()
                                        AddLogEntry("Transaktion wird abgeräumt!")
                                        Cmd.Transaction.Dispose()
                                    End If
                                    AddLogEntry("Befehlsobjekt wird abgeräumt!")
                                    Cmd.Dispose()
                                    xReturn = False
                                    Exit Try
                                Else
                                    Cmd.Parameters.Add(xParameter)
                                End If
                            End If
                        End If
                    End If
                Loop Until xVal Is Nothing
                lngCurrentRow = lngCurrentRow + 1
                ' A segment still open at end of file holds the rows since the last commit. With
                ' 250 rows and TransCntr 100, it covers rows 201 to 250. Identity inserts are
                ' switched off before that commit.
                If Not Cmd.Transaction Is Nothing Then
                    'Wurde eine unvollendete Anzahl an Rückschreibungen zuvor behandelt, diese jetzt ab
                    'Zuvor: Autoincrement abschalten
                    If TableInfo.TableHasAutoIncr Then
                        If Not _DbHandler.IdentityHandler(Cmd, TableName, False) Then
                            AddLogEntry(xException)
                            AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Rücksetzen des!"))
                            If Not Cmd.Transaction Is Nothing Then
                                AddLogEntry("Transaktion wird zurückgenommen!")
                                Cmd.Transaction.Rollback()
                                AddLogEntry("Transaktion wird abgeräumt!")
                                Cmd.Transaction.Dispose()
                            End If
                            AddLogEntry("Befehlsobjekt wird abgeräumt!")
                            Cmd.Dispose()
                            xReturn = False
                            Exit Try
                        End If
                    End If
                    If _InfoClass.Abort Then
                        Cmd.Transaction.Rollback()
                        AddLogEntry("ABBRUCH: Anforderung über Schnittstelle oder Ereignis!")
                    Else
                        Cmd.Transaction.Commit()
                    End If
                    If Not Cmd.Transaction Is Nothing Then
                        Try
                            Cmd.Transaction.Dispose()
                        Catch xInnEx As Exception
                            'Fehler verwerfen!
                        End Try
                    End If
                    Cmd.Transaction = Nothing
                ElseIf TableInfo.TableHasAutoIncr Then
                    If Not _DbHandler.IdentityHandler(Cmd, TableName, False) Then
                        AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Rücksetzen des!"))
                        Cmd.Dispose()
                        xReturn = False
                        Exit Try
                    End If
                End If

                ' The command passed in by the caller is disposed here on success. The failure
                ' paths above also dispose it.
                Cmd.Parameters.Clear()
                Cmd.Dispose()
                ' The result is True only if no abort occurred. An abort can still leave earlier
                ' committed segments in the table.
                xReturn = Not _InfoClass.Abort
                Exit Try
            Catch xEx As Exception
                ' After an exception, the open transaction is rolled back and the command
                ' disposed. Rows from segments committed earlier remain in place.
                _LastExcept = xEx
                AddLogEntry(xEx)
                If Not Cmd Is Nothing Then
                    If Not Cmd.Transaction Is Nothing Then
                        Try
                            AddLogEntry("FEHLER: Transaktion wird zurückgenommen!")
                            Cmd.Transaction.Rollback()
                            AddLogEntry("FEHLER: Transaktion wird abgeräumt!")
                            Cmd.Transaction.Dispose()
                        Catch xInEx As Exception
                            'Fehler verwerfen!
                            AddLogEntry(xInEx)
                        End Try
                    End If
                    AddLogEntry("Befehlsobjekt wird abgeräumt!")
                    Cmd.Dispose()
                End If
                xReturn = False
                Exit Try
            Finally
                ' The data file reader is closed in Finally, so the file is released on every exit
                ' path.
                If Not oSR Is Nothing Then
                    Try
                        oSR.Close()
                    Catch xInEx As Exception
                        AddLogEntry(xInEx)
                    End Try
                    Try
                        oSR.Dispose()
                    Catch xInEx As Exception
                        AddLogEntry(xInEx)
                    End Try

                End If
                _InfoClass.SetInfos(-1, -1, "")
            End Try
            Return xReturn
        End Function

        ''' <summary>Rohdaten einer einzelnen Tabelle in eine Text-Datei schreiben, mit Rohdaten aller Spalten.</summary>
        ''' <param name="TblShtInf">Kurz-Info-Objekt der zu sichernden Tabelle</param>
        ''' <param name="CNN">Datenbank-Verbindungsobjekt</param>
        ''' <param name="Cmd">Kommando-Objekt</param>
        ''' <param name="EventCnt">Anzahl der Datensätze für Events </param>
        ''' <returns><c>true</c> wenn die Tabellensicherung erfolgreich war, ansonsten <c>false</c></returns>
        ''' <remarks>Das Kurz-Info-Objekt wird aktualisiert!</remarks>
        Private Function pvtTableRawBackup(ByRef CNN As DbConnection, ByRef Cmd As DbCommand, _
                                           ByRef TblShtInf As Data.SqlServer.KsDbTableShortInfo, _
                                           ByVal EventCnt As Integer) As Boolean
            Dim xReturn As Boolean
            Dim xWriter As System.IO.StreamWriter = Nothing
            Dim xErrOccured As Boolean = False
            Dim xReader As DbDataReader = Nothing
            Try
                xReturn = True
                _LastExcept = Nothing
                ' The short info must name a table. That name is also used for the SELECT and the
                ' row count.
                If String.IsNullOrEmpty(TblShtInf.TableName) Then
                    AddLogEntry("Kein Tabellenname angegeben!")
                    xReturn = False
                    Exit Try
                End If
                If CNN Is Nothing Then
                    AddLogEntry("Keine Datenbankverbindung angegeben!")
                    xReturn = False
                    Exit Try
                End If
                If Cmd Is Nothing Then
                    AddLogEntry("Kein Kommando-Objekt angegeben!")
                    xReturn = False
                    Exit Try
                End If
                ' The start event is sent before the target file is checked.
                If _FireEvents Then
                    RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs _
                                                        (KsDbBackupActionTypes.TableAction, "Sichere Tabelle """ & _
                                                         TblShtInf.GetLogInfoName & """..."))
                End If
                AddLogEntry("Starte Sicherung der Tabelle """ & TblShtInf.GetLogInfoName & """")
                _InfoClass.Action = "Starte Sicherung der Tabelle """ & TblShtInf.GetLogInfoName & """"
                TblShtInf.TableFile.Refresh()
                ' An existing target file stops this table with False. xReturn is still True at
                ' this point, so Finally does not delete that file, but it does dispose Cmd.
                If TblShtInf.TableFile.Exists Then
                    AddLogEntry("ABBRUCH: Die Zieldatei """ & TblShtInf.TableFile.FullName & """ für die Tabelle """ & _
                                TblShtInf.GetLogInfoName & """ existiert bereits")
                    Return False
                Else
                    If Not TblShtInf.TableFile.Directory.Exists Then
                        AddLogEntry("Erstelle Zielverzeichnis """ & TblShtInf.TableFile.Directory.FullName & """")
                        TblShtInf.TableFile.Directory.Create()
                    End If
                    ' AppendText creates the new, empty data file. From this point on, failures
                    ' delete it in Finally.
                    xWriter = TblShtInf.TableFile.AppendText
                End If
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                    xReturn = False
                    Exit Try
                End If

                _InfoClass.Action = String.Concat("Ermittle Tabelleninfos (""", TblShtInf.GetLogInfoName, """)")
                Dim xTabInfo As New KsDbTableFileInfo
                ' Unlike TableBackup, the header here comes from the handler's table description,
                ' not from the reader's schema.
                If Not _DbHandler.BackupGetTableInfo(CNN, TblShtInf.TableName, xTabInfo) Then
                    AddLogEntry(String.Concat("Zusammenstellung der Tabelleninfos fehlgeschlagen! Tabelle """, _
                                              TblShtInf.GetLogInfoName, """"))
                    xReturn = False
                    Exit Try
                End If
                With xTabInfo
                    .BackupProgram = cProgID
                    .BackupStart = Date.UtcNow
                End With
                Dim xException As Exception = Nothing
                Dim lngRowCount As Long = -1
                With Cmd
                    .CommandType = CommandType.Text
                    .Connection = CNN
                    If Not _DbHandler Is Nothing Then
                        ' The handler counts rows using the shared command. The count goes into
                        ' the header and sets the progress maximum.
                        _DbHandler.BackupRowCounter(Cmd, TblShtInf.TableName, lngRowCount)
                    End If
                    xTabInfo.RowCount = lngRowCount
                End With
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                    xReturn = False
                    Exit Try
                End If
                _InfoClass.Action = "Sichern der Tabelle """ & TblShtInf.GetLogInfoName & """"
                ' Progress starts at 0 with the counted rows as maximum.
                _InfoClass.ValueCurrent = 0 : _InfoClass.ValueMaximum = lngRowCount
                With Cmd
                    .CommandType = CommandType.Text
                    .Connection = CNN
                    ' SELECT * returns columns in table order, matching the field order of the
                    ' header written next.
                    .CommandText = "SELECT * FROM " & TblShtInf.TableName
                    xReader = .ExecuteReader
                End With

                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                    xReturn = False
                    Exit Try
                End If
                Dim xStr As String = String.Empty
                xStr = String.Empty
                ' The header goes first, so restore can skip to the schema end marker before
                ' reading rows.
                If xTabInfo.ToTableFile(xWriter, xStr, xException) = False Then
                    AddLogEntry(xStr)
                    AddLogEntry(xException)
                    xReturn = False
                    Exit Try
                End If
                Dim tmpFldVal As String = String.Empty
                Dim lngStep As Long = 1
                With xReader
                    ' The loop condition tests only Read. Abort is tested after each complete row.
                    Do While .Read
                        'Feldreihenfolge muss der aktuellen Reihnfolge der Felder in der Tabelle übereinstimmen!
                        xWriter.WriteLine(cTknDataRowStart)
                        Dim x As Integer
                        For x = 0 To .FieldCount - 1
                            If .GetDataTypeName(x).ToLower.EndsWith(".byte[]") Then
                                ' Binärdaten in Größeren Blöcken einlesen und in Dateien schreiben !
                                Dim tmpStream As New System.IO.MemoryStream
                                Dim tmpBytesRead As Long = 0
                                Dim tmpOffset As Integer = 0
                                Dim tmpBuffSize As Integer = 4096 ' in Größeren Blöcken einlesen
                                Dim tmpBuffer(tmpBuffSize - 1) As Byte
                                ' Binary data is gathered in 4096-byte chunks until GetBytes
                                ' returns 0. A 5,000-byte value, for example, is read as 4096 and
                                ' 904 bytes.
                                Do
                                    'Bytes in  die Datei einlesen bis alles eingelesen ist
                                    tmpBytesRead = .GetBytes(x, tmpOffset, tmpBuffer, 0, tmpBuffer.Length)
                                    If tmpBytesRead > 0 Then
                                        tmpOffset += CInt(tmpBytesRead)
                                        tmpStream.Write(tmpBuffer, 0, CInt(tmpBytesRead))
                                    End If
                                Loop While Not tmpBytesRead = 0
                                If DataToString(tmpStream.ToArray, tmpFldVal) Then
                                    tmpFldVal = x.ToString(_CI) & ":" & tmpFldVal
                                    xWriter.WriteLine(tmpFldVal)
                                Else
                                    AddLogEntry("ABBRUCH: Die Daten von Zeile " & lngStep.ToString("#,##0") & ", Feld " & _
                                                x.ToString & " (" & .GetName(x) & ") konnten nicht verarbeitet werden!")
                                    xReturn = False
                                    Exit Try
                                End If
                            Else
                                ' Non-binary values are converted by DataToString. An unknown type
                                ' stops the backup of this table.
                                If DataToString(.GetValue(x), tmpFldVal) Then
                                    tmpFldVal = x.ToString(_CI) & ":" & tmpFldVal
                                    xWriter.WriteLine(tmpFldVal)
                                Else
                                    AddLogEntry("ABBRUCH: Die Daten von Zeile " & lngStep.ToString("#,##0") & ", Feld " & _
                                                x.ToString & " (" & .GetName(x) & ") konnten nicht verarbeitet werden!")
                                    xReturn = False
                                    Exit Try
                                End If
                            End If
                        Next x
                        xWriter.WriteLine(cTknDataRowEnd)
                        lngStep += 1
                        _InfoClass.ValueCurrent = lngStep
                        ' Aborts are honored only between rows here, so the current row is always
                        ' finished before the partial file is deleted.
                        If _InfoClass.Abort Then
                            AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                            xReturn = False
                            Exit Try
                        End If
                        ' The event fires when lngStep is a multiple of EventCnt. With the 100
                        ' passed by DatabaseBackup, that happens after rows 99, 199 and so on.
                        If lngStep Mod EventCnt = 0 And _FireEvents Then
                            Dim xArgs As New KsDbBackupProgressEventArgs(KsDbBackupActionTypes.TableAction, _
                                                                          "Schreibe Tabellendaten " & lngStep.ToString("#,##0"), _
                                                                          lngStep, lngRowCount)
                            RaiseEvent DbBackupProgress(Me, xArgs)
                            If xArgs.Abort Then
                                _InfoClass.Abort = True
                                AddLogEntry("ABBRUCH: Anforderung über Ereignisbehandlung!")
                                xReturn = False
                                Exit Try
                            End If
                        End If
                    Loop
                End With
                AddLogEntry("ERFOLG: Tabellendaten in Datei geschrieben")
                ' The file name recorded in the short info comes from the file that was actually
                ' written.
                TblShtInf.FileName = TblShtInf.TableFile.Name
                xWriter.Flush()
                xWriter.Close()
                xWriter.Dispose()
                xWriter = Nothing
                ' A final event reports the last step value once the file is closed.
                If _FireEvents Then
                    RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs _
                                                (KsDbBackupActionTypes.TableAction, "Schreibe Tabellendaten " & lngStep.ToString("#,##0"), _
                                                 lngStep, lngRowCount))
                End If
                ' lngStep is one ahead of the written rows, so it is reduced by one here. Three
                ' rows leave lngStep at 4 and RowCount at 3.
                TblShtInf.RowCount = lngStep - 1
                xReturn = True
                Exit Try
            Catch xEx As Exception
                _LastExcept = xEx
                AddLogEntry(xEx)
                xErrOccured = True
                xReturn = False
                If Not TblShtInf Is Nothing Then
                    AddLogEntry("ABBRUCH: Sicherung der Tabelle " & TblShtInf.TableName & """ nicht erfolgreich!")
                End If

                Exit Try
            Finally
                If Not xWriter Is Nothing Then
                    Try
                        xWriter.Flush()
                    Catch xInnEx As Exception
                    End Try
                    Try
                        xWriter.Close()
                    Catch xInnEx As Exception
                    End Try
                    Try
                        xWriter.Dispose()
                    Catch xInnEx As Exception
                    End Try
                End If
                If Not xReader Is Nothing Then xReader.Close()
                ' Finally disposes the command that the caller passed in.
                If Not Cmd Is Nothing Then Cmd.Dispose()
                ' On failure the partial data file is deleted. Together with the early stop in
                ' DatabaseBackup, this means no incomplete table file is left behind.
                If xErrOccured Or Not xReturn Then
                    TblShtInf.TableFile.Refresh()
                    If TblShtInf.TableFile.Exists Then
                        Try
                            AddLogEntry("Lösche Datei """ & TblShtInf.TableFile.FullName & """ nach Fehler!")
                            TblShtInf.TableFile.Delete()
                        Catch xInExc As Exception
                            AddLogEntry(xInExc)
                        End Try
                    End If
                End If
                _InfoClass.SetInfos(-1, -1, "")
            End Try
            Return xReturn
        End Function

        ''' <summary>Rohdaten einer Tabelle wieder herstellen</summary>
        ''' <param name="TblShtInf">Kurzinfo-Objekt der wiederherzustellenden Tabelle</param>
        ''' <param name="CNN">Zu verwendendes Datenbank-Verbindungsobjekt</param>
        ''' <param name="CheckHash"><c>true</c> wenn der Hash der Datendatei mit der Info-Datei verglichen werden soll</param>
        ''' <param name="TransCntr">Anzahl der Änderungen pro SQL-Transaktion</param>
        ''' <param name="EventCnt">Anzahl der Datensätze für Events </param>
        ''' <returns><c>true</c> wenn erfolgreich, ansonsten <c>false</c></returns>
        Private Function pvtTableRawRestore(ByRef CNN As DbConnection, ByVal TblShtInf As KsDbTableShortInfo, _
                                           ByVal CheckHash As Boolean, ByVal TransCntr As Integer, _
                                           ByVal EventCnt As Integer) As Boolean
            Dim xReturn As Boolean
            Dim oSR As System.IO.StreamReader = Nothing
            Dim xCmd As DbCommand = Nothing
            Dim xDataInfo As KsDbTableFileInfo = Nothing
            Try
                xReturn = True
                _LastExcept = Nothing
                ' -1 until the header provides the row count.
                Dim lngNeededRows As Long = -1
                If TblShtInf Is Nothing Then
                    AddLogEntry(New ApplicationException("Kein gültiges Tabellen-Kurzinformationsobjekt übergeben!"))
                    xReturn = False
                    Exit Try
                End If
                If TblShtInf.TableFile Is Nothing Then
                    AddLogEntry(New ApplicationException("Kurzinfo-Objekt von """ & TblShtInf.GetLogInfoName & _
                                                         """ enthält keine gültige Datendateiangabe!"))
                    xReturn = False
                    Exit Try
                Else
                    If Not TblShtInf.TableFile.Exists Then
                        AddLogEntry(New ApplicationException("Die Datendatei für Tabelle """ & TblShtInf.GetLogInfoName & _
                                                             """ existiert nicht (""" & TblShtInf.TableFile.FullName & """)"))
                        xReturn = False
                        Exit Try
                    End If
                End If
                _InfoClass.Action = "Rückschreiben von Tabelle """ & TblShtInf.GetLogInfoName & """"
                ' With CheckHash set, the file hash must equal the value stored in the short info.
                ' That value was taken from the database info file.
                If CheckHash Then
                    If _FireEvents Then
                        RaiseEvent DbBackupProgress(Me, New KsDbBackupProgressEventArgs _
                                                   (KsDbBackupActionTypes.CheckAction, _
                                                    "Prüfe Dateikonsistenz für Tabelle """ & TblShtInf.GetLogInfoName & """)"))
                    End If
                    Dim xHash As String = String.Empty
                    If Not MakeFileHash(TblShtInf.TableFile, xHash) Then
                        If Not _InfoClass.Abort Then
                            AddLogEntry(New ApplicationException _
                                        ("ABBRUCH: Hash für Datei """ & TblShtInf.TableFile.FullName & """ konnte nicht erstellt werden."))
                        End If
                        xReturn = False
                        Exit Try
                    Else
                        If Not xHash = TblShtInf.HashCode Then
                            AddLogEntry(New ApplicationException("ABBRUCH: Hashes für Tabelle """ & _
                                                                 TblShtInf.GetLogInfoName & """ stimmen nicht überein (Datei: """ & xHash & _
                                                                 """, Info: """ & TblShtInf.HashCode & """)"))
                            xReturn = False
                            Exit Try
                        End If
                    End If
                End If
                xDataInfo = New KsDbTableFileInfo
                Dim xException As Exception = Nothing
                ' The header provides the fields, row count, date format, table name and
                ' auto-increment flag used below.
                If Not xDataInfo.FromTableFile(TblShtInf.TableFile, xException) Then
                    AddLogEntry(xException)
                    AddLogEntry("ABBRUCH: Lesen des Tabellenkopfes von """ & TblShtInf.GetLogInfoName & """ fehlgeschlagen!")
                    xReturn = False
                    Exit Try
                End If
                _InfoClass.ValueMaximum = xDataInfo.RowCount
                lngNeededRows = xDataInfo.RowCount
                If _DbHandler Is Nothing Then
                    AddLogEntry(New ApplicationException("Keine gültige Datenbankbehandlung vorhanden!"))
                    xReturn = False
                    Exit Try
                End If

                Dim xInsertStmnt As String = String.Empty
                ' The handler builds the INSERT text from the header. The per-line parameters must
                ' follow its column order.
                If Not _DbHandler.RestoreInsertStringGen(xDataInfo, xInsertStmnt) Then
                    AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Erstellen der INSERT-Zeichenfolge FEHLGESCHLAGEN!"))
                    xReturn = False
                    Exit Try
                End If
                ' The data file is opened through the header info, and the header is skipped up to
                ' the exact schema end marker.
                oSR = xDataInfo.TableFile.OpenText
                Dim xVal As String = Nothing
                Dim xFndSchemaEnd As Boolean = False
                Do
                    xVal = oSR.ReadLine
                    xFndSchemaEnd = If(xVal IsNot Nothing AndAlso xVal.Equals(cTknSchemaEnde), True, False)
                Loop Until xFndSchemaEnd Or xVal Is Nothing
                If Not xFndSchemaEnd Then
                    AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Fehler im Datenformat (kein Ende des Informationsblocks!)"))
                    xReturn = False
                    Exit Try
                End If

                ' This method gets its own command from the handler. That command is disposed here
                ' on success, in the failure paths and in Catch.
                xCmd = _DbHandler.GetCommand
                Dim xFndDataRowStart As Boolean = False 'True wenn eine neue Daten-Datenzeile anfängt
                Dim xFndDataRowEnd As Boolean = False 'True wenn eine Datendatenzeile zu Ende ist
                xVal = Nothing
                Dim xParameter As DbParameter = Nothing 'Parameterfeld für den Schreibvorgang
                Dim xFields As List(Of KsDbFieldInfo) = xDataInfo.Fields
                Dim lngCurrentRow As Long = 0
                If _InfoClass.Abort Then
                    AddLogEntry("ABBRUCH: Anforderung durch Schnittstelle!")
                    xReturn = False
                    Exit Try
                End If
                With xCmd
                    .CommandText = xInsertStmnt
                    .CommandType = CommandType.Text
                    .Connection = CNN
                    ' TransCntr above 0 wraps inserts in transactions of that many rows. With 0,
                    ' each INSERT stands alone.
                    If TransCntr > 0 Then .Transaction = CNN.BeginTransaction
                    If xDataInfo.TableHasAutoIncr Then
                        ' Identity switching uses the table name from the file header, not the
                        ' name in the short info.
                        If Not _DbHandler.IdentityHandler(xCmd, xDataInfo.TableName, True) Then
                            AddLogEntry(xException)
                            AddLogEntry(New ApplicationException _
                                        ("ABBRUCH des Rückschreibens: Autonummerierung konnte nicht ausgeschaltet werden."))
                            If Not .Transaction Is Nothing Then
                                AddLogEntry("Transaktion wird zurückgenommen!")
                                .Transaction.Rollback()
                                AddLogEntry("Transaktion wird abgeräumt!")
                                .Transaction.Dispose()
                            End If
                            AddLogEntry("Befehlsobjekt wird abgeräumt!")
                            .Dispose()
                            xReturn = False
                            Exit Try
                        End If
                    End If
                End With
                Dim xrows As Integer = 0
                ' Same line state machine as pvtTableRestore. Lines outside blocks are ignored,
                ' inner lines become parameters, and the end marker executes.
                Do
                    'Schleife über alle Zeilen, die einzulesen sind
                    xCmd.CommandText = xInsertStmnt
                    xVal = oSR.ReadLine()
                    If Not xFndDataRowStart Then
                        'Solange warten bis der Tabellen-Infoblock zu Ende ist
                        xFndDataRowStart = If(xVal IsNot Nothing AndAlso xVal.Equals(cTknDataRowStart), True, False)
                    Else
                        If Not String.IsNullOrEmpty(xVal) Then
                            'Nur wenn die Zeichenfolge nicht leer ist, auswerten
                            xFndDataRowEnd = xVal.Equals(cTknDataRowEnd)

                            If xFndDataRowEnd Then
                                'Ende der Datensatzdaten erreicht, Daten absetzen
                                xFndDataRowStart = False
                                xFndDataRowEnd = False
                                xrows = xCmd.ExecuteNonQuery
                                lngCurrentRow += 1
                                ' Segments close after every TransCntr rows, or on abort. Identity
                                ' inserts are switched off first, then the segment is committed or
                                ' rolled back.
                                If Not xCmd.Transaction Is Nothing AndAlso (lngCurrentRow Mod TransCntr = 0 Or _InfoClass.Abort) Then
                                    If xDataInfo.TableHasAutoIncr Then
                                        If Not _DbHandler.IdentityHandler(xCmd, xDataInfo.TableName, False) Then
                                            AddLogEntry(xException)
                                            AddLogEntry(New ApplicationException _
                                                        ("ABBRUCH des Rückschreibens: Rücksetzen des!"))
                                            If Not xCmd.Transaction Is Nothing Then
                                                AddLogEntry("Transaktion wird zurückgenommen!")
                                                xCmd.Transaction.Rollback()
                                                AddLogEntry("Transaktion wird abgeräumt!")
                                                xCmd.Transaction.Dispose()
                                            End If
                                            AddLogEntry("Befehlsobjekt wird abgeräumt!")
                                            xCmd.Dispose()
                                            xReturn = False
                                            Exit Try
                                        End If
                                    End If
                                    If _InfoClass.Abort Then
                                        AddLogEntry("ABBRUCH: Anforderung über Schnittstelle!")
                                        xCmd.Transaction.Rollback()
                                    Else
                                        xCmd.Transaction.Commit()
                                    End If
                                    If Not xCmd.Transaction Is Nothing Then
                                        Try
                                            xCmd.Transaction.Dispose()
                                        Catch xInnerEx As Exception
                                            'Fehler verwerfen!
                                        End Try
                                    End If
                                    xCmd.Transaction = Nothing
                                End If
                                If _InfoClass.Abort Then
                                    Exit Do
                                End If
                                ' Parameters are cleared after each executed row, so the next
                                ' block starts empty.
                                xCmd.Parameters.Clear()
                                If _FireEvents And EventCnt > 0 Then
                                    If lngCurrentRow Mod EventCnt = 0 Then
                                        Dim xDbProgressArgs As _
                                            New KsDbBackupProgressEventArgs(KsDbBackupActionTypes.TableAction, _
                                                                            "Wiederherstellung", lngCurrentRow, lngNeededRows)
                                        RaiseEvent DbBackupProgress(Me, xDbProgressArgs)
                                        If xDbProgressArgs.Abort Then
                                            _InfoClass.Abort = True
                                            AddLogEntry("ABBRUCH: Anforderung über Ereignisbehandlung!")
                                            Exit Do
                                        End If
                                    End If
                                End If
                                ' A new transaction, with identity inserts on again, opens right
                                ' after each closed segment.
                                If TransCntr > 0 And xCmd.Transaction Is Nothing Then
                                    xCmd.Transaction = CNN.BeginTransaction
                                    If xDataInfo.TableHasAutoIncr Then
                                        If Not _DbHandler.IdentityHandler(xCmd, xDataInfo.TableName, True) Then
                                            AddLogEntry(xException)
                                            AddLogEntry(New ApplicationException _
                                                        ("ABBRUCH des Rückschreibens: Autonummerierung konnte nicht ausgeschaltet werden."))
                                            If Not xCmd.Transaction Is Nothing Then
                                                AddLogEntry("Transaktion wird zurückgenommen!")
                                                xCmd.Transaction.Rollback()
                                                AddLogEntry("Transaktion wird abgeräumt!")
                                                xCmd.Transaction.Dispose()
                                            End If
                                            AddLogEntry("Befehlsobjekt wird abgeräumt!")
                                            xCmd.Dispose()
                                            xReturn = False
                                            Exit Try
                                        End If
                                    End If
                                End If
                            Else
                                ' Each non-marker line inside a block is turned into one parameter
                                ' by the handler.
                                If Not _DbHandler.RestoreParamHandler _
                                    (xVal, xFields, xDataInfo.DateFormat, _CI, xParameter) Then
                                    AddLogEntry(xException)
                                    AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Erstellen eines Parameters FEHLGESCHLAGEN!"))
                                    If Not xCmd.Transaction Is Nothing Then
                                        AddLogEntry("Transaktion wird zurückgenommen!")
                                        xCmd.Transaction.Rollback()
                                        AddLogEntry("Transaktion wird abgeräumt!")
                                        xCmd.Transaction.Dispose()
                                    End If
                                    AddLogEntry("Befehlsobjekt wird abgeräumt!")
                                    xCmd.Dispose()
                                    xReturn = False
                                    Exit Try
                                Else
                                    xCmd.Parameters.Add(xParameter)
                                End If
                            End If
                        End If
                    End If
                Loop Until xVal Is Nothing
                lngCurrentRow = lngCurrentRow + 1
                ' Rows left in an open segment at end of file are committed here, or rolled back
                ' after an abort.
                If Not xCmd.Transaction Is Nothing Then
                    'Wurde eine unvollendete Anzahl an Rückschreibungen zuvor behandelt, diese jetzt ab
                    'Zuvor: Autoincrement abschalten
                    If xDataInfo.TableHasAutoIncr Then
                        If Not _DbHandler.IdentityHandler(xCmd, xDataInfo.TableName, False) Then
                            AddLogEntry(xException)
                            AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Rücksetzen des!"))
                            If Not xCmd.Transaction Is Nothing Then
                                AddLogEntry("Transaktion wird zurückgenommen!")
                                xCmd.Transaction.Rollback()
                                AddLogEntry("Transaktion wird abgeräumt!")
                                xCmd.Transaction.Dispose()
                            End If
                            AddLogEntry("Befehlsobjekt wird abgeräumt!")
                            xCmd.Dispose()
                            xReturn = False
                            Exit Try
                        End If
                    End If
                    If _InfoClass.Abort Then
                        xCmd.Transaction.Rollback()
                    Else
                        xCmd.Transaction.Commit()
                    End If
                    If Not xCmd.Transaction Is Nothing Then
                        Try
                            xCmd.Transaction.Dispose()
                        Catch xInnerEx As Exception
                            'Fehler verwerfen!
                        End Try
                    End If
                    xCmd.Transaction = Nothing
                ElseIf xDataInfo.TableHasAutoIncr Then
                    If Not _DbHandler.IdentityHandler(xCmd, xDataInfo.TableName, False) Then
                        AddLogEntry(New ApplicationException("ABBRUCH des Rückschreibens: Rücksetzen des!"))
                        xCmd.Dispose()
                        xReturn = False
                        Exit Try
                    End If
                End If
                xCmd.Parameters.Clear()
                xCmd.Dispose()
                xReturn = Not _InfoClass.Abort
                Exit Try
            Catch xEx As Exception
                ' On an exception, identity inserts are switched off before the rollback. The
                ' result of that call is not checked.
                _LastExcept = xEx
                AddLogEntry(xEx)
                If Not xCmd Is Nothing Then
                    If Not xDataInfo Is Nothing Then
                        If xDataInfo.TableHasAutoIncr Then
                            _DbHandler.IdentityHandler(xCmd, xDataInfo.TableName, False)
                        End If
                    End If
                    If Not xCmd.Transaction Is Nothing Then
                        Try
                            AddLogEntry("FEHLER: Transaktion wird zurückgenommen!")
                            xCmd.Transaction.Rollback()
                            AddLogEntry("FEHLER: Transaktion wird abgeräumt!")
                            xCmd.Transaction.Dispose()
                        Catch xInEx As Exception
                            'Fehler verwerfen!
                            AddLogEntry(xInEx)
                        End Try
                    End If
                    AddLogEntry("Befehlsobjekt wird abgeräumt!")
                    xCmd.Dispose()
                End If
                xReturn = False
                Exit Try
            Finally
                If Not oSR Is Nothing Then
                    Try
                        oSR.Close()
                    Catch xInEx As Exception
                        AddLogEntry(xInEx)
                    End Try
                    Try
                        oSR.Dispose()
                    Catch xInEx As Exception
                        AddLogEntry(xInEx)
                    End Try
                End If
                _InfoClass.SetInfos(-1, -1, "")
            End Try
            Return xReturn
        End Function

        ''' <summary>Setzt die behandelnden Tabellen-Typen in der Datenbank-Info</summary>
        ''' <param name="DbInfo">Das zu bearbeitende Datenbank-Infoobjekt</param>
        ''' <returns><c>true</c> wenn erfolgreich, ansonsten <c>false</c></returns>
        Private Function pvtSetTablesToUse(ByRef DbInfo As KsDbDataBaseFileInfo) As Boolean
            Dim xReturn As Boolean
            Try
                xReturn = True
                ' An empty type list means no filtering: every table in the info object stays.
                If String.IsNullOrEmpty(_TableTypeList) Then
                    xReturn = True : Exit Try
                End If
                ' The list is split at semicolons, empty tokens are dropped, and types are
                ' lowercased and deduplicated through the collection keys. For example,
                ' "TABLE;view;;Table" gives the set {table, view}.
                Dim xTokens() As String = _TableTypeList.Split(";"c)
                Dim xInputTypeList As New Collection
                Dim xInputType As String
                For Each xInputType In xTokens
                    If Not String.IsNullOrEmpty(xInputType) Then
                        If Not xInputTypeList.Contains(xInputType.ToLower) Then
                            xInputTypeList.Add(xInputType.ToLower, xInputType.ToLower)
                        End If
                    End If
                Next xInputType
                ' A "*" entry anywhere in the list keeps every table.
                If xInputTypeList.Count = 0 Or xInputTypeList.Contains("*") Then
                    xReturn = True : Exit Try
                End If
                ' Names to remove are collected first and removed afterwards, so removing entries
                ' does not shift the indices of the loop that is still running.
                Dim xRemove As New Collection
                Dim xTbl As Integer
                For xTbl = 0 To DbInfo.TblInfCount - 1
                    ' A table stays only if its lowercased type is in the set. With "table", a
                    ' table of type "TABLE" stays and one of type "VIEW" is removed.
                    If Not xInputTypeList.Contains(DbInfo.Item(xTbl).TableType.ToLower) Then
                        xRemove.Add(DbInfo.Item(xTbl).TableName)
                    End If
                Next xTbl
                Dim xTblName As String
                For Each xTblName In xRemove
                    DbInfo.RemoveTblInfo(xTblName)
                Next xTblName
            Catch xEx As Exception
                AddLogEntry(xEx)
                xReturn = False
            End Try
            Return xReturn
        End Function

#Region "Schreiben von Logs"

        ''' <summary>Schreibt eine Protokollzeile in das Protokoll</summary>
        ''' <param name="Entry">Protokolltext</param>
        Private Sub AddLogEntry(ByVal Entry As String)
            ' Errors are swallowed, so logging never interrupts a backup or restore.
            Try
                SyncLock _LogData
                    'Datum, Uhrzeit, Startzeichenfolge zu Protokollzeile hinzufügen
                    _LogData.Enqueue(Date.UtcNow.ToString("dd/MM/yyyy HH:mm:ss:fff\ \-\ ") & Entry)
                End SyncLock
                ' The count is read after the lock is released. Reaching 500 entries triggers a
                ' write to LogFile.
                If _LogData.Count >= _LogEntries Then WriteLogs()
            Catch xEx As Exception
            End Try
        End Sub

        ''' <summary>Schreibt eine Protokollzeile mit serialisiertem Exception-Objekt ins Protokoll</summary>
        ''' <param name="Excpt">Exception-Objekt</param>
        Private Sub AddLogEntry(ByVal Excpt As Exception)
            Try
                ' A Nothing exception is ignored. This lets callers pass exception variables that
                ' may not have been set.
                If Excpt Is Nothing Then Exit Sub

                'Datum, Uhrzeit, Startzeichenfolge zu Protokollzeile hinzufügen
                Dim dtInfo As String = Date.UtcNow.ToString("dd/MM/yyyy HH:mm:ss:fff\ \-\ ")

                Dim xBase64Str As String = String.Empty
                ' The exception is serialized with BinaryFormatter and stored as Base64 on a
                ' second line, so it can be deserialized later. The Base64 text contains no line
                ' breaks.
                Dim xBinFContr As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim xStrm As New System.IO.MemoryStream
                Try
                    xBinFContr.Serialize(xStrm, Excpt)
                    xBase64Str = System.Convert.ToBase64String(xStrm.ToArray())
                Catch xEx As Exception
                    ' If serialization fails, a separate text entry is logged and only the message
                    ' line is kept.
                    AddLogEntry("FEHLER: Exception-Objekt konnte nicht serialisiert werden!")
                    xBase64Str = String.Empty
                End Try
                xStrm.Dispose()

                'Eintrag NICHT aufteilen!
                SyncLock _LogData
                    ' The message and Base64 lines go into one queue item. WriteLogs writes them
                    ' together and indents the second line.
                    If Not String.IsNullOrEmpty(xBase64Str) Then
                        _LogData.Enqueue(dtInfo & "FEHLER: " & Excpt.Message & vbCrLf & xBase64Str)
                    Else
                        _LogData.Enqueue(dtInfo & "FEHLER: " & Excpt.Message)
                    End If
                End SyncLock
                If _LogData.Count >= _LogEntries Then WriteLogs()
            Catch
            End Try
        End Sub

        ''' <summary>Schreibt die Logdaten in die Logdatei</summary>
        ''' <returns><c>true</c> wenn erfolgreich, ansonsten <c>false</c></returns>
        Private Function WriteLogs() As Boolean
            Dim xWriter As System.IO.StreamWriter = Nothing
            Try
                WriteLogs = True
                ' With an empty queue or no log file, WriteLogs returns True without writing. With
                ' no file, the entries stay queued.
                If _LogData.Count = 0 Then WriteLogs = True : Exit Try
                If _LogFile Is Nothing Then WriteLogs = True : Exit Try
                _LogFile.Refresh()
                ' The log folder is created only when neither the file nor its folder exists.
                If Not _LogFile.Exists AndAlso Not _LogFile.Directory.Exists Then _LogFile.Directory.Create()
                xWriter = _LogFile.AppendText
                Dim strTmp, strEntry As String
                Dim xEntry As System.IO.StringReader = Nothing
                strEntry = Nothing
                Dim xBegin As Boolean = False
                strTmp = String.Empty
                ' Entries are dequeued oldest first, and every entry is split into its lines.
                Do While _LogData.Count > 0
                    xEntry = New System.IO.StringReader(_LogData.Dequeue)
                    xBegin = False
                    Do
                        strEntry = xEntry.ReadLine()
                        ' The first line of an entry is written as is. Each further line is
                        ' prefixed with 26 spaces, the length of the "dd/MM/yyyy HH:mm:ss:fff - "
                        ' prefix, so it lines up under the message text.
                        If Not strEntry Is Nothing Then xWriter.WriteLine(strTmp & strEntry)
                        strTmp = "".PadRight(26)
                    Loop Until strEntry Is Nothing
                    strTmp = String.Empty
                Loop
                xWriter.Flush()
                Exit Try
            Catch xEx As Exception
                ' An error ends writing with False. Entries not yet dequeued stay in the queue.
                WriteLogs = False
                Exit Try
            Finally
                If Not xWriter Is Nothing Then
                    Try : xWriter.Flush()
                    Catch xInEx As Exception : End Try
                    Try : xWriter.Close()
                    Catch xInEx As Exception : End Try
                    Try : xWriter.Dispose()
                    Catch xInEx As Exception : End Try
                End If
            End Try
        End Function

        ''' <summary>Schreibt einen Hashwert mit Objektidentität und Objektgröße in eine Datei (Append!)</summary>
        ''' <param name="HashFile">Die zu beschreibende Hashdatei (APPEND)</param>
        ''' <param name="HashObj">Objekt der Behandlung, z.B. DATABASE.TABLE</param>
        ''' <param name="HashCode">Der berechnete Hashcode</param>
        ''' <param name="RowCount">Anzahl der Zeilen</param>
        ''' <returns><c>true</c> wenn erfolgreich, sonst <c>false</c></returns>
        Private Function AddFileHash(ByVal HashFile As System.IO.FileInfo, _
                                     ByVal HashObj As String, _
                                     ByVal HashCode As String, _
                                     ByVal RowCount As Long) As Boolean
            Dim xReturn As Boolean
            Dim xWriter As System.IO.StreamWriter = Nothing
            Try
                xReturn = True
                ' A Nothing hash file counts as success, and nothing is written.
                If HashFile Is Nothing Then xReturn = True : Exit Try
                If String.IsNullOrEmpty(HashObj) Then
                    AddLogEntry("Kein Hashobjekt angegeben")
                    xReturn = False
                    Exit Try
                End If
                If String.IsNullOrEmpty(HashCode) Then
                    AddLogEntry("Kein Hashcode angegeben")
                    xReturn = False
                    Exit Try
                End If
                HashFile.Refresh()
                If Not HashFile.Exists AndAlso Not HashFile.Directory.Exists Then HashFile.Directory.Create()
                xWriter = HashFile.AppendText
                ' One appended line per data file, for example "Orders.TXT : <hash>|1200". A row
                ' count of -1 means the count was unknown.
                xWriter.WriteLine(HashObj & " : " & HashCode & "|" & RowCount.ToString(_CI))
                xWriter.Flush()
            Catch xEx As Exception
                xReturn = False
                Exit Try
            Finally
                If Not xWriter Is Nothing Then
                    Try : xWriter.Flush()
                    Catch xInEx As Exception : End Try
                    Try : xWriter.Close()
                    Catch xInEx As Exception : End Try
                    Try : xWriter.Dispose()
                    Catch xInEx As Exception : End Try
                End If
            End Try
            Return xReturn
        End Function

#End Region

#Region "Hashcodes und Hashdateien"

        ''' <summary>Berechnet den Hashcode einer übergebenen Datei</summary>
        ''' <param name="xFileInfo">Zu behandelnde Datei</param>
        ''' <param name="Result">Der berechnete Hashcode (Base64)</param>
        ''' <returns><c>true</c> wenn erfolgreich, sonst <c>false</c></returns>
        Private Function MakeFileHash(ByVal xFileInfo As System.IO.FileInfo, _
                                      ByRef Result As String) As Boolean
            ' The file is hashed in blocks of 1 MiB (1,048,576 bytes).
            Const BlockSize As Integer = 1048576
            Dim xFileStream As System.IO.FileStream = Nothing
            Try
                MakeFileHash = True
                xFileInfo.Refresh()
                If Not xFileInfo.Exists Then MakeFileHash = False : Exit Try
                ' FileShare.None requires that no other handle is open on the file. This is why
                ' the backup methods close their writers before hashing.
                xFileStream = xFileInfo.Open(System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None)
                Dim xLenTotal As Long = xFileInfo.Length
                Dim xLenCurrent As Long = 0
                Dim xResult As New System.Text.StringBuilder
                Dim xBuffer(BlockSize - 1) As Byte
                Dim xRead As Integer
                ' Each block is hashed with SHA-1 and Base64-encoded. The encoded strings are
                ' concatenated, and that text is hashed again to give the result. A 2.5 MiB file
                ' gives three 28-character block hashes (84 characters), which become one
                ' 28-character result.
                Dim xSha As New System.Security.Cryptography.SHA1Managed
                Do
                    'Hash in kleinen Blöcken erzeugen
                    xRead = xFileStream.Read(xBuffer, 0, BlockSize)
                    If xRead > 0 Then
                        xResult.Append(System.Convert.ToBase64String(xSha.ComputeHash(xBuffer, 0, xRead)))
                    End If
                    ' The loop stops after the first read shorter than a block. A file of exactly
                    ' 2 MiB reads 1 MiB, 1 MiB and then 0 bytes, and the empty read adds no block
                    ' hash.
                    xLenCurrent += xRead
                    ' With events on, one HashAction event per block reports the bytes read so far
                    ' against the file length.
                    If _FireEvents Then RaiseEvent DbBackupProgress(Me, _
                            New KsDbBackupProgressEventArgs(KsDbBackupActionTypes.HashAction, "Erstelle Hashcode", _
                                            xLenCurrent, xLenTotal))
                Loop While xRead >= BlockSize
                'Liste der Hashcodes nochmal hashen...
                Result = System.Convert.ToBase64String(xSha.ComputeHash _
                    ((New System.Text.ASCIIEncoding).GetBytes(xResult.ToString)))
                Exit Try
            Catch xEx As Exception
                AddLogEntry(xEx)
                MakeFileHash = False
                Exit Try
            Finally
                If Not xFileStream Is Nothing Then
                    Try : xFileStream.Close()
                    Catch xInEx As Exception : End Try
                    Try : xFileStream.Dispose()
                    Catch xInEx As Exception : End Try
                End If
            End Try
        End Function

        ''' <summary>Prüft den Hashwert einer Datei gegen einen Hashwert einer Hashdatei</summary>
        ''' <param name="DataFile">Datendatei</param>
        ''' <param name="HashFile">Die Hashdatei</param>
        ''' <param name="RowCount">Zeilenanzahl (bei erstellten Tabellen)</param>
        ''' <returns><c>true</c> wenn erfolgreich, ansonsten <c>false</c></returns>
        Private Function CheckFileHash(ByVal DataFile As System.IO.FileInfo, _
                                            ByVal HashFile As System.IO.FileInfo, _
                                            ByRef RowCount As Long) As Boolean
            Try
                CheckFileHash = True
                _LastExcept = Nothing
                ' Every precondition failure returns False with a log entry.
                If DataFile Is Nothing Then
                    AddLogEntry("Es wurde keine Datendatei übergeben.")
                    Return False
                End If
                AddLogEntry("Prüfe Hashcode """ & DataFile.FullName & """")
                DataFile.Refresh()
                If Not DataFile.Exists Then
                    AddLogEntry("Die Daten-Datei """ & DataFile.FullName & """ konnte nicht gefunden werden!")
                    Return False
                End If
                HashFile.Refresh()
                If Not HashFile.Exists Then
                    AddLogEntry("Die Hashcode-Datei """ & HashFile.FullName & """ konnte nicht gefunden werden!")
                    Return False
                End If
                Dim oSR As System.IO.StreamReader = HashFile.OpenText
                Dim xLine As String = Nothing
                Dim xHashCode As String = String.Empty
                ' The search key is the lowercased file name plus " : ", so matching ignores case.
                ' The loop reads to the end, so when a name appears several times, the last line
                ' wins.
                Dim xFindname As String = DataFile.Name.ToLower & " : "
                Dim intRowCount As Integer
                Do
                    xLine = oSR.ReadLine()
                    If Not String.IsNullOrEmpty(xLine) Then
                        If xLine.ToLower.StartsWith(xFindname) Then
                            xHashCode = xLine.Substring(xFindname.Length).Trim
                            ' The text after the key is split at "|". "abc|1200" gives the hash
                            ' "abc" and RowCount 1200. Without "|", the whole text is the hash and
                            ' RowCount is -1. A count that does not parse also gives -1.
                            intRowCount = xHashCode.IndexOf("|")
                            If intRowCount < 0 Then
                                RowCount = -1
                            Else
                                If Not Long.TryParse(xHashCode.Substring(intRowCount + 1), RowCount) Then RowCount = -1
                                xHashCode = xHashCode.Substring(0, intRowCount)
                            End If
                        End If
                    End If
                Loop Until xLine Is Nothing
                oSR.Close()
                oSR.Dispose()
                ' No matching line leaves the hash empty, which is a failure. RowCount then keeps
                ' the value the caller passed in.
                If String.IsNullOrEmpty(xHashCode) Then
                    AddLogEntry("Es wurde kein Hashcode gefunden!")
                    Return False
                End If
                Dim DataHash As String = String.Empty
                DataFile.Refresh()
                If Not DataFile.Exists Then
                    AddLogEntry("Die Datei-Datei (2) """ & DataFile.FullName & """ konnte nicht gefunden werden!")
                    Return False
                End If
                ' The data file is hashed again with MakeFileHash and compared exactly with the
                ' listed Base64 text.
                If Not MakeFileHash(DataFile, DataHash) Then
                    AddLogEntry("Es konnte kein Hashcode für die Datei """ & DataFile.FullName & _
                                """ berechnet werden")
                    Return False
                End If
                If Not DataHash.Equals(xHashCode) Then
                    AddLogEntry("Die Hashcodes stimmen nicht überein! (Daten: """ & DataHash & """, Kode-Datei: """ & _
                                xHashCode & """)")
                    Return False
                Else
                    Return True
                End If
                Exit Try
            Catch xEx As Exception
                _LastExcept = xEx
                AddLogEntry(xEx)
                Return False
            End Try
        End Function

#End Region

        ''' <summary>Wandelt einen Wert in eine Zeichenfolge um, insbesondere BLOBS über Base64 Code</summary>
        ''' <param name="Data">Mit GetValue ausgelesener Wert</param>
        ''' <param name="Result">Die Zeichenfolge</param>
        ''' <returns><c>true</c> wenn die Übertragung erfolgreich war, ansonsten <c>false</c></returns>
        Private Function DataToString(ByVal Data As Object, ByRef Result As String) As Boolean
            Try
                DataToString = True
                Result = String.Empty
                ' Select Case True picks the first matching TypeOf branch. For example, Integer 42
                ' gives "42", Double 1.5 gives "1.5", True gives "1" and DBNull gives "NULL".
                Select Case True
                    Case TypeOf Data Is Byte
                        Result = CType(Data, Byte).ToString(_CI)
                    Case TypeOf Data Is Byte()
                        Result = System.Convert.ToBase64String(CType(Data, Byte()))
                    Case TypeOf Data Is SByte
                        Result = CType(Data, SByte).ToString(_CI)
                    Case TypeOf Data Is SByte()
                        Result = System.Convert.ToBase64String(CType(Data, Byte()))
                    Case TypeOf Data Is Short
                        Result = CType(Data, Short).ToString(_CI)
                    Case TypeOf Data Is Integer
                        Result = CType(Data, Integer).ToString(_CI)
                    Case TypeOf Data Is Long
                        Result = CType(Data, Long).ToString(_CI)
                    Case TypeOf Data Is UShort
                        Result = CType(Data, UShort).ToString(_CI)
                    Case TypeOf Data Is UInteger
                        Result = CType(Data, UInteger).ToString(_CI)
                    Case TypeOf Data Is ULong
                        Result = CType(Data, ULong).ToString(_CI)
                    Case TypeOf Data Is Single
                        Result = CType(Data, Single).ToString(_CI)
                    Case TypeOf Data Is Double
                        Result = CType(Data, Double).ToString(_CI)
                    Case TypeOf Data Is Date
                        ' Dates use cFmtTime with the invariant culture, so the separators stay
                        ' the same on every machine.
                        Result = CType(Data, Date).ToString(cFmtTime, _CI)
                    Case TypeOf Data Is Decimal
                        Result = CType(Data, Decimal).ToString(_CI)
                    Case TypeOf Data Is String
                        ' Strings are stored as Base64 of their UTF-8 bytes. A text value "NULL"
                        ' therefore cannot be mistaken for the DBNull marker.
                        Result = System.Convert.ToBase64String(_Enc.GetBytes(CType(Data, String)))
                    Case TypeOf Data Is Boolean
                        If CType(Data, Boolean) Then
                            Result = "1"
                        Else
                            Result = "0"
                        End If
                    Case TypeOf Data Is DBNull
                        Result = "NULL"
                    Case TypeOf Data Is Guid
                        ' A Guid is stored as the Base64 form of its 16-byte ToByteArray, which is
                        ' 24 characters.
                        Result = System.Convert.ToBase64String(CType(Data, Guid).ToByteArray)
                    Case Else
                        ' Unlisted types, such as TimeSpan or DateTimeOffset, are logged and give
                        ' False, which aborts the table backup. A Nothing value fails on GetType
                        ' and also ends in False through the Catch.
                        AddLogEntry("FEHLER: Unbekannter Datentyp [Type: " & Data.GetType.Name & "]")
                        DataToString = False
                End Select
            Catch xEx As Exception
                DataToString = False
            End Try
        End Function


    End Class
End Namespace
