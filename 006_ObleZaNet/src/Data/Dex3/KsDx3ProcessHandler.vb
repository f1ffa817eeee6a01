#Region " Imports "

Imports ObleZa.Common20.FileHandling

Imports System.IO
Imports System.Text

#End Region ' Imports

Namespace Data.Dex3

    ''' <summary>
    ''' Verwaltung eines Importprozess
    ''' </summary>
    Public Class KsDx3ProcessHandler
        Implements IDisposable

#Region " Constants "

        'File Extensions
        Protected Const cExtFileRqst As String = ".KsDx3Rqst"
        Protected Const cExtFileResp As String = ".KsDx3Resp"
        Protected Const cExtFileExpt As String = ".KsDx3Export"

        ' Default Lokal-Subdirs
        Protected Const cTmpSubDir As String = "KsDx3DataPrc"

        ' interne Konstanten
        Private Const cMaxPackTypLen As Integer = 1024
        Private Const cFaktKB As Integer = 1024
        Private Const cMaxPackSizeKB As Integer = 1024
        Private Const cStdPackSizeKB As Integer = 20

#End Region ' Constants

#Region " Private Fields "

        ' lokale Referenz auf das System-Verzeichnistrennzeichen
        Private _DirSep As Char = Path.DirectorySeparatorChar

        ' lokale Konfiguration
        Private _SendDirect As Boolean = False                      ' Daten werden direkt gesendet

        ' Encoding
        Private _Utf8enc As New UTF8Encoding

        ' Daten
        Private _CrptType As KsDx3PackageCryptType = KsDx3PackageCryptType.NotCrypted
        ''' <summary>
        ''' Swap threshold of 1048576 bytes (1 MB): a stream that would grow beyond it is moved to a
        ''' temporary file.
        ''' </summary>
        Private _HddTreshold As Long = 1024 * 1024
        Private _Key As String = String.Empty

        ' Prozessverlauf
        Private _IsRequester As Boolean = False                     ' Prozess wird als Client angelegt
        Private _IsServer As Boolean = False                        ' Prozess wird als Server gehandhabt
        Private _WithProcEnd As Boolean = False                     ' Teilende befristete Prozesse werden mit berücksichtigt
        Private _ProcessID As Guid = Guid.Empty                     ' Kennung dieses (und entsprechend der Gegenstationen)
        ''' <summary>
        ''' Stored in bytes; the default of 20 KB is 20480 bytes.
        ''' </summary>
        Private _PackageSize As Integer = cStdPackSizeKB * cFaktKB  ' Paketgröße der Datenpakete in Byte
        Protected _RqstData As Stream = Nothing                     ' Daten der Anfrage
        Protected _RespData As Stream = Nothing                     ' Daten der Antwort
        Protected _TmpDir As DirectoryInfo = Nothing                ' Temporäres Verzeichnis für Dateihandling

        ''' <summary>Lokales Log der aufgetretenen Fehler</summary>
        Protected _LastExcpt As Exception = Nothing

        ' Controling und Verhalten
        Private _ErrorOnIdent As Boolean = True                     ' Fehlerabbruch bei falscher ProcessGUID
        Private _ProgressDlgt As KsDx3EvtFwdDelegate = Nothing      ' Delegate zur Prozessweiterleitung
        Private _TransmDlgt As KsDx3TransmitPackageDelegate = Nothing ' Delegate zur Übertragung von Paketen

        ' Datendeklaration
        Private _PackDataPlTypeRqst As String = String.Empty        ' DataType der in den Packages enthaltenen Daten
        Private _PackDataPlTypeResp As String = String.Empty        ' DataType der in den Packages enthaltenen Daten

        ' Behandlung der Datenströme
        Private _RespWriteLock As Boolean = False                   ' Schreibschutzschalter des Antwort-Datenstroms
        Private _RqstWriteLock As Boolean = False                   ' Schreibschutzschalter des Ergebnis-Datenstroms

        ' Sofern die Funktionen in klassischer Form eingesetzt werden
        Private _PackCounter As Integer = -1                        ' Paket-Zähler für rücklaufende Packages
        Private _PrgrLastIdx As Integer = 0                         ' letzter Progress-Index
        Private _PrgrLastTxt As String = String.Empty               ' letzter Progress-Text
        Private _PrgrLastMin As Long = 0                            ' letzter Progress-Minimumwert
        Private _PrgrLastMax As Long = 0                            ' letzter Progress-Maximumwert
        Private _DataReceived As Boolean = False                    ' merken, ob Daten empfangen wurden (Alert bei Abbruch fehlender)
        Private _ProcAbort As Boolean = False                       ' Merker für den Prozess-Abbruch
        Private _StrmRdr As StreamReader = Nothing                  ' Streamreader im Ergebnisstrom

        ' Liste der Datenübertragungen
        Private _DataTotalRecv As Long = 0                          ' Gesamte (empfangene) Datenmenge
        Private _DataProgrRecv As Long = 0                          ' bereits empfangen Datenmenge
        Private _DataTotalSent As Long = 0                          ' Gesamte gesendete Datenmenge
        Private _DataProgrSent As Long = 0                          ' bereits gesendete Datenmenge

        ' Lokaler Endpunkt
        Private _EndpointLocal As String = String.Empty             ' Identifikation des lokalen Endpunkts
        Private _EndpointRemote As String = String.Empty            ' Identifikation des Remote-Endpunkts

#End Region ' Private Fields

#Region " Constructors "

        ''' <summary>
        ''' Erzeugt einen neuen Prozesshandler mit Datenströmen im Speicher
        ''' </summary>
        Public Sub New()
            ' Assigning Nothing runs the TempDir setter, which fills in the default temporary
            ' subdirectory.
            TempDir = Nothing
            ' Both streams start in memory and are only moved to files once they pass
            ' _HddTreshold.
            _RqstData = New MemoryStream()
            _RespData = New MemoryStream()
        End Sub

        ''' <summary>
        ''' Erzeugt einen neuen Prozesshandler für die angegebene Rolle
        ''' </summary>
        ''' <param name="xIsServer">Prozessinstanz als Servercomponente</param>
        ''' <param name="xIsRequester">Prozessinstanz als anfordernde Seite</param>
        Public Sub New(ByVal xIsServer As Boolean, ByVal xIsRequester As Boolean)
            Me.New()
            IsServer = xIsServer
            IsRequester = xIsRequester
        End Sub

        ''' <summary>
        ''' Erzeugt einen neuen Prozesshandler für die angegebene Rolle mit Paketgröße und Delegates
        ''' </summary>
        ''' <param name="xIsServer">Prozessinstanz als Servercomponente</param>
        ''' <param name="xIsRequester">Prozessinstanz als anfordernde Seite</param>
        ''' <param name="xPackSize">Paketgröße in KB</param>
        ''' <param name="xDlgtProgress">Delegate zur Eventweiterleitung</param>
        ''' <param name="xDlgtTransmit">Delegate zur Übertragung von Paketen</param>
        Public Sub New(ByVal xIsServer As Boolean, ByVal xIsRequester As Boolean, ByVal xPackSize As Integer, _
                       ByVal xDlgtProgress As KsDx3EvtFwdDelegate, ByVal xDlgtTransmit As KsDx3TransmitPackageDelegate)
            Me.New()
            IsServer = xIsServer
            IsRequester = xIsRequester
            ' PackSize expects KB and is clamped by its setter.
            PackSize = xPackSize
            EventForwardDelegate = xDlgtProgress
            TransmitDelegate = xDlgtTransmit
        End Sub

#End Region ' Constructors

#Region " Public Properties "

        Public Property EndpointLocal As String
            Get
                Return _EndpointLocal
            End Get
            Set(value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim, so the field
                ' never holds Nothing.
                _EndpointLocal = (String.Empty & value).Trim
            End Set
        End Property
        Public Property EndpointRemote As String
            Get
                Return _EndpointRemote
            End Get
            Set(value As String)
                _EndpointRemote = (String.Empty & value).Trim
            End Set
        End Property
        ''' <summary>Gesamtgröße der Anfragedaten</summary>
        Public ReadOnly Property RequestLength As Long
            Get
                ' A missing stream counts as length 0.
                If _RqstData IsNot Nothing Then
                    Return _RqstData.Length
                Else
                    Return 0
                End If
            End Get
        End Property
        ''' <summary>Gesamtgröße der Antwortdaten</summary>
        Public ReadOnly Property ResponseLength As Long
            Get
                If _RespData IsNot Nothing Then
                    Return _RespData.Length
                Else
                    Return 0
                End If
            End Get
        End Property
        ''' <summary>Gesamte empfangene Datenmenge</summary>
        Public ReadOnly Property DataTotalReceived As Long
            Get
                Return _DataTotalRecv
            End Get
        End Property
        ''' <summary>Gesamte gesendete Datenmenge</summary>
        Public ReadOnly Property DataTotalSent As Long
            Get
                Return _DataTotalSent
            End Get
        End Property
        ''' <summary>Empfangene Datenmenge entsprechend des aktuellen Fortschritts</summary>
        Public ReadOnly Property DataProgressReceived As Long
            Get
                Return _DataProgrRecv
            End Get
        End Property
        ''' <summary>Gesendete Datenmenge entsprechend des aktuellen Fortschritts</summary>
        Public ReadOnly Property DataProgressSent As Long
            Get
                Return _DataProgrSent
            End Get
        End Property


        ''' <summary>
        ''' Liefert die Referenz zu bereits sonst auch wohl aufgetretenen Exceptions
        ''' </summary>
        Public ReadOnly Property LastException() As Exception
            Get
                Return _LastExcpt
            End Get
        End Property

        ''' <summary>
        ''' Fragt ab, ob Fehler aufgetreten sind
        ''' </summary>
        Public ReadOnly Property HasLastException() As Boolean
            Get
                Return (_LastExcpt IsNot Nothing)
            End Get
        End Property

        ''' <summary>
        ''' Liefert den Identifier dieser ImportHandler-ProcessID
        ''' </summary>
        Public Property ProcessIdent() As Guid
            Get
                Return _ProcessID
            End Get
            Set(ByVal value As Guid)
                _ProcessID = value
            End Set
        End Property

        ''' <summary>
        ''' Kann einen Abbruch erzwingen, falls gerade als Server empfangene
        ''' Daten analysiert werden
        ''' </summary>
        Public Property ProcessAbort() As Boolean
            Get
                Return _ProcAbort
            End Get
            Set(ByVal value As Boolean)
                ' The abort flag can only be switched on; assigning False leaves an earlier True
                ' unchanged.
                _ProcAbort = _ProcAbort Or value
            End Set
        End Property

        ''' <summary>
        ''' Kennzeichnet die Prozessinstanz als Source
        ''' </summary>
        Public Property IsRequester() As Boolean
            Get
                Return _IsRequester
            End Get
            Set(ByVal value As Boolean)
                _IsRequester = value
            End Set
        End Property

        ''' <summary>
        ''' Kennzeichent die Prozessinstanz als Servercomponente
        ''' </summary>
        Public Property IsServer() As Boolean
            Get
                Return _IsServer
            End Get
            Set(ByVal value As Boolean)
                _IsServer = value
            End Set
        End Property

        ''' <summary>
        ''' Gibt an, ob die anfordernde Seite die Anfrage aus einer Datei beantwortet bekommt
        ''' </summary>
        Public ReadOnly Property IsResponseFile() As Boolean
            Get
                ' Becomes True once the response was opened from a file or swapped to a temporary
                ' file.
                If _RespData IsNot Nothing AndAlso TypeOf _RespData Is FileStream Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' Gibt an, ob die anfordernde Seite eine Anfragedatei bereitstellt
        ''' </summary>
        Public ReadOnly Property IsRequestFile() As Boolean
            Get
                If _RqstData IsNot Nothing AndAlso TypeOf _RqstData Is FileStream Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Gibt an, ob teilende befristete Prozesse mit berücksichtigt werden
        ''' </summary>
        Public Property WithProcessEnd() As Boolean
            Get
                Return _WithProcEnd
            End Get
            Set(ByVal value As Boolean)
                _WithProcEnd = value
            End Set
        End Property

        ''' <summary>
        ''' Temporäres Verzeichnis für das Dateihandling.
        ''' Bei Angabe von NULL wird ein Unterverzeichnis im temporären Systemverzeichnis verwendet
        ''' </summary>
        Public Property TempDir() As DirectoryInfo
            Get
                Return _TmpDir
            End Get
            Set(ByVal value As DirectoryInfo)
                If value Is Nothing Then
                    ' Nothing selects <system temp path>\KsDx3DataPrc. TrimEnd prevents a doubled
                    ' separator when the temp path already ends with one.
                    value = New DirectoryInfo(Path.GetTempPath().TrimEnd(_DirSep) & _DirSep & cTmpSubDir)
                End If
                _TmpDir = value
            End Set
        End Property

        ''' <summary>
        ''' Setzt die Größe der zu verwendenden Pakete neu
        ''' </summary>
        Public Property PackSize() As Integer
            Get
                Return (_PackageSize \ cFaktKB)
            End Get
            Set(ByVal value As Integer)
                ' The value is given in KB and clamped to 1..1024. For example, 0 becomes 1 KB =
                ' 1024 bytes and 2000 becomes 1024 KB = 1048576 bytes. The getter divides back to
                ' KB.
                Select Case value
                    Case Is < 1
                        value = 1
                    Case Is > cMaxPackSizeKB
                        value = cMaxPackSizeKB
                End Select
                _PackageSize = (value * cFaktKB)
            End Set
        End Property

        ''' <summary>
        ''' Schreibt den Pakethandler und seinen internen Zähler auf den angegebenen Zustand
        ''' Zählung beginnt ab 0
        ''' </summary>
        Public Property PackCounter() As Integer
            Get
                Return _PackCounter
            End Get
            Set(ByVal value As Integer)
                ' Negative values become 0, so the unchecked state -1 can only come from the
                ' initial value.
                If value < 0 Then value = 0
                _PackCounter = value
            End Set
        End Property

