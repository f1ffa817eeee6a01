' Provides the SQL Server implementation of IKsDbBackupSysInterface: it reads database and table
' metadata for a backup and turns backup text lines back into typed insert parameters for a
' restore. Callers get an open connection from GetConnection and then call the metadata methods.
' These gather schema data through DbConnection.GetSchema and ask BackupTableOrder for each
' table's position. On restore, RestoreInsertStringGen builds a parameterized INSERT whose
' placeholders are "@" plus each column name, and RestoreParamHandler produces one SqlParameter
' with that same name per data line; IdentityHandler and TriggerHandler wrap the inserts. Table
' order and trigger handling go to callbacks set through write-only properties, and errors are
' routed to two optional log delegates rather than thrown, so most methods report failure only as
' False or Nothing.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text

Namespace Data.SqlServer
''' <summary>
''' Datenbanktreiber für die Microsoft SQL-Servers (ab 2008)
''' </summary>
Public Class KsDbMsSqlHandler : Implements IKsDbBackupSysInterface
    ''' <summary>
    ''' Log-Delegat 1
    ''' </summary>
    Private _DlgtLog1 As KsDbAddToLogDelegate1 = Nothing

    ''' <summary>
    ''' Log-Delegat 2
    ''' </summary>
    Private _DlgtLog2 As KsDbAddToLogDelegate2 = Nothing

    ''' <summary>
    ''' Delegate für die Tabellenreihenfolge (Verbindungsobjekte werden übergeben)
    ''' </summary>
    Private _DlgtTblOrdr1 As KsDbBackupTableOrder

    ''' <summary>
    ''' Delegate für die Tabellenreihenfolge (Verbindungsobjekte werden nicht übergeben)
    ''' </summary>
    Private _DlgtTblOrdr2 As KsDbBackupTableOrder2

    ''' <summary>
    ''' Delegate für die Triggerverwaltung
    ''' </summary>
    Private _DlgtTrigger As KsDbRestoreTriggerHandlerDelegate


    ''' <summary>
    '''  Ermittelung der Datenbank-Datei-Informationen
    ''' </summary>
    ''' <param name="CNN">Datenbankverbindung</param>
    ''' <param name="DBName">Name der Datenbank</param>
    ''' <param name="Result">Ergebnis im Erfolgsfall</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function BackupGetDBaseInfo(ByRef CNN As DbConnection, DBName As String, ByRef Result As KsDbDataBaseFileInfo) As Boolean Implements IKsDbBackupSysInterface.BackupGetDBaseInfo
        ' The command is created later only to be handed to BackupTableOrder for each table; it is
        ' declared here so the Finally block can dispose it however the method exits.
        Dim cmd As DbCommand = Nothing
        Try
            ' The result is preset to True; failures either return False explicitly or land in the
            ' Catch block, which sets False.
            BackupGetDBaseInfo = True

            'Test auf Existenz der Datenbank
            If (Not DatabaseExists(CNN, DBName, True)) Then
                AddToLog(New ApplicationException("Die Datenbank """ & DBName & """ existiert nicht auf dem Server """ & CNN.DataSource & """"))
                Return False
            End If
            ' The restriction array filters the Databases schema collection by name, so one row is
            ' expected for an existing database.
            Dim Schema As DataTable = CNN.GetSchema("Databases", New String() {DBName})
            Result = New KsDbDataBaseFileInfo
            With Result
                .LogDelegate1 = _DlgtLog1
                .LogDelegate2 = _DlgtLog2
                .DataSource = CNN.DataSource
                .DbName = DBName


                ' The ordinal is read from the second column as Int16 only when exactly one row
                ' came back; a value of another type or DBNull throws and is mapped to -1, while
                ' zero or several rows leave DbOrdinal as the new object holds it.
                If Schema.Rows.Count = 1 Then
                    Try
                        .DbOrdinal = Schema.Rows(0).Field(Of Int16)(1)
                    Catch ex As Exception
                        .DbOrdinal = -1
                    End Try
                End If

            End With

            Dim Stbl As KsDbTableShortInfo = Nothing
            ' The first restriction of the Tables collection is the catalog, so this lists the
            ' tables and views of DBName; columns 0, 2 and 3 carry catalog, table name and table
            ' type.
            Schema = CNN.GetSchema("Tables", New String() {DBName})
            ' One command bound to CNN is reused for the order lookup of every table instead of
            ' creating one per row.
            cmd = New SqlClient.SqlCommand
            cmd.Connection = CNN
            For Each Drow As DataRow In Schema.Rows
                Dim IsTable As Boolean = Drow.Field(Of String)(3).ToLower.Equals("base table")
                Stbl = New KsDbTableShortInfo
                With Stbl
                    .TableName = Drow.Field(Of String)(2)
                    .TableType = Drow.Field(Of String)(3)
                    .DbName = Drow.Field(Of String)(0)
                    ' Table entries keep DbOrdinal at -1; only the database info object above
                    ' carries a real ordinal.
                    .DbOrdinal = -1
                    ' A failed order lookup does not abort the scan; the table is still added with
                    ' ordinal -1. With no order delegate set, BackupTableOrder returns True and
                    ' leaves the ordinal untouched.
                    If Not BackupTableOrder(cmd, .TableName, .TableOrdinal) Then
                        .TableOrdinal = -1
                    End If

                End With
                ' If AddTblInfo rejects an entry, the whole scan stops with False; tables added
                ' before stay in Result.
                If Not Result.AddTblInfo(Stbl) Then
                    AddToLog(New ApplicationException("Fehler beim Hinzufügen einer Tabellenkurzinformation!"))
                    Return False
                End If
            Next

        Catch ex As Exception
            ' Any exception discards the partial result, so callers see Nothing together with
            ' False.
            AddToLog(ex)
            Result = Nothing
            BackupGetDBaseInfo = False
        Finally
            ' Dispose errors are swallowed so they cannot replace the method's own result.
            If cmd IsNot Nothing Then
                Try
                    cmd.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function


    ''' <summary>
    '''  Ermittelung der Datenbank-Tabellen-Informationen im Vollausbau
    ''' </summary>
    ''' <param name="CNN">Datenbankverbindung</param>
    ''' <param name="TableName">Name der Tabelle</param>
    ''' <param name="Result">Ergebnis im Erfolgsfall</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function BackupGetTableInfo(ByRef CNN As DbConnection, TableName As String, ByRef Result As KsDbTableFileInfo) As Boolean Implements IKsDbBackupSysInterface.BackupGetTableInfo
        Dim CMD As SqlCommand = Nothing
        Dim Reader As DbDataReader = Nothing
        Try
            BackupGetTableInfo = True
            'Holen der Tabellenstrukturen (Spaltenaufbau)
            CMD = New SqlCommand
            ' Selecting with a condition that is never true returns no rows, but the reader still
            ' describes every column, which is what FromReader needs. The quoted name keeps a ']'
            ' inside the table name from ending the identifier.
            With CMD
                .Connection = CNN
                .CommandType = CommandType.Text
                .CommandText = "SELECT * FROM " & QuoteIdentifier(TableName) & " WHERE 0 = 1"
                Reader = .ExecuteReader()
            End With
            ' Source and database come from the live connection, not from the TableName argument.
            Result = New KsDbTableFileInfo
            With Result
                .BackupSource = CNN.DataSource
                .DataBase = CNN.Database
                .DbTableOrdinal = -1
                Dim Msg As String = String.Empty
                Dim Excpt As Exception = Nothing
                ' FromReader reports problems through a message and an exception out parameter;
                ' each is forwarded to the matching log delegate before giving up.
                If Not .FromReader(Reader, Msg, Excpt) Then
                    If Not String.IsNullOrEmpty(Msg) Then
                        AddToLog(Msg)
                    End If
                    If Excpt IsNot Nothing Then
                        AddToLog(Excpt)
                    End If
                    ' Returning here leaves Result holding the incomplete object; the Finally
                    ' block still closes the reader and disposes the command.
                    Return False
                End If
                .TableName = TableName
                .TableOrdinal = -1
            End With
            ' The reader has to be closed before CMD is reused for the order lookup, because a
            ' SqlConnection without MARS allows only one open reader at a time.
            Reader.Close()
            If Not BackupTableOrder(CMD, TableName, Result.TableOrdinal) Then
                Result.TableOrdinal = -1
            End If
            ' The restrictions are catalog, owner and table name; Nothing for the owner matches
            ' any schema. Column 3 of the single expected row holds the table type.
            Dim TblSchema As DataTable = CNN.GetSchema("TABLES", New String() {CNN.Database, Nothing, TableName})
            If TblSchema.Rows.Count = 1 Then
                Result.TableType = TblSchema.Rows(0).Field(Of String)(3)
            Else
                ' A missing or ambiguous schema row is only logged; the method still returns True
                ' and TableType stays as the new object holds it.
                AddToLog("Es konnte kein Eintrag zur Tabelle in den Verbindungsschemata gefunden werden.")
            End If
        Catch ex As Exception
            AddToLog(ex)
            Result = Nothing
            BackupGetTableInfo = False
        Finally
            ' Closing an already closed reader has no effect; the Try only guards against errors
            ' during close.
            If Reader IsNot Nothing Then
                Try
                    Reader.Close()
                Catch ex As Exception

                End Try
            End If
            If CMD IsNot Nothing Then
                CMD.Dispose()
            End If
        End Try


    End Function

    ''' <summary>
    '''  Ermittelung der Datenbank-Tabellen-Kurz-Informationen
    ''' </summary>
    ''' <param name="CNN">Datenbankverbindung</param>
    ''' <param name="TableName">Name der Tabelle</param>
    ''' <param name="Result">Ergebnis im Erfolgsfall</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function BackupGetTableInfo(ByRef CNN As DbConnection, TableName As String, ByRef Result As KsDbTableShortInfo) As Boolean Implements IKsDbBackupSysInterface.BackupGetTableInfo
        Dim cmd As DbCommand = Nothing
        Try
            BackupGetTableInfo = True
            Dim Schema As DataTable = CNN.GetSchema("Databases", New String() {CNN.Database})
            Dim Stbl As KsDbTableShortInfo
            Stbl = Nothing
            ' The tables of the connection's current database are scanned and matched by name
            ' without regard to case.
            Schema = CNN.GetSchema("Tables", New String() {CNN.Database})
            cmd = New SqlClient.SqlCommand
            cmd.Connection = CNN
            For Each Drow As DataRow In Schema.Rows
                ' Every row is checked. If several names differ only in case, the last match ends
                ' up in Result. For example, TableName "orders" matches a row named "Orders", and
                ' Result carries the row's spelling.
                If Drow.Field(Of String)(2).ToLower.Equals(TableName.ToLower) = True Then
                    Stbl = New KsDbTableShortInfo
                    With Stbl
                        .TableName = Drow.Field(Of String)(2)
                        .TableType = Drow.Field(Of String)(3)
                        .DbName = Drow.Field(Of String)(0)
                        .DbOrdinal = -1
                        ' The order lookup gets the name as stored in the schema, not the caller's
                        ' spelling.
                        If Not BackupTableOrder(cmd, .TableName, .TableOrdinal) Then
                            .TableOrdinal = -1
                        End If

                    End With
                    Result = Stbl
                End If
            Next
            ' Stbl is still Nothing only when no row matched, which is the not-found case.
            If Stbl Is Nothing Then
                AddToLog("Es konnte kein Eintrag zur Tabelle in den Verbindungsschemata gefunden werden.")
                Result = Nothing
                Return False
            End If

        Catch ex As Exception
            AddToLog(ex)
            Result = Nothing
            BackupGetTableInfo = False
        Finally
            If cmd IsNot Nothing Then
                Try
                    cmd.Dispose()
                Catch ex As Exception

                End Try
            End If
        End Try
    End Function

    ''' <summary>
    ''' Bestimmung der Anzahl der Zeilen pro Tabelle
    ''' </summary>
    ''' <param name="CMD">Datenbankbefehlsobjekt</param>
    ''' <param name="TableName">Name der Tabelle</param>
    ''' <param name="Result">Anzahl der Zeilen</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function BackupRowCounter(ByRef CMD As DbCommand, TableName As String, ByRef Result As Long) As Boolean Implements IKsDbBackupSysInterface.BackupRowCounter
        Dim Reader As DbDataReader = Nothing
        Dim RowCount As Long = 0
        Try
            BackupRowCounter = True
            ' The caller's command is reused, so it must already have a connection; any previous
            ' CommandText is overwritten.
            With CMD
                .CommandType = CommandType.Text
                ' COUNT_BIG returns bigint, so the value can be read with GetInt64 below without
                ' conversion.
                .CommandText = "SELECT ISNULL(COUNT_BIG(*),0) FROM " & QuoteIdentifier(TableName)
                Reader = .ExecuteReader()
            End With

            ' If no row arrived, Result keeps the value the caller passed in.
            If Reader.HasRows Then
                Reader.Read()
                Result = Reader.GetInt64(0)
            End If
            Reader.Close()
            ' Setting Reader to Nothing after closing keeps the Finally block from closing it a
            ' second time.
            Reader = Nothing
        Catch ex As Exception
            AddToLog(ex)
            ' Result is not reset on failure, so callers must check the return value before using
            ' the count.
            BackupRowCounter = False
        Finally
            If Reader IsNot Nothing Then
                Try
                    Reader.Close()
                Catch ex As Exception

                End Try
            End If

        End Try
    End Function


    ''' <summary>
    ''' Bestimmung der Reihenfolge beim Backup der Tabellen
    ''' </summary>
    ''' <param name="CMD">Datenbankbefehlsobjekt</param>
    ''' <param name="TableName">Name der Tabelle</param>
    ''' <param name="Result">Ergebnis</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function BackupTableOrder(ByRef CMD As DbCommand, TableName As String, ByRef Result As Integer) As Boolean Implements IKsDbBackupSysInterface.BackupTableOrder
        Try
            BackupTableOrder = True
            ' The delegate without a database parameter takes precedence. The other delegate is
            ' used only when it is missing, and then receives the database of the command's
            ' connection.
            If _DlgtTblOrdr2 IsNot Nothing Then
                Dim Excpt As Exception = Nothing
                If Not _DlgtTblOrdr2(CMD, TableName, Result, Excpt) Then
                    ' Whatever exception the delegate placed in Excpt, possibly Nothing, is passed
                    ' to the exception log.
                    AddToLog(Excpt)
                    Return False
                End If
            ElseIf _DlgtTblOrdr1 IsNot Nothing Then
                Dim Excpt As Exception = Nothing
                ' This branch reads CMD.Connection; a command without a connection throws here and
                ' ends in the Catch block with False.
                If Not _DlgtTblOrdr1(CMD, CMD.Connection.Database, TableName, Result, Excpt) Then
                    AddToLog(Excpt)
                    Return False
                End If
            Else
                ' A missing delegate is not an error: the message is logged, True is returned and
                ' Result keeps its incoming value.
                AddToLog("Keine Ausgabe der Tabellenreihenfolge vorgesehen")
            End If
        Catch ex As Exception
            AddToLog(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Bestimmung der Reihenfolge beim Backup der Tabellen
    ''' </summary>
    ''' <param name="CMD">Datenbankbefehlsobjekt</param>
    ''' <param name="DataBase">Datenbank</param>
    ''' <param name="TableName">Name der Tabelle</param>
    ''' <param name="Result">Ergebnis</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function BackupTableOrder(ByRef CMD As DbCommand, DataBase As String, TableName As String, ByRef Result As Integer) As Boolean Implements IKsDbBackupSysInterface.BackupTableOrder

        Try
            BackupTableOrder = True
            ' This overload ignores TblOrd2Delegate and passes the caller's database name through
            ' unchanged.
            If _DlgtTblOrdr1 IsNot Nothing Then
                Dim Excpt As Exception = Nothing
                If Not _DlgtTblOrdr1(CMD, DataBase, TableName, Result, Excpt) Then
                    AddToLog(Excpt)
                    Return False
                End If
            Else
                AddToLog("Keine Ausgabe der Tabellenreihenfolge vorgesehen")
            End If
        Catch ex As Exception
            AddToLog(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Bereitstellung eines Befehlsobjektes
    ''' </summary>
    ''' <returns>Befehlsobjekt oder Nothing</returns>
    Public Function GetCommand() As DbCommand Implements IKsDbBackupSysInterface.GetCommand
        Try
            ' The command is returned without a connection; callers must attach one before
            ' executing it.
            Return New SqlCommand
        Catch ex As Exception
            AddToLog(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Bereitstellung der Verbindung auf den angegebene Server ohne Datenbankangabe mit Windowsanmeldung
    ''' </summary>
    ''' <param name="Server">Server</param>
    ''' <returns>Verbindung oder Nothing</returns>
    Public Function GetConnection(Server As String) As DbConnection Implements IKsDbBackupSysInterface.GetConnection
        Dim cnn As SqlConnection = Nothing
        Try
            ' Only the server and Windows authentication are set. No initial database is given, so
            ' the login's default database applies.
            Dim ConnBuilder As New SqlClient.SqlConnectionStringBuilder
            With ConnBuilder
                .DataSource = Server
                .IntegratedSecurity = True
            End With
            cnn = New SqlClient.SqlConnection(ConnBuilder.ConnectionString)
            ' The connection is opened before it is returned, so callers receive a ready
            ' connection and own its disposal.
            cnn.Open()
            Return cnn
        Catch ex As Exception
            AddToLog(ex)
            ' A connection that failed to open is disposed; callers see the failure only as
            ' Nothing plus the logged exception.
            If cnn IsNot Nothing Then
                cnn.Dispose()
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Bereitstellung der Verbindung auf die angegebene Datenbank auf dem angegebenen Server mit Windowsanmeldung
    ''' </summary>
    ''' <param name="Server">Server</param>
    ''' <param name="Database">Datenbank</param>
    ''' <returns>Verbindung oder Nothing</returns>
    Public Function GetConnection(Server As String, Database As String) As DbConnection Implements IKsDbBackupSysInterface.GetConnection
        Dim cnn As SqlConnection = Nothing
        Try
            Dim ConnBuilder As New SqlClient.SqlConnectionStringBuilder
            With ConnBuilder
                .DataSource = Server
                .IntegratedSecurity = True
                'Windows-Anmeldung

            End With
            cnn = New SqlClient.SqlConnection(ConnBuilder.ConnectionString)
            cnn.Open()
            ' The database is switched only after the login succeeds, so a wrong database name
            ' fails here, and the Catch block disposes the connection that is already open.
            cnn.ChangeDatabase(Database)
            Return cnn
        Catch ex As Exception
            AddToLog(ex)
            If cnn IsNot Nothing Then
                cnn.Dispose()
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Bereitstellung der Verbindung auf den angegebene Server ohne Datenbankangabe mit Benutzeranmeldung
    ''' </summary>
    ''' <param name="Server">Server</param>
    ''' <param name="UserName">Benutzername</param>
    ''' <param name="Password">Passwort</param>
    ''' <returns>Verbindung oder Nothing</returns>
    Public Function GetConnection(Server As String, UserName As String, Password As String) As DbConnection Implements IKsDbBackupSysInterface.GetConnection
        Dim cnn As SqlConnection = Nothing
        Try
            Dim ConnBuilder As New SqlClient.SqlConnectionStringBuilder
            With ConnBuilder
                .DataSource = Server
                .UserID = UserName
                .Password = Password
                ' SQL Server authentication with the given credentials; empty values are passed on
                ' as they are.
                .IntegratedSecurity = False
            End With
            cnn = New SqlClient.SqlConnection(ConnBuilder.ConnectionString)
            cnn.Open()
            Return cnn
        Catch ex As Exception
            AddToLog(ex)
            If cnn IsNot Nothing Then
                cnn.Dispose()
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Bereitstellung der Verbindung auf die angegebene Datenbank auf dem angegebenen Server mit Benutzeranmeldung
    ''' </summary>
    ''' <param name="Server">Server</param>
    ''' <param name="Database">Datenbank</param>
    ''' <param name="UserName">Benutzername</param>
    ''' <param name="Password">Passwort</param>
    ''' <returns>Verbindung oder Nothing</returns>
    Public Function GetConnection(Server As String, Database As String, UserName As String, Password As String) As DbConnection Implements IKsDbBackupSysInterface.GetConnection
        Dim cnn As SqlConnection = Nothing
        Try
            Dim ConnBuilder As New SqlClient.SqlConnectionStringBuilder
            With ConnBuilder
                .DataSource = Server
                ' Credentials are used only when both are non-empty; otherwise the method falls
                ' back to Windows authentication, so a user name with an empty password still
                ' connects as the Windows user.
                If Not String.IsNullOrEmpty(UserName) And Not String.IsNullOrEmpty(Password) Then
                    .UserID = UserName
                    .Password = Password
                    .IntegratedSecurity = False
                Else
                    .IntegratedSecurity = True
                End If
            End With
            cnn = New SqlClient.SqlConnection(ConnBuilder.ConnectionString)
            cnn.Open()
            cnn.ChangeDatabase(Database)
            Return cnn
        Catch ex As Exception
            AddToLog(ex)
            If cnn IsNot Nothing Then
                cnn.Dispose()
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    '''  Behandlung der Identity-Spalten für die Einstellung auf Manuell
    ''' </summary>
    ''' <param name="CMD">Datenbank-Sql-Befehlsobjekt</param>
    ''' <param name="TableName">Tabellenname</param>
    ''' <param name="EnableIdentInsert">Enable/Disable-Flag</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function IdentityHandler(ByRef CMD As DbCommand, TableName As String, EnableIdentInsert As Boolean) As Boolean Implements IKsDbBackupSysInterface.IdentityHandler
        Try
            IdentityHandler = True
            ' A missing command is reported and returns False here instead of failing later inside
            ' the Try.
            If CMD Is Nothing Then
                AddToLog(New ApplicationException("Kein Datenbank-Befehlsobjekt übergeben!"))
                Return False
            End If
            With CMD
                .CommandType = CommandType.Text
                ' IDENTITY_INSERT ON lets the restore write explicit values into an identity
                ' column. SQL Server allows it on only one table per session, so it has to be
                ' switched OFF before the next table is switched ON.
                If EnableIdentInsert Then
                    .CommandText = "SET IDENTITY_INSERT " & QuoteIdentifier(TableName) & " ON"
                Else
                    .CommandText = "SET IDENTITY_INSERT " & QuoteIdentifier(TableName) & " OFF"
                End If
                ' The setting holds for the session, so the inserts must run on the same
                ' connection as CMD.
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            AddToLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Setzen des Log-Delegaten
    ''' </summary>
    WriteOnly Property LogDelegate1 As KsDbAddToLogDelegate1 Implements IKsDbBackupSysInterface.LogDelegate1
        Set(value As KsDbAddToLogDelegate1)
            ' Used by AddToLog(String) and also handed to the database info objects built by
            ' BackupGetDBaseInfo; with Nothing set, text messages are dropped.
            _DlgtLog1 = value
        End Set
    End Property

    ''' <summary>
    ''' Setzen des Log-Delegaten
    ''' </summary>
    WriteOnly Property LogDelegate2 As KsDbAddToLogDelegate2 Implements IKsDbBackupSysInterface.LogDelegate2
        Set(value As KsDbAddToLogDelegate2)
            ' Receives every exception passed to AddToLog(Exception); with Nothing set, exceptions
            ' are dropped.
            _DlgtLog2 = value
        End Set
    End Property


    ''' <summary>
    ''' Erzeugung der Einfügeanweisung als String
    ''' </summary>
    ''' <param name="TableInfo">Tabelleninformation</param>
    ''' <param name="Result">Ergebnis</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function RestoreInsertStringGen(TableInfo As KsDbTableFileInfo, ByRef Result As String) As Boolean Implements IKsDbBackupSysInterface.RestoreInsertStringGen
        Try
            RestoreInsertStringGen = True
            ' Result is cleared first, so a validation failure returns an empty string rather than
            ' a leftover value.
            Result = String.Empty
            ' Column names go into the placeholders without quoting, so each must pass
            ' IsParameterName before any text is built.
            For i As Integer = 0 To TableInfo.FieldCount - 1
                If Not IsParameterName(TableInfo(i).Name) Then
                    AddToLog(New ApplicationException("Ungültiger Spaltenname """ & TableInfo(i).Name & """!"))
                    Return False
                End If
            Next
            ' The schema is fixed to dbo; only the table name comes from TableInfo.
            Result = "INSERT INTO [dbo]." & QuoteIdentifier(TableInfo.TableName) & vbNewLine
            Result &= "    (" & vbNewLine
            For i As Integer = 0 To TableInfo.FieldCount - 1
                Result &= "        " & QuoteIdentifier(TableInfo(i).Name) & "," & vbNewLine
            Next
            ' Removes the last three characters, the comma plus the two-character vbNewLine, so
            ' the final column has no trailing comma.
            Result = Result.Substring(0, Result.Length - 3)
            Result &= vbNewLine & "    ) VALUES (" & vbNewLine
            For i As Integer = 0 To TableInfo.FieldCount - 1
                ' Placeholder names are "@" plus the raw column name, the same names
                ' RestoreParamHandler gives its parameters, so each parameter binds to its column.
                Result &= "        @" & TableInfo(i).Name & "," & vbNewLine
            Next
            Result = Result.Substring(0, Result.Length - 3)
            ' For table T with columns A and B the text reads INSERT INTO [dbo].[T] ([A], [B])
            ' VALUES (@A, @B), spread over several indented lines.
            Result &= vbNewLine & "    ) "

        Catch ex As Exception
            AddToLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Verarbeitung der Daten aus einer Zeichenkette
    ''' </summary>
    ''' <param name="DataLine">Zeile mit den Daten (Importzeile)</param>
    ''' <param name="Fields">Liste der Felder in der Tabelle</param>
    ''' <param name="DateFmt">Datumsformat</param>
    ''' <param name="CI">CultureInfo</param>
    ''' <param name="Result">Ergebnis</param>
    ''' <returns>True bei Erfolg</returns>
    ''' <remarks>DbTypeName entspricht dem System.Data.SqlDbType-Indikator in Kleinschrift</remarks>
    Public Function RestoreParamHandler(DataLine As String, Fields As System.Collections.Generic.List(Of KsDbFieldInfo), DateFmt As String, CI As Globalization.CultureInfo, ByRef Result As System.Data.Common.DbParameter) As Boolean Implements IKsDbBackupSysInterface.RestoreParamHandler
        'Datenzeichenkette zerlegen und jedes Paar suchen
        Try
            RestoreParamHandler = True
            Dim Data As String
            Dim FldNum As Integer = 0
            Dim Fld As KsDbFieldInfo = Nothing
            ' A data line has the form fieldnumber:value. Only the first colon separates the two
            ' parts, so the value itself may contain further colons.
            Dim PosDelim As Integer = DataLine.IndexOf(":")
            If PosDelim < 0 Then
                AddToLog(New ApplicationException("Fehler im Datenformat (kein Nummerntrenner)"))
                Return False
            End If
            ' The number is parsed with the caller's culture; a prefix that is not numeric throws
            ' and ends in the Catch block with False.
            FldNum = Integer.Parse(DataLine.Substring(0, PosDelim).Trim, CI)
            'Feld suchen
            Try
                ' The number is first used as a list index, and only if that throws are the fields
                ' searched by Ordinal. With three fields, "7:NULL" finds the field whose Ordinal
                ' is 7, while "1:NULL" takes Fields(1) whatever its Ordinal.
                Fld = Fields(FldNum)
            Catch ex As Exception
                For i As Integer = 0 To Fields.Count - 1
                    If Fields(i).Ordinal = FldNum Then
                        Fld = Fields(i)
                        Exit For
                    End If
                Next
            End Try
            If Fld Is Nothing Then
                AddToLog(New ApplicationException("Kein Datenfeld mit der Feldnummer """ & DataLine.Substring(0, PosDelim).Trim & """ gefunden!"))
                Return False
            End If
            Data = DataLine.Substring(PosDelim + 1)
            ' Only the exact uppercase text NULL marks a database null; any other text is
            ' converted according to the field type.
            Dim IsNull As Boolean = Data.Equals("NULL")
            Dim Prm As SqlClient.SqlParameter = Nothing
            ' The stored type name, compared in lower case, picks both the SqlDbType and the
            ' parser, and every parameter gets Fld.Size as its size. For an int field named Qty,
            ' the line "2:42" yields parameter @Qty with value 42.
            Select Case Fld.DbTypeName.ToLower
                Case "bigint"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.BigInt, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Long.Parse(Data, CI)
                Case "binary"
                    ' Binary kinds are carried as Base64 text, decoded here into bytes.
                    Dim bin() As Byte = Convert.FromBase64String(Data)
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Binary, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = bin
                Case "varbinary"
                    Dim bin() As Byte = Convert.FromBase64String(Data)
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.VarBinary, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = bin
                Case "bit"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Bit, Fld.Size)
                    ' Only the text 1 means true; any other non-null value becomes false.
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Data.Equals("1")

                Case "char"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Char, Fld.Size)
                    ' Character types are carried as Base64 of UTF-8 bytes and decoded back into a
                    ' string.
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
                Case "datetime"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.DateTime, Fld.Size)
                    ' Date values must match DateFmt exactly and are read with CI.
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Date.ParseExact(Data, DateFmt, CI)
                Case "datetime2"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.DateTime2, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Date.ParseExact(Data, DateFmt, CI)
                Case "datetimeoffset"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.DateTimeOffset, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = DateTimeOffset.ParseExact(Data, DateFmt, CI)
                Case "decimal"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Decimal, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Decimal.Parse(Data, CI)
                Case "float"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Float, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Double.Parse(Data, CI)
                Case "image"
                    Dim bin() As Byte = Convert.FromBase64String(Data)
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Image, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = bin
                Case "int"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Int, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Integer.Parse(Data, CI)
                Case "money"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Money, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Decimal.Parse(Data, CI)
                Case "char"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Char, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
                Case "varchar"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.VarChar, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
                Case "nchar"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.NChar, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
                Case "ntext"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.NText, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
                Case "nvarchar"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.NVarChar, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
                Case "text"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.NText, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
                Case "real"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Real, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Single.Parse(Data, CI)
                Case "smalldatetime"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.SmallDateTime, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Date.ParseExact(Data, DateFmt, CI)
                Case "smallint"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.SmallInt, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Int16.Parse(Data, CI)
                Case "smallmoney"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.SmallMoney, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Decimal.Parse(Data, CI)
                Case "timestamp"
                    Dim bin() As Byte = Convert.FromBase64String(Data)
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Timestamp, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = bin
                Case "tinyint"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.TinyInt, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = Byte.Parse(Data, CI)
                Case "uniqueidentifier"
                    ' The decoded bytes must be the 16 bytes a Guid needs; for NULL nothing is
                    ' decoded and DBNull is assigned below.
                    Dim guid As Guid = If(IsNull, Nothing, New System.Guid(Convert.FromBase64String(Data)))
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.UniqueIdentifier, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = guid
                Case "xml"
                    Prm = New SqlClient.SqlParameter("@" & Fld.Name, SqlDbType.Xml, Fld.Size)
                    If IsNull Then Prm.Value = DBNull.Value Else Prm.Value = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(Data))
                Case Else
                    ' An unknown type name stops the conversion with a logged exception and False.
                    AddToLog(New ApplicationException("Datentyp (""" & Fld.DbTypeName & """) wird nicht unterstützt!"))
                    Return False
            End Select
            ' Result is assigned only after a successful conversion, so on failure it keeps its
            ' incoming value.
            Result = Prm
        Catch ex As Exception
            AddToLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Setzen des Delegaten zur Rückgabe der Tabellenreihenfolge
    ''' </summary>
    WriteOnly Property TblOrd1Delegate As KsDbBackupTableOrder Implements IKsDbBackupSysInterface.TblOrd1Delegate
        Set(value As KsDbBackupTableOrder)
            ' Used by both BackupTableOrder overloads; in the overload without a database
            ' argument, only when TblOrd2Delegate is not set.
            _DlgtTblOrdr1 = value
        End Set
    End Property

    ''' <summary>
    ''' Setzen des Delegaten zur Rückgabe der Tabellenreihenfolge
    ''' </summary>
    WriteOnly Property TblOrd2Delegate As KsDbBackupTableOrder2 Implements IKsDbBackupSysInterface.TblOrd2Delegate
        Set(value As KsDbBackupTableOrder2)
            ' Takes precedence in the BackupTableOrder overload without a database argument; the
            ' other overload never calls it.
            _DlgtTblOrdr2 = value
        End Set
    End Property

    ''' <summary>
    ''' Setzen des Delegaten zur Triggerbehandlung
    ''' </summary>
    WriteOnly Property TriggerDelegate As KsDbRestoreTriggerHandlerDelegate Implements IKsDbBackupSysInterface.TriggerDelegate
        Set(value As KsDbRestoreTriggerHandlerDelegate)
            ' Called by TriggerHandler; leaving it unset makes trigger handling a logged step that
            ' still reports success.
            _DlgtTrigger = value
        End Set
    End Property

    ''' <summary>
    ''' Triggerbehandlung beim Backup
    ''' </summary>
    ''' <param name="CNN">Verbindung</param>
    ''' <param name="EnableTrigger">Aktivierungsflag</param>
    ''' <returns>True bei Erfolg</returns>
    Public Function TriggerHandler(ByRef CNN As DbConnection, EnableTrigger As Boolean) As Boolean Implements IKsDbBackupSysInterface.TriggerHandler
        Try
            TriggerHandler = True
            ' With no delegate the method succeeds, so a restore goes on with triggers untouched.
            If _DlgtTrigger Is Nothing Then
                AddToLog("Keine Triggerbehandlung vorgesehen!")
                Return True
            End If
            Dim Excpt As Exception = Nothing
            ' The delegate receives the connection and the flag; an error it reports through Excpt
            ' is logged and turns into False.
            If Not _DlgtTrigger(CNN, EnableTrigger, Excpt) Then
                AddToLog(Excpt)
                Return False
            End If
        Catch ex As Exception
            AddToLog(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Test auf Existenz einer Datenbank
    ''' </summary>
    ''' <param name="CNN">Verbindung (Master-DB)</param>
    ''' <param name="DatabaseName">Name der Datenbank</param>
    ''' <param name="IgnoreCase">Groß-/Kleinschreibung ignorieren</param>
    ''' <returns>True wenn vorhanden</returns>
    Public Function DatabaseExists(ByRef CNN As DbConnection, DatabaseName As String, IgnoreCase As Boolean) As Boolean
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim Reader As SqlClient.SqlDataReader = Nothing
        Try
            cmd = New SqlClient.SqlCommand
            With cmd
                .Connection = CNN
                ' The name is passed as a parameter instead of being concatenated into the SQL.
                Dim sql = "SELECT COUNT(*) FROM sys.databases WHERE "
                If IgnoreCase Then
                    ' Upper-casing both sides makes the comparison case-insensitive, so "Sales"
                    ' and "SALES" both match a database named sales.
                    sql = sql & "UPPER([NAME]) = @DbName"
                    .Parameters.AddWithValue("@DbName", DatabaseName.ToUpper)
                Else
                    sql = sql & "[NAME] = @DbName"
                    .Parameters.AddWithValue("@DbName", DatabaseName)
                End If
                .CommandText = sql
                .CommandType = CommandType.Text
                ' COUNT(*) returns int, read with GetInt32; a count above zero means the database
                ' exists.
                Reader = .ExecuteReader
            End With
            If Reader.HasRows Then
                Reader.Read()
                Return Reader.GetInt32(0) > 0
            Else
                Return False
            End If
        Catch ex As Exception
            ' A failing query counts as not existing, after the exception is logged.
            DatabaseExists = False
            AddToLog(ex)

        Finally
            ' Reader and command are released on every path, including the Return statements
            ' inside the Try.
            If Reader IsNot Nothing Then
                Reader.Close()
                Reader = Nothing
            End If
            If cmd IsNot Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Bezeichner in eckige Klammern setzen
    ''' </summary>
    ''' <param name="Name">Bezeichner</param>
    ''' <returns>Bezeichner in Klammern</returns>
    Private Shared Function QuoteIdentifier(Name As String) As String
        ' Quoting doubles each closing bracket, so a]b becomes [a]]b], which keeps the name a
        ' single identifier in the generated SQL.
        Return "[" & Name.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Prüfung, ob ein Name als Parameterbezeichner verwendbar ist
    ''' </summary>
    ''' <param name="Name">Name</param>
    ''' <returns>True wenn verwendbar</returns>
    Private Shared Function IsParameterName(Name As String) As Boolean
        ' Null or empty names are rejected. Otherwise every character must be a letter, digit,
        ' underscore, @, # or $, so Col_1 passes and Order Id fails on the space.
        If String.IsNullOrEmpty(Name) Then Return False
        For Each c As Char In Name
            If Not (Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Eine Nachricht als Text an die Delegaten übergeben
    ''' </summary>
    ''' <param name="Message">Nachricht</param>
    Private Overloads Sub AddToLog(Message As String)
        ' Text messages go only to the first delegate, so text and exception logs can be wired to
        ' different sinks.
        If _DlgtLog1 IsNot Nothing Then _DlgtLog1(Message)
    End Sub

    ''' <summary>
    ''' Eine Ausnahme an die Delegaten übergeben
    ''' </summary>
    ''' <param name="Excpt">Ausnahme</param>
    Private Overloads Sub AddToLog(Excpt As Exception)
        If _DlgtLog2 IsNot Nothing Then _DlgtLog2(Excpt)
    End Sub


End Class
End Namespace
