Namespace TlvHandling

    ''' <summary>
    ''' Tag-IDs der internen TLV-Strukturen dieses Teils: das Verbindungsverzeichnis (TmxConnectionDict,
    ''' selbst &amp;H10101) und seine Einträge (TmxConnectionItem).
    ''' </summary>
    Public Enum TmxInternTagIDs As Integer
        DBDictName = &H10102
        DBDictDescription = &H10103
        TmxConnectionItemTID = &H10110
        ConnectionName = &H10111
        ServerType = &H10112
        Server = &H10113
        Database = &H10114
        UserName = &H10115
        PassWord = &H10116
        UseMainUserID = &H10117
        ConnectionType = &H10118
    End Enum

End Namespace

Namespace TlvHandling.Functions

    ''' <summary>Kennwerte des TLV-Kopfes: Tag-ID (4 Bytes), Länge (4 Bytes), Typ (1 Byte).</summary>
    Public Class Tag
        ''' <summary>Länge des TLV-Kopfes; die Daten beginnen an dieser Stelle.</summary>
        Public Const cByteHeaderLen As Integer = 9
    End Class

End Namespace