#Region " public Properties for Event Forwarding & Transmitting "

        ' Forwards Delegates
        ''' <summary>
        ''' Gibt einen Verweis auf die zu verwendende Eventweiterleitung zurück oder legt diese fest
        ''' </summary>
        Public Property EventForwardDelegate() As KsDx3EvtFwdDelegate
            Get
                Return _ProgressDlgt
            End Get
            Set(ByVal value As KsDx3EvtFwdDelegate)
                _ProgressDlgt = value
            End Set
        End Property
        ''' <summary>
        ''' Gibt einen Verweis zur Übertragung von Packages an den Aufrufer zurück bzw. legt diese fest
        ''' </summary>
        Public Property TransmitDelegate() As KsDx3TransmitPackageDelegate
            Get
                Return _TransmDlgt
            End Get
            Set(ByVal value As KsDx3TransmitPackageDelegate)
                _TransmDlgt = value
            End Set
        End Property

#End Region ' Forwards Delegates

        ''' <summary>
        ''' DataType der in den Anfrage-Packages enthaltenen Daten
        ''' </summary>
        Public Property ProcDataTypePayloadRqst() As String
            Get
                Return _PackDataPlTypeRqst
            End Get
            Set(ByVal value As String)
                value = (String.Empty & value).Trim
                ' The type is shortened by whole characters until its UTF-8 form is at most
                ' cMaxPackTypLen bytes. For example, 600 two-byte characters (1200 bytes) are cut
                ' to 512 characters (1024 bytes).
                While (_Utf8enc.GetByteCount(value) > cMaxPackTypLen)
                    value = value.Substring(0, value.Length - 1)
                End While
                _PackDataPlTypeRqst = value
            End Set
        End Property

        ''' <summary>
        ''' DataType der in den Antwort-Packages enthaltenen Daten
        ''' </summary>
        Public Property ProcDataTypePayloadResp() As String
            Get
                Return _PackDataPlTypeResp
            End Get
            Set(ByVal value As String)
                value = (String.Empty & value).Trim
                While (_Utf8enc.GetByteCount(value) > cMaxPackTypLen)
                    value = value.Substring(0, value.Length - 1)
                End While
                _PackDataPlTypeResp = value
            End Set
        End Property

#End Region ' Public Properties

