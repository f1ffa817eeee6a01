Imports System.IO
Imports System.Runtime.Serialization

Namespace TlvBinary.Logging
    ''' <summary>
    ''' Warteschlange von Protokolleinträgen (LogBasic), die gesammelt
    ''' in eine Protokolldatei geschrieben werden.
    ''' </summary>
    <Serializable()> _
    Public Class LogMashine
        Inherits Collections.Queue
        Implements IDisposable

        ' Private Mitglieder
        Private mStrFile As String
        ''' <summary>
        ''' This is the default batch size. With it, the queue is written to the file when the tenth
        ''' accepted entry arrives.
        ''' </summary>
        Private mIntMaxItems As Integer = 10
        Private mEnmLogLevel As KsLogLevel
        Private mExcLast As Exception
        ''' <summary>
        ''' Nothing means no tag filter, so every entry that passes the level check is queued.
        ''' </summary>
        Private mIntAllowedTags As Integer() = Nothing
        Private mBooSetDate As Boolean = True
        Private mStrComp As String = String.Empty
        Private mBooSetComp As Boolean = False
        Private mStrUser As String = String.Empty
        Private mBooSetUser As Boolean = False
        Private mStrProg As String = String.Empty
        Private mBooSetProg As Boolean = False
        Private disposedValue As Boolean = False

#Region "Konstruktor"

        ''' <summary>
        ''' Erzeugt eine neue Instanz der Protokollmaschine.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz der Protokollmaschine.
        ''' </summary>
        ''' <param name="LogFile">Dateiname zu dem Protokoll</param>
        Public Sub New(LogFile As String)
            FileName = LogFile
            LogLevel = LogLevel
            MaxItems = MaxItems
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz der Protokollmaschine.
        ''' </summary>
        ''' <param name="LogFile">Dateiname zu dem Protokoll</param>
        ''' <param name="LogLevel">Laufzeitfehlerzustand</param>
        Public Sub New(LogFile As String, LogLevel As KsLogLevel)
            FileName = LogFile
            Me.LogLevel = LogLevel
            MaxItems = MaxItems
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz der Protokollmaschine.
        ''' </summary>
        ''' <param name="LogFile">Dateiname zu dem Protokoll</param>
        ''' <param name="LogLevel">Laufzeitfehlerzustand</param>
        Public Sub New(LogFile As String, LogLevel As KsGenLogLevel)
            FileName = LogFile
            ' LogGenLevel and LogLevel share the field mEnmLogLevel. Setting either one changes
            ' what the other returns.
            LogGenLevel = LogLevel
            MaxItems = MaxItems
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz der Protokollmaschine.
        ''' </summary>
        ''' <param name="LogFile">Dateiname zu dem Protokoll</param>
        ''' <param name="LogLevel">Laufzeitfehlerzustand</param>
        ''' <param name="MaxItems">Anzahl der Elemente, ab der die Einträge in die Datei
        ''' geschrieben werden (0=jeder Eintrag wird sofort geschrieben)</param>
        Public Sub New(LogFile As String, LogLevel As KsLogLevel, MaxItems As Integer)
            FileName = LogFile
            Me.LogLevel = LogLevel
            Me.MaxItems = MaxItems
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz der Protokollmaschine.
        ''' </summary>
        ''' <param name="LogFile">Dateiname zu dem Protokoll</param>
        ''' <param name="LogLevel">Laufzeitfehlerzustand</param>
        ''' <param name="MaxItems">Anzahl der Elemente, ab der die Einträge in die Datei
        ''' geschrieben werden (0=jeder Eintrag wird sofort geschrieben)</param>
        Public Sub New(LogFile As String, LogLevel As KsGenLogLevel, MaxItems As Integer)
            FileName = LogFile
            LogGenLevel = LogLevel
            Me.MaxItems = MaxItems
        End Sub

#End Region

#Region "Eigenschaften"

        ''' <summary>
        ''' Maximale Anzahl der Elemente im Protokoll 
        ''' </summary>
        ''' <value>Anzahl der Elemente, ab der die Einträge in die Datei
        ''' geschrieben werden (0=jeder Eintrag wird sofort geschrieben)</value>
        ''' <returns>Wert, der die maximale Anzahl der Elemente im Protokoll angibt</returns>
        Public Property MaxItems As Integer
            Get
                SyncLock Me
                    Return mIntMaxItems
                End SyncLock
            End Get
            Set(value As Integer)
                SyncLock Me
                    ' Negative values are clamped to 0. For example, -5 becomes 0. At 0 every
                    ' Enqueue call writes, because Count >= 0 is always true.
                    If value < 0 Then
                        mIntMaxItems = 0
                    Else
                        mIntMaxItems = value
                    End If

                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Dateiname zu dem Protokoll
        ''' </summary>
        ''' <value>Dateiname für das Protokoll (relativ oder absolut)</value>
        ''' <returns>Dateiname für das Protokoll (relativ oder absolut)</returns>
        Public Property FileName As String
            Get
                SyncLock Me
                    Return mStrFile
                End SyncLock
            End Get
            Set(value As String)
                SyncLock Me
                    ' Concatenating with String.Empty turns Nothing into "" before Trim, so the
                    ' stored file name is never Nothing.
                    mStrFile = (String.Empty & value).Trim
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Laufzeitfehlerzustand
        ''' </summary>
        ''' <value>Neuer Wert für den Laufzeitfehlerzustand</value>
        ''' <returns>Laufzeitfehlerzustand</returns>
        Public Property LogLevel As KsLogLevel
            Get
                SyncLock Me
                    Return mEnmLogLevel
                End SyncLock
            End Get
            Set(value As KsLogLevel)
                SyncLock Me
                    mEnmLogLevel = value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Laufzeitfehlerzustand
        ''' </summary>
        ''' <value>Neuer Wert für den Laufzeitfehlerzustand</value>
        ''' <returns>Laufzeitfehlerzustand</returns>
        ''' <remarks>Unterscheidet sich von LogLevel, indem alle Werte über dem 
        ''' Wert von [Nicht abgespeichert] sollen beim Setzen von den Logeinträgen berücksichtigt werden.</remarks>
        Public Property LogGenLevel As KsGenLogLevel
            Get
                SyncLock Me
                    ' Both enums are converted by numeric value. A level is only meaningful in
                    ' both views if the two enums use the same numbers.
                    Return CType(mEnmLogLevel, KsGenLogLevel)
                End SyncLock
            End Get
            Set(value As KsGenLogLevel)
                SyncLock Me
                    mEnmLogLevel = CType(value, KsLogLevel)
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Letzte aufgetretene Ausnahme unserer Klasse
        ''' </summary>
        ''' <returns>Letzte aufgetretene Ausnahme unserer Klasse</returns>
        ReadOnly Property LastException As Exception
            Get
                SyncLock Me
                    Return mExcLast
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Bestimmt, welche Fehlertypen aufgezeichnet werden dürfen.
        ''' </summary>
        ''' <value>Neue Werte für die erlaubten Fehlertypen</value>
        ''' <returns>Aktuelle erlaubte Fehlertypen</returns>
        Public Property AllowedTagIDs As Integer()
            Get
                Dim OldList As Integer()

                SyncLock Me
                    Try
                        ' When no filter is set, Length throws. The Catch then returns Nothing,
                        ' which again means "all tags allowed".
                        ReDim OldList(mIntAllowedTags.Length - 1)
                        ' A copy is returned so callers cannot change the filter list outside the
                        ' lock.
                        Array.ConstrainedCopy(mIntAllowedTags, mIntAllowedTags.GetLowerBound(0), OldList, 0, mIntAllowedTags.Length)
                        Return OldList
                    Catch Exc As Exception
                        Return Nothing
                    End Try
                End SyncLock
            End Get
            Set(value As Integer())
                SyncLock Me
                    If value Is Nothing Then
                        mIntAllowedTags = Nothing
                    Else
                        Try
                            ' The field is cleared first, so a failed copy leaves Nothing, which
                            ' means all tags are allowed.
                            mIntAllowedTags = Nothing
                            ReDim mIntAllowedTags(value.Length - 1)
                            ' The copy starts at GetLowerBound(0), so arrays with a non-zero lower
                            ' bound are also copied in full.
                            Array.ConstrainedCopy(value, value.GetLowerBound(0), _
                                                            mIntAllowedTags, 0, value.Length)
                        Catch Exc As Exception
                            mIntAllowedTags = Nothing
                        End Try
                    End If
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Bestimmt, ob das aktuelle Datum bei jedem Eintrag neu gesetzt werden soll.
        ''' </summary>
        ''' <value>True=Datum bei jedem Eintrag setzen; False=Datum des Eintrags beibehalten</value>
        ''' <returns>Aktueller Wert</returns>
        ''' <remarks>Standardwert ist True</remarks>
        Public Property SetCurrentDate As Boolean
            Get
                SyncLock Me
                    Return mBooSetDate
                End SyncLock
            End Get
            Set(value As Boolean)
                SyncLock Me
                    mBooSetDate = value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Enthält den anzuzeigenden Computernamen, der bei Bedarf immer als 
        ''' Computername eingesetzt werden soll.
        ''' </summary>
        ''' <value>Neuer Wert für den Computernamen</value>
        ''' <returns>Aktueller Wert für den Computernamen</returns>
        ''' <remarks>Wird bei leerem Computernamen des Eintrags immer eingesetzt, sonst nur,
        ''' wenn PreSetCompNameIsUsed gesetzt wurde!</remarks>
        Public Property PreSetCompName As String
            Get
                SyncLock Me
                    Return mStrComp
                End SyncLock
            End Get
            Set(value As String)
                SyncLock Me
                    mStrComp = (String.Empty & value).Trim
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Bestimmt, ob der angegebene Computername immer als Computername 
        ''' eingesetzt werden soll.
        ''' </summary>
        ''' <value>Neuer Wert</value>
        ''' <returns>Aktueller Wert</returns>
        Public Property PreSetCompNameIsUsed As Boolean
            Get
                SyncLock Me
                    Return mBooSetComp
                End SyncLock
            End Get
            Set(value As Boolean)
                SyncLock Me
                    mBooSetComp = value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Enthält den anzuzeigenden Benutzernamen, der bei Bedarf immer als 
        ''' Benutzername eingesetzt werden soll.
        ''' </summary>
        ''' <value>Neuer Wert für den Benutzernamen</value>
        ''' <returns>Aktueller Wert für den Benutzernamen</returns>
        ''' <remarks>Wird bei leerem Benutzernamen des Eintrags immer eingesetzt, sonst nur,
        ''' wenn PreSetUserNameIsUsed gesetzt wurde!</remarks>
        Public Property PreSetUserName As String
            Get
                SyncLock Me
                    Return mStrUser
                End SyncLock
            End Get
            Set(value As String)
                SyncLock Me
                    mStrUser = (String.Empty & value).Trim
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Bestimmt, ob der angegebene Benutzername immer als Benutzername 
        ''' eingesetzt werden soll.
        ''' </summary>
        ''' <value>Neuer Wert</value>
        ''' <returns>Aktueller Wert</returns>
        Public Property PreSetUserNameIsUsed As Boolean
            Get
                SyncLock Me
                    Return mBooSetUser
                End SyncLock
            End Get
            Set(value As Boolean)
                SyncLock Me
                    mBooSetUser = value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Enthält die anzuzeigende Programmkennung, die bei Bedarf immer als 
        ''' Programmkennung eingesetzt werden soll.
        ''' </summary>
        ''' <value>Neuer Wert für die Programmkennung</value>
        ''' <returns>Aktueller Wert für die Programmkennung</returns>
        ''' <remarks>Wird bei leerer Programmkennung des Eintrags immer eingesetzt, sonst nur,
        ''' wenn PreSetProgIdIsUsed gesetzt wurde!</remarks>
        Public Property PreSetProgID As String
            Get
                SyncLock Me
                    Return mStrProg
                End SyncLock
            End Get
            Set(value As String)
                SyncLock Me
                    mStrProg = (String.Empty & value).Trim
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Bestimmt, ob der angegebene ProgID immer als ProgID 
        ''' eingesetzt werden soll.
        ''' </summary>
        ''' <value>Neuer Wert</value>
        ''' <returns>Aktueller Wert</returns>
        Public Property PreSetProgIdIsUsed As Boolean
            Get
                SyncLock Me
                    Return mBooSetProg
                End SyncLock
            End Get
            Set(value As Boolean)
                SyncLock Me
                    mBooSetProg = value
                End SyncLock
            End Set
        End Property

#End Region

#Region "Methoden"

        ''' <summary>
        ''' Schreibt alle Einträge in die Datei, so dass KEINE Einträge
        ''' mehr in der Klasseninstanz vorhanden sind (leerer Stapel).
        ''' </summary>
        ''' <remarks>Die Einträge werden an die Datei angehängt.</remarks>
        Public Sub Flush()
            ' Holding the lock keeps Enqueue from adding entries while the queue is drained to the
            ' file.
            SyncLock Me
                Call WriteToFile()
            End SyncLock
        End Sub

