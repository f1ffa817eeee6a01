' Tracks the progress messages of one long-running task and turns them into replies for either an
' HTTP or a DEX caller. A producer feeds numbered KsPrgrCtrlEntry records into
' KsPrgrTaskHdlr.AddEntry. AddEntry keeps them in a keyed Collection with strictly rising numbers
' and marks the task ready once a terminal state arrives. Callers then read a given number through
' GetResponse or GetEntry, or the newest state through GetLatestState. The HTTP GetResponse leaves
' the entry in place and flags it sent, while the DEX GetResponse and GetEntry take it out. Each
' entry carries its payload as in-memory bytes or as a file path, and setting one clears the
' other.
Imports System.Runtime.CompilerServices
Imports ObleZa.Common.Server.Http

''' <summary>Steuert die Antwort von Löngeren Vorgängen</summary>
''' <remarks>Rev 1.0.8, Update: 10.03.2012 - nur eine Task unterstützt und _NodeID entfernt</remarks>
''' <remarks>Rev. 1.0.9, Update 03.01.2013</remarks>
Public Class KsPrgrTaskHdlr
    Private _InstID As String = Guid.NewGuid.ToString
    Private _TaskID As String = String.Empty
    ''' <summary>
    ''' Highest and lowest entry numbers as of the last SetBoarders scan; they start at 0 and are
    ''' not updated when entries are removed, so they are only current right after a rescan.
    ''' </summary>
    Private _HeighestNR As Integer = 0
    Private _LowestNr As Integer = 0
    ''' <summary>
    ''' Set once AddEntry accepts an entry in a terminal state; nothing in this class clears it
    ''' again, so every later AddEntry is refused.
    ''' </summary>
    Private _IsReady As Boolean = False
    Private _Abort As Boolean = False
    Private _TaskIsRemote As Boolean = False
    Private _StartDate As Date = Now
    ''' <summary>
    ''' Cached state of the newest entry, used by GetLatestState when the collection is empty;
    ''' Unknown here means no state has been cached yet.
    ''' </summary>
    Private _LatestState As KsPrgrStates = KsPrgrStates.Unknown
    ''' <summary>
    ''' VB Collection of KsPrgrCtrlEntry keyed by EntryNr as text (entry 3 lives under "3"); it is
    ''' also the lock object of every SyncLock in this class.
    ''' </summary>
    Private _Coll As New Collection
    ''' <summary>
    ''' Holds whichever request object built this handler, so ReqstHttp and ReqstDex can hand it
    ''' back in its own type.
    ''' </summary>
    Private _ReqstObj As Object

    ''' <summary>Erzeugt eine neue Instanz</summary>
    ''' <param name="TaskID">Generierte/r Transaktions/Task- ID</param>
    Public Sub New(ByVal TaskID As String)
        ' Concatenating with String.Empty turns a Nothing argument into an empty string before
        ' Trim, so the ID is never Nothing; because of the trim, entries must carry the ID without
        ' surrounding spaces to pass the check in AddEntry.
        _TaskID = (String.Empty + TaskID).Trim
    End Sub

    ''' <summary>Erzeugt eine neue Instanz</summary>
    ''' <param name="Reqst">Die kpl Http Anforderung, die zur Generierung des/r Task IDs geführt hat</param>
    Public Sub New(ByVal Reqst As KsHttpRequest)
        If Reqst IsNot Nothing Then
            ' The task ID comes from the request's RspETag header field, the same field
            ' GetResponse writes the ID into on error replies; a Nothing request leaves the ID
            ' empty and stores no request.
            _TaskID = Reqst(KsHttpHeaderFields.RspETag)
            _ReqstObj = Reqst
        End If
    End Sub

    ''' <summary>Erzeugt eine neue Instanz</summary>
    ''' <param name="Reqst">Die DEX Request Objekt, die zur Generierung des/r Task IDs geführt hat</param>
    Public Sub New(ByVal Reqst As DEX.KsDexRequest)
        If Reqst IsNot Nothing Then
            ' The DEX request's RequestID becomes the task ID, which the DEX GetResponse echoes
            ' back as RequestID on its error replies.
            _TaskID = Reqst.RequestID
            _ReqstObj = Reqst
        End If
    End Sub

    ''' <summary>Fügt eine neue Progress- Antwort Status dem Auflistung hinzu</summary>
    ''' <param name="Entry">Die neue Progress Abgrenzung (KsPrgrCtrlEntry)</param>
    ''' <remarks>Rev. 1.0.1 Fehler in der Routine zur Ermittlung der höchsten Nr. behoben</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function AddEntry(ByVal Entry As KsPrgrCtrlEntry) As Boolean
        ' Accepts an entry only while the task is not ready and only if its TaskID matches exactly
        ' (ordinal, case-sensitive). The first entry may carry any number, and a negative one
        ' becomes 1. Later entries must exceed the highest number now held, and a negative number
        ' is replaced by that highest plus one. Example: with entries 3 and 5 held, an entry
        ' marked -1 becomes 6 and an entry numbered 4 is refused. Any exception, such as a Nothing
        ' entry, yields False.
        Try
            AddEntry = True
            If Me.IsReady = True Then
                Return False
            ElseIf Not Entry.TaskID.Equals(Me.TaskID) Then
                Return False
            End If
            SyncLock _Coll
                ' The order check compares only against entries still held: once GetEntry or the
                ' DEX GetResponse has emptied the collection, this branch runs again and a lower
                ' number is accepted.
                If _Coll.Count = 0 Then
                    If Entry.EntryNr < 0 Then
                        Entry.EntryNr = 1
                    End If
                    _Coll.Add(Entry, Entry.EntryNr.ToString)
                Else
                    ' Rescans the collection because the cached highest number may be stale after
                    ' removals.
                    SetBoarders()
                    If Entry.EntryNr < 0 Then
                        Entry.EntryNr = (HeighestNr + 1)
                    End If
                    If Entry.EntryNr <= HeighestNr Then
                        Return False
                    Else
                        _Coll.Add(Entry, Entry.EntryNr.ToString)
                    End If
                End If
            End SyncLock
            ' Reached only after a successful add, since the rejecting paths return inside the
            ' lock; these four states are the same ones KsPrgrCtrlEntry.IsLastEntry treats as
            ' final.
            If Entry.TaskState = KsPrgrStates.ReadyError Or _
               Entry.TaskState = KsPrgrStates.ReadyOK Or _
               Entry.TaskState = KsPrgrStates.ReadyProblem Or _
               Entry.TaskState = KsPrgrStates.Aborted Then
                _IsReady = True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Stellt fest, ob eine Nachricht mit der angegebene Nr vorhanden ist</summary>
    ''' <param name="EntryNr">Nachrichten Nr</param>
    ''' <returns>TRUE= Nr vorhanden, FALSE= Nr nicht vorhanden</returns>
    Public Function ContainsEntry(ByVal EntryNr As Integer) As Boolean
        ' Looks the number up by its text key; numbers already taken out by GetEntry or the DEX
        ' GetResponse report False, and so does any exception.
        Try
            SyncLock _Coll
                Return _Coll.Contains(EntryNr.ToString)
            End SyncLock
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Ermittelt und löscht einen Datensatz mit der angegebene Nr</summary>
    ''' <param name="EntryNr">Nachrichten Nr</param>
    ''' <param name="Entry">Quell/Ziel- Transfer- Objekt (KsPrgrCtrlEntry)</param>
    ''' <returns>TRUE= Nr gefunden, FALSE= Nr nicht gefunden oder Fehler</returns>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function GetEntry(ByVal EntryNr As Integer, ByRef Entry As KsPrgrCtrlEntry) As Boolean
        ' Takes the entry out of the collection while handing it back, so each number can be
        ' fetched this way only once. When the number is missing, Entry keeps whatever the caller
        ' passed in; only an exception sets it to Nothing.
        Try
            GetEntry = True
            SyncLock _Coll
                If _Coll.Contains(EntryNr.ToString) = True Then
                    Entry = _Coll(EntryNr.ToString)
                    _Coll.Remove(EntryNr.ToString)
                    Return True
                Else
                    Return False
                End If
            End SyncLock
        Catch ex As Exception
            Entry = Nothing
            Return False
        End Try
    End Function

    ''' <summary>Erzeugt die Antwort für die angegebene Nachrichten Nr</summary>
    ''' <param name="EntryNr">Nachrichten Nr</param>
    ''' <param name="Resp">Die generierte Antwort</param>
    ''' <returns>TRUE= Erfolg, FALSE= Fehler; Auflistung leer, usw</returns>
    ''' <remarks>Keine Fehlerbehandlung und Log-Aktivitäten; Aufrufer muss selbst handeln!</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function GetResponse(ByVal EntryNr As Integer, ByRef Resp As KsHttpResponse) As Boolean
        ' HTTP variant; the entry stays in the collection and is only flagged IsSent, so the same
        ' number can be asked for again. Replies are 201 for a final entry and 200 for others, or
        ' 410 when the data file cannot be read. Other numbers held but not this one gives 404,
        ' and an empty collection gives a Waiting progress reply. Conversion failures and
        ' exceptions give 500 with the task ID as ETag. False is returned with the 404 and 500
        ' replies.
        Dim Entry As KsPrgrCtrlEntry = Nothing
        Dim fRet As Boolean = False
        Dim Payload As Byte()
        Dim iResp As KsPrgrResponse, xResp As KsPrgrResponse
        Dim IsLast As Boolean

        Try

            ' Assigning the function name sets the default result; each failure path overwrites it
            ' with False before Exit Function.
            GetResponse = True
            'Liegt die gewünschte Nr in der Sammlung?

            If Me.ContainsEntry(EntryNr) = True Then
                Resp = New KsHttpResponse
                SyncLock _Coll
                    Entry = _Coll(EntryNr.ToString)
                    iResp = New KsPrgrResponse
                    xResp = iResp
                    xResp.DataPackageNr = Entry.EntryNr
                    xResp.ProgressCurrent = Entry.ProgressCurrent
                    xResp.ProgressMax = Entry.ProgressMax
                    xResp.ProgressState = Entry.TaskState
                    ' The entry's own creation date becomes the reply's StateDate, so repeated
                    ' requests for the same number carry the same timestamp.
                    xResp.StateDate = Entry.EntryDate
                    xResp.TaskID = Entry.TaskID
                    If Entry.HasInternalData = True Then
                        ' Data returns a new array built from the stream, so writing it into the
                        ' reply leaves the entry's buffer untouched.
                        Payload = Entry.Data
                        If xResp.WriteData(Payload, 0, Payload.Length) = True Then
                            fRet = xResp.ToResponse(Resp)
                            If fRet = True Then
                                ' A client can tell the final package of the task by status 201
                                ' alone.
                                IsLast = Entry.IsLastEntry
                                If IsLast = True Then
                                    Resp.StatusCode = 201
                                    Resp.StatusMsg = "CREATED - Last data of task"
                                Else
                                    Resp.StatusCode = 200
                                    Resp.StatusMsg = "OK"
                                End If
                            Else
                                Resp = New KsHttpResponse
                                Resp(KsHttpHeaderFields.RspETag) = TaskID
                                Resp.StatusCode = 500
                                Resp.StatusMsg = "Internal Error"
                                GetResponse = False
                                Exit Function
                            End If
                        Else
                            Resp = New KsHttpResponse
                            Resp(KsHttpHeaderFields.RspETag) = TaskID
                            Resp.StatusCode = 500
                            Resp.StatusMsg = "Internal Error"
                            GetResponse = False
                            Exit Function
                        End If
                    ElseIf String.IsNullOrEmpty(Entry.DataFile) = False Then
                        ' The file path is used only when the entry holds no in-memory bytes,
                        ' since HasInternalData is tested first.
                        fRet = xResp.ReadDataFromFile(Entry.DataFile)
                        If fRet = True Then
                            fRet = xResp.ToResponse(Resp)
                            If fRet = True Then
                                IsLast = Entry.IsLastEntry
                                If IsLast = True Then
                                    Resp.StatusCode = 201
                                    Resp.StatusMsg = "CREATED - Last data of task"
                                Else
                                    Resp.StatusCode = 200
                                    Resp.StatusMsg = "OK"
                                End If
                            Else
                                Resp = New KsHttpResponse
                                Resp(KsHttpHeaderFields.RspETag) = TaskID
                                Resp.StatusCode = 500
                                Resp.StatusMsg = "Internal Error"
                                GetResponse = False
                                Exit Function
                            End If
                        Else
                            Resp = New KsHttpResponse
                            Resp(KsHttpHeaderFields.RspETag) = TaskID
                            ' An unreadable data file is answered with 410 and the task ID as ETag
                            ' instead of a 500.
                            Resp.StatusCode = 410
                            Resp.StatusMsg = "Datafile gone or not found"
                        End If
                    ElseIf xResp.ToResponse(Resp) = False Then
                        Resp = New KsHttpResponse
                        Resp(KsHttpHeaderFields.RspETag) = TaskID
                        Resp.StatusCode = 500
                        Resp.StatusMsg = "Internal Error"
                        GetResponse = False
                        Exit Function
                    End If
                    ' Flag set only after a reply was built; the entry object itself remains in
                    ' the collection.
                    Entry.IsSent = True
                    xResp = Nothing
                End SyncLock
            ElseIf Me.EntryCount = 0 Then ' Keine Daten verfügbar
                ' With nothing queued, a progress reply in state Waiting with package number 0,
                ' dated now, is built so the caller gets a regular progress reply rather than an
                ' error.
                Dim Resp1 As New KsPrgrResponse
                Dim X As KsPrgrResponse = Resp1
                X.StateDate = Now
                X.TaskID = Me.TaskID
                X.ProgressState = KsPrgrStates.Waiting
                X.DataPackageNr = 0
                If X.ToResponse(Resp) = False Then
                    Resp = New KsHttpResponse
                    Resp(KsHttpHeaderFields.RspETag) = TaskID
                    Resp.StatusCode = 500
                    Resp.StatusMsg = "Internal Error"
                    GetResponse = False
                    Exit Function
                End If
                X = Nothing
            Else
                ' Entries exist but not this number, for example because it was already fetched
                ' with GetEntry or lies above the highest added.
                Resp = New KsHttpResponse
                Resp(KsHttpHeaderFields.RspETag) = TaskID
                Resp.StatusCode = 404
                Resp.StatusMsg = "Not found"
                GetResponse = False
                Exit Function
            End If

        Catch ex As Exception
            Resp = New KsHttpResponse
            Resp(KsHttpHeaderFields.RspETag) = TaskID
            Resp.StatusCode = 500
            Resp.StatusMsg = "Internal Error"
            GetResponse = False
            Exit Function
        End Try
    End Function

    ''' <summary>Erzeugt die Antwort für die angegebene Nachrichten Nr</summary>
    ''' <param name="EntryNr">Nachrichten Nr</param>
    ''' <param name="Resp">Die generierte Antwort</param>
    ''' <returns>TRUE= Erfolg, FALSE= Fehler; Auflistung leer, usw</returns>
    ''' <remarks>Keine Fehlerbehandlung und Log-Aktivitäten; Aufrufer muss selbst handeln!</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function GetResponse(ByVal EntryNr As Integer, ByRef Resp As DEX.KsDexResponse) As Boolean
        ' DEX variant of the method above. It takes the entry out of the collection as soon as the
        ' reply is built, so each number is delivered once. It signals errors by ReturnCode: 105
        ' for conversion failures and exceptions, and 407 when the data file cannot be read or the
        ' number is not held. No fresh reply object is created before ToResponse, so the caller's
        ' Resp is passed in as it stands.
        Dim Entry As KsPrgrCtrlEntry
        Dim fRet As Boolean

        Dim Payload As Byte()
        Dim iResp As KsPrgrResponse, xResp As KsPrgrResponse

        Try

            GetResponse = True
            'Liegt die gewünschte Nr in der Sammlung?
            If Me.ContainsEntry(EntryNr) = True Then
                Entry = Nothing
                SyncLock _Coll
                    Entry = _Coll(EntryNr.ToString)
                    iResp = New KsPrgrResponse
                    xResp = iResp
                    xResp.DataPackageNr = Entry.EntryNr
                    xResp.ProgressCurrent = Entry.ProgressCurrent
                    xResp.ProgressMax = Entry.ProgressMax
                    xResp.ProgressState = Entry.TaskState
                    xResp.StateDate = Entry.EntryDate
                    xResp.TaskID = Entry.TaskID
                    If Entry.HasInternalData = True Then
                        Payload = Entry.Data
                        If xResp.WriteData(Payload, 0, Payload.Length) = True Then
                            fRet = xResp.ToResponse(Resp)
                            If fRet = True Then
                                ' Removal happens only after ToResponse succeeds, so a failed
                                ' conversion leaves the entry available for another attempt.
                                _Coll.Remove(EntryNr.ToString)
                            Else
                                Resp = New DEX.KsDexResponse
                                Resp.RequestID = TaskID
                                Resp.ReturnCode = 105
                                Resp.ReturnMessage = "Fehler in den unteren Verarbeitungsschichten"
                                GetResponse = False
                                Exit Function
                            End If
                        Else
                            Resp = New DEX.KsDexResponse
                            Resp.RequestID = TaskID
                            Resp.ReturnCode = 105
                            Resp.ReturnMessage = "Fehler in den unteren Verarbeitungsschichten"
                            GetResponse = False
                            Exit Function
                        End If
                    ElseIf String.IsNullOrEmpty(Entry.DataFile) = False Then
                        fRet = xResp.ReadDataFromFile(Entry.DataFile)
                        If fRet = True Then
                            fRet = xResp.ToResponse(Resp)
                            If fRet = True Then
                                _Coll.Remove(EntryNr.ToString)
                            Else
                                Resp = New DEX.KsDexResponse
                                Resp.RequestID = TaskID
                                Resp.ReturnCode = 105
                                Resp.ReturnMessage = "Fehler in den unteren Verarbeitungsschichten"
                                GetResponse = False
                                Exit Function
                            End If
                        Else
                            ' An unreadable file leaves the entry in the collection, so a later
                            ' call for the same number tries the file again.
                            Resp = New DEX.KsDexResponse
                            Resp.RequestID = TaskID
                            Resp.ReturnCode = 407
                            Resp.ReturnMessage = "Datei nicht gefunden oder Datei nicht mehr vorhanden"
                        End If
                    ElseIf xResp.ToResponse(Resp) = True Then
                        _Coll.Remove(EntryNr.ToString)
                    Else
                        Resp = New DEX.KsDexResponse
                        Resp.RequestID = TaskID
                        Resp.ReturnCode = 105
                        Resp.ReturnMessage = "Fehler in den unteren Verarbeitungsschichten"
                        GetResponse = False
                        Exit Function
                    End If
                    ' On the success paths the entry has already left the collection, so this flag
                    ' is visible only through other references to the same object.
                    Entry.IsSent = True
                    xResp = Nothing
                End SyncLock
            ElseIf Me.EntryCount = 0 Then ' Keine Daten verfügbar

                ' Same Waiting reply as in the HTTP variant, converted into DEX form by
                ' ToResponse.
                Dim Resp1 As New KsPrgrResponse
                Dim X As KsPrgrResponse = Resp1
                X.StateDate = Now
                X.TaskID = Me.TaskID
                X.ProgressState = KsPrgrStates.Waiting
                X.DataPackageNr = 0
                If X.ToResponse(Resp) = False Then
                    Resp = New DEX.KsDexResponse
                    Resp.RequestID = TaskID
                    Resp.ReturnCode = 105
                    Resp.ReturnMessage = "Fehler in den unteren Verarbeitungsschichten"
                    GetResponse = False
                    Exit Function
                End If
                X = Nothing

            Else
                ' A missing number reports 407, the same code used for an unreadable file.
                Resp = New DEX.KsDexResponse
                Resp.RequestID = TaskID
                Resp.ReturnCode = 407
                Resp.ReturnMessage = "Datei nicht gefunden oder Datei nicht mehr vorhanden"
                GetResponse = False
                Exit Function
            End If

        Catch ex As Exception
            Resp = New DEX.KsDexResponse
            Resp.RequestID = TaskID
            Resp.ReturnCode = 105
            Resp.ReturnMessage = "Fehler in den unteren Verarbeitungsschichten"
            GetResponse = False
        End Try
    End Function

    ''' <summary>
    ''' Not Synchronized on the instance; the count check runs outside the lock. With entries held
    ''' it returns the state of the highest-numbered one. With none it returns the cached state, or
    ''' Waiting if nothing was ever cached. The cache is refreshed only by calls made while entries
    ''' are held, so removals without such a call leave an older state behind.
    ''' </summary>
    Public Function GetLatestState() As KsPrgrStates
        Try
            If Me.EntryCount = 0 Then
                If _LatestState = KsPrgrStates.Unknown Then
                    Return KsPrgrStates.Waiting
                Else
                    Return _LatestState
                End If
            Else
                SyncLock _Coll
                    ' This reads the entry at the highest number now stored and
                    ' caches its state for the empty case. A missing key throws and gives Unknown.
                    SetBoarders()
                    _LatestState = CType(_Coll(Me.HeighestNr.ToString), KsPrgrCtrlEntry).TaskState
                    Return Me._LatestState
                End SyncLock
            End If
        Catch ex As Exception
            Return KsPrgrStates.Unknown
        End Try
    End Function


    ''' <summary>
    ''' Setting this changes what GetLatestState reports while the collection is empty; the next
    ''' call with entries present overwrites it.
    ''' </summary>
    Public Property LatestState() As KsPrgrStates
        Get
            Return _LatestState
        End Get
        Set(ByVal Value As KsPrgrStates)
            _LatestState = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads Count without taking the collection lock.
    ''' </summary>
    Public ReadOnly Property EntryCount() As Integer
        Get
            Return _Coll.Count
        End Get
    End Property

    Public ReadOnly Property TaskID() As String
        Get
            Return Me._TaskID
        End Get
    End Property

    ''' <summary>
    ''' Returns the value from the last SetBoarders run, not a live maximum.
    ''' </summary>
    Public ReadOnly Property HeighestNr() As Integer
        Get
            Return _HeighestNR
        End Get
    End Property

    Public ReadOnly Property LowestNr() As Integer
        Get
            Return Me._LowestNr
        End Get
    End Property

    ''' <summary>
    ''' Becomes True once a terminal-state entry has been added and stays True for the life of the
    ''' handler.
    ''' </summary>
    Public ReadOnly Property IsReady() As Boolean
        Get
            Return Me._IsReady
        End Get
    End Property

    ''' <summary>
    ''' Stored flag only; nothing in this class reads it or stops accepting entries because of it.
    ''' </summary>
    Public Property Abort() As Boolean
        Get
            Return Me._Abort
        End Get
        Set(ByVal Value As Boolean)
            Me._Abort = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored flag only; this class does not act on it.
    ''' </summary>
    Public Property TaskIsRemote() As Boolean
        Get
            Return Me._TaskIsRemote
        End Get
        Set(ByVal Value As Boolean)
            Me._TaskIsRemote = Value
        End Set
    End Property

    ''' <summary>
    ''' Taken from the clock when the handler was created.
    ''' </summary>
    Public ReadOnly Property StartDate() As Date
        Get
            Return Me._StartDate
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the handler was built from a DEX request or a task ID string, because
    ''' the cast fails or the stored object is Nothing.
    ''' </summary>
    Public ReadOnly Property ReqstHttp() As Common.Server.Http.KsHttpRequest
        Get
            Try
                Return CType(Me._ReqstObj, Common.Server.Http.KsHttpRequest)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Counterpart of ReqstHttp; Nothing unless the handler was built from a DEX request.
    ''' </summary>
    Public ReadOnly Property ReqstDex() As DEX.KsDexRequest
        Get
            Try
                Return CType(Me._ReqstObj, DEX.KsDexRequest)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Scans every entry and records the smallest and largest EntryNr; keys 4, 2 and 7 give
    ''' LowestNr 2 and HeighestNr 7. Both callers run it only when entries are held, since an empty
    ''' scan would store Integer.MinValue and Integer.MaxValue. The SyncLock nests inside the
    ''' caller's lock on the same object, which Monitor allows. An exception leaves the previous
    ''' values in place.
    ''' </summary>
    Private Sub SetBoarders()
        Dim LoNr As Integer, HiNr As Integer
        Dim TT As KsPrgrCtrlEntry
        Try
            SyncLock _Coll
                LoNr = Integer.MaxValue
                HiNr = Integer.MinValue
                For Each TT In _Coll
                    If TT.EntryNr < LoNr Then
                        LoNr = TT.EntryNr
                    End If
                    If TT.EntryNr > HiNr Then
                        HiNr = TT.EntryNr
                    End If
                Next
                _HeighestNR = HiNr
                _LowestNr = LoNr
            End SyncLock
        Catch ex As Exception

        End Try
    End Sub

