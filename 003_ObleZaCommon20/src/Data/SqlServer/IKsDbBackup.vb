' Contract for backing up and restoring a database table by table to and from files.
' Provider-specific work is supplied by a pluggable system interface: connections, commands,
' trigger and identity-insert switching, insert-statement and parameter generation, row counts,
' table order, and table or database info. The backup object exposes a progress event, logging,
' and transaction and event intervals, and takes the system interface through a write-only
' property. The delegate shapes that return an Excpt mirror the system interface's methods, which
' report failure only through a Boolean result.
Imports System
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports ObleZa.Common20.Security.Cryptography
Imports ObleZa.Common20.Globalisation

Namespace Data.SqlServer
''' <summary>
''' There are two logging callbacks, one taking text and one taking an exception; the system
''' interface accepts both through write-only properties.
''' </summary>
Public Delegate Sub KsDbAddToLogDelegate1(ByVal Message As String)
Public Delegate Sub KsDbAddToLogDelegate2(ByVal Excpt As Exception)
''' <summary>
''' Turns one backup data line into a DbParameter, using the field list, date format and culture; on
''' failure it returns False and passes the exception out through Excpt.
''' </summary>
Public Delegate Function KsDbRestoreParamHandlerDelegate(ByVal DataLine As String, ByVal Fields As List(Of KsDbFieldInfo), ByVal DateFmt As String, ByVal CI As CultureInfo, ByRef Result As DbParameter, ByRef Excpt As Exception) As Boolean
''' <summary>
''' EnableTrigger True switches triggers on for the given connection and False switches them off;
''' the connection is passed ByRef.
''' </summary>
Public Delegate Function KsDbRestoreTriggerHandlerDelegate(ByRef CNN As DbConnection, ByVal EnableTrigger As Boolean, ByRef Excpt As Exception) As Boolean
''' <summary>
''' Switches identity-insert for one named table through the given command; EnableIdentInsert
''' chooses on or off.
''' </summary>
Public Delegate Function KsDbRestoreIdentityHandlerDelegate(ByRef CMD As DbCommand, ByVal Table As String, ByVal EnableIdentInsert As Boolean, ByRef Excpt As Exception) As Boolean
''' <summary>
''' Builds the insert statement text for a table from its file info and returns it through Result.
''' </summary>
Public Delegate Function KsDbRestoreInsertStringHandlerDelegate(ByVal TableInfo As KsDbTableFileInfo, ByRef Result As String, ByRef Excpt As Exception) As Boolean
''' <summary>
''' Row count for one table, returned as a Long through Result.
''' </summary>
Public Delegate Function KsDbBackupRowCounter(ByRef CMD As DbCommand, ByVal TableName As String, ByRef Result As Long, ByRef Excpt As Exception) As Boolean
''' <summary>
''' There are two table-order shapes, one with a database name and one without (next line); they
''' fill the TblOrd1Delegate and TblOrd2Delegate slots and match the two BackupTableOrder overloads.
''' </summary>
Public Delegate Function KsDbBackupTableOrder(ByRef CMD As DbCommand, ByVal DataBase As String, ByVal TableName As String, ByRef Result As Integer, ByRef Excpt As Exception) As Boolean
Public Delegate Function KsDbBackupTableOrder2(ByRef CMD As DbCommand, ByVal TableName As String, ByRef Result As Integer, ByRef Excpt As Exception) As Boolean

#Region "Backup/Restore"
#Region "Enums and Delegates"
''' <summary>
''' Categories of backup and restore work steps, from database and table level through script, hash,
''' file and check steps; NoAction is 0.
''' </summary>
Public Enum KsDbBackupActionTypes
    NoAction = 0
    DbAction = 1
    TableAction = 2
    ScriptAction = 3
    HashAction = 4
    FileAction = 5
    CheckAction = 6
End Enum

