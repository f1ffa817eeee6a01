Namespace Data.Dex3

    ''' <summary>
    ''' Definiert die Signatur einer Methode zum Ver- oder Entschlüsseln von Daten.
    ''' </summary>
    Public Delegate Function KsDx3CryptDelegate(ByVal Encrypt As Boolean, ByVal Key() As Byte, ByVal Data() As Byte,
                                                ByRef Result() As Byte) As Boolean

    ''' <summary>
    ''' Definiert die Signatur einer Methode zum Weiterleiten von Fortschrittsmeldungen.
    ''' </summary>
    Public Delegate Sub KsDx3EvtFwdDelegate(ByRef E As KsDx3ProgressEventArgs)

    ''' <summary>
    ''' Definiert die Signatur einer Methode zum Berechnen eines Hash-Wertes.
    ''' </summary>
    Public Delegate Function KsDx3HashDelegate(ByVal Data() As Byte) As Byte()

    ''' <summary>
    ''' Definiert die Signatur einer Methode zum Festlegen des Zeitpunkts einer Transmission.
    ''' </summary>
    Public Delegate Sub KsDx3SetDataTrnsmDate(ByVal TrnsmDate As Date, ByVal Sending As Boolean, ByRef Abort As Boolean)

    ''' <summary>
    ''' Definiert die Signatur einer Methode zum Übertragen eines Paketes.
    ''' </summary>
    Public Delegate Function KsDx3TransmitPackageDelegate(ByVal Package As KsDx3PackageBase, ByRef Abort As Boolean) As Boolean

End Namespace