#Region " Befüllung des Repositories "

        ''' <summary>
        ''' Bereitet als Server vorzubereitende Daten als Datenquelle vor
        ''' </summary>
        ''' <param name="File">Quell-Datei-Referenz</param>
        Public Function SetLocResourceAsDataSource(ByVal File As FileInfo, ByVal DataType As String) As Boolean
            Try
                ' init
                _LastExcpt = Nothing
                SetLocResourceAsDataSource = True

                ' init the generic parts of the package
                ' and open the file
                If File Is Nothing Then Throw New ArgumentNullException("File")

                ' check if file exists
                With File
                    .Refresh()
                    If Not .Exists Then Throw New ArgumentException("Die als Quelle angegebene Datei" & vbNewLine _
                        & "    " & .FullName & vbNewLine _
                        & "ist nicht existent!", "File")
                End With

                ' set the datatype
                If _IsRequester Then
                    ProcDataTypePayloadRqst = DataType
                Else
                    ProcDataTypePayloadResp = DataType
                End If

                If _IsRequester Then
                    ' A requester sends the file as its request and a server as its response. The
                    ' stream is opened read-only with read sharing, so later writes to this side
                    ' fail.
                    _RqstData = File.Open(FileMode.Open, FileAccess.Read, FileShare.Read)
                Else
                    _RespData = File.Open(FileMode.Open, FileAccess.Read, FileShare.Read)
                End If

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Bereitet als Server vorzubereitende Daten als Datenquelle vor
        ''' </summary>
        ''' <param name="File">Quell-Datei-Referenz</param>
        Public Function SetLocResourceAsDataSource(ByVal File As String, ByVal DataType As String) As Boolean
            Try
                ' An empty or invalid path makes the FileInfo constructor throw, and the call
                ' returns False.
                Dim f As New FileInfo(File)
                Return SetLocResourceAsDataSource(f, DataType)
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Berechnet falls noch nicht geschehen den Hashcode der empfangenen Daten
        ''' </summary>
        Public Function GetDataHash(ByVal RqstData As Boolean, ByVal ProgrDlgt As KsDx3DataHash.KsDx3HashProgress, ByVal ProgrInterv As Integer, ByRef HashCode As String) As Boolean
            Try
                Dim hh As New KsDx3DataHash
                ' RqstData selects the hashed stream independently of the role of this instance.
                If RqstData Then
                    Return hh.HashDex3(_RqstData, False, True, ProgrDlgt, ProgrInterv, HashCode)
                Else
                    Return hh.HashDex3(_RespData, False, True, ProgrDlgt, ProgrInterv, HashCode)
                End If
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

#End Region ' Befüllung des Repositories

#Region " Handling des Datenrepositories "

#Region " Adding Data "

        ''' <summary>
        ''' Fügt dem Ergebnisdatenstrom Daten hinzu
        ''' </summary>
        ''' <param name="Data">Hinzuzufügende Daten</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Function AddData(ByVal Data As String) As Boolean
            Try
                ' init
                AddData = True
                _LastExcpt = Nothing

                ' store the data
                Dim xData() As Byte = _Utf8enc.GetBytes(String.Empty & Data)
                AddData = AddData(xData, 0, xData.Length)

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Fügt dem Ergebnisdatenstrom Daten hinzu
        ''' </summary>
        ''' <param name="Data">Hinzuzufügende Daten</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Function AddData(ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
            Try
                ' init
                AddData = True
                _LastExcpt = Nothing

                ' store the data
                Dim pos As Long = -1
                ' Appends at the current end of the own side: the request for a requester, the
                ' response otherwise.
                If IsRequester Then
                    pos = _RqstData.Length
                Else
                    pos = _RespData.Length
                End If
                AddData = AddData(pos, Data, Offset, Count)
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Fügt dem Ergebnisdatenstrom an einer bestimmten Position
        ''' Daten hinzu
        ''' </summary>
        ''' <param name="Data">Hinzuzufügende Daten</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Function AddData(ByVal Position As Long, ByVal Data() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
            Try
                ' init
                AddData = True
                _LastExcpt = Nothing

                ' store the data into the stream
                AddData = AddToStream(_IsRequester, Position, Data, Offset, Count)

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Fügt dem Ergebnisdatenstrom Daten hinzu
        ''' </summary>
        ''' <param name="Data">Hinzuzufügende Daten</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Function AddDataLine(ByVal Data As String) As Boolean
            Try
                ' init
                AddDataLine = True
                _LastExcpt = Nothing

                ' store the data
                AddDataLine = AddData(String.Empty & Data & vbNewLine)

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        Public Function AddPackage(ByVal Pack As KsDx3PackageBase, ByRef DataComplete As Boolean, ByRef Abort As Boolean, ByRef ErrNr As Integer, ByRef ErrMsg As String) As Boolean
            Try
                ' init
                AddPackage = True
                _LastExcpt = Nothing
                Abort = False
                DataComplete = False
                ErrNr = 0
                ErrMsg = String.Empty

                ' check the direction of the package
                Select Case Pack.PackageType
                    Case KsDx3PackageTypes.ProcReadySvr, KsDx3PackageTypes.ProgressSvr, _
                            KsDx3PackageTypes.RequestSvr, KsDx3PackageTypes.ResponseSvr, _
                            KsDx3PackageTypes.AbortSvr, KsDx3PackageTypes.ErrorSvr
                        ' Packages are accepted only from the opposite role. A server refuses
                        ' Svr-type packages and a client refuses Clt-type packages, both with
                        ' error 514. Other package types pass this check unchanged.
                        If _IsServer Then
                            ErrNr = 514
                            Return False
                        End If
                    Case KsDx3PackageTypes.ProcReadyClt, KsDx3PackageTypes.ProgressClt, _
                            KsDx3PackageTypes.RequestClt, KsDx3PackageTypes.ResponseClt, _
                            KsDx3PackageTypes.AbortClt, KsDx3PackageTypes.ErrorClt
                        If Not _IsServer Then
                            ErrNr = 514
                            Return False
                        End If
                End Select

                ' error package
                If (Pack.PackageType = KsDx3PackageTypes.ErrorClt) Or (Pack.PackageType = KsDx3PackageTypes.ErrorSvr) Then
                    ' A received error package hands its number and message to the caller. The
                    ' Finally block then passes them on to HandleReceiveComplete.
                    Dim errRcv As New KsDx3PackError(Pack)
                    ErrNr = errRcv.ErrorNumber
                    ErrMsg = errRcv.ErrorMsg
                    Return False
                End If

                ' a requester does not accept requests
                If _IsRequester And ((Pack.PackageType = KsDx3PackageTypes.RequestClt) Or (Pack.PackageType = KsDx3PackageTypes.RequestSvr)) Then
                    ErrNr = 514
                    Return False
                End If

                ' check the package counter
                If (_PackCounter > -1) And (Not (Pack.ProcessCounter = 1)) Then
                    If Not (Pack.ProcessCounter = (_PackCounter + 1)) Then
                        ErrNr = 513
                        Return False
                    End If
                    ' Keep the accepted counter so that the next package is checked against it.
                    _PackCounter = Pack.ProcessCounter
                End If

                ' handle abortion-package
                If (Pack.PackageType = KsDx3PackageTypes.AbortClt) Or (Pack.PackageType = KsDx3PackageTypes.AbortSvr) Then
                    Abort = True
                    Return True
                End If

                ' upon first package
                ' store the basic information
                If Pack.ProcessCounter = 1 Then
                    ' The first package (counter 1) defines the process ident and resets the
                    ' counter sequence for all later packages.
                    _ProcessID = Pack.ProcessIdent
                    _PackCounter = Pack.ProcessCounter
                    ' The payload data type is taken from the first package only if it is a
                    ' request or response, carries payload, and no data has been received yet.
                    If ((Pack.PackageType = KsDx3PackageTypes.RequestClt) Or (Pack.PackageType = KsDx3PackageTypes.RequestSvr) Or _
                        (Pack.PackageType = KsDx3PackageTypes.ResponseClt) Or (Pack.PackageType = KsDx3PackageTypes.ResponseSvr)) And _
                        (Not _DataReceived) And (Pack.PayloadLength > 0) Then
                        If _IsRequester Then
                            ProcDataTypePayloadResp = Pack.DataPlType
                        Else
                            ProcDataTypePayloadRqst = Pack.DataPlType
                        End If
                    End If
                Else
                    ' A mismatched process ident is rejected with error 570 only while
                    ' _ErrorOnIdent is set, which is its default. Counter 1 never reaches this
                    ' check, because it overwrites the ident instead.
                    If (_ProcessID <> Pack.ProcessIdent) And _ErrorOnIdent Then
                        ErrNr = 570
                        Return False
                    End If
                End If

                ' The confirmation echoes the counter of the package just accepted; it does not
                ' take a new number. It becomes an abort package only when a progress callback
                ' asks for it.
                Dim cnfrm As New KsDx3PackageBase
                With cnfrm
                    ' create a confirmation answer package for errhandling
                    ' with the default acknowledge package
                    If _IsServer Then
                        .PackageType = KsDx3PackageTypes.ConfirmSvr
                    Else
                        .PackageType = KsDx3PackageTypes.ConfirmClt
                    End If
                    .ProcessIdent = _ProcessID
                    .ProcessCounter = _PackCounter
                End With

                ' Store the errorpackage in case of an error
                Dim errPack As KsDx3PackError = Nothing

                ' analyse the data
                Select Case Pack.PackageType
                    Case KsDx3PackageTypes.ProcReadySvr, _
                            KsDx3PackageTypes.ProcReadyClt

                        ' the process is complete
                        DataComplete = True

                    Case KsDx3PackageTypes.ProgressSvr, _
                            KsDx3PackageTypes.ProgressClt

                        ' check for and handle sent progress
                        ' for progress and error package
                        ' transmit the progress data
                        _DataProgrRecv += Pack.TotalPackageSize
                        _DataTotalRecv += Pack.TotalPackageSize
                        If (Not _ProgressDlgt Is Nothing) Then
                            Dim prgr As New KsDx3PackProgress(Pack)
                            Dim pe As New KsDx3ProgressEventArgs(prgr.ValueMin, prgr.Value, prgr.ValueMax, prgr.Text, prgr.Index)
                            _ProgressDlgt.Invoke(pe)
                            If pe.Abort Then
                                With cnfrm
                                    If _IsServer Then
                                        .PackageType = KsDx3PackageTypes.AbortSvr
                                    Else
                                        .PackageType = KsDx3PackageTypes.AbortClt
                                    End If
                                    ' Turning the confirmation into an abort package consumes a
                                    ' new counter value, so this side's next package must continue
                                    ' from here.
                                    _PackCounter += 1
                                    .ProcessCounter = _PackCounter
                                End With
                            End If
                        End If

                    Case KsDx3PackageTypes.RequestSvr, _
                            KsDx3PackageTypes.RequestClt

                        ' increase the package counter
                        _DataTotalRecv += Pack.TotalPackageSize

                        ' for a request finish deliver the data
                        ' to the caller
                        Dim rqst As New KsDx3PackRequest(Pack)
                        With rqst

                            ' set the type
                            ProcDataTypePayloadRqst = .DataPlType
                            ' Completion rule, for example DataPos 40960 + PayloadLength 20480 >=
                            ' DataTotLen 61440. With WithProcessEnd set, only DataPos >=
                            ' DataTotLen ends the exchange. A package with DataTotLen 0, as
                            ' SendData sends for empty data, always completes.
                            If (.DataPos >= .DataTotLen) Or _
                               (((.DataPos + .PayloadLength) >= .DataTotLen) And _
                                (.PayloadLength > -1) And (Not _WithProcEnd)) Then
                                DataComplete = True
                            End If
                            Dim lclData() As Byte = .ReadBIN()
                            ' Received request data goes into the request stream at its current
                            ' position, regardless of the role of this instance.
                            If Not AddToStream(True, -1, lclData, 0, lclData.Length) Then
                                ErrNr = 600
                                errPack = New KsDx3PackError(_IsServer, ErrNr, ErrMsg)
                            End If
                        End With

                    Case KsDx3PackageTypes.ResponseSvr, _
                            KsDx3PackageTypes.ResponseClt

                        ' increase the package counter
                        _DataTotalRecv += Pack.TotalPackageSize

                        ' for a response finish deliver the data
                        ' to the caller
                        Dim rsp As New KsDx3PackResponse(Pack)
                        With rsp

                            ' set the type
                            ProcDataTypePayloadResp = .DataPlType
                            If (.DataPos >= .DataTotLen) Or _
                               (((.DataPos + .PayloadLength) >= .DataTotLen) And _
                                (.PayloadLength > -1) And (Not _WithProcEnd)) Then
                                DataComplete = True
                            End If
                            Dim lclData() As Byte = .ReadBIN()
                            ' Received response data goes into the response stream at its current
                            ' position, regardless of the role of this instance.
                            If Not AddToStream(False, -1, lclData, 0, lclData.Length) Then
                                ErrNr = 600
                                errPack = New KsDx3PackError(_IsServer, ErrNr, ErrMsg)
                            End If

                            If (_ProgressDlgt IsNot Nothing) AndAlso (Pack.DataTotLen > 0) Then
                                ' Receive progress is reported with the fixed index 999999, while
                                ' SendData reports with 999998. The value shown is the end
                                ' position of this payload within DataTotLen.
                                Dim pe As New KsDx3ProgressEventArgs(0, .DataPos + .PayloadLength, .DataTotLen, "Datenempfang", 999999)
                                _ProgressDlgt.Invoke(pe)
                                If pe.Abort Then
                                    With cnfrm
                                        If _IsServer Then
                                            .PackageType = KsDx3PackageTypes.AbortSvr
                                        Else
                                            .PackageType = KsDx3PackageTypes.AbortClt
                                        End If
                                        _PackCounter += 1
                                        .ProcessCounter = _PackCounter
                                    End With
                                End If
                            End If
                        End With

                End Select

                ' error handling
                If errPack IsNot Nothing Then
                    ' send error
                    _TransmDlgt.Invoke(errPack, Abort)
                    Return False
                End If

                ' send the confirmation
                If cnfrm IsNot Nothing Then
                    ' A failed confirmation send is thrown as an exception, so it ends in the
                    ' Catch and is stored in LastException.
                    If Not _TransmDlgt.Invoke(cnfrm, Abort) Then
                        Throw New IOException("Das Senden eines Pakets schlug fehl!")
                    End If
                End If

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            Finally
                ' error handling
                If DataComplete Or ((ErrNr <> 0) Or (Not String.IsNullOrEmpty(ErrMsg))) Then
                    AddPackage = HandleReceiveComplete(ErrNr, ErrMsg)
                End If
            End Try
        End Function
#End Region ' Adding Data

        ''' <summary>
        ''' Liefert die Referenz auf die gesamten aktuellen Daten des Ergebnisdatenstroms
        ''' </summary>
        Public Function GetData() As Byte()
            Try
                ' init
                GetData = New Byte() {}

                ' GetData reads the received side: the response for a requester, the request
                ' otherwise.
                With If(IsRequester, _RespData, _RqstData)
                    Dim pos As Long = .Position

                    ' move to the beginning
                    .Position = 0

                    ' At most 5 MB (5242880 bytes) is returned; a longer stream yields only its
                    ' first 5 MB. A short read returns the empty array, and the caller's stream
                    ' position is restored afterwards.
                    If (.Length > (1024 * 1024 * 5)) Then

                        ' large file
                        Dim bff(1024 * 1024 * 5 - 1) As Byte
                        If (.Read(bff, 0, bff.Length) = 1024 * 1024 * 5) Then
                            GetData = bff
                        End If
                    Else

                        ' handle small files
                        Dim bff((.Length - 1)) As Byte
                        If (.Read(bff, 0, bff.Length) = .Length) Then
                            GetData = bff
                        End If
                    End If

                    ' set back the position
                    .Position = pos
                End With

            Catch ex As Exception
                _LastExcpt = ex
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Liest Daten des Ergebnisdatenstroms aus und legt sie im übergebenen Puffer ab
        ''' </summary>
        ''' <param name="Position">Position, an der gelesen werden soll. A
        ''' Angabe einer Position von -1 übernimmt die aktuelle Streamposition</param>
        ''' <param name="Buffer">Ausgabepuffer</param>
        ''' <param name="Offset">Startposition im Ausgabepuffer</param>
        ''' <param name="Count">Maximale Anzahl gelesener Daten</param>
        ''' <returns>Anzahl gelesener Bytes</returns>
        Public Function GetData(ByVal Position As Long, ByRef Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer
            Try
                If IsRequester Then
                    With _RespData
                        ' A position of -1 keeps reading where the last read stopped, so repeated
                        ' calls walk through the data.
                        If (Position > -1) Then .Position = Position
                        Return .Read(Buffer, Offset, Count)
                    End With
                Else
                    With _RqstData
                        If (Position > -1) Then .Position = Position
                        Return .Read(Buffer, Offset, Count)
                    End With
                End If
            Catch ex As Exception
                _LastExcpt = ex
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Liefert eine Textzeile Ergebnisdaten
        ''' </summary>
        ''' <param name="Restart">Angabe, ob beauftragt werden soll, die 
        ''' die Ergebniedaten vorher zu restarten</param>
        ''' <returns>Nächste Zeile der Ergebnisdaten</returns>
        Public Function GetLine(ByVal Restart As Boolean) As String
            Try
                ' init
                GetLine = Nothing

                ' The reader is created once and reused across calls. The first call and Restart
                ' rewind to position 0. The previous reader is dropped without Dispose, since
                ' disposing it would also close the shared data stream.
                If _StrmRdr Is Nothing Or Restart Then
                    _StrmRdr = Nothing
                    If IsRequester Then
                        With _RespData
                            ' set the beginning of the stream
                            .Position = 0
                            _StrmRdr = New StreamReader(_RespData, New UTF8Encoding())
                        End With
                    Else
                        With _RqstData
                            ' set the beginning of the stream
                            .Position = 0
                            _StrmRdr = New StreamReader(_RqstData, New UTF8Encoding())
                        End With
                    End If
                End If

                ' Read the ResultData
                GetLine = _StrmRdr.ReadLine()

            Catch ex As Exception
                _LastExcpt = ex
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Erzeugt aus dem vorhandenen Repository die angegebene Zieldatei
        ''' </summary>
        ''' <param name="Target">Zieldateinformation
        ''' Die Parameter dieser Dateiinformation sind hier veränderbar. 
        ''' Somit kann angegeben werden, 
        ''' </param>
        ''' <param name="Copy">Die vorhandene Datei wird kopiert, die interne 
        ''' Datenstromreferenz bleibt bestehen. Die aufrufende Applikation
        ''' kann die Datei abschließend löschen</param>
        ''' <param name="Override">Existierende Datei überschreiben</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Function GetDataToFile(ByRef Target As FileInfo, ByVal Copy As Boolean, ByVal Override As Boolean) As Boolean
            Try
                ' init
                GetDataToFile = True
                _LastExcpt = Nothing

                ' bei NULL als Datei wird im temporären Bereich eine Exportdatei außerhalb des
                ' Repositories vorgehalten
                If Target Is Nothing Then
                    _TmpDir.Refresh()
                    If Not _TmpDir.Exists Then _TmpDir.Create()
                    ' Without a target, the export goes to <TempDir>\<ProcessID>.KsDx3Export.
                    ' Target is ByRef so the caller gets this path back, and DeleteFiles removes
                    ' this file on Dispose.
                    Dim tstrmfn As String = _TmpDir.FullName.TrimEnd(_DirSep) & _DirSep & _ProcessID.ToString() & cExtFileExpt
                    Target = New FileInfo(tstrmfn)
                End If
                Target.Refresh()

                ' Target vorhanden?
                If Target.Exists Then
                    If Not Override Then
                        Throw New FileLoadException("Die Zieldatei exisitert bereits und darf nicht überschrieben werden.", Target.FullName)
                    Else
                        Target.Delete()
                        Target.Refresh()
                    End If
                Else
                    If Not Target.Directory.Exists Then Target.Directory.Create()
                End If

                ' Each side exports what it received: the requester writes the response and the
                ' server writes the request.
                If _IsRequester Then
                    If IsResponseFile Then
                        If Copy Then
                            Dim p As Long = _RespData.Position
                            Dim tfn As String = CType(_RespData, FileStream).Name
                            ' The file stream is closed before copying and then reopened ReadWrite
                            ' at the old position, so the handler keeps working with the same
                            ' file.
                            CloseStream(False, True)
                            File.Copy(tfn, Target.FullName)
                            _RespData = New FileStream(tfn, FileMode.Open, FileAccess.ReadWrite)
                            _RespData.Position = p
                        Else
                            ' After a move, the field still refers to the closed stream, so this
                            ' side no longer holds readable data.
                            CloseStream(False, True)
                            File.Move(CType(_RespData, FileStream).Name, Target.FullName)
                        End If
                    Else
                        Dim lclData() As Byte = CType(_RespData, MemoryStream).ToArray
                        Dim fStrm As FileStream = Nothing
                        Try
                            ' CreateNew fails if the file exists. An existing target was already
                            ' deleted above when Override is set.
                            fStrm = Target.Open(FileMode.CreateNew)
                            fStrm.Write(lclData, 0, lclData.Length)
                            fStrm.Flush()
                        Catch ex As Exception
                            _LastExcpt = ex
                            Return False
                        Finally
                            With New FileHelp()
                                .CloseFile(fStrm)
                            End With
                        End Try
                    End If
                Else
                    If IsRequestFile Then
                        If Copy Then
                            Dim p As Long = _RqstData.Position
                            Dim tfn As String = CType(_RqstData, FileStream).Name
                            CloseStream(True, False)
                            File.Copy(tfn, Target.FullName)
                            _RqstData = New FileStream(tfn, FileMode.Open, FileAccess.ReadWrite)
                            _RqstData.Position = p
                        Else
                            CloseStream(True, False)
                            File.Move(CType(_RqstData, FileStream).Name, Target.FullName)
                        End If
                    Else
                        Dim lclData() As Byte = CType(_RqstData, MemoryStream).ToArray
                        Dim fStrm As FileStream = Nothing
                        Try
                            fStrm = Target.Open(FileMode.CreateNew)
                            fStrm.Write(lclData, 0, lclData.Length)
                            fStrm.Flush()
                        Catch ex As Exception
                            _LastExcpt = ex
                            Return False
                        Finally
                            With New FileHelp()
                                .CloseFile(fStrm)
                            End With
                        End Try
                    End If
                End If

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Stellt die enthaltene Datei als Sicherung bereit und überträgt die enthaltenen Daten falls notwendig in das interne Repository
        ''' Der aufrufende Caller kann mit dem Ergebnis der Operation die Datei löschen und freigeben
        ''' </summary>
        ''' <param name="Move">Angabe, ob die Datei verschoben oder
        ''' kopiert werden soll</param>
        ''' <param name="Target">Ziel-Referenz der Sicherungsdatei</param>
        ''' <param name="Override">Angabe, ob ein existierendes Ziel überschrieben werden soll</param>
        ''' <returns>Returnvalue der Funktion</returns>
        Public Function PayloadDataHandle(ByVal Move As Boolean, ByVal Target As FileInfo, ByVal Override As Boolean) As Boolean
            Try
                ' init
                PayloadDataHandle = True
                Target.Refresh()
                ' An existing target makes the call return False unless Override is set, in which
                ' case the target is deleted first.
                If Target.Exists And (Not Override) Then Return False
                If Target.Exists Then Target.Delete()
                If IsRequester Then
                    If TypeOf _RespData Is FileStream Then
                        Dim f As String = CType(_RespData, FileStream).Name
                        ' The swap or source file must be closed before it can be moved or copied,
                        ' and the field is not reopened afterwards.
                        CloseStream(False, True)
                        If Move Then
                            File.Move(f, Target.FullName)
                        Else
                            File.Copy(f, Target.FullName)
                        End If
                    Else
                        _RespData.Position = 0
                        Dim bf(1024 * 1024 - 1) As Byte
                        Dim c As Integer = 0
                        Dim t As FileStream = Nothing
                        Try
                            t = Target.Open(FileMode.Create, FileAccess.Write)
                            ' Memory data is copied in 1 MB chunks until a short read. An exact
                            ' multiple of 1 MB ends with a zero-length read and write.
                            Do
                                c = _RespData.Read(bf, 0, (1024 * 1024))
                                t.Write(bf, 0, c)
                            Loop While (c >= (1024 * 1024))
                        Catch ex As Exception
                            _LastExcpt = ex
                            Return False
                        Finally
                            If (t IsNot Nothing) Then
                                With New FileHelp()
                                    .CloseFile(t)
                                End With
                            End If
                        End Try
                    End If
                Else
                    If TypeOf _RqstData Is FileStream Then
                        Dim f As String = CType(_RqstData, FileStream).Name
                        CloseStream(True, False)
                        If Move Then
                            File.Move(f, Target.FullName)
                        Else
                            File.Copy(f, Target.FullName)
                        End If
                    Else
                        _RqstData.Position = 0
                        Dim bf(1024 * 1024 - 1) As Byte
                        Dim c As Integer = 0
                        Dim t As FileStream = Nothing
                        Try
                            t = Target.Open(FileMode.Create, FileAccess.Write)
                            Do
                                c = _RqstData.Read(bf, 0, (1024 * 1024))
                                t.Write(bf, 0, c)
                            Loop While (c >= (1024 * 1024))
                        Catch ex As Exception
                            _LastExcpt = ex
                            Return False
                        Finally
                            If (t IsNot Nothing) Then
                                With New FileHelp()
                                    .CloseFile(t)
                                End With
                            End If
                        End Try
                    End If
                End If

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function
#End Region ' Handling des Datenrepositories

#Region " Direktaktionen "

        ''' <summary>
        ''' Sendet die vorhandenen Daten als Ergebnisdaten
        ''' Der aktuelle Prozessstep sowie der letzte Index/Text/Minimum/Maximum/Aktuell 
        ''' werden als Statusinfo an den Empfänger weitergegeben.
        ''' Hierzu kommen die Abbruchineformationen
        ''' </summary>
        ''' <param name="PayloadDataType">Beschreibung der zu versendenen Datenstrukur</param>
        ''' <param name="Abort">Ergebnis eventl. externen Abbruchs</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Function SendData(ByVal PayloadDataType As String, ByRef Abort As Boolean) As Boolean
            Try
                ' init
                SendData = True
                _LastExcpt = Nothing
                Dim lengch As Long = 0

                ' wenn der DataType nicht abweichend angegeben wurde,
                ' als übergebenen String setzen
                PayloadDataType = (String.Empty & PayloadDataType).Trim

                ' set the datatype if initialized properly
                While (_Utf8enc.GetByteCount(PayloadDataType) > cMaxPackTypLen)
                    PayloadDataType = PayloadDataType.Substring(0, PayloadDataType.Length - 1)
                End While

                If _IsRequester Then
                    ' Sending always starts at the beginning of the own stream, because
                    ' ReadSendData reads from the current position.
                    _RqstData.Position = 0
                    lengch = _RqstData.Length

                    ' set the incremental datatype if needed
                    If String.IsNullOrEmpty(PayloadDataType) Then PayloadDataType = ProcDataTypePayloadRqst
                Else
                    _RespData.Position = 0
                    lengch = _RespData.Length

                    ' set the incremental datatype if needed
                    If String.IsNullOrEmpty(PayloadDataType) Then PayloadDataType = ProcDataTypePayloadResp
                End If

                ' calculate the value for what
                ' will be send per package
                ' begrenzt auf die angegebene Paketsize
                Dim readlng As Integer = Math.Max(_PackageSize - 2048, 1)
                Dim readbff(readlng - 1) As Byte
                Dim readcnt As Integer = 0
                Dim readpos As Long = 0

                ' interne Abbruchstatus initialisieren
                Abort = False

                ' Vorbereitung: wenn der Counter < 0 ist,
                ' Wert auf 0 = nichts verschicktsetzen
                If _PackCounter < 0 Then _PackCounter = 0

                ' Prüfen: bei einer Leerdatei nur einen Datenrequest senden
                If (GetSendDataLength() < 1) Then
                    Dim rqst As KsDx3PackageBase = Nothing
                    If _IsRequester Then
                        rqst = New KsDx3PackRequest(_IsServer)
                    Else
                        rqst = New KsDx3PackResponse(_IsServer)
                    End If

                    With rqst
                        ' set the sessionData
                        .ProcessIdent = _ProcessID
                        ' The empty-data package also consumes a counter value, so the receiver's
                        ' order check stays consistent.
                        _PackCounter += 1
                        .ProcessCounter = _PackCounter
                        ' set the paramterers
                        .DataPlType = PayloadDataType
                        .DataPos = 0
                        .DataTotLen = 0
                    End With

                    ' transmit the package
                    If Not _TransmDlgt.Invoke(rqst, Abort) Then
                        Throw New IOException("Das Senden eines Pakets schlug fehl!")
                    End If

                    If Abort Then
                        Return False
                    Else
                        Return True
                    End If
                End If

                ' calculate the packages
                Do
                    ' read data from stream
                    readcnt = ReadSendData(readbff, readpos)
                    If readcnt > 0 Then
                        Dim rtrnVal As Boolean = False
                        ' create a data request or response package
                        If _IsRequester Then
                            Dim rqst As New KsDx3PackRequest(_IsServer)
                            With rqst
                                ' set the sessionData
                                .ProcessIdent = _ProcessID

                                ' append the data
                                rtrnVal = .AppendBIN(readbff, 0, readcnt, False)

                                ' The counter is advanced only after the payload was appended, so
                                ' a package that failed to build does not use up a number.
                                If rtrnVal Then
                                    ' set the parameters
                                    _PackCounter += 1
                                    .ProcessCounter = _PackCounter
                                    .DataPlType = PayloadDataType
                                    ' DataPos is the stream position before the read, which
                                    ' ReadSendData returns through ReadStart.
                                    .DataPos = readpos
                                    .DataTotLen = lengch

                                    ' transmit the package
                                    If Not _TransmDlgt.Invoke(rqst, Abort) Then
                                        Throw New IOException("Das Senden eines Pakets schlug fehl!")
                                    End If

                                    ' add the send package size to the total sent data
                                    _DataTotalSent += rqst.TotalPackageSize

                                    ' send status information transmission
                                    If (_ProgressDlgt IsNot Nothing) AndAlso (lengch > 0) Then
                                        Dim pe As New KsDx3ProgressEventArgs(0, rqst.PayloadPos + rqst.PayloadLength, rqst.DataTotLen, "Daten senden", 999998)
                                        _ProgressDlgt.Invoke(pe)
                                        ' A progress abort only stops the loop through _ProcAbort.
                                        ' SendData then still returns True, because the final test
                                        ' checks only readcnt and the transmit Abort.
                                        If pe.Abort Then _ProcAbort = True
                                    End If
                                ElseIf .HasLastException Then
                                    _LastExcpt = .LastException
                                    Return False
                                Else
                                    Throw New ApplicationException("Hinzufügen der Daten zum Paket schlug fehl!")
                                End If
                            End With
                        Else
                            Dim rsp As New KsDx3PackResponse(_IsServer)

                            With rsp
                                ' set the sessionData
                                .ProcessIdent = _ProcessID

                                ' append the data
                                rtrnVal = .AppendBIN(readbff, 0, readcnt, False)

                                If rtrnVal Then
                                    ' set the parameters
                                    _PackCounter += 1
                                    .ProcessCounter = _PackCounter
                                    .DataPlType = PayloadDataType
                                    .DataPos = readpos
                                    .DataTotLen = lengch

                                    ' transmit the package
                                    If Not _TransmDlgt.Invoke(rsp, Abort) Then
                                        Throw New IOException("Das Senden eines Pakets schlug fehl!")
                                    End If

                                    ' add the send package size to the total sent data
                                    _DataTotalSent += rsp.TotalPackageSize

                                    ' send status information transmission
                                    If (_ProgressDlgt IsNot Nothing) AndAlso (lengch > 0) Then
                                        Dim pe As New KsDx3ProgressEventArgs(0, rsp.PayloadPos + rsp.PayloadLength, rsp.DataTotLen, "Daten senden", 999998)
                                        _ProgressDlgt.Invoke(pe)
                                        If pe.Abort Then _ProcAbort = True
                                    End If
                                ElseIf .HasLastException Then
                                    _LastExcpt = .LastException
                                    Return False
                                Else
                                    Throw New ApplicationException("Hinzufügen der Daten zum Paket schlug fehl!")
                                End If
                            End With
                        End If
                    End If
                Loop While (readcnt >= readlng) And (Not Abort) And (Not _ProcAbort)

                ' data transmission aborted
                If (readcnt < 0) Or Abort Then Return False

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Liefert ein Informationspaket auf Basis der aktuellen Informationen
        ''' Der aktuelle Prozessstep sowie der letzte Index/Text/Minimum/Maximum/Aktuell 
        ''' werden als Statusinfo an den Empfänger weitergegeben.
        ''' Hierzu kommen die Abbruchineformationen
        ''' </summary>
        ''' <param name="CrntVal">Aktueller Fortschrittswert</param>
        ''' <param name="Abort">Ergebnis eventl. externen Abbruchs</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Overloads Function SendProgress(ByVal CrntVal As Long, ByRef Abort As Boolean) As Boolean
            Try
                ' init
                SendProgress = True
                _LastExcpt = Nothing
                Abort = False

                ' increment the counter if below zero
                If _PackCounter < 0 Then _PackCounter = 0

                ' create a new package and set its parameters
                Dim pckg As New KsDx3PackProgress(_IsServer)
                With pckg
                    ' set the sessionData
                    .ProcessIdent = ProcessIdent

                    ' increment the counter
                    _PackCounter += 1
                    .ProcessCounter = _PackCounter

                    ' the data
                    .Index = _PrgrLastIdx
                    .Text = _PrgrLastTxt
                    ' This overload reuses the index, text, minimum and maximum stored by the last
                    ' call of a longer overload.
                    .ValueMin = _PrgrLastMin
                    .ValueMax = _PrgrLastMax
                    .Value = CrntVal
                End With

                ' transmit the Package
                If _TransmDlgt.Invoke(pckg, Abort) Then
                    ' Sent sizes are counted only after the transmit delegate reports success.
                    _DataProgrSent += pckg.TotalPackageSize
                    _DataTotalSent += pckg.TotalPackageSize
                    If Abort Then
                        Return False
                    End If
                Else
                    Throw New IOException("Das Senden eines Pakets schlug fehl!")
                End If

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Liefert ein Informationspaket auf Basis der aktuellen Informationen
        ''' Der aktuelle Prozessstep sowie der letzte Index/Minimum/Maximum/Aktuell 
        ''' werden als Statusinfo an den Empfänger weitergegeben.
        ''' Hierzu kommen die Abbruchineformationen
        ''' </summary>
        ''' <param name="Text">Progress Description Text</param>
        ''' <param name="CrntVal">Aktueller Fortschrittswert</param>
        ''' <param name="Abort">Ergebnis eventl. externen Abbruchs</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Overloads Function SendProgress(ByVal Text As String, ByVal CrntVal As Long, ByRef Abort As Boolean) As Boolean
            Try
                ' init
                SendProgress = True
                _LastExcpt = Nothing

                ' set new data
                _PrgrLastTxt = (String.Empty & Text).Trim

                ' init
                Abort = False

                ' increment the counter if below zero
                If _PackCounter < 0 Then _PackCounter = 0

                ' Progresspackage vorbereiten, mit dem
                ' Initialisierungswert ausstatten und am ende schließen
                Dim pckg As New KsDx3PackProgress(_IsServer)
                With pckg
                    ' set the sessionData
                    .ProcessIdent = ProcessIdent

                    ' increment the counter
                    _PackCounter += 1
                    .ProcessCounter = _PackCounter

                    ' the data
                    .Index = _PrgrLastIdx
                    .Text = _PrgrLastTxt
                    .ValueMin = _PrgrLastMin
                    .ValueMax = _PrgrLastMax
                    .Value = CrntVal
                End With

                ' transmit the Package
                If _TransmDlgt.Invoke(pckg, Abort) Then
                    _DataProgrSent += pckg.TotalPackageSize
                    _DataTotalSent += pckg.TotalPackageSize
                    If Abort Then
                        Return False
                    End If
                Else
                    Throw New IOException("Das Senden eines Pakets schlug fehl!")
                End If
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Liefert ein Informationspaket auf Basis der aktuellen Informationen
        ''' Der aktuelle Prozessstep sowie der letzte Index/Text/Minimum/Maximum/Aktuell 
        ''' werden als Statusinfo an den Empfänger weitergegeben.
        ''' Hierzu kommen die Abbruchineformationen
        ''' </summary>
        ''' <param name="Text">Progress Description Text</param>
        ''' <param name="MaxVal">Maximaler Endwert des Fortschritts</param>
        ''' <param name="CrntVal">Aktueller Fortschrittswert</param>
        ''' <param name="Abort">Ergebnis eventl. externen Abbruchs</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Overloads Function SendProgress(ByVal Text As String, ByVal MaxVal As Long, ByVal CrntVal As Long, ByRef Abort As Boolean) As Boolean
            Try
                ' init
                SendProgress = True
                _LastExcpt = Nothing

                ' set new data
                _PrgrLastTxt = (String.Empty & Text).Trim
                ' The new maximum is stored, so later short calls report against it.
                _PrgrLastMax = MaxVal

                ' init
                Abort = False


                ' increment the counter if below zero
                If _PackCounter < 0 Then _PackCounter = 0

                ' Progresspackage vorbereiten, mit dem
                ' Initialisierungswert ausstatten und am ende schließen
                Dim pckg As New KsDx3PackProgress(_IsServer)
                With pckg
                    ' set the sessionData
                    .ProcessIdent = ProcessIdent

                    ' increment the counter
                    _PackCounter += 1
                    .ProcessCounter = _PackCounter

                    ' the data
                    .Index = _PrgrLastIdx
                    .Text = _PrgrLastTxt
                    .ValueMin = _PrgrLastMin
                    .ValueMax = MaxVal
                    .Value = CrntVal
                End With

                ' transmit the Package
                If _TransmDlgt.Invoke(pckg, Abort) Then
                    _DataProgrSent += pckg.TotalPackageSize
                    _DataTotalSent += pckg.TotalPackageSize
                    If Abort Then
                        Return False
                    End If
                Else
                    Throw New IOException("Das Senden eines Pakets schlug fehl!")
                End If
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Liefert ein Informationspaket auf Basis der aktuellen Informationen
        ''' Der aktuelle Prozessstep sowie der letzte Index/Minimum/Maximum/Aktuell 
        ''' werden als Statusinfo an den Empfänger weitergegeben.
        ''' Hierzu kommen die Abbruchineformationen
        ''' </summary>
        ''' <param name="Index">Identifier des Fortschritts</param>
        ''' <param name="Text">Progress Description Text</param>
        ''' <param name="MinVal">Fortschrittsminimalwert</param>
        ''' <param name="MaxVal">Maximaler Endwert des Fortschritts</param>
        ''' <param name="CrntVal">Aktueller Fortschrittswert</param>
        ''' <param name="Abort">Ergebnis eventl. externen Abbruchs</param>
        ''' <returns>Ergebnis der Operation</returns>
        Public Overloads Function SendProgress(ByVal Index As Integer, ByVal Text As String, ByVal MinVal As Long, ByVal _
                                               MaxVal As Long, ByVal CrntVal As Long, ByRef Abort As Boolean) As Boolean
            Try
                ' init
                SendProgress = True
                _LastExcpt = Nothing

                ' set new data
                _PrgrLastIdx = Index
                _PrgrLastTxt = (String.Empty & Text).Trim
                _PrgrLastMin = MinVal
                _PrgrLastMax = MaxVal

                ' init
                Abort = False

                ' increment the counter if below zero
                If _PackCounter < 0 Then _PackCounter = 0

                ' Progresspackage vorbereiten, mit dem
                ' Initialisierungswert ausstatten und am ende schließen
                Dim pckg As New KsDx3PackProgress(_IsServer)
                With pckg
                    ' set the sessionData
                    .ProcessIdent = ProcessIdent

                    ' increment the counter
                    _PackCounter += 1
                    .ProcessCounter = _PackCounter

                    ' the data
                    .Index = Index
                    .Text = _PrgrLastTxt
                    .ValueMin = MinVal
                    .ValueMax = MaxVal
                    .Value = CrntVal
                End With

                ' transmit the Package
                If _TransmDlgt.Invoke(pckg, Abort) Then
                    _DataProgrSent += pckg.TotalPackageSize
                    _DataTotalSent += pckg.TotalPackageSize
                    If Abort Then
                        Return False
                    End If
                Else
                    Throw New IOException("Das Senden eines Pakets schlug fehl!")
                End If
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Sendet einen Errorcode 
        ''' </summary>
        ''' <param name="ErrNr">ErrNr</param>
        ''' <param name="ErrMsg">ErrMsg</param>
        ''' <returns>Ergebnis der Übertragung</returns>
        Public Function SendError(ByVal ErrNr As Integer, ByVal ErrMsg As String) As Boolean
            Try
                ' init
                SendError = True
                _LastExcpt = Nothing


                ' create a new error package
                Dim errPack As New KsDx3PackError(_IsServer, ErrNr, ErrMsg)

                ' Transmit a new package for confriming the data
                SendError = _TransmDlgt.Invoke(errPack, False)

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function


#End Region ' Direktaktionen

#Region " Protected Subroutines "

        ''' <summary>
        ''' Wird aufgerufen, sobald der Empfang abgeschlossen ist oder ein Fehler auftrat
        ''' </summary>
        ''' <param name="ErrNr">ErrNr</param>
        ''' <param name="ErrMsg">ErrMsg</param>
        ''' <returns>Ergebnis der Behandlung</returns>
        Protected Overridable Function HandleReceiveComplete(ByRef ErrNr As Integer, ByRef ErrMsg As String) As Boolean
            ' Override point for completion and errors. Its result becomes the result of
            ' AddPackage whenever AddPackage calls it.
            Return True
        End Function

#End Region ' Protected Subroutines

#Region " Private Subroutines "

        ''' <summary>
        ''' Schließt den Antwortdatenstrom, sofern geöffnet
        ''' </summary>
        Private Sub CloseStream(ByVal Request As Boolean, ByVal Response As Boolean)
            ' Each step has its own Try, so a failing Flush or Close does not skip the remaining
            ' steps. The fields keep pointing to the closed streams, so callers must assign new
            ' ones.
            Try
                If (_RqstData IsNot Nothing) And Request Then
                    Try
                        If _RqstData.CanWrite Then _RqstData.Flush()
                    Catch ex As Exception
                    End Try
                    Try
                        _RqstData.Close()
                    Catch ex As Exception
                    End Try
                    Try
                        _RqstData.Dispose()
                    Catch ex As Exception
                    End Try
                End If
                If (_RespData IsNot Nothing) And Response Then
                    Try
                        If _RespData.CanWrite Then _RespData.Flush()
                    Catch ex As Exception
                    End Try
                    Try
                        _RespData.Close()
                    Catch ex As Exception
                    End Try
                    Try
                        _RespData.Dispose()
                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Löscht die lokalen Daten
        ''' </summary>
        Private Sub DeleteFiles()
            Try
                If _TmpDir IsNot Nothing Then
                    _TmpDir.Refresh()
                    If _TmpDir.Exists Then
                        ' Removes every file named after the process ident with any extension, in
                        ' the top directory only. That includes the request and response swap
                        ' files and an export created by GetDataToFile with Target Nothing, unless
                        ' it was moved away before Dispose.
                        Dim files() As FileInfo = _TmpDir.GetFiles(_ProcessID.ToString & ".*", SearchOption.TopDirectoryOnly)
                        For Each f As FileInfo In files
                            f.Delete()
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Fügt dem aktuellen Datenstrom Daten hinzu
        ''' </summary>
        ''' <param name="ToRequest">An Request anfügen, ansonsten Response</param>
        ''' <param name="Bff">Anzufügedatenbuffer</param>
        ''' <returns>Ergebnis der Operation</returns>
        Private Function AddToStream(ByVal ToRequest As Boolean, ByVal Position As Long, ByVal Bff() As Byte, ByVal Offset As Integer _
            , ByVal Count As Integer) As Boolean
            Try
                ' init
                AddToStream = True
                _LastExcpt = Nothing


                ' count is below 1
                If Count < 1 Then Return True

                If (ToRequest And _RqstWriteLock) Then
                    Throw New IOException("Der Anfrage-Datenstrom ist nicht zum Schreiben freigegeben!")
                ElseIf ((Not ToRequest) And _RespWriteLock) Then
                    Throw New IOException("Der Antwort-Datenstrom ist nicht zum Schreiben freigegeben!")
                End If

                ' In den Request-Datenstrom schreiben
                If ToRequest Then
                    ' Stream positionieren
                    With _RqstData
                        If (Position > -1) Then .Position = Position
                    End With
                    ' Prüfen, ob der Threshold übertreten wird
                    If (_RqstData.Position + Count) > _HddTreshold Then
                        ' ChangeStream takes the field ByRef and replaces it with the new
                        ' FileStream. Any reference to the old stream held elsewhere then points
                        ' to a closed stream.
                        If Not ChangeStream(_RqstData) Then Return False

                        ' Stream positionieren
                        If (Position > -1) Then _RqstData.Position = Position
                    End If

                    ' Write data into the RequestStream
                    _RqstData.Write(Bff, Offset, Count)
                Else
                    ' Stream positionieren
                    With _RespData
                        If (Position > -1) Then .Position = Position
                    End With
                    ' Prüfen, ob der Threshold übertreten wird
                    If (_RespData.Position + Count) > _HddTreshold Then
                        If Not ChangeStream(_RespData) Then Return False

                        ' Stream positionieren
                        If (Position > -1) Then _RespData.Position = Position
                    End If

                    ' Write data into the ResponseStream
                    _RespData.Write(Bff, Offset, Count)
                End If

            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Liest die als Anfrage oder Antwort gesendeten Daten aus dem Repository 
        ''' und stellt diese im übergebenen Byte-Array bereit.
        ''' Die Referenzierte Variable ReadStart liefert als Returnwert
        ''' die Startposition des Lesevorgangs zurück
        ''' </summary>
        ''' <returns>Anzahl gelesener Bytes</returns>
        Private Function ReadSendData(ByRef Bff() As Byte, ByRef ReadStart As Long) As Integer
            Try
                ' init
                ReadSendData = 0
                _LastExcpt = Nothing


                ' Pool auf die aktuelle Position abfragen und Daten
                ' belegen
                If _IsRequester Then
                    ' ReadStart is taken before reading, so it gives the offset of the returned
                    ' bytes within the stream.
                    ReadStart = _RqstData.Position
                    ReadSendData = _RqstData.Read(Bff, 0, Bff.Length)
                Else
                    ReadStart = _RespData.Position
                    ReadSendData = _RespData.Read(Bff, 0, Bff.Length)
                End If

            Catch ex As Exception
                _LastExcpt = ex
                ' -1 tells SendData that reading failed; the exception is kept in _LastExcpt.
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Ermittelt die zu versendende Datenmenge in möglichst zeitlich stabiler
        ''' und einfacher Weise
        ''' </summary>
        Private Function GetSendDataLength() As Long
            Try
                _LastExcpt = Nothing

                If _IsRequester Then
                    If _RespData Is Nothing Then
                        Return 0
                    Else
                        Return _RqstData.Length
                    End If
                Else
                    If _RespData Is Nothing Then
                        Return 0
                    Else
                        Return _RespData.Length
                    End If
                End If

            Catch ex As Exception
                _LastExcpt = ex
                Return 0
            End Try
        End Function


        ''' <summary>
        ''' Verwandelt den internen Ergebnisdatenstrom oder Request-Stream in den
        ''' angegebenen Filestream in ein Dateistream-Objekt, sofern noch nicht
        ''' vollzogen
        ''' </summary>
        ''' <returns>Ergebnis der Verwandlungsaktion</returns>
        <Obsolete()>
        Private Function ChangeStream(ByVal RqstStrm As Boolean) As Boolean
            Dim fShrd As FileStream = Nothing
            Try
                ' init
                ChangeStream = True
                _LastExcpt = Nothing

                ' Prüfen, ob bereits geshared
                If RqstStrm And (TypeOf _RqstData Is FileStream) Then
                    Return True
                ElseIf (Not RqstStrm) And (TypeOf _RespData Is FileStream) Then
                    Return True
                End If

                ' temporäres Verzeichnis überprüfen und in jedem Fall gewährleisten
                _TmpDir.Refresh()
                If Not _TmpDir.Exists Then _TmpDir.Create()

                ' FileName für den ShareStream aufbauen
                Dim tStrmFN As String
                tStrmFN = _TmpDir.FullName.TrimEnd(_DirSep) & _DirSep & _ProcessID.ToString
                If RqstStrm Then
                    tStrmFN &= cExtFileRqst
                Else
                    tStrmFN &= cExtFileResp
                End If

                Dim tfi As New FileInfo(tStrmFN)
                tfi.Refresh()

                If tfi.Exists Then
                    Throw New IOException("Die anzulegende temporäre Datei existiert bereits" & vbNewLine _
                           & "    Datei ..............: " & tfi.FullName)
                End If

                Dim bff((131072 - 1)) As Byte
                Dim bffCnt As Integer = 0

                ' File ShareStream anlegen
                fShrd = tfi.Open(FileMode.Create, FileAccess.ReadWrite)


                ' Stream kopieren
                Do
                    If RqstStrm Then
                        bffCnt = _RqstData.Read(bff, 0, bff.Length)
                    Else
                        bffCnt = _RespData.Read(bff, 0, bff.Length)
                    End If
                    fShrd.Write(bff, 0, bffCnt)
                Loop While (bffCnt >= bff.Length)
                fShrd.Flush()

                ' close the old stream and set the new one
                If RqstStrm Then
                    CloseStream(True, False)
                    _RqstData = fShrd
                Else
                    CloseStream(False, True)
                    _RespData = fShrd
                End If
            Catch ex As Exception
                _LastExcpt = Nothing
                Return False
            Finally
                fShrd = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Verwandelt den übergebenen Datenstrom in ein Dateistream-Objekt, sofern noch nicht
        ''' vollzogen
        ''' </summary>
        ''' <returns>Ergebnis der Verwandlungsaktion</returns>
        Private Function ChangeStream(ByRef DataStream As Stream) As Boolean
            Dim fShrd As FileStream = Nothing
            Try
                ' init
                ChangeStream = True
                _LastExcpt = Nothing

                ' Prüfen, ob bereits geshared
                If (TypeOf DataStream Is FileStream) Then Return True

                ' Handelt es sich um den RequestStream
                Dim RqstStrm As Boolean = DataStream.Equals(_RqstData)

                ' temporäres Verzeichnis überprüfen und in jedem Fall gewährleisten
                _TmpDir.Refresh()
                If Not _TmpDir.Exists Then _TmpDir.Create()

                ' FileName für den ShareStream aufbauen
                Dim tStrmFN As String
                ' The temporary file is named after the process ident plus the role extension, for
                ' example <ident>.KsDx3Rqst. Two handlers with the same ident in the same
                ' directory therefore use the same file name.
                tStrmFN = _TmpDir.FullName.TrimEnd(_DirSep) & _DirSep & _ProcessID.ToString
                If RqstStrm Then
                    tStrmFN &= cExtFileRqst
                Else
                    tStrmFN &= cExtFileResp
                End If

                Dim tfi As New FileInfo(tStrmFN)
                tfi.Refresh()

                ' An existing file of that name is never overwritten; the switch fails instead,
                ' and the caller's write returns False.
                If tfi.Exists Then
                    Throw New IOException("Die anzulegende temporäre Datei existiert bereits" & vbNewLine _
                           & "    Datei ..............: " & tfi.FullName)
                End If

                Dim bff((131072 - 1)) As Byte
                Dim bffCnt As Integer = 0

                ' File ShareStream anlegen
                fShrd = tfi.Open(FileMode.Create, FileAccess.ReadWrite)

                ' Stream kopieren
                DataStream.Position = 0
                Do
                    bffCnt = DataStream.Read(bff, 0, bff.Length)
                    fShrd.Write(bff, 0, bffCnt)
                Loop While (bffCnt >= bff.Length)
                fShrd.Flush()

                ' close the old stream and set the new one
                If RqstStrm Then
                    CloseStream(True, False)
                Else
                    CloseStream(False, True)
                End If
                ' Because DataStream is ByRef, this assignment replaces the field that the caller
                ' passed in.
                DataStream = Nothing
                DataStream = fShrd

            Catch ex As Exception
                _LastExcpt = ex
                If fShrd IsNot Nothing Then
                    Dim tfn As String = fShrd.Name
                    With New FileHelp()
                        .CloseFile(fShrd)
                    End With
                    Try
                        File.Delete(tfn)
                    Catch
                    End Try
                End If
                Return False
            Finally
                fShrd = Nothing
            End Try
        End Function

#End Region ' Private Subroutines


#Region " IDisposable Support "

        Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.
        Private _Disposing As Boolean = False

        ''' <summary>
        ''' Gibt an, ob diese Instanz bereits abgebaut ist
        ''' </summary>
        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return Me.disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Gibt an, ob diese Instanz gerade abgebaut wird
        ''' </summary>
        Public ReadOnly Property Disposing() As Boolean
            Get
                Return Me._Disposing
            End Get
        End Property

        ''' <summary>
        ''' Gibt an, ob diese Instanz gerade abgebaut wird oder bereits abgebaut ist
        ''' </summary>
        Public ReadOnly Property DoDisposing() As Boolean
            Get
                Return Me._Disposing Or Me.disposedValue
            End Get
        End Property

        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Protected Overridable Sub Dispose(ByVal isDisposing As Boolean)
            ' _Disposing stays True from here on, so DoDisposing reports True during and after
            ' disposal. Repeated calls skip the cleanup because of disposedValue.
            _Disposing = True
            If Not Me.disposedValue Then
                ' The reader is disposed before the streams, so the shared data stream is closed
                ' here at the latest. CloseStream ignores the error if it is already closed.
                If _StrmRdr IsNot Nothing Then
                    Try
                        _StrmRdr.Dispose()
                    Catch ex As Exception
                    End Try
                End If
                CloseStream(True, True)
                ' Temporary files are removed only after the streams are closed, because open
                ' files could not be deleted.
                DeleteFiles()
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
        Public Sub Dispose() Implements IDisposable.Dispose

            ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
            Dispose(True)
            GC.SuppressFinalize(Me)

        End Sub
#End Region

#End Region ' IDisposable Support

    End Class

End Namespace
