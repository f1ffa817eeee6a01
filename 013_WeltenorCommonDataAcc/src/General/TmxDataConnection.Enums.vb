Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.Interfaces

Namespace General

    ''' <summary>
    ''' Gibt die Verbindungsart an, durch die ein Datenzugriff erfolgt
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    <TmxCodeInfo("Max Mustermann", "2009-12-06", "0.1.0", LastChangeDesc:="")> _
    Public Enum TmxConnectionTypes

        ''' <summary>
        ''' NoConnection is 0, so it is the value of any unset field of this type.
        ''' </summary>
        NoConnection

        LocalDirect

        LocalDAP

        RemoteDirect

        RemoteDAP

    End Enum

    ''' <summary>
    ''' Zählt die möglichen Datenbankserver-Typen auf, welche über die Library 
    ''' angesteuert werden können
    ''' </summary>
    <Serializable()> _
    <TmxCodeInfo("Max Mustermann", "2009-11-14", "0.9.0", _
        LastChangeDesc:="Aufteilung in Servertyp und Verbindungstyp")> _
    Public Enum TmxDbServerTypes

        ''' <summary>
        ''' Members are numbered implicitly from 0, so inserting or reordering members changes the
        ''' values of serialized instances.
        ''' </summary>
        NoServer

        ''' <summary>
        ''' Mit dieser Einstellung kann eine direkte Verbindung zum 
        ''' Weltenor-DataServer gemacht werden, für den direkten Datenzugriff
        ''' </summary>
        ''' <remarks></remarks>
        TmxClntDataServer

        TmxDnsServer

        TmxLogInServer

        TmxAdminServer

        TmxToolServer

        TmxDataCollectServer

        ''' <summary>
        ''' With five reserve entries, MsSqlSvr is 12. Renaming a reserve entry keeps every later
        ''' value, but removing one shifts them.
        ''' </summary>
        TmxReserve1

        TmxReserve2

        TmxReserve3

        TmxReserve4

        TmxReserve5


        ''' <summary>
        ''' Verwendet einen Microsoft SQL-Server als Datenbasis
        ''' </summary>
        ''' <remarks></remarks>
        MsSqlSvr

        MsAccess

        MySqlServer


        OracleSqlServer

        UserDef1

        UserDef2

        UserDef3

    End Enum


    ''' <summary>
    ''' NoHash is 0, so it is the value when no hash type has been set.
    ''' </summary>
    Public Enum TmxHashTypes

        NoHash

        MD5

        SHA1

        SHA384

        SHA512

        SHA256

        HashSHA256 = SHA256

        ' the names the data rows of WelteNor (018) give their row hash
        GenHash = SHA1
        ActiveEntries = SHA1
        TmxHtCrc32 = SHA1
        ' the names the data transport classes (015) give their row hash
        THT_01 = MD5
        NoLCaseMD5 = MD5
        zzSHA1 = SHA1
        CRC64 = SHA1

    End Enum

End Namespace