#End Region

#Region "Datei-Handling"

        ' Schreibt alle Elemente in den Stapel in eine Datei
        Private Sub WriteToFile()
            Dim FileInf As FileInfo = Nothing
            Dim DirInfo As DirectoryInfo = Nothing
            Dim StrmLogBook As FileStream = Nothing
            Dim LogEntry As LogBasic

            Try
                mExcLast = Nothing
                ' An empty queue returns without creating the directory or touching the file.
                If MyBase.Count = 0 Then
                    'Nichts machen
                    Exit Try
                End If

                ' A relative file name is resolved against the process's current directory at the
                ' time of writing.
                FileInf = New FileInfo(mStrFile)
                'Test, ob Verzeichnis vorhanden; wenn nicht, erzeigen
                If Not FileInf.Directory.Exists Then
                    ' Create also makes any missing parent directories.
                    FileInf.Directory.Create()
                End If

                If FileInf.Exists Then
                    StrmLogBook = New FileStream(mStrFile, FileMode.Append)
                Else
                    StrmLogBook = New FileStream(mStrFile, FileMode.Create)
                End If

                'Offen lassen; wird in Finally geschlossen!
                While MyBase.Count > 0
                    ' MyBase.Dequeue is needed here because this class's own Dequeue override
                    ' always returns Nothing.
                    LogEntry = CType(MyBase.Dequeue, LogBasic)

                    ' Records are written back to back with no separator. Readers rely on each
                    ' record's own TotalLength to find the next one.
                    StrmLogBook.Write(LogEntry.GetTlvBytes, 0, CType(LogEntry.TotalLength, Integer))
                End While
            Catch Exc As Exception
                mExcLast = Exc
            Finally
                ' Flush and Close run even after an error, so the file handle is released and the
                ' bytes written so far are kept.
                If Not StrmLogBook Is Nothing Then
                    Try
                        StrmLogBook.Flush()
                    Finally
                        StrmLogBook.Close()
                    End Try
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Hier wird die Protokollnachricht mit den Voreinstellungen formatiert, sofern
        ''' nötig. Wenn diese Instanz aufzeichnen darf, so wird die Nachricht in die
        ''' Warteschlange gestellt und bei Erreichen von MaxItems gespeichert.
        ''' </summary>
        ''' <param name="LogEntry">Protokolleintrag, der gespeichert werden soll</param>
        Sub Enqueue(LogEntry As LogBasic)
            ' Entries are filtered in this order: level first, then stamping, then the tag filter,
            ' then the batch check.
            SyncLock Me
                mExcLast = Nothing
                Try
                    ' A threshold of 0 or below turns recording off completely. Otherwise an entry
                    ' is dropped when its level is below the threshold.
                    If mEnmLogLevel <= 0 Then
                        'Es wird nicht aufgezeichnet
                        Exit Try
                    ElseIf LogEntry.LogLevel < mEnmLogLevel Then
                        'Es wird nicht aufgezeichnet
                        Exit Try
                    End If

                    If mBooSetDate Then
                        ' The entry object itself is modified. Its original date is overwritten
                        ' with the local time of queuing.
                        LogEntry.Date = Now
                    End If

                    ' An empty name is always replaced by the preset. A non-empty name is replaced
                    ' only when mBooSetComp is set. For example, with the flag off, "PC1" stays
                    ' "PC1" even when the preset is "SRV".
                    If LogEntry.ComputerName.Length = 0 Then
                        LogEntry.ComputerName = mStrComp
                    ElseIf mBooSetComp Then
                        LogEntry.ComputerName = mStrComp
                    End If

                    ' Same rule as the computer name, controlled by mBooSetUser.
                    If LogEntry.UserName.Length = 0 Then
                        LogEntry.UserName = mStrUser
                    ElseIf mBooSetUser Then
                        LogEntry.UserName = mStrUser
                    End If

                    ' Same rule as the computer name, controlled by mBooSetProg.
                    If LogEntry.ProgID.Length = 0 Then
                        LogEntry.ProgID = mStrProg
                    ElseIf mBooSetProg Then
                        LogEntry.ProgID = mStrProg
                    End If

                    ' Stamping has already happened, so entries rejected by the tag filter still
                    ' leave here with date and names changed.
                    If mIntAllowedTags Is Nothing Then
                        'Alle erlauben
                        MyBase.Enqueue(LogEntry)
                    ElseIf Array.IndexOf(Of Integer)(mIntAllowedTags, LogEntry.TagID) > -1 Then
                        'Erlauben
                        MyBase.Enqueue(LogEntry)
                    End If

                    ' This check also runs when the entry was just filtered out by tag. With
                    ' MaxItems 0 that call reaches WriteToFile, which returns early on an empty
                    ' queue.
                    If MyBase.Count >= mIntMaxItems Then
                        'Fertig
                        Call WriteToFile()
                        'Sonst nicht!
                    End If
                Catch Exc As Exception
                    ' Callers see failures only through LastException, which is reset at the start
                    ' of every Enqueue.
                    mExcLast = Exc
                End Try
            End SyncLock
        End Sub