End Class

''' <summary>
''' One numbered progress record of a task: counters, state, date, and a payload held as in-memory
''' bytes or as a file path. Every constructor assigns through the property setters, so the same
''' normalisation applies however the entry is built.
''' </summary>
Public Class KsPrgrCtrlEntry
    ''' <summary>
    ''' Kept at 0 or above, or -1 meaning the handler should assign the number.
    ''' </summary>
    Private _EntryNr As Integer = 0
    ''' <summary>
    ''' Backing field of IsSent.
    ''' </summary>
    Private _IsSend As Boolean = False
    Private _CrntPrgr As Integer = 0
    ''' <summary>
    ''' Default maximum of 100 when a constructor does not set one.
    ''' </summary>
    Private _MaxPrgr As Integer = 100
    Private _State As KsPrgrStates = KsPrgrStates.Unknown
    Private _TaskID As String = String.Empty

    Private _Data As IO.MemoryStream = Nothing
    Private _DataFile As String = String.Empty
    Private _DataType As String = String.Empty

    ''' <summary>
    ''' Creation time; GetResponse sends it as the reply's StateDate.
    ''' </summary>
    Private _MyDate As Date = Now
    Private _IsSent As Boolean = False

    Public Sub New()
    End Sub

    Public Sub New(ByVal TskID As String)
        Me.TaskID = TskID
    End Sub

    Public Sub New(ByVal TskID As String, ByVal EntryNr As Integer)
        Me.TaskID = TskID
        Me.EntryNr = EntryNr
    End Sub

    Public Sub New(ByVal TskID As String, _
                   ByVal EntryNr As Integer, _
                   ByVal PrgrCrnt As Integer, _
                   ByVal PrgrMax As Integer)

        Me.TaskID = TskID
        Me.EntryNr = EntryNr
        Me.ProgressCurrent = PrgrCrnt
        Me.ProgressMax = PrgrMax

    End Sub

    Public Sub New(ByVal TskID As String, _
                   ByVal EntryNr As Integer, _
                   ByVal PrgrCrnt As Integer, _
                   ByVal PrgrMax As Integer, _
                   ByVal State As KsPrgrStates)

        Me.TaskID = TskID
        Me.EntryNr = EntryNr
        Me.ProgressCurrent = PrgrCrnt
        Me.ProgressMax = PrgrMax
        Me.TaskState = State

    End Sub

    Public Sub New(ByVal TskID As String, _
                   ByVal EntryNr As Integer, _
                   ByVal PrgrCrnt As Integer, _
                   ByVal PrgrMax As Integer, _
                   ByVal State As KsPrgrStates, _
                   ByVal xDta() As Byte)

        Me.TaskID = TskID
        Me.EntryNr = EntryNr
        Me.ProgressCurrent = PrgrCrnt
        Me.ProgressMax = PrgrMax
        Me.TaskState = State
        Me.Data = xDta

    End Sub

    Public Sub New(ByVal TskID As String, _
                   ByVal EntryNr As Integer, _
                   ByVal PrgrCrnt As Integer, _
                   ByVal PrgrMax As Integer, _
                   ByVal State As KsPrgrStates, _
                   ByVal xDataFile As String)

        Me.TaskID = TskID
        Me.EntryNr = EntryNr
        Me.ProgressCurrent = PrgrCrnt
        Me.ProgressMax = PrgrMax
        Me.TaskState = State
        Me.DataFile = xDataFile

    End Sub

    ''' <summary>Neues Obj. Instanz für eine Fehleranmeldung</summary>
    ''' <param name="TskID">Eindeutige Task ID</param>
    ''' <param name="ErrObj">Fehlerobjekt, das angemeldet werdensoll</param>
    Public Sub New(ByVal TskID As String, ByVal ErrObj As KsHttpErrObject)
        Me.TaskID = TskID
        ' -1 asks KsPrgrTaskHdlr.AddEntry to assign the number: 1 in an empty handler, otherwise
        ' the highest held plus one.
        Me.EntryNr = -1

        ' A Nothing error object leaves only ID and number set, with default progress 0 of 100 and
        ' state Unknown.
        If ErrObj IsNot Nothing Then ErrObj.ToPrgrData(Me)
    End Sub

    ''' <summary>Neues Obj. Instanz für eine Fehleranmeldung</summary>
    ''' <param name="TskID">Eindeutige Task ID</param>
    ''' <param name="ErrObj">Fehlerobjekt, das angemeldet werdensoll</param>
    Public Sub New(ByVal TskID As String, ByVal ErrObj As KsHttpErrObject, ByVal EntryNr As Integer)
        Me.TaskID = TskID
        ' Unlike the overload above, the caller fixes the number; a negative value still collapses
        ' to -1.
        Me.EntryNr = EntryNr

        If ErrObj IsNot Nothing Then ErrObj.ToPrgrData(Me)
    End Sub

    Public Property EntryNr() As Integer
        Get
            Return _EntryNr
        End Get
        Set(ByVal Value As Integer)
            ' Every negative value collapses to -1 (-5 becomes -1), the single marker AddEntry
            ' checks for automatic numbering.
            If Value < 0 Then
                _EntryNr = -1
            Else
                _EntryNr = Value
            End If
        End Set
    End Property

    Public Property IsSent() As Boolean
        Get
            Return _IsSend
        End Get
        Set(ByVal Value As Boolean)
            _IsSend = Value
        End Set
    End Property

    Public Property ProgressCurrent() As Integer
        Get
            Return Me._CrntPrgr
        End Get
        Set(ByVal Value As Integer)
            Me._CrntPrgr = Value
        End Set
    End Property

    Public Property ProgressMax() As Integer
        Get
            Return Me._MaxPrgr
        End Get
        Set(ByVal Value As Integer)
            Me._MaxPrgr = Value
        End Set
    End Property

    Public Property TaskState() As KsPrgrStates
        Get
            Return Me._State
        End Get
        Set(ByVal Value As KsPrgrStates)
            Me._State = Value
        End Set
    End Property

    Public Property TaskID() As String
        Get
            Return Me._TaskID
        End Get
        Set(ByVal Value As String)
            ' Concatenation turns Nothing into an empty string; no trimming happens here, unlike
            ' the handler's string constructor, so surrounding spaces make AddEntry reject the
            ' entry.
            Me._TaskID = String.Empty + Value
        End Set
    End Property

    Public ReadOnly Property HasInternalData() As Boolean
        Get
            ' An empty byte array counts as no data, so GetResponse falls through to the file path
            ' or to a reply without payload.
            If Me._Data Is Nothing Then Return False Else Return Me._Data.Length > 0L
        End Get
    End Property

    Public Property Data() As Byte()
        Get
            ' Builds a new array on each call, empty when no stream is held, so callers cannot
            ' alter the stored bytes through it.
            Try
                If Me._Data Is Nothing Then
                    Return (New Byte() {})
                Else
                    Return Me._Data.ToArray
                End If
            Catch ex As Exception
                Return (New Byte() {})
            End Try
        End Get
        Set(ByVal Value As Byte())
            Try
                ' A Nothing value is ignored and keeps any existing bytes and file path; any other
                ' value, even an empty array, replaces the old stream, which is disposed first,
                ' and clears DataFile.
                If Value IsNot Nothing Then
                    If Me._Data Is Nothing = False Then
                        Try
                            Me._Data.Close()
                        Finally
                            Me._Data.Dispose()
                        End Try
                        Me._Data = Nothing
                    End If
                    Me._Data = New IO.MemoryStream(Value)
                    Me._DataFile = String.Empty
                End If
            Catch ex As Exception
                ' If building the stream fails, the entry is left without any bytes rather than
                ' with a half-replaced stream.
                If Me._Data Is Nothing = False Then
                    Try
                        Me._Data.Close()
                    Finally
                        Me._Data.Dispose()
                    End Try
                    Me._Data = Nothing
                End If
            End Try
            If Me.HasInternalData = True Then
                Me._DataFile = String.Empty
            End If
        End Set
    End Property

    Public Property DataFile() As String
        Get
            Return Me._DataFile
        End Get
        Set(ByVal Value As String)
            ' Trimmed; a non-empty path disposes any in-memory bytes so only the file is used,
            ' while an empty path leaves existing bytes alone.
            Me._DataFile = (String.Empty + Value).Trim
            If String.IsNullOrEmpty(Me._DataFile) = False Then
                If Me._Data Is Nothing = False Then
                    Try
                        Me._Data.Close()
                    Finally
                        Me._Data.Dispose()
                    End Try
                    Me._Data = Nothing
                End If
            End If
        End Set
    End Property

    Public Property EntryDate() As Date
        Get
            Return Me._MyDate
        End Get
        Set(ByVal Value As Date)
            Me._MyDate = Value
        End Set
    End Property

    Public Property DataType() As String
        Get
            Return Me._DataType
        End Get
        Set(ByVal Value As String)
            ' Trimmed and never Nothing; this class stores it without reading it.
            Me._DataType = (String.Empty + Value).Trim
        End Set
    End Property

    Public Function IsLastEntry() As Boolean
        ' The same four final states that make AddEntry mark the handler ready; the HTTP
        ' GetResponse answers 201 for such an entry.
        Return (Me._State = KsPrgrStates.Aborted Or _
                Me._State = KsPrgrStates.ReadyError Or _
                Me._State = KsPrgrStates.ReadyOK Or _
                Me._State = KsPrgrStates.ReadyProblem)
    End Function

End Class
