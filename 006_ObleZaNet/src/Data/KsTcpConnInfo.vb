Imports System.Text

Namespace Data
  ''' <summary>
  ''' Hilfsklasse um Informationen zur Tcp-Verbindung zwischen Client/Server auszutauschen.<br/>
  ''' Sie kann im Rahmen der Verbindungseinrichtung nach erfolgreicher Anmeldung 
  ''' vom Zielsystem versendet und vom Quellsystem empfangen werden.
  ''' Änderungen an Feldname oder Datentyp der Eigenschaften erfordern einen Versionswechsel im Protokoll.<br/>
  ''' Kann via ToData() in ein Bytearray konvertiert bzw. via FromData() wieder geladen werden.<br/>
  ''' </summary>
  Public Class KsTcpConnInfo
    Private Const cMinLen As Integer = 8 + 4 + 4 + 4 + 4 + 4 + 4 + 4 + 4 + 8 + 2 + 2
    Private Const cFlgHasSessData As Integer = 1
    Public Const cMyType As String = "KsTcpConnInfo"
    '_______________________________________________________________
    Protected _ConnStart As Date = Date.UtcNow '' Server-Zeit zum Zeitpunkt der Anmeldung
    Protected _CloseDelayTime As Integer '' Wartezeit in Millisekunden von Absenden der Antwort bis Verbindung schließen
    Protected _ActionTimeOut As Integer = 0 '' Bearbeitungslimit für Requests
    Protected _MaxConnDuration As Integer = 0 '' Verbindungsdauer über alle Wiederanmelderuden hinweg/Sekunden; 0=no limit
    Protected _RemConnDuration As Integer = -1 '' Verbleibende Verbindungsdauer bei erfolgrederWiederanmeldung
    Protected _TcpRecTO As Integer = 0
    Protected _TcpSndTO As Integer = 0
    Protected _TcpDtaTO As Integer = 0
    Protected _Flags As Integer = 0
    Protected _SessExpire As Date = #1/1/2100#.ToUniversalTime() '' Server-Zeit zu welcher der Session keine Gültigkeit mehr hat (wird gelöscht)
    Protected _Protokoll As String = "" '' Bezeichnung + Version des verwendeten Protokolls
    Protected _AddData As String = "" '' optionale Zusatzdaten
    '
    '_______________________________________________________________
    '''<summary>Name und Version des verwendeten Kommunikationsprotokolls. Wird als String (UTF8) übertragen.</summary>
    Public Property Protocoll() As String
      Get
        Return _Protokoll
      End Get
      Set(value As String)
        _Protokoll = ("" & value).Trim()
      End Set
    End Property
    '''<summary>Wartezeit in Millisekunden zwischen Rückmeldung und Unterbrechung der Verbindung; Zeit beinhaltet auch Sende-Timeout</summary>
    Public Property CloseDelayTime() As Integer
      Get
        Return _CloseDelayTime
      End Get
      Set(value As Integer)
        If value < 0 Then value = 0
        _CloseDelayTime = value
      End Set
    End Property
    ''' <summary>Verarbeitungslimit für Requests</summary>
    Public Property ActionTimeOut() As Integer
      Get
        Return _ActionTimeOut
      End Get
      Set(value As Integer)
        If value < 0 Then value = 0
        _ActionTimeOut = value
      End Set
    End Property
    ''' <summary>SERVER-Zeitpunkt der ersten Anmeldung; Antidatieren dieser Info auf dem Client zwecks Abgleich mit Serverzeit + Wiederanmeldezeitfenster</summary>
    Public Property ConnStart() As Date '' Sync-Time;  8 Bytes (long UtcDateTime)
      Get
        Return _ConnStart
      End Get
      Set(value As Date)
        _ConnStart = value
      End Set
    End Property
    ''' <summary>0=unbeschränkt; >0 Verbindungsdauer über alle Wiederanmelderuden hinweg/Sekunden; max Wert: int=int.MaxValue</summary>
    Public Property ConnMaxDuration() As Integer '' 4 Bytes
      Get
        Return _MaxConnDuration
      End Get
      Set(value As Integer)
        If value < 0 Then value = 0
        _MaxConnDuration = value
      End Set
    End Property
    ''' <summary>0-maxValue=verbleibende Verbindungsdauer über alle Wiederanmelderuden hinweg/Sekunden; -1 - init- bzw ohne Bedeutung</summary>
    Public Property ConnRemainingDuration() As Integer '' 4 Bytes
      Get
        Return _RemConnDuration
      End Get
      Set(value As Integer)
        If value < -1 Then value = -1
        _RemConnDuration = value
      End Set
    End Property
    ''' <summary>Receive Timeout in MS - max Wert: int.MaxValue</summary>
    Public Property TcpTimeOutReceive() As Integer
      Get
        Return _TcpRecTO
      End Get
      Set(value As Integer)
        If value < 0 Then value = 0
        _TcpRecTO = value
      End Set
    End Property
    ''' <summary>Send Timeout in MS - max Wert: int.MaxValue</summary>
    Public Property TcpTimeOutSend() As Integer
      Get
        Return _TcpSndTO
      End Get
      Set(value As Integer)
        If value < 0 Then value = 0
        _TcpSndTO = value
      End Set
    End Property
    ''' <summary>Data Timeout in MS</summary>
    Public Property TcpTimeOutData() As Integer '' 4 Bytes
      Get
        Return _TcpDtaTO
      End Get
      Set(value As Integer)
        If value < 0 Then value = 0
        _TcpDtaTO = value
      End Set
    End Property
    ''' <summary>SERVER-Zeitpunkt zu welchem die Sessiondaten nicht mehr gültig sind (wird gelöscht) - Antdatieren dieser Info auf dem Client zwecks Abgleich mit Serverzeit</summary>
    Public Property SessionExpiere() As Date '' Sync-Time;  8 Bytes (long UtcDateTime)
      Get
        Return _SessExpire
      End Get
      Set(value As Date)
        If value.Kind = DateTimeKind.Utc Then
          _SessExpire = value
        Else : _SessExpire = value.ToUniversalTime()
        End If
      End Set
    End Property
    ''' <summary>Session enthält gültige Daten/Ziercode</summary>
    Public Property HasSessionData() As Boolean '' Flag  
      Get
        Return (_Flags And cFlgHasSessData) = cFlgHasSessData
      End Get
      Set(value As Boolean)
        If value = True Then
          _Flags = _Flags Or cFlgHasSessData
        Else : _Flags = _Flags And (Not cFlgHasSessData)
        End If
      End Set
    End Property
    ''' <summary>Bei Anmeldung übertragene optionale Zusatzdaten</summary>
    Public Property AdditionalData() As String
      Get
        Return _AddData
      End Get
      Set(value As String)
        _AddData = ("" & value).Trim()
      End Set
    End Property
    '
    '
    '_______________________________________________________________
    '
    ''' <summary>Lädt das übergebene Bytearray in die Klasse</summary>
    Public Function FromData(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
      Dim xRd As System.IO.BinaryReader
      Dim xStrNew As Integer  '' StringLäng laut Daten
      Dim xEnc As Encoding
      Dim xMem As System.IO.MemoryStream

      Try
        FromData = True
        '' Mindestanforerungen prüfen
        If Count < cMinLen Then
          FromData = False
          Exit Function
        End If
        xEnc = New System.Text.UTF8Encoding()
        '
        xMem = New System.IO.MemoryStream(Buffer, Offset, Count)
        xRd = New System.IO.BinaryReader(xMem)
        xRd.BaseStream.Position = 0
        _ConnStart = Date.FromBinary(xRd.ReadInt64)
        CloseDelayTime = xRd.ReadInt32
        ActionTimeOut = xRd.ReadInt32
        ConnMaxDuration = xRd.ReadInt32
        ConnRemainingDuration = xRd.ReadInt32
        TcpTimeOutReceive = xRd.ReadInt32
        TcpTimeOutSend = xRd.ReadInt32
        TcpTimeOutData = xRd.ReadInt32
        _Flags = xRd.ReadInt32
        SessionExpiere = Date.FromBinary(xRd.ReadInt64)
        xStrNew = xRd.ReadUInt16
        Protocoll = xEnc.GetString(xRd.ReadBytes(xStrNew))
        xStrNew = xRd.ReadUInt16
        AdditionalData = xEnc.GetString(xRd.ReadBytes(xStrNew))
        '
        Try : xRd.Close()
        Catch : End Try
      Catch ex As Exception
        FromData = False
      End Try
      '
    End Function
    ''' <summary>Erstellt ein Bytearray mit dem Inhalt der Klasse</summary>
    Public Function ToData(ByRef Buffer() As Byte) As Boolean
      Dim xWr As System.IO.BinaryWriter
      Dim xStrLen As UInt16 '' Länge des Protokollstrings
      Dim xAddDLen As UInt16  '' Länge des Zusatzdaten-Strings
      Dim xEnc As Encoding

      Try
        ToData = True
        '
        xEnc = New System.Text.UTF8Encoding()
        xStrLen = CUShort(xEnc.GetByteCount(_Protokoll))
        xAddDLen = CUShort(xEnc.GetByteCount(_AddData))
        '
        xWr = New System.IO.BinaryWriter(New System.IO.MemoryStream())
        xWr.Write(_ConnStart.ToBinary)
        xWr.Write(_CloseDelayTime)
        xWr.Write(_ActionTimeOut)
        xWr.Write(_MaxConnDuration)
        xWr.Write(_RemConnDuration)
        xWr.Write(_TcpRecTO)
        xWr.Write(_TcpSndTO)
        xWr.Write(_TcpDtaTO)
        xWr.Write(_Flags)
        xWr.Write(_SessExpire.ToBinary)
        xWr.Write(xStrLen)
        xWr.Write(xEnc.GetBytes(_Protokoll))
        xWr.Write(xAddDLen)
        xWr.Write(xEnc.GetBytes(_AddData))
        xWr.Flush()
        '
        Buffer = (CType(xWr.BaseStream, System.IO.MemoryStream)).ToArray()
        '
        Try : xWr.Close()
        Catch ex As Exception : End Try
        '
      Catch ex As Exception
        ToData = False
      End Try
      '
    End Function
    ''' <summary>Flag setzen </summary>
    ''' <param name="FlagNr">Flag-Nummer (0..31)</param>
    Public Sub FlagSet(ByVal FlagNr As Integer)
      Try
        If FlagNr < 0 Or FlagNr > 31 Then Exit Sub
        _Flags = _Flags Or (1 << FlagNr)
      Catch ex As Exception
      End Try
    End Sub
    ''' <summary>Flag löschen </summary>
    ''' <param name="FlagNr">Flag-Nummer (0..31)</param>
    Public Sub FlagUnset(ByVal FlagNr As Integer)
      Try
        If FlagNr < 0 Or FlagNr > 31 Then Exit Sub
        _Flags = _Flags And (Not (1 << FlagNr))
      Catch ex As Exception
      End Try
    End Sub
    ''' <summary>Flag toggeln </summary>
    ''' <param name="FlagNr">Flag-Nummer (0..31)</param>
    Public Sub FlagToggle(ByVal FlagNr As Integer)
      If Me.FlagIsSet(FlagNr) Then
        FlagUnset(FlagNr)
      Else : FlagSet(FlagNr)
      End If
    End Sub
    ''' <summary>Prüft ob Flag gesetzt ist</summary>
    ''' <param name="FlagNr">Flag-Nummer (0..31)</param>
    Public Function FlagIsSet(ByVal FlagNr As Integer) As Boolean
      Dim xHelp As Integer
      Try
        If FlagNr = 31 Then xHelp = Integer.MinValue Else xHelp = CInt(2 ^ FlagNr)
        Return (_Flags And xHelp) = xHelp
      Catch ex As Exception
      End Try
    End Function

  End Class
End Namespace
