Imports ObleZa.Net.Data.Http

''' <summary>
''' Interface für den Datenaustausch von HTTP-Nachrichten.
''' </summary>
Public Interface IKsHttpDataSet

    ''' <summary>
    ''' Übernimmt die Daten aus einer HTTP-Nachricht.
    ''' </summary>
    ''' <param name="HttpBase">Die HTTP-Nachricht.</param>
    ''' <returns>Gibt True zurück, wenn die Daten übernommen wurden.</returns>
    Function GetFromHttpObj(ByRef HttpBase As KsHttpMessageBase) As Boolean

    ''' <summary>
    ''' Schreibt die Daten in eine HTTP-Nachricht.
    ''' </summary>
    ''' <param name="HttpBase">Die HTTP-Nachricht.</param>
    ''' <returns>Gibt True zurück, wenn die Daten geschrieben wurden.</returns>
    Function SetToHttpObj(ByRef HttpBase As KsHttpMessageBase) As Boolean

End Interface

''' <summary>
''' Interface für empfangende Dex3-Transmission
''' </summary>
Public Interface IKsTcpTrnsmReceiver

    ''' <summary>
    ''' Gibt True zurück, wenn alle Daten empfangen worden sind.
    ''' </summary>
    ReadOnly Property RecCompl As Boolean

    ''' <summary>
    ''' Gibt True zurück, wenn die letzten Daten verarbeitet worden sind
    ''' und damit Daten an die Gegenstelle zurückgesendet werden können.
    ''' </summary>
    ReadOnly Property ReadyToRead As Boolean

    ''' <summary>
    ''' Empfängt einen erneuten Datenblock, auf Basis einer Zeichenkette.
    ''' </summary>
    ''' <param name="Result">Die empfangene Zeichenkette.</param>
    ''' <returns>Gibt True zurück, wenn der Zeichenkette im Verlauf der
    ''' weiteren Verarbeitung behandelt wurde.</returns>
    Function SetNextData(ByVal Result As String) As Boolean

    ''' <summary>
    ''' Empfängt einen erneuten Datenblock, auf Basis von Bytes.
    ''' </summary>
    ''' <param name="Data">Die empfangenen Daten.</param>
    ''' <param name="Count">Die Anzahl der Daten.</param>
    ''' <returns>Gibt True zurück, wenn die Daten im Verlauf der
    ''' weiteren Verarbeitung behandelt wurden.</returns>
    Function SetNextData(ByVal Data() As Byte, ByVal Count As Integer) As Boolean

    ''' <summary>
    ''' Ruft die Zeitspanne des letzten Datenempfangs ab oder legt sie fest.
    ''' </summary>
    Property LastReceivingSpan As Integer
    ''' <summary>
    ''' Ruft die Datenrate des letzten empangenen Puffers ab, in Byte pro Sekunde, oder legt sie fest.
    ''' </summary>
    ''' <value>Die Datenrate ein Byte pro Sekunde</value>
    Property LastRecRate As Decimal

    ''' <summary>
    ''' Ruft die Datenrate der Verbindung  insgesamt ab, oder legt sie fest.
    ''' </summary>
    ''' <value>Die gesamte Datenrate in Byte pro Sekunde</value>
    Property TotalRecRate() As Decimal

    ''' <summary>
    ''' Gibt die Anzahl der insgesamt bisher 
    ''' empfangenen Bytes ab, oder legt den Wert fest.
    ''' </summary>
    ''' <value>Die insgesamt empfanagenen Bytes ab</value>
    Property TotalRecBytes() As Long

    ''' <summary>
    ''' Ruft die Anzahl der empfangenen Bytes ab, oder legt den Wert fest.
    ''' </summary>
    ''' <value>Die Bytes ab</value>
    Property LastRecBytes() As Integer

    ''' <summary>
    ''' Ruft die Füllstand des Empangspuffers ab oder legt sie fest.
    ''' </summary>
    Property RecBufferLevel As Decimal

    ''' <summary>
    ''' Ruft die UTC-Zeit der letzten Daten-Sendung ab, oder legt diese fest.
    ''' </summary>
    Property RecLastTimeUTC() As Date

    WriteOnly Property ConnectionClosed() As Boolean

    ReadOnly Property WaitForCompelte As Boolean

    ReadOnly Property CloseConnection() As Boolean
End Interface