''' <summary>
''' The event args are passed ByRef, so a handler can replace the args instance that the raiser
''' holds.
''' </summary>
Public Delegate Sub KsDbBackupProgressEventHandler(ByVal Sender As Object, ByRef E As KsDbBackupProgressEventArgs)
#End Region
#Region "Class Interface IKsDbBackup"
Public Interface IKsDbBackup
    Event DbBackupProgress As KsDbBackupProgressEventHandler
    ''' <summary>
    ''' This property is write-only, so the system interface can be supplied but not read back
    ''' through this contract.
    ''' </summary>
    WriteOnly Property DbSpecialHandler() As IKsDbBackupSysInterface
    Property FireEvents() As Boolean
    ''' <summary>
    ''' TransActionCounter and EventInterval are settings on the object, while TableRestore also
    ''' takes TransCntr and EventCnt as arguments on each call.
    ''' </summary>
    Property TransActionCounter() As Integer
    Property EventInterval() As Integer
    Property LogFile() As FileInfo
    Property TableTypeList() As String
    ReadOnly Property WorkInfos() As KsDbBackupInfos
    Sub FlushLog()
    ''' <summary>
    ''' Backup writes to a directory, but DatabaseRestore reads from a single info file, so the two
    ''' calls do not take matching arguments.
    ''' </summary>
    Function DatabaseBackup(ByRef CNN As DbConnection, ByVal Directory As DirectoryInfo, ByVal DisableTrigger As Boolean) As Boolean
    Function DatabaseRestore(ByRef CNN As DbConnection, ByVal DBBackInfoFile As FileInfo, ByVal DisableTrigger As Boolean) As Boolean
    ''' <summary>
    ''' TableOrdinal is an Integer, the same type that the table-order callbacks return through
    ''' Result.
    ''' </summary>
    Function TableBackup(ByRef CNN As DbConnection, ByVal TableName As String, ByVal TableOrdinal As Integer, ByVal TargetFile As FileInfo) As Boolean
    Function TableRestore(ByRef CNN As DbConnection, ByVal TableName As String, ByVal DisableTrigger As Boolean, ByVal SourceFile As FileInfo, ByVal TransCntr As Integer, ByVal EventCnt As Integer) As Boolean
End Interface
#End Region
#Region "Class Interface IKsDbBackupSysInterface"
''' <summary>
''' Provider-specific back end whose GetConnection overloads follow the same server, database and
''' credential pattern as the IKsDbServerConnection Connect overloads; the two-string form takes
''' server and database.
''' </summary>
Public Interface IKsDbBackupSysInterface
    ''' <summary>
    ''' These write-only slots accept the logging, trigger and table-order callbacks; nothing in
    ''' this contract reads them back.
    ''' </summary>
    WriteOnly Property LogDelegate1() As KsDbAddToLogDelegate1
    WriteOnly Property LogDelegate2() As KsDbAddToLogDelegate2
    WriteOnly Property TriggerDelegate() As KsDbRestoreTriggerHandlerDelegate
    WriteOnly Property TblOrd1Delegate() As KsDbBackupTableOrder
    WriteOnly Property TblOrd2Delegate() As KsDbBackupTableOrder2
    Function GetConnection(ByVal Server As String) As DbConnection
    Function GetConnection(ByVal Server As String, ByVal Database As String) As DbConnection
    Function GetConnection(ByVal Server As String, ByVal UserName As String, ByVal Password As String) As DbConnection
    Function GetConnection(ByVal Server As String, ByVal Database As String, ByVal UserName As String, ByVal Password As String) As DbConnection
    Function GetCommand() As DbCommand
    ''' <summary>
    ''' Unlike the delegate shapes above, these methods pass no exception out, only a Boolean
    ''' result.
    ''' </summary>
    Function TriggerHandler(ByRef CNN As DbConnection, ByVal EnableTrigger As Boolean) As Boolean
    Function IdentityHandler(ByRef CMD As DbCommand, ByVal TableName As String, ByVal EnableIdentInsert As Boolean) As Boolean
    Function RestoreInsertStringGen(ByVal TableInfo As KsDbTableFileInfo, ByRef Result As String) As Boolean
    Function RestoreParamHandler(ByVal DataLine As String, ByVal Fields As List(Of KsDbFieldInfo), ByVal DateFmt As String, ByVal CI As CultureInfo, ByRef Result As DbParameter) As Boolean
    Function BackupRowCounter(ByRef CMD As DbCommand, ByVal TableName As String, ByRef Result As Long) As Boolean
    Function BackupTableOrder(ByRef CMD As DbCommand, ByVal TableName As String, ByRef Result As Integer) As Boolean
    ''' <summary>
    ''' This overload adds a database name and matches the KsDbBackupTableOrder shape; the overload
    ''' before it matches KsDbBackupTableOrder2.
    ''' </summary>
    Function BackupTableOrder(ByRef CMD As DbCommand, ByVal DataBase As String, ByVal TableName As String, ByRef Result As Integer) As Boolean
    ''' <summary>
    ''' The two overloads differ only in the ByRef result type, full file info or short info, so the
    ''' declared type of the argument picks the overload.
    ''' </summary>
    Function BackupGetTableInfo(ByRef CNN As DbConnection, ByVal TableName As String, ByRef Result As KsDbTableFileInfo) As Boolean
    Function BackupGetTableInfo(ByRef CNN As DbConnection, ByVal TableName As String, ByRef Result As KsDbTableShortInfo) As Boolean
    Function BackupGetDBaseInfo(ByRef CNN As DbConnection, ByVal DBName As String, ByRef Result As KsDbDataBaseFileInfo) As Boolean
End Interface
#End Region
#End Region
End Namespace
