' Provider kind codes with the same names and values as KsDbConnType in Data.DB.
Imports System

Namespace Data.SqlServer
Public Enum KsSqlConnType
    NoConn = 0
    SqlServer = 1
    OleDB = 2
    Odbc = 3
    Oracle = 4
    MySql = 5
    Other = 98
    Unknown = 99
End Enum
End Namespace