''' <summary>
''' Interface für senden von Dex3-Trasmissions
''' </summary>
Public Interface IKsTcpTrnsmSender

    ''' <summary>
    ''' Gibt True zurück, sofeen Daten vorhanden sind die versendet werde können.
    ''' </summary>
    ReadOnly Property HasData As Boolean

    ''' <summary>
    ''' Gibt True zurück, wenn alle Daten gesendet worden sind. Allerdings noch nicht,
    ''' wenn die Daten lediglich in den TCP-Puffer geschrieben und noch nicht bestätigt worden sind.
    ''' </summary>
    ReadOnly Property SendCompl As Boolean

    ''' <summary>
    ''' Gibt True zurück, wenn das Senden der bereitgestellten Daten abgeschlossen wurde.
    ''' </summary>
    ReadOnly Property DataCompl As Boolean


    ''' <summary>
    ''' Gibt True zurück, wenn noch auf ein Kontrollsignal der Gegenstelle
    ''' gewartet wird.
    ''' </summary>
    ReadOnly Property WaitForCompelte As Boolean

    ''' <summary>
    ''' Gibt True zurück, wenn die Verbindung geschlossen werden soll.
    ''' </summary>
    ReadOnly Property CloseConnection() As Boolean


    ''' <summary>
    ''' Schreibt den nächsten Block von Daten in eine bereitgestellte Zeichenkette.
    ''' </summary>
    ''' <param name="Result">Die Zeichenkette, in die geschriebn wird.</param>
    ''' <returns>Gibt True zurück, sofern Daten für das Senden verfügbar sind und 
    ''' diese an die Rufende Funktion zurückgegeben werden kann.</returns>
    Function GetNextData(ByRef Result As String) As Boolean

    ''' <summary>
    ''' Schreibt den nächsten Block von Daten in ein bereitgestelltes Byte-Feld.
    ''' </summary>
    ''' <param name="Data">Das Byte-Feld, in dem die Daten bereitgestellt werdne.</param>
    ''' <param name="Count">Die Anzahl der Daten Bytes, die mindestens verfügbar sein müssen, 
    ''' ansonsten wird kkein Block bereitgestellt, oder nur die verfügbare Anzahl an Bytes, 
    ''' wenn dass Optionale Argument Flexible als True übergeben wird, und die verfügbare 
    ''' Anzahl geringer ist, als die angeforderte.</param>
    ''' <param name="Read">Gibt an, wieviele der angefordert Anzahl an Bytes nun sichere Bereitgestellt 
    ''' werden können.</param>
    ''' <returns>Gibt True zurück, wenn sich die Angabe Read gefüllt bzw. ein Kleinerer Wert belegt wurde
    ''' und damit Daten bereitgestellt werden sind.</returns>
    Function GetNextData(ByRef Data() As Byte, ByVal Count As Integer, ByRef Read As Integer) As Boolean

    ''' <summary>
    ''' Legt die UTC-Zeit der letzten Daten-Sendung fest.
    ''' </summary>
    WriteOnly Property LastSendUTC() As Date

    WriteOnly Property ConnectionClosed() As Boolean

    ''' <summary>
    ''' Legt die Insgesamt über den Kanal gesendeten Bytes fest, oder gibt diese ab.
    ''' </summary>
    ''' <value>Die insgesamt gesendeten Bytes</value>
    Property TotalBytesSend() As Long
End Interface

''' <summary>
''' Definiert ein Interface für den Zugriff auf DEX-Daten, zum anlegen
''' oder zum lesen.
''' </summary>
Public Interface IKsTcpDataObj

    ''' <summary>
    ''' Hängt einen Block von Daten an die Daten-Kollektion an.
    ''' </summary>
    ''' <param name="Data">Der Hinzuzufügende Block von Daten.</param>
    ''' <param name="DataCount">Die Anzahl der zu übernehmenden Bytes.</param>
    ''' <returns>Gibt True zurück, wenn die Daten verarbeitet wurden.</returns>
    Function AddData(ByVal Data() As Byte, ByVal DataCount As Integer) As Boolean

    ''' <summary>
    ''' Hängt einen Block von Daten an die Daten-Kollektion an.
    ''' </summary>
    ''' <param name="Data">Der Hinzuzufügende Block von Daten.</param>
    ''' <param name="DataCount">Die Anzahl der zu übernehmenden Bytes.</param>
    ''' <param name="SurplusCount">Die Anzahl der überzähligen Bytes 
    ''' (gegenüber dem, was noch an der Zielstelle noch erwartet wird).</param>
    ''' <returns>Gibt True zurück, wenn DataCount-SurplusCount Byte verarbeitet wurden.</returns>
    Function AddData(ByVal Data() As Byte, ByVal DataCount As Integer, ByRef SurplusCount As Integer) As Boolean


    ''' <summary>
    ''' Gibt einen Wert zurück, der Anzeigt, ob ein Paket vollständig ist
    ''' oder nicht.
    ''' </summary>
    ''' <remarks>Die Plausibilität der Daten wird beim Empfang nicht geprüft.</remarks>
    ReadOnly Property DataComplete As Boolean

    ''' <summary>
    ''' Gibt das Paket als Zeichen oder die aktuellen Teilinformationen zurück.
    ''' </summary>
    ''' <param name="Result">Das Daten-Paket</param>
    ''' <returns>Gibt True zurück, wenn das Paket vollständig durch diese Funktion
    ''' bereitgestellt wurden.</returns>
    ''' <remarks>Wurde von der Gegenstelle ein überzähliges Byte gesendet, 
    ''' nachdem alle Datenpakete gesendet worden sind, dann wird dieses nicht abgerufen.</remarks>
    Function GetData(ByRef Result As String) As Boolean


    ''' <summary>
    ''' Gibt das Paket als Zeichen oder die aktuellen Teilinformationen zurück.
    ''' </summary>
    ''' <param name="Result">Das Daten-paket</param>
    ''' <returns>Gibt True zurück, wenn das Paket vollständig durch diese Funktion
    ''' bereitgestellt wurden.</returns>
    ''' <remarks>Wurde von der Gegenstelle ein überzähliges Byte gesendet, 
    ''' nachdem alle Datenpakete gesendet worden sind, dann wird dieses nicht abgerufen.</remarks>
    Function GetData(ByRef Result() As Byte) As Boolean


    ''' <summary>
    ''' Gibt das Daten-Paket als Bytes oder die aktuellen Teilinformationen zurück.
    ''' </summary>
    ''' <param name="Data">Das Byte-Feld ind dass die Informationen kopiert werden.</param>
    ''' <param name="Offset">Der Offset ab den Ziel-Bytes kopiert werden.</param>
    ''' <param name="Count">Die Anzahl der maximal zu lesenden Bytes</param>
    ''' <param name="Read">Die Anzahl der tatsächlich kopierten Bytes.</param>
    ''' <returns>Gibt True zurück, wenn Read > 0 und damit Daten abgerufen werden konnten.</returns>
    Function GetData(ByVal Data() As Byte, ByVal Offset As Long, ByVal Count As Integer, ByRef Read As Integer) As Boolean

End Interface
