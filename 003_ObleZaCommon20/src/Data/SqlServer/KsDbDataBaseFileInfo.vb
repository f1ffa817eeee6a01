' Holds the header data of one database backup (program, start and end time, source, database name
' and ordinal) together with a sorted list of per-table short infos, and writes both as a tagged
' text file into the backup directory. Table infos enter through AddTblInfo, which checks the
' database name, merges duplicates by table name and hands each new entry this object's log
' delegates, culture and directory. After every change the list is re-sorted with the nested
' comparer. The DbDirectory setter pushes a changed directory into all entries, and WriteToFile
' emits a DBaseInfo block followed by a TableInfo block that each entry fills through
' ToDataStream, while errors are caught and passed to the optional log delegates rather than
' thrown.
Option Explicit On
Option Infer Off
Imports System.IO
Namespace Data.SqlServer
Public Class KsDbDataBaseFileInfo
    ''' <summary>
    ''' Appended by WriteToFile only when the database name has no extension of its own.
    ''' </summary>
    Public Const cDefaultExtension As String = ".KDI"
    Private Const cTknDBaseStart As String = "<DBaseInfo>"
    Private Const cTknDBaseEnde As String = "</DBaseInfo>"
    Private Const cTknInfoStart As String = "<TableInfo>"
    Private Const cTknInfoEnde As String = "</TableInfo>"
    ''' <summary>
    ''' Used with the Culture setting for both backup timestamps, with six digits of fractional
    ''' seconds.
    ''' </summary>
    Public Const cDateTimeFormat As String = "dd/MM/yyyy HH:mm:ss.ffffff"
    ''' <summary>
    ''' Label prefixes for the header lines inside the DBaseInfo block; each is written directly
    ''' followed by its value, with no separator.
    ''' </summary>
    Private Const cBckTknProg As String = "Backup-Programm:"
    Private Const cBckTknStart As String = "Backup-Beginn:"
    Private Const cBckTknEnde As String = "Backup-Ende:"
    Private Const cBckTknSource As String = "Datenquelle:"
    Private Const cBckTknDbName As String = "Datenbank:"
    Private Const cBckTknDbOrdn As String = "Datenbanknr:"

    Private _BckProg As String
    Private _BckStrt As DateTime
    Private _BckEnde As DateTime
    Private _BckSource As String

    Private _DbName As String
    Private _DbOrdinal As Integer
    ''' <summary>
    ''' Re-sorted by TblShtInfComparer after every add, update and removal, so indexes used with
    ''' Item and RemoveTblInfo refer to sorted positions.
    ''' </summary>
    Private _TblInfos As List(Of KsDbTableShortInfo)

    ''' <summary>
    ''' Backup directory handed to each table entry through SetTableFile; changing it through
    ''' DbDirectory updates the existing entries.
    ''' </summary>
    Private _DbDir As DirectoryInfo
    ''' <summary>
    ''' Delegate 1 receives text messages and delegate 2 receives exceptions; both are optional and
    ''' are passed on to entries added later.
    ''' </summary>
    Private _DlgtLog1 As KsDbAddToLogDelegate1
    Private _DlgtLog2 As KsDbAddToLogDelegate2
    ''' <summary>
    ''' Format provider for the timestamps and the ordinal in the written file; it is also copied
    ''' onto each newly added table entry.
    ''' </summary>
    Private _CI As Globalization.CultureInfo
    '
    '# Eigenschaft zum Setzen des Log-Delegates
    '------------------------------------------
    Public WriteOnly Property LogDelegate1() As KsDbAddToLogDelegate1
        Set(ByVal value As KsDbAddToLogDelegate1)
            _DlgtLog1 = value
        End Set
    End Property
    '
    '# Eigenschaft zum Setzen des Log-Delegates
    '------------------------------------------
    Public WriteOnly Property LogDelegate2() As KsDbAddToLogDelegate2
        Set(ByVal value As KsDbAddToLogDelegate2)
            _DlgtLog2 = value
        End Set
    End Property
    '
    '# Culture der Kurzinfo-Tabelle
    '-------------------------------
    Public WriteOnly Property Culture() As Globalization.CultureInfo
        Set(ByVal value As Globalization.CultureInfo)
            ' Nothing falls back to the invariant culture, so once this setter has run the
            ' formatting calls in WriteToFile get a non-null provider.
            If value Is Nothing Then
                _CI = Globalization.CultureInfo.InvariantCulture
            Else
                _CI = value
            End If
        End Set
    End Property
    '
    '# Bezeichnung des Backup-Programms
    '-----------------------------------
    Public Property BackupProgram() As String
        Get
            Return _BckProg
        End Get
        Set(ByVal value As String)
            ' Concatenating with an empty string turns Nothing into "" before Trim, so after a set
            ' the stored value is never Nothing; DataSource and DbName use the same pattern.
            _BckProg = (String.Empty & value).Trim
        End Set
    End Property
    '
    '# Eigenschaft zum Setzen des Backup-Beginns
    '-------------------------------------------
    Public Property BackupStart() As DateTime
        Get
            Return _BckStrt
        End Get
        Set(ByVal value As DateTime)
            _BckStrt = value
        End Set
    End Property
    '
    '# Eigenschaft zum Setzen des Backup-Endes
    '------------------------------------------
    Public Property BackupEnd() As DateTime
        Get
            Return _BckEnde
        End Get
        Set(ByVal value As DateTime)
            _BckEnde = value
        End Set
    End Property
    '
    '# Bezeichnung der Backup-Quelle
    '-------------------------------
    Public Property DataSource() As String
        Get
            Return _BckSource
        End Get
        Set(ByVal value As String)
            _BckSource = (String.Empty & value).Trim
        End Set
    End Property
    '
    '# Name der Datenbank
    '---------------------
    Public Property DbName() As String
        Get
            Return _DbName
        End Get
        Set(ByVal value As String)
            _DbName = (String.Empty & value).Trim
        End Set
    End Property
    '
    '# Ordnungszahl der Datenbank
    '-----------------------------
    Public Property DbOrdinal() As Integer
        Get
            Return _DbOrdinal
        End Get
        Set(ByVal value As Integer)
            ' Any negative ordinal collapses to -1, so -5 is stored as -1 and -1 is the only
            ' negative value this setter keeps.
            If value < 0 Then value = -1
            _DbOrdinal = value
        End Set
    End Property
    '
    '# Verzeichnis des Backups
    '--------------------------
    Public Property DbDirectory() As DirectoryInfo
        Get
            Return _DbDir
        End Get
        Set(ByVal value As DirectoryInfo)
            ' Runs before the assignment so that CheckDir can compare the old directory, still
            ' held in _DbDir, with the new one.
            CheckDir(_DbDir, value)
            _DbDir = value
        End Set
    End Property
    '
    '# Löscht alle vorhandenen Tabelleninformationen
    '--------------------------------------------
    Public Sub ClearTblInf()
        Try
            ' Detaches the log delegates from every entry before dropping it, so entries still
            ' referenced elsewhere stop reporting through this object's logs.
            For Each tmpTblInfo As KsDbTableShortInfo In _TblInfos
                tmpTblInfo.LogDelegate1 = Nothing
                tmpTblInfo.LogDelegate2 = Nothing
            Next
            _TblInfos.Clear()
        Catch ex As Exception
            AddToLog(ex)
        End Try
    End Sub
    '
    '# Gibt die Anzahl der vorhandenen Tabelleninformationen zurück
    '-----------------------------------------------------
    Public ReadOnly Property TblInfCount() As Integer
        Get
            Return _TblInfos.Count
        End Get
    End Property
    '
    '# Fügt eine Tabelleninformationen hinzu. Sortiert dabei nach der Tabellenordnung und Datenbankordnung
    '------------------------------------------------------------------------------
    Public Function AddTblInfo(ByVal TblInfo As KsDbTableShortInfo) As Boolean
        Dim bolSuccss As Boolean = True
        Try
            ' Rejects entries without a table name, because the name is the key for duplicate
            ' detection and for removal by name.
            If String.IsNullOrEmpty(TblInfo.TableName) Then
                AddToLog(New ApplicationException("Kein gültiger Tabellenname bei Kurzinfo!"))
                bolSuccss = False
                Return bolSuccss
            End If
            ' Database names are compared ignoring case; an entry that belongs to another database
            ' is logged and refused.
            If Not TblInfo.DbName.ToLower.Equals(DbName.ToLower) Then
                AddToLog(New ApplicationException("Datenbanknamen stimmen nicht überein! (Datenbank: """ & _DbName & """, Tabelle: """ & TblInfo.DbName & """)"))
                bolSuccss = False
                Return bolSuccss
            End If

            ' A name match, ignoring case, updates the existing entry in place instead of adding a
            ' second one. The passed object is not stored and gets no delegates or culture, and
            ' the existing entry keeps its own. Because the ordinals may change, the list is
            ' re-sorted.
            For Each tmpTblInfo As KsDbTableShortInfo In _TblInfos
                If tmpTblInfo.TableName.ToLower.Equals(TblInfo.TableName.ToLower) Then
                    AddToLog("Tabelleninfo """ & TblInfo.TableName & """ ist bereits vorhanden. Aktalisiere Daten!")
                    tmpTblInfo.DbOrdinal = TblInfo.DbOrdinal
                    tmpTblInfo.FileName = TblInfo.FileName
                    tmpTblInfo.HashCode = TblInfo.HashCode
                    tmpTblInfo.RowCount = TblInfo.RowCount
                    tmpTblInfo.TableOrdinal = TblInfo.TableOrdinal
                    ' Re-resolves the table file against the current directory, since the file
                    ' name may have changed.
                    tmpTblInfo.SetTableFile(_DbDir)
                    _TblInfos.Sort(New TblShtInfComparer)
                    bolSuccss = True
                    Return bolSuccss
                End If
            Next

            ' A new entry takes on this object's logging, culture and directory before it is
            ' inserted.
            TblInfo.LogDelegate1 = _DlgtLog1
            TblInfo.LogDelegate2 = _DlgtLog2
            TblInfo.Culture = _CI
            TblInfo.SetTableFile(_DbDir)
            _TblInfos.Add(TblInfo)
            ' Sorting after each insert keeps indexes aligned with the comparer order that is also
            ' used when writing.
            _TblInfos.Sort(New TblShtInfComparer)
        Catch ex As Exception
            AddToLog(ex)
            bolSuccss = False
        End Try
        Return bolSuccss
    End Function
    '
    '# Löscht eine Infos aus der Liste der Tabelleninformationen. Sortiert dabei nach der Tabellenordnung und Datenbankordnung
    '-----------------------------------------------------------------------------------------
    Public Function RemoveTblInfo(ByVal Index As Integer) As Boolean
        Try
            RemoveTblInfo = True
            ' An index outside the list throws here; the catch logs the exception and turns it
            ' into a False result.
            _TblInfos(Index).LogDelegate1 = Nothing
            _TblInfos(Index).LogDelegate2 = Nothing
            _TblInfos.RemoveAt(Index)
            _TblInfos.Sort(New TblShtInfComparer)
        Catch ex As Exception
            AddToLog(ex)
            RemoveTblInfo = False
        End Try
    End Function
    '
    '# Löscht eine Info aus der Liste der Tabelleninformationen. Sortiert dabei nach der Tabellenordnung und Datenbankordnung. Anhand des Tabellennamens
    '-----------------------------------------------------------------------------------------
    Public Function RemoveTblInfo(ByVal TblName As String) As Boolean
        Try
            ' Stays True even when no entry matches the name, so the result only signals whether
            ' an exception occurred.
            RemoveTblInfo = True
            Dim tmpTblInfo As KsDbTableShortInfo = Nothing
            For Each chkTblInfo As KsDbTableShortInfo In _TblInfos
                If chkTblInfo.TableName.ToLower = TblName.ToLower Then
                    tmpTblInfo = chkTblInfo
                    Exit For
                End If
            Next
            If tmpTblInfo IsNot Nothing Then
                _TblInfos.Remove(tmpTblInfo)
                tmpTblInfo.LogDelegate1 = Nothing
                tmpTblInfo.LogDelegate2 = Nothing
            End If
            _TblInfos.Sort(New TblShtInfComparer)
        Catch ex As Exception
            AddToLog(ex)
            RemoveTblInfo = False
        End Try
    End Function
    '
    '# Gibt die Tabelleninformationen an einem spezifischen (Sortier-)Index zurück
    '------------------------------------------------------------------
    Default Public ReadOnly Property Item(ByVal Index As Integer) As KsDbTableShortInfo
        Get
            Try
                ' Out-of-range indexes, which on an empty list means every index, return Nothing
                ' instead of throwing.
                If Index < 0 Or Index > _TblInfos.Count - 1 Then
                    Item = Nothing
                    Exit Property
                End If
                Item = _TblInfos(Index)
            Catch ex As Exception
                AddToLog(ex)
                Item = Nothing
            End Try
        End Get
    End Property
    '
    '# Öffentliche Funktion zum Schreiben der aktuellen Datei. Dabei das Verzeichnis für das neue Backup angeben
    '--------------------------------------------------------------------------------------------------
    Public Function WriteToFile(ByVal Dir As DirectoryInfo) As Boolean
        Try
            ' Going through the property rather than the field lets CheckDir update the entries'
            ' table files before anything is written.
            DbDirectory = Dir
            WriteToFile = WriteToFile()
        Catch ex As Exception
            AddToLog(ex)
            WriteToFile = False
        End Try
    End Function
    '
    '# Öffentliche Funktion zum Schreiben der aktuellen Datei. Dabei das Verzeichnis verwenden, das bereits vorhanden ist
    '------------------------------------------------------------------------------------------
    Public Function WriteToFile() As Boolean
        Dim swWrite As StreamWriter = Nothing
        Dim pbFehler As Boolean = False
        Dim fiFile As FileInfo = Nothing
        Try
            WriteToFile = True
            ' The path is the backup directory plus the database name. For example, DbName "Sales"
            ' gives "Sales.KDI", while "Sales.bak" keeps its own extension and gets none added.
            Dim strFullName As String = _DbDir.FullName & Path.DirectorySeparatorChar & DbName
            If String.IsNullOrEmpty(Path.GetExtension(strFullName)) Then
                strFullName &= cDefaultExtension
            End If
            fiFile = New FileInfo(strFullName)
            If Not fiFile.Directory.Exists Then
                fiFile.Directory.Create()
            End If
            ' An existing file is deleted and the FileInfo refreshed, so that AppendText starts a
            ' new, empty file instead of appending to old content.
            If fiFile.Exists Then
                fiFile.Delete()
            End If
            fiFile.Refresh()

            swWrite = fiFile.AppendText()
            ' Output layout is a DBaseInfo block with one labelled line per header value, then a
            ' TableInfo block holding whatever each entry's ToDataStream writes.
            swWrite.WriteLine(cTknDBaseStart)
            swWrite.WriteLine(cBckTknProg & BackupProgram)
            swWrite.WriteLine(cBckTknStart & BackupStart.ToString(cDateTimeFormat, _CI))
            swWrite.WriteLine(cBckTknEnde & BackupEnd.ToString(cDateTimeFormat, _CI))
            swWrite.WriteLine(cBckTknSource & DataSource)
            swWrite.WriteLine(cBckTknDbName & DbName)
            swWrite.WriteLine(cBckTknDbOrdn & DbOrdinal.ToString(_CI))
            swWrite.WriteLine(cTknDBaseEnde)
            swWrite.WriteLine(cTknInfoStart)

            ' Sorted again so the file lists the tables in comparer order even if ordinals were
            ' changed on entries after they were added.
            _TblInfos.Sort(New TblShtInfComparer)
            For Each tmpInfo As KsDbTableShortInfo In _TblInfos
                ' The first entry that reports failure stops the loop. The closing tag is still
                ' written, but pbFehler makes the Finally block delete the file.
                If Not tmpInfo.ToDataStream(swWrite) Then
                    pbFehler = True
                    Exit For
                End If
            Next

            swWrite.WriteLine(cTknInfoEnde)
            swWrite.Flush()
            swWrite.Close()
            swWrite.Dispose()
            ' Setting the writer to Nothing after a normal close keeps the Finally block from
            ' closing it a second time.
            swWrite = Nothing
            WriteToFile = Not pbFehler
        Catch ex As Exception
            pbFehler = True
            AddToLog(ex)
            WriteToFile = False
        Finally
            ' Only reached with a live writer after an exception; each cleanup call has its own
            ' Try, so a failure in one does not skip the others.
            If swWrite IsNot Nothing Then
                Try
                    swWrite.Flush()
                Catch ex As Exception
                End Try
                Try
                    swWrite.Close()
                Catch ex As Exception
                End Try
                Try
                    swWrite.Dispose()
                Catch ex As Exception
                End Try
            End If
            ' Any error, whether an exception or an entry that failed, removes the partly written
            ' file so that no incomplete info file remains.
            If fiFile IsNot Nothing Then
                If pbFehler Then
                    AddToLog("FEHLER: Lösche Datei """ & fiFile.FullName & """ nach Problemen beim Schreiben!")
                    fiFile.Delete()
                End If
            End If
        End Try
    End Function
    '
    '# Überprüft, ob sich das zu verwendende Verzeichnis geändert hat
    '--------------------------------------------------
    Private Sub CheckDir(ByVal _crntDir As DirectoryInfo, ByVal newDir As DirectoryInfo)
        Try
            ' The first two cases cover a null new directory: if both are null nothing happens,
            ' otherwise every table file is cleared. The fourth case is only reached when both
            ' directories are non-null, so reading FullName there never meets a null, and paths
            ' that are equal apart from case leave the entries untouched.
            Select Case True
                Case _crntDir Is Nothing And newDir Is Nothing
                Case Not _crntDir Is Nothing And newDir Is Nothing
                    For Each tmpInfo As KsDbTableShortInfo In _TblInfos
                        tmpInfo.TableFile = Nothing
                    Next
                Case _crntDir Is Nothing And Not newDir Is Nothing
                    For Each tmpInfo As KsDbTableShortInfo In _TblInfos
                        tmpInfo.SetTableFile(newDir)
                    Next
                Case Not _crntDir.FullName.ToLower.Equals(newDir.FullName.ToLower)
                    For Each tmpInfo As KsDbTableShortInfo In _TblInfos
                        tmpInfo.SetTableFile(newDir)
                    Next
            End Select
        Catch ex As Exception
            AddToLog(ex)
        End Try
    End Sub
    '
    '# Fügt den Log-Eintrag hinzu
    '-----------------------------
    Private Sub AddToLog(ByVal Message As String)
        ' Logging is optional; without a delegate the message is dropped silently.
        If _DlgtLog1 Is Nothing Then Exit Sub
        _DlgtLog1.Invoke(Message)
    End Sub
    '
    '# Fügt den Log-Eintrag hinzu
    '-----------------------------
    Private Sub AddToLog(ByVal Excpt As Exception)
        If _DlgtLog2 Is Nothing Then Exit Sub
        _DlgtLog2.Invoke(Excpt)
    End Sub
    '
    '##################################################################
    '###################
    '################### Privater Comparer für das Sortieren der 
    '###################  Tabelleninformationen
    '################### Sortiert zuerst nach Tabellenordnungs-
    '### nummer, dann nach Datenbank-Ordnungsnummer und zuletzt nach dem 
    '###################  Tabellennamen
    '##################################################################
    '
    '##########################################################################
    ' Class TblShtInfComparer
    '
    '# Privater Comparer für das Sortieren der Tabelleninformationen.
    ' Sortiert zuerst nach Tabellenordnungs-
    ' nummer, dann nach Datenbank-Ordnungsnummer und zuletzt nach dem 
    ' Tabellennamen
    '
    Private Class TblShtInfComparer
        Implements IComparer(Of KsDbTableShortInfo)
        ''' <summary>
        ''' Null entries sort before non-null ones. Otherwise entries are ordered by table ordinal,
        ''' then database ordinal, then table name using String.CompareTo, which is culture- and
        ''' case-sensitive, unlike the lowercase name matching in AddTblInfo. For example, entries
        ''' with table ordinals 2 and 1 come out as 1, 2 whatever their names.
        ''' </summary>
        Public Function Compare(ByVal x As KsDbTableShortInfo, ByVal y As KsDbTableShortInfo) As Integer Implements System.Collections.Generic.IComparer(Of KsDbTableShortInfo).Compare
            Select Case True
                Case x Is Nothing And y Is Nothing
                    Compare = 0
                Case Not x Is Nothing And y Is Nothing
                    Compare = 1
                Case x Is Nothing And Not y Is Nothing
                    Compare = -1
                Case Not x Is Nothing And Not y Is Nothing
                    Compare = x.TableOrdinal.CompareTo(y.TableOrdinal)
                    If Compare = 0 Then
                        Compare = x.DbOrdinal.CompareTo(y.DbOrdinal)
                        If Compare = 0 Then
                            Compare = x.TableName.CompareTo(y.TableName)
                        End If
                    End If
            End Select
        End Function
    End Class
    '# Class TblShtInfComparer
    '##########################################################################
    '
End Class
End Namespace
