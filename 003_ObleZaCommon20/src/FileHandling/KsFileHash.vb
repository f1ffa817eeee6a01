Imports System.IO
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Text


Namespace FileHandling
#Region "Globals"
  ''' <summary>
  ''' Carries one progress report. The handler sets Abort to ask the running calculation to stop.
  ''' </summary>
  Public Class KsFileHashProgressEventArgs : Inherits EventArgs ' Klasse: Progress-Event
    Private _AktBytes As Long = 0
    ''' <summary>
    ''' Stays -1 when a constructor without FileLength is used.
    ''' </summary>
    Private _DatLaenge As Long = -1
    Private _Abbruch As Boolean = False
    Private _TsDauer As TimeSpan
    Private _DeltaBytes As Long
    Private _HashStatus As KsFileHashStates = KsFileHashStates.Unknown
    Public Sub New(ByVal State As KsFileHashStates, ByVal ActBytes As Long) ' New
      _HashStatus = State : _AktBytes = ActBytes
    End Sub
    Public Sub New(ByVal State As KsFileHashStates, ByVal ActBytes As Long,
                   ByVal Dauer As TimeSpan, ByVal OldBytes As Long) ' New - Neben ActBytes auch Dauer und Höhe der letzten Berechnung
      ' DeltaBytes is the growth since the previous report. Constructors without OldBytes leave it
      ' at 0.
      _HashStatus = State : _AktBytes = ActBytes : _DeltaBytes = _AktBytes - OldBytes : _TsDauer = Dauer
    End Sub
    Public Sub New(ByVal State As KsFileHashStates, ByVal ActBytes As Long, ByVal FileLength As Long) ' New - Neben ActBytes auch die Gesamtlänge der Datei
      _HashStatus = State : _AktBytes = ActBytes : _DatLaenge = FileLength
    End Sub
    Public Sub New(ByVal State As KsFileHashStates, ByVal ActBytes As Long, ByVal FileLength As Long,
                   ByVal Dauer As TimeSpan, ByVal OldBytes As Long) ' New - Neben ActBytes auch die Gesamtlänge der Datei sowie Dauer und Höhe der letzten Berechnung
      _HashStatus = State : _AktBytes = ActBytes : _DatLaenge = FileLength : _DeltaBytes = _AktBytes - OldBytes : _TsDauer = Dauer
    End Sub
    Public ReadOnly Property ActualBytes() As Long ' Prop: Die akt. Bytezahl
      Get
        Return _AktBytes
      End Get
    End Property
    Public ReadOnly Property FileLength As Long
      Get
        Return _DatLaenge
      End Get
    End Property
    Public Property Abort() As Boolean ' Prop: Abbruch-Flag (ReadWrite)
      Get
        Return _Abbruch
      End Get
      Set(ByVal Value As Boolean)
        _Abbruch = Value
      End Set
    End Property
    Public ReadOnly Property TimeSpan() As TimeSpan ' Prop: TimeSpan
      Get
        Return _TsDauer
      End Get
    End Property
    Public ReadOnly Property DeltaBytes() As Long ' Prop: Anzahl Bytes seit letzter Berechnung
      Get
        Return _DeltaBytes
      End Get
    End Property
    Public ReadOnly Property State() As KsFileHashStates ' Prop: Status der Berechnung
      Get
        Return _HashStatus
      End Get
    End Property

    Public Function GetBytesPerSec() As Decimal ' Funktion BytesProSec
      Try
        Dim dSecTmp As Double = _TsDauer.TotalSeconds
        ' A zero duration, from a block faster than the clock step, yields 0 instead of a division
        ' result.
        If dSecTmp = 0 Then Return 0 Else Return Math.Round(CDec(_DeltaBytes / dSecTmp), 0)
      Catch ex As Exception
        Return 0
      End Try
    End Function
    Public Function GetKiloBytesPerSec() As Decimal ' Funktion KiloBytesProSec
      Try
        Dim dSecTmp As Double = _TsDauer.TotalSeconds
        ' For example, 65536 bytes in 0.5 s give 65536 / 1024 / 0.5 = 128.00 KB/s.
        If dSecTmp = 0 Then Return 0 Else Return Math.Round(CDec(_DeltaBytes / 1024 / dSecTmp), 2)
      Catch ex As Exception
        Return 0
      End Try
    End Function
    Public Function GetMegaBytesperSec() As Decimal ' Funktion MegaBytesProSec
      Try
        Dim dSecTmp As Double = _TsDauer.TotalSeconds
        If dSecTmp = 0 Then Return 0 Else Return Math.Round(CDec(_DeltaBytes / 1024 / 1024 / dSecTmp), 2)
      Catch ex As Exception
        Return 0
      End Try
    End Function
  End Class