#End Region

#Region "Etwas überschriebene Namen und Eigenschaften"

        ''' <summary>
        ''' Dies überschreibt die herkömmliche Dequeue-Funktion des Stapels, da die Einträge
        ''' in die Datei geschrieben werden, so dass der Parameter auf den tatsächlichen Elementtyp 
        ''' wie z.B. KsGenApplicationException gesetzt wird. Da es sowohl unterschiedliche
        ''' Elementtypen als auch dieselben Elementtypen sein können, ist keine Funktion zum
        ''' Entnehmen der Elemente aus dem Stapel vorgesehen.
        ''' </summary>
        ''' <returns>Nothing immer</returns>
        Public Overrides Function Dequeue() As Object
            ' Entries cannot be taken out one by one. They leave the queue only through a file
            ' write or Clear.
            SyncLock Me
                Return Nothing
            End SyncLock
        End Function

        ''' <summary>
        ''' Entfernt alle Objekte des Collection.
        ''' </summary>
        Public Overrides Sub Clear()
            SyncLock Me
                MyBase.Clear()
            End SyncLock
        End Sub

        ''' <summary>
        ''' Erstellt eine flache Kopie der Collection.
        ''' </summary>
        ''' <returns>Eine flache Kopie der Collection.</returns>
        Public Overrides Function Clone() As Object
            SyncLock Me
                Return MyBase.Clone()
            End SyncLock
        End Function

        ''' <summary>
        ''' Erstellt eine tiefe Kopie der Collection.
        ''' </summary>
        ''' <returns>Eine tiefe Kopie als Byte-Feld</returns>
        Public Function DeepClone() As Byte()
            ' BinaryFormatter serializes the queue together with all settings and queued entries.
            ' Every queued entry must therefore be serializable.
            SyncLock Me
                Dim StreamMem As MemoryStream
                Dim Formatter As Runtime.Serialization.Formatters.Binary.BinaryFormatter

                Try
                    mExcLast = Nothing
                    StreamMem = New MemoryStream
                    Formatter = New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Formatter.Serialize(StreamMem, Me)
                    Return StreamMem.ToArray
                Catch Exc As Exception
                    mExcLast = Exc
                    ' On failure the caller gets Nothing, and the cause is left in LastException.
                    Return Nothing
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Bestimmt, ob sich ein Element in der Collection befindet.
        ''' </summary>
        ''' <param name="obj">Das gesuchte Objekt; der Wert kann nicht null sein.</param>
        ''' <returns>true, wenn sich der Wert in der Collection befindet, andernfalls false.</returns>
        Public Overrides Function Contains(obj As Object) As Boolean
            SyncLock Me
                Return MyBase.Contains(obj)
            End SyncLock
        End Function

        ''' <summary>
        ''' Kopiert die Collection in ein eindimensionales Array vom Typ Array, beginnend mit dem
        ''' angegebenen Index in dem Array.
        ''' </summary>
        Public Overrides Sub CopyTo(array As Array, index As Integer)
            SyncLock Me
                MyBase.CopyTo(array, index)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Ruft die Anzahl der Elemente in der Collection ab.
        ''' </summary>
        ''' <returns>Die Anzahl der Elemente, die in der Collection enthalten sind.</returns>
        Public Overrides ReadOnly Property Count As Integer
            Get
                SyncLock Me
                    Return MyBase.Count
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Bestimmt, ob das aktuelle Objekt dem übergebenen Objekt gleich ist. 
        ''' </summary>
        ''' <returns>Wert, mit dem angegeben wird, ob das angegebene Objekt
        ''' dem aktuellen Objekt gleich ist.</returns>
        Public Overrides Function Equals(obj As Object) As Boolean
            SyncLock Me
                Return MyBase.Equals(obj)
            End SyncLock
        End Function

        ''' <summary>
        ''' Ruft einen Enumerator ab, der einen schreibgeschützten, dynamischen Ausschnitt 
        ''' der Collection darstellt.
        ''' </summary>
        ''' <returns>Ein IEnumerator für die Collection.</returns>
        ''' <remarks>Das Speichern oder Löschen führt zur
        ''' Generierung einer Ausnahme (Threadsicherheit).</remarks>
        Public Overrides Function GetEnumerator() As IEnumerator
            ' The lock covers only the creation of the enumerator. The base Queue enumerator
            ' throws if the queue changes while it is being iterated.
            SyncLock Me
                Return MyBase.GetEnumerator()
            End SyncLock
        End Function

        ''' <summary>
        ''' Fungiert als Standardhashfunktion.
        ''' </summary>
        ''' <returns>Hashcode für das aktuelle Objekt.</returns>
        Public Overrides Function GetHashCode() As Integer
            SyncLock Me
                Return MyBase.GetHashCode()
            End SyncLock
        End Function

        ''' <summary>
        ''' Ruft einen Wert ab, der angibt, ob Zugriff auf die Collection synchronisiert (threadsicher) ist.
        ''' </summary>
        ''' <returns>true, wenn der Zugriff auf die Collection synchronisiert ist (threadsicher), 
        ''' andernfalls false.In der Standardeinstellung ist false zurückgegeben wird. </returns>
        Public Overrides ReadOnly Property IsSynchronized As Boolean
            Get
                SyncLock Me
                    Return MyBase.IsSynchronized
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Gibt das Objekt am Anfang der <see cref="LogMashine"/> zurück,
        ''' ohne es zu entfernen.
        ''' </summary>
        ''' <returns>erstes Objekt in der Warteschlange.</returns>
        Public Overrides Function Peek() As Object
            SyncLock Me
                Return MyBase.Peek()
            End SyncLock
        End Function

        ''' <summary>
        ''' Ruft ein Objekt ab, mit dem der Zugriff auf die Collection synchronisiert werden kann.
        ''' </summary>
        ''' <returns>Ein Objekt, mit dem der Zugriff auf die Collection synchronisiert 
        ''' werden kann.</returns>
        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                SyncLock Me
                    Return MyBase.SyncRoot
                End SyncLock
            End Get
        End Property

        ''' <summary>
        ''' Kopiert die Warteschlangenelemente in ein neues Array.
        ''' </summary>
        ''' <returns>Ein Array, das Kopien der Elemente der <see cref="LogMashine"/> enthält.</returns>
        Public Overrides Function ToArray() As Object()
            SyncLock Me
                Return MyBase.ToArray()
            End SyncLock
        End Function

        ''' <summary>
        ''' Gibt eine Zeichenfolge zurück, die das aktuelle Objekt darstellt.
        ''' </summary>
        ''' <returns>Zeichenfolge, die das aktuelle Objekt darstellt.</returns>
        Public Overrides Function ToString() As String
            SyncLock Me
                Return MyBase.ToString()
            End SyncLock
        End Function

        ''' <summary>
        ''' Legt die Kapazität auf die tatsächliche Anzahl von Elementen in der Collection fest.
        ''' </summary>
        Public Overrides Sub TrimToSize()
            SyncLock Me
                MyBase.TrimToSize()
            End SyncLock
        End Sub

#End Region

#Region "IDisposable Support"

        ' Schreibt die noch nicht gespeicherten Einträge in die Datei
        Protected Overridable Sub Dispose(disposing As Boolean)
            SyncLock Me
                If Not Me.disposedValue Then
                    ' Pending entries are written on the first Dispose only. Later calls do nothing.
                    Call WriteToFile()
                End If
                Me.disposedValue = True
            End SyncLock
        End Sub

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

    End Class

End Namespace