#End Region
#Region "Class"
  Public Class KsFileHash : Implements IDisposable
    ' #### Belange für asynch. verarbeitung
    Dim _HshBytes() As Byte = {} ' Hash als Byte-Array
    ''' <summary>
    ''' The Double product is converted to Int32: 0.0625 × 1024 × 1024 = 65536 bytes (64 KiB).
    ''' </summary>
    Private Const cAsyncBlockSize As Int32 = 0.0625 * 1024 * 1024 ' die Größe eines Readbuffers in Bytes
    Private _syncContext As System.Threading.SynchronizationContext = Nothing ' Synchronization Context
    Private _MyThread As Thread = Nothing ' Instanz für das Asynchrone Verarbeitung
    Private _ThreadArbeitet As Boolean = False ' Verarbeitung läuft gerade
    ' ####
    Private _HashMode As KsFileHashModes = KsFileHashModes.SHA1 ' Hash-Modus
    Private _Datei As FileInfo ' Datei deren Hash berechnet werden soll
    Private _Abbruch As Boolean = False ' Abbruchflag - kann über die Props gesetzt werden, um einen Abbruch der kontinuirlichen Berechnung zu provozieren
    Private _EreignFeuern As Boolean = True ' Flag, ob ein Ereignis gefeuert werden (=true) oder stattdessen Dlgt-Var zum Einsatz kommen soll (=false)
    ''' <summary>
    ''' Nothing assigns 0 to an Integer, which means the default block size.
    ''' </summary>
    Private _KsBlockGr As Integer = Nothing ' Größenangabe zur Ks-Fingerprint-Anpassung
    ' #### Events-Definitionen
    Private _FrtsDlgt As KsFileHashProgressDelegate = Nothing ' Delegate/Funktion zur Aufnahme der Fortschrittsinfos, um auf Event 'verzichten' zu können
    ''' <summary>
    ''' Handlers stop the run by setting Abort on the args they receive.
    ''' </summary>
    Public Event HashProgress As KsFileHashProgressEventHandler ' Ereignis: Progress -> gibt Amount of Bytes /s - über ByRef geht es zurück
    ' #### Propertys für HashErgebnisse + Status
    Public ReadOnly Property HashBytes() As Byte() ' Prop: Hash als Bytearray
      Get
        Return _HshBytes
      End Get
    End Property
    Public ReadOnly Property HashBytesBase64() As String ' Prop: Hash als Base64-Text
      Get
        Try
          ' For example, a 20-byte SHA-1 gives 28 Base64 characters, and an empty array gives an
          ' empty string.
          Return Convert.ToBase64String(_HshBytes)
        Catch ex As Exception
          Return String.Empty
        End Try
      End Get
    End Property
    ''' <summary>
    ''' Upper-case hex, two characters per byte: a 20-byte SHA-1 gives 40 characters, and an empty
    ''' hash gives an empty string.
    ''' </summary>
    Public ReadOnly Property HashBytesBin() As String ' Prop: Hash als BinärText
      Get
        Try
          Dim sbText As New StringBuilder
          For Ctr As Integer = 0 To _HshBytes.Length - 1
            sbText.Append(_HshBytes(Ctr).ToString("X2"))
          Next
          Return sbText.ToString
        Catch ex As Exception
          Return String.Empty
        End Try
      End Get
    End Property
    ' #### Propertys
    Public ReadOnly Property HashMode() As KsFileHashModes ' Prop - der verwendete Hash-Modus
      Get
        Return _HashMode
      End Get
    End Property
    ''' <summary>
    ''' Size in MB for the block modes and for BerechneHash. Zero or negative selects the built-in
    ''' default.
    ''' </summary>
    Public Property KsBlockSize() As Integer ' Prop: Ausgabe- bzw. KsBlock-Größe abzüglich '0' wenn keine gält. Eingabe erfolgte
      Get
        Return _KsBlockGr
      End Get
      Set(ByVal Value As Integer)
        _KsBlockGr = Value
      End Set
    End Property
    Public Property ProgressDelegate() As KsFileHashProgressDelegate ' Prop Ereignis-Delegate
      Get
        Return _FrtsDlgt
      End Get
      Set(ByVal value As KsFileHashProgressDelegate)
        _FrtsDlgt = value
      End Set
    End Property
    ' ####
    Public Sub New() ' New: Konstruktor
      ' The context is captured on the constructing thread. Create the instance on the UI thread
      ' so progress arrives there. Without a context, handlers run on the worker thread.
      _syncContext = SynchronizationContext.Current
    End Sub
    Public Function HashFileAsync(ByVal File As FileInfo, ByVal Mode As KsFileHashModes, FireEvents As Boolean) As Boolean ' Methode: Dateihash asynchron berechnen: Rückgabe True wenn gestartet
      ' Any call after Dispose has started throws instead of starting work.
      If DoDisposing Then Throw New ObjectDisposedException(Me.GetType.Name, "Objekt ist bereits abgeräumt!")
      Try ' §§ Methode: Fehler abfangen
        ' True means only that the thread was started. The result is in HashBytes once a Finished
        ' state has been reported.
        HashFileAsync = True : If Mode = KsFileHashModes.NoHash Then Return False ' Exit wenn kein Hash-Modus
        If _ThreadArbeitet Then Return False ' Exit wenn gerade gearbeitet wird
        If File Is Nothing Then Return False ' Exit wenn keine Datei angegeben wurde
        File.Refresh() : If Not File.Exists Then Return False ' Exit wenn Datei nicht existiert
        _Datei = File : _HashMode = Mode : _Abbruch = False : _EreignFeuern = FireEvents : _ThreadArbeitet = True ' Datei merken, Hash-Modus setzen, Abbruch auf false setzen
        ' The worker reads _Datei and _HashMode, so both must be set before Start.
        _MyThread = New Thread(AddressOf BerechneHash) ' Erzeugen die neue Instanz zur asynch. Verarbeitung
        ' A background thread does not keep the process alive. A running hash simply ends with the
        ' process.
        _MyThread.IsBackground = True ' Ist nur im BackgroundModus ausführbar
        _MyThread.Start() ' Start der Verarbeitung 
      Catch ex As Exception ' §§ Fehler abfangen
        If _MyThread Is Nothing OrElse Not _MyThread.IsAlive Then _ThreadArbeitet = False
        Return False
      End Try
    End Function
    Public Function HashFileSync(ByVal File As FileInfo, ByVal Mode As KsFileHashModes) As Boolean ' Methode: Dateihash synchron berechnen: Rückgabe True wenn gestartet
      If DoDisposing Then Throw New ObjectDisposedException(Me.GetType.Name, "Objekt ist bereits abgeräumt!")
      ' The mode switch below changes _EreignFeuern only for this call. The saved value is put
      ' back in Finally.
      Dim MerkEv As Boolean = _EreignFeuern ' § Variable _EreignFeuern darf nur zur Laufzeit geändert werden
      Dim LockGesetzt As Boolean = False ' Merker, ob der Lock von dieser Methode gesetzt wurde
      Try ' §§ Methode: Fehler abfangen
        HashFileSync = True : If Mode = KsFileHashModes.NoHash Then Return False ' Exit wenn kein Hash-Modus
        If _ThreadArbeitet Then Return False ' Exit wenn gerade gearbeitet wird
        ' LockGesetzt makes sure the Finally block only releases a busy flag that this call set
        ' itself. An early return because of running work leaves that work's flag alone.
        _ThreadArbeitet = True : LockGesetzt = True
        If File Is Nothing Then Return False ' Exit wenn keine Datei angegeben wurde
        File.Refresh() : If Not File.Exists Then Return False ' Exit wenn Datei nicht existiert
        _Datei = File : _HashMode = Mode : _Abbruch = False ' Datei merken, Hash-Modus setzen, Abbruch auf false setzen
        Dim objHMd As HashAlgorithm = Nothing
        Select Case _HashMode ' Hash-Typ gemäß Können oder passenden Fingerprint zuordnen
          Case KsFileHashModes.KsSHA1Blk ' Sonderweg: KsSHA1Blk verwendet; via eigenem Algo -> sofort an die KsRoutine wenn hier
            ' For this mode only the delegate receives progress. The saved value is restored in
            ' Finally.
            _EreignFeuern = False ' Events sollen nicht feuern, sondern Dlgt's - dann wg. Sync. gleich hier
            BerechneHashKsCmn20() ' Ermittle Hash via kontinuierliche Lesemethode
            Return True ' Exit nach Ausführung der KsRoutine würde BerechneHash ohnehin nicht aufrufen !
          Case KsFileHashModes.KsSHA2Blk ' Sonderweg: KsSHA2Blk verwendet; via eigenem Algo -> sofort an die KsRoutine wenn hier
            _EreignFeuern = False ' Events sollen nicht feuern, sondern Dlgt's - dann wg. Sync. gleich hier
            BerechneHashDex3() ' Ermittle Hash via kontinuierliche Lesemethode
            Return True ' Exit nach Ausführung der KsRoutine würde BerechneHash ohnehin nicht aufrufen !
          Case KsFileHashModes.MD5
            objHMd = New MD5Cng : Exit Select
          Case KsFileHashModes.SHA1
            objHMd = New SHA1Managed : Exit Select
          Case KsFileHashModes.SHA256
            objHMd = New SHA256Managed : Exit Select
          Case KsFileHashModes.SHA384
            objHMd = New SHA384Managed : Exit Select
          Case KsFileHashModes.SHA512
            objHMd = New SHA512Managed : Exit Select
        End Select
        Using objHsh As HashAlgorithm = objHMd ' Für alle anderen Berechnungsverfahren -> Zuordnung
          ' ComputeHash reads the whole stream in one call, so this path raises no progress and
          ' cannot be cancelled.
          Using objFS As FileStream = _Datei.Open(FileMode.Open, FileAccess.Read, FileShare.Read) ' Versuche das File für den Lesezugriff zu öffnen
            _HshBytes = objHsh.ComputeHash(objFS) ' kompletten Bytestream berechnen lassen (synchron)
          End Using
        End Using
      Catch ex As Exception ' §§ Fehler abfangen
        Return False
      Finally ' §§ FErtig - Vars zurücksetzen
        _EreignFeuern = MerkEv ' Var-Status für alle Fälle restaurieren
        If LockGesetzt Then _ThreadArbeitet = False
      End Try
    End Function
    Public Function HashFileSyncWithEvents(ByVal File As FileInfo, ByVal Mode As KsFileHashModes) As Boolean ' Methode: Dateihash synchron berechnen und dabei Events feuern, Rückgabe True wenn gestartet und damit vorlf. Sync. erfolgt ist
      If DoDisposing Then Throw New ObjectDisposedException(Me.GetType.Name, "Objekt ist bereits abgeräumt!")
      Dim MerkEv As Boolean = _EreignFeuern ' § Variable _EreignFeuern darf nur zur Laufzeit geändert werden
      Dim LockGesetzt As Boolean = False ' Merker, ob der Lock von dieser Methode gesetzt wurde
      Try ' §§ Methode: Fehler abfangen
        HashFileSyncWithEvents = True : If Mode = KsFileHashModes.NoHash Then Return False ' Exit wenn kein Hash-Modus
        If _ThreadArbeitet Then Return False ' Exit wenn gerade gearbeitet wird
        _ThreadArbeitet = True : LockGesetzt = True ' Akt. Lock setzen
        If File Is Nothing Then Return False ' Exit wenn keine Datei angegeben wurde
        File.Refresh() : If Not File.Exists Then Return False ' Exit wenn Datei nicht existiert
        _Datei = File : _HashMode = Mode : _Abbruch = False : _EreignFeuern = True ' Datei merken, Hash-Modus setzen, Abbruch auf false setzen Events feuern zulassen
        Select Case _HashMode ' Hash-Typ gemäß Können oder passenden Fingerprint zuordnen
          Case KsFileHashModes.KsSHA1Blk ' Sonderweg: KsSHA1Blk verwendet; via eigenem Algo
            BerechneHashKsCmn20() ' Ermittle Hash via kontinuierliche Lesemethode
            Return True ' Exit nach Ausführung der KsRoutine würde BerechneHash ohnehin nicht aufrufen !
          Case KsFileHashModes.KsSHA2Blk ' Sonderweg: KsSHA2Blk verwendet; via eigenem Algo
            BerechneHashDex3() ' Ermittle Hash via kontinuierliche Lesemethode
            Return True ' Exit nach Ausführung der KsRoutine würde BerechneHash ohnehin nicht aufrufen !
          Case KsFileHashModes.NoHash : Return False ' ausstieg ohne Aktion
          Case Else
            ' Runs on the calling thread. BerechneHash's own Finally also clears the busy flag.
            BerechneHash() ' ist Synchron
        End Select
      Catch ex As Exception ' §§ Fehler abfangen
        Return False
      Finally ' §§ Fertig - Vars zurücksetzen
        If LockGesetzt Then _ThreadArbeitet = False
        _EreignFeuern = MerkEv ' Arbeit ist schon erledigt
      End Try
    End Function
    Private Sub BerechneHash() ' Methode: Dateihash in Kontinuierlichen Schritten oder in Thread berechnen: 
      Dim ArgsUsr As KsFileHashProgressEventArgs = Nothing ' Wird später das EventArgs-Objekt zur Ausgabe aufnehmen
      Try ' §§ Methode: Fehler abfangen
        Dim objHMd As HashAlgorithm = Nothing ' obj zum einlesen des Hash-Typs
        Select Case _HashMode ' Hash-Typ gemäß Können oder passenden Fingerprint zuordnen
          Case KsFileHashModes.KsSHA1Blk ' Sonderweg: KsSHA1Blk verwendet; via eigenem Algo
            BerechneHashKsCmn20() ' Ermittle Hash via kontinuierliche Lesemethode
            Exit Sub ' Exit nach Ausführung der KsRoutine würde BerechneHash ohnehin nicht aufrufen !
          Case KsFileHashModes.KsSHA2Blk ' Sonderweg: KsSHA2Blk verwendet; via eigenem Algo
            BerechneHashDex3() ' Ermittle Hash via kontinuierliche Lesemethode
            Exit Sub ' Exit nach Ausführung der KsRoutine würde BerechneHash ohnehin nicht aufrufen !
          Case KsFileHashModes.MD5
            objHMd = New MD5Cng : Exit Select
          Case KsFileHashModes.SHA1
            objHMd = New SHA1Managed : Exit Select
          Case KsFileHashModes.SHA256
            objHMd = New SHA256Managed : Exit Select
          Case KsFileHashModes.SHA384
            objHMd = New SHA384Managed : Exit Select
          Case KsFileHashModes.SHA512
            objHMd = New SHA512Managed : Exit Select
        End Select ' Für alle anderen Berechnungsverfahren -> Zuordnung
        Using objHsh As HashAlgorithm = objHMd, objFS As FileStream =
          _Datei.Open(FileMode.Open, FileAccess.Read, FileShare.Read) ' Versuche das File für den Lesezugriff zu öffnen
          ' The Using block keeps its own reference, so clearing objHMd does not stop disposal of
          ' the algorithm.
          Dim DatStart As DateTime = DateTime.UtcNow : objHMd = Nothing
          _HshBytes = {}
          ' ### Event: New Start melden
          Dim DatLaenge As Long = objFS.Length
          ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Starting, 0, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
          ' Send blocks this thread until the handler has run on the captured context, so an Abort
          ' set by the handler is already visible at the next check. Posting instead would lose
          ' that ordering.
          If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
        Else : RaiseMyEvents(ArgsUsr)
          ' An Abort set by the Starting handler ends here without reading, and no closing event
          ' is raised. HashBytes stays empty.
          If _Abbruch Then Exit Sub ' Exit wenn gleich und einmalig abgebrochen werden soll
          ' ### Read-Loop starten, Vars anlegen
          Dim BlockGr As Int32 = cAsyncBlockSize ' Kontinuierliche Blockgrösse aus Const feststellen
          If _KsBlockGr > 0 Then
            ' Multiplies MB into bytes in Int32. From 2048 upwards this overflows, the exception
            ' is caught below, and an Error event is raised.
            BlockGr = _KsBlockGr * 1024 * 1024 ' Wenn _KsBlockGr in MB angegeben ist, Blockgröße festlegen
          End If
          Dim _Bytes(BlockGr - 1) As Byte ' Array zur _bytes aufnahme anlegen
          Dim bytesRead As Int32 = 0 ' Ersatz für: Read-Return
          Dim BytesReadIn As Long = 0 ' Gelesene Bytes aufnehmen
          Dim OldBytes As Long = 0 ' Merker die alten Bytes auf bytesRead addieren
          Dim BlkStart As DateTime ' Zeitpunkt vor dem Read
          Do ' Bytes am Stück einlesen
            BlkStart = DateTime.UtcNow ' Berechnungsdauer neu setzen, = Zeitpunkt vor dem Read
            ' This always requests cAsyncBlockSize bytes, so the buffer must be at least that
            ' large. Any positive _KsBlockGr gives 1 MB or more, which holds.
            bytesRead = objFS.Read(_Bytes, 0, cAsyncBlockSize) ' Block lesen
            Select Case bytesRead ' Transformierung erfolgt je nach Read-Retrun 
              ' A zero-byte read means end of file. Only the zero-length TransformFinalBlock
              ' finalises the hash, and Hash is read only after that. An aborted loop never
              ' reaches it.
              Case Is = 0 : objHsh.TransformFinalBlock(_Bytes, 0, bytesRead) ' Lesetransform den letzten oder nur Block
              Case Else : objHsh.TransformBlock(_Bytes, 0, bytesRead, _Bytes, 0) ' Lesetransform bei vielen Blöcken
            End Select
            ' ### Blockgröße ermitteln, Event Fire bei kontinuierlicher Verarbeitung
            BytesReadIn += bytesRead ' Wieviel Bytes wurden bisher gelesen
            ' DeltaBytes is BytesReadIn minus OldBytes, which is the size of this block. TimeSpan
            ' covers only this read and transform. For example, 65536 bytes in 0.01 s report
            ' 6553600 B/s, 6400 KB/s and 6.25 MB/s.
            ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Progress, BytesReadIn, DatLaenge, DateTime.UtcNow.Subtract(BlkStart), OldBytes)
            If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
          Else : RaiseMyEvents(ArgsUsr)
            ' ### Vars stellen
            OldBytes = BytesReadIn ' OldBytes auf gelesene Bytes setzen
          Loop While Not (bytesRead = 0 Or _Abbruch Or DoDisposing) ' # solange Do, bis Max. erreicht oder Abbruch durch Anwender
          If _Abbruch Then ' Hash auf leer setzen im Abbruchfall
            ' On abort, ActualBytes reports the full length even though the file was only partly
            ' read.
            ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Abbruch, DatLaenge, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
            _HshBytes = {} ' Nach Abschluß der Operation, so tun als wäre noch nichts gelesen worden und den Hash aufnehmen
          ElseIf DoDisposing Then ' Eigenen Status auf 'Abbruch durch Disposing' setzen im entsprechenden Fall
            ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.AbbruchExt, DatLaenge, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
            _HshBytes = {} ' Nach Abschluß der Operation, so tun als wäre noch nichts gelesen worden und den Hash aufnehmen
          Else ' Bei normalen Abschluß
            ' Hash is valid here because the loop ended on the final zero-byte transform.
            _HshBytes = objHsh.Hash ' Nach Abschluß der Operation, den Hash aufnehmen
            ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Finished, DatLaenge, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
          End If
          If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
        Else : RaiseMyEvents(ArgsUsr)
        End Using
      Catch ex As Exception ' §§ Fehler abfangen
        ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Error, 0, 0)
        If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
        Else : RaiseMyEvents(ArgsUsr)
      Finally ' §§ Fertig - Lock freigeben
        _ThreadArbeitet = False
      End Try
    End Sub
    Private Sub BerechneHashKsCmn20() ' Methode: Dateihash in Kontinuierlichen Schritten berechnen: Bittet nach einem Disposing auch um einen Abbruch
      Dim KsBlockGr As Integer = 1 * 1024 * 1024 ' Definierte KsBlock-Grösse ensprechend Vorgaben
      Dim ArgsUsr As KsFileHashProgressEventArgs = Nothing ' Wird später das EventArgs-Objekt zur Ausgabe aufnehmen
      Try ' §§ Methode: Fehler abfangen
        Dim DatStart As DateTime = DateTime.UtcNow ' Dauer bis jetzt feststellen
        ' Block size is 1 MB times _KsBlockGr. Values of 2048 and above overflow Integer and end
        ' in the Error event.
        If _KsBlockGr > 0 Then KsBlockGr = KsBlockGr * _KsBlockGr ' Wenn _KsBlockGr in MB angegeben ist, Blockgröße festlegen
        Using objHsh As New SHA1Managed, objFS As FileStream = _Datei.Open(FileMode.Open, FileAccess.Read, FileShare.Read) ' Versuche das File für den Lesezugriff zu öffnen
          _HshBytes = {}
          ' ### Event: New Start melden
          Dim DatLaenge As Long = objFS.Length
          ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Starting, 0, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
          If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
        Else : RaiseMyEvents(ArgsUsr)
          ' ### Read-Loop starten, Vars anlegen
          Dim objStbHsh As New StringBuilder
          Dim _Bytes((KsBlockGr) - 1) As Byte ' Array zur _bytes aufnahme anlegen
          Dim bytesRead As Int32 = 0 ' Ersatz für: Read-Return
          Dim BytesReadIn As Long = 0 ' Gelesene Bytes aufnehmen
          Dim OldBytes As Long = 0 ' Merker die alten Bytes auf bytesRead addieren
          Dim BlkStart As DateTime ' Zeitpunkt vor dem Read
          Do ' Bytes am Stück einlesen
            BlkStart = DateTime.UtcNow ' Berechnungsdauer neu setzen, = Zeitpunkt vor dem Read
            bytesRead = objFS.Read(_Bytes, 0, KsBlockGr) ' Block lesen 
            If bytesRead > 0 Then objStbHsh.Append(Convert.ToBase64String(objHsh.ComputeHash(_Bytes, 0, bytesRead))) ' Ersatzweise Kleinblöcke weitergeben
            ' ### Blockgröße ermitteln, Event Fire bei kontinuierlicher Verarbeitung
            BytesReadIn += bytesRead ' Wieviel Bytes wurden bisher gelesen
            ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Progress, BytesReadIn, DatLaenge, DateTime.UtcNow.Subtract(BlkStart), OldBytes)
            If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
          Else : RaiseMyEvents(ArgsUsr)
            ' ### Vars stellen
            OldBytes = BytesReadIn ' OldBytes auf gelesene Bytes setzen
          Loop While Not (bytesRead = 0 Or _Abbruch Or DoDisposing) ' # solange Do, bis Max. erreicht oder Abbruch durch Anwender
          ' ### Event: Fire bei Abschluß der Verarbeitung
          Select Case True ' Hash auf leer setzen im Abbruchfall
            Case _Abbruch : _HshBytes = {} ' Nach Abschluß der Operation, so tun als wäre noch nichts gelesen worden
              ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Abbruch, 0, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
            Case DoDisposing : _HshBytes = {} ' Nach Abschluß der Operation, so tun als wäre noch nichts gelesen worden
              ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.AbbruchExt, 0, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
            Case Else ' Bei normalen Abschluß
              ' The result is not the plain SHA-1 of the file: each block's SHA-1 is
              ' Base64-encoded (28 characters per 20-byte digest), the strings are concatenated,
              ' and the ASCII bytes of that string are hashed again. The same file therefore gives
              ' a different value for each KsBlockSize. An empty file yields the SHA-1 of zero
              ' bytes.
              _HshBytes = objHsh.ComputeHash(New ASCIIEncoding().GetBytes(objStbHsh.ToString)) ' Nach Abschluß der Operation, den Hash aufnehmen
              ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Finished, DatLaenge, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
          End Select
          If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
        Else : RaiseMyEvents(ArgsUsr)
        End Using
      Catch ex As Exception ' §§ Fehler abfangen
        ' This constructor leaves FileLength at -1, while the Error event in BerechneHash reports
        ' 0.
        _HshBytes = {} : ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Error, 0)
        If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
      Else : RaiseMyEvents(ArgsUsr)
      End Try
    End Sub
    Private Sub BerechneHashDex3() ' Methode: Dateihash in Kontinuierlichen Schritten berechnen
      Dim KsBlockGr As Integer = 1 * 1024 * 1024 ' Definierte KsBlock-Grösse ensprechend Vorgaben
      Dim ArgsUsr As KsFileHashProgressEventArgs = Nothing ' Wird später das EventArgs-Objekt zur Ausgabe aufnehmen
      Try ' §§ Methode: Fehler abfangen
        Dim DatStart As DateTime = DateTime.UtcNow ' Dauer bis jetzt feststellen
        ' Defaults to 4 MB when no positive size is set. Values of 2048 and above overflow and end
        ' in the Error event.
        If _KsBlockGr > 0 Then KsBlockGr = KsBlockGr * _KsBlockGr Else KsBlockGr = KsBlockGr * 4 ' Wenn _KsBlockGr in MB angegeben ist, Blockgröße festlegen, anderfalls auf 4MB vorbelegen
        Using objHsh As New SHA256Managed, objFS As FileStream = _Datei.Open(FileMode.Open, FileAccess.Read, FileShare.Read) ' Versuche das File für den Lesezugriff zu öffnen
          _HshBytes = {}
          ' ### Event: New Start melden
          Dim DatLaenge As Long = objFS.Length
          ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Starting, 0, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
          If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
        Else : RaiseMyEvents(ArgsUsr)
          ' ### Read-Loop starten, Vars anlegen
          Dim objStbHsh As New StringBuilder
          Dim _Bytes((KsBlockGr) - 1) As Byte ' Array zur _bytes aufnahme anlegen
          Dim bytesRead As Int32 = 0 ' Ersatz für: Read-Return
          Dim BytesReadIn As Long = 0 ' Gelesene Bytes aufnehmen
          Dim OldBytes As Long = 0 ' Merker die alten Bytes auf bytesRead addieren
          Dim byteComp() As Byte ' dient, als Lesepuffer
          Dim ObjMsTmp As New IO.MemoryStream
          Dim BlkStart As DateTime ' Zeitpunkt vor dem Read
          Do ' Bytes am Stück einlesen
            BlkStart = DateTime.UtcNow ' Berechnungsdauer neu setzen, = Zeitpunkt vor dem Read
            bytesRead = objFS.Read(_Bytes, 0, KsBlockGr) ' Block lesen 
            If bytesRead > 0 Then ' Daten in MemStream hinzufügen
              byteComp = objHsh.ComputeHash(_Bytes, 0, bytesRead)
              ObjMsTmp.Write(byteComp, 0, byteComp.Length)
            End If
            ' ### Blockgröße ermitteln, Event Fire bei kontinuierlicher Verarbeitung
            BytesReadIn += bytesRead ' Wieviel Bytes wurden bisher gelesen
            ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Progress, BytesReadIn, DatLaenge, DateTime.UtcNow.Subtract(BlkStart), OldBytes)
            If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
          Else : RaiseMyEvents(ArgsUsr)
            ' ### Vars stellen
            OldBytes = BytesReadIn ' OldBytes auf gelesene Bytes setzen
          Loop While Not (bytesRead = 0 Or _Abbruch Or DoDisposing) ' # solange Do, bis Max. erreicht oder Abbruch durch Anwender
          ' ### Event: Fire bei Abschluß der Verarbeitung
          Select Case True ' Hash auf leer setzen im Abbruchfall
            Case _Abbruch : _HshBytes = {} ' Nach Abschluß der Operation, so tun als wäre noch nichts gelesen worden
              ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Abbruch, 0, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
            Case DoDisposing : _HshBytes = {} ' Nach Abschluß der Operation, so tun als wäre noch nichts gelesen worden
              ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.AbbruchExt, 0, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
            Case Else ' Bei normalen Abschluß
              ObjMsTmp.Position = 0 ' Stream zum Lesen an den Anfang setzen
              ' The result is SHA-256 over the concatenated 32-byte block digests, not over the
              ' file. For example, a 10 MB file with the default 4 MB blocks gives 3 digests, so
              ' 96 bytes are hashed here. It depends on KsBlockSize, and an empty file yields the
              ' SHA-256 of an empty stream.
              _HshBytes = objHsh.ComputeHash(ObjMsTmp) ' Nach Abschluß der Operation, den Hash aufnehmen
              ' Disposed only on normal completion.
              ObjMsTmp.Dispose()
              ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Finished, DatLaenge, DatLaenge, DateTime.UtcNow.Subtract(DatStart), 0)
          End Select
          If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
        Else : RaiseMyEvents(ArgsUsr)
        End Using
      Catch ex As Exception ' §§ Fehler abfangen
        _HshBytes = {} : ArgsUsr = New KsFileHashProgressEventArgs(KsFileHashStates.Error, 0)
        If _syncContext IsNot Nothing Then _syncContext.Send(New SendOrPostCallback(AddressOf RaiseMyEvents), New Object() {ArgsUsr}) _
      Else : RaiseMyEvents(ArgsUsr)
      End Try
    End Sub
    Private Sub RaiseMyEvents(ByVal State As Object) ' Methode: Interne Event-Methode für via Threads/Context aufgerufener Instanzen
      Try ' §§ Fehler abfangen
        ' Send passes the args wrapped in a one-element Object array. It is unpacked here before
        ' the typed overload is called.
        Dim objArgs() As Object = DirectCast(State, Object()) : RaiseMyEvents(CType(objArgs(0), KsFileHashProgressEventArgs))
      Catch ex As Exception ' §§ Fehler abfangen
      End Try
    End Sub
    Private Sub RaiseMyEvents(ByRef EvtArg As KsFileHashProgressEventArgs) ' Methode: Interne Event-Methode
      Try ' §§ Fehler abfangen
        ' The delegate takes precedence over the event. If there is no delegate and events are
        ' switched off, nothing is notified and Abort is never read, so the run cannot be
        ' cancelled.
        If _FrtsDlgt IsNot Nothing Then _FrtsDlgt(EvtArg) Else : If _EreignFeuern Then RaiseEvent HashProgress(Me, EvtArg) Else : Exit Sub
        ' The flag is overwritten from the args on every call, and each args object starts with
        ' Abort False. A handler must set Abort in the call where it wants to stop. The loop
        ' checks the flag right after this returns.
        _Abbruch = EvtArg.Abort ' Wenn bei Events so übergeben wird, Prüfung ob abgebrochen werden soll
      Catch ex As Exception ' §§ Fehler abfangen
      End Try
    End Sub
#Region "IDisposable Support"
    ' #### Belange für Abbruch durch Disposing
    Private disposedValue As Boolean = False ' To detect redundant calls
    Private _Disposing As Boolean = False ' Flag, das Disposing angestoßen wurde
    Protected Overridable Sub Dispose(ByVal disposing As Boolean) ' # Methode Interne Dispose-Datei - Überladbar
      ' Set before waiting so that running read loops see DoDisposing and stop after their current
      ' block.
      _Disposing = True ' Flag: Disposing läuft
      If Not Me.disposedValue Then ' dispose nur einmal aufrufen
        Dim StartDat As DateTime = DateTime.UtcNow ' Startzeit als Bezug zur Verplan
        Dim KeinThread As Boolean ' Flag: kein Thread oder Thread arbeitet nicht
        Dim TimeNow As Date, DatDif As TimeSpan ' Vergleichsdaten aufnehmen
        ' Polls every 20 ms for at most 1500 ms. If work is still running after that, Dispose
        ' returns anyway and marks the object disposed. The sleep comes first, so even an idle
        ' instance waits at least 20 ms.
        Do ' Vor Abräumen warten bis Threads gestorben und ggf. Aktion steuerlich abgeschlossen worden ist
          Threading.Thread.Sleep(20) : KeinThread = Not _ThreadArbeitet
          TimeNow = DateTime.UtcNow : DatDif = TimeNow.Subtract(StartDat)
        Loop Until KeinThread Or DatDif.TotalMilliseconds > 1500
      End If
      Me.disposedValue = True ' setzen, damit Dispose nur einmal aufgerufen wird
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose ' # Methode: Dispose-Sub - diese Quell korrekt aufräumen soll.
      Dispose(True) ' Nicht den Finalizer ändern, nur unseren Code angeben zum beseitigen welches zur Beseitigung nutzt.
      GC.SuppressFinalize(Me)
    End Sub
    Public ReadOnly Property IsDisposed() As Boolean ' # Prop: Abfragen ob Klasse bereits disposed wurde
      Get
        Return disposedValue
      End Get
    End Property
    Public ReadOnly Property IsDisposing() As Boolean ' # Prop: Abfragen ob Klasse disposing ist
      Get
        Return _Disposing
      End Get
    End Property
    ''' <summary>
    ''' True both while Dispose is running and after it has finished. The public entry points throw
    ''' on it, and the loops stop on it.
    ''' </summary>
    Public ReadOnly Property DoDisposing() As Boolean ' # Prop: leichter abfragbar in Schleifen
      Get
        Return _Disposing Or disposedValue
      End Get
    End Property
#End Region
  End Class

#End Region
End Namespace
