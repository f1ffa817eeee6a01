' Holds one vehicle activity within a shift (vehicle, licence, dispatch and Tim box identifiers,
' driver, start and end time, kilometres and turnover) and a list type that carries these records
' together with a set of sort comparers. A single item orders itself in CompareTo according to its
' own CompareMode, and the list's comparers write that mode onto both items they compare. Both
' types copy themselves with BinaryFormatter, either as a new object or as a Base64 string. The
' shared Deserial overloads convert string to bytes to stream and read back through
' VehicleActivityTypeBinder, which admits only the types these records need. Every failure along
' the clone and deserialise paths returns Nothing or String.Empty instead of throwing.
Option Strict On
Option Explicit On

#Region " Imports "

Imports System
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Reflection
Imports Weltenor.Common.DataAcc.TlvHandling

#End Region

Namespace ShiftTripMovement

#Region " QuavitoVehicleActivityData "
    ''' <summary>Datenklasse für eine Fahrzeugaktivität in einer Schicht aus den Tim-Daten</summary>
    <QuavitoCodeInfoAttribute("Max Mustermann", "2011-08-25", "0.1.0", LastChangeDesc:="")>
    <Serializable(), _
    QuavitoHandleTlvAttribute(203520, ObleZa.Common.DAP.TlvBinary.KsTlvBinDataTypes.BinaryData)> _
    Public Class QuavitoVehicleActivityData
        Implements IComparable(Of QuavitoVehicleActivityData)

        ''' <summary>
        ''' Per-instance lock object for MyClone and MyCloneStrB64. Property setters never take it,
        ''' so it only keeps two clone calls on the same instance from running at once. It is
        ''' serialised along with the other fields.
        ''' </summary>
        Private _thrdObj As New Object()
        ''' <summary>
        ''' Chooses the key used in CompareTo: 0 compares LicenceID numerically, 1 compares Licence
        ''' as text, 2 compares GetLastDate, 3 compares DispatchID after PruefFunkNr, and any other
        ''' value falls back to LicenceID. The list's comparers overwrite it on the items they
        ''' compare.
        ''' </summary>
        Private _CompareMode As Integer = 0
        ''' <summary>
        ''' Read only by GetLastDate, where the value 120 makes the end time count even when no end
        ''' raw-data key is set.
        ''' </summary>
        Private _DataTypeID As Integer = 0

        ''' <summary>
        ''' Sets the foreign keys and IDs to -1 so that "not assigned" can be tested with a "&lt; 0"
        ''' check. Strings start empty rather than Nothing. LicenceID stays 0, Start and End stay at
        ''' the default Date, and the decimals stay 0.
        ''' </summary>
        Public Sub New()
            _DbID = -1
            _fkRDStartRaw = -1
            _fkRDEndRaw = -1
            _fkTaxi = -1
            _KonzNrS = String.Empty
            _Kennz = String.Empty
            _FunkNr = String.Empty
            _TimTpID = String.Empty
            _TimTpIDNR = 0
            _FhrNr = -1
            _FhrNme = String.Empty
        End Sub

        ''' <summary>Wird für die spezielle Sortierung der Liste verwendet</summary>
        Public Property CompareMode() As Integer
            Get
                Return _CompareMode
            End Get
            Set(ByVal value As Integer)
                _CompareMode = value
            End Set
        End Property

        ''' <summary>Liefert die Datentypnummer</summary>
        Public Property DataTypeID() As Integer
            Get
                Return _DataTypeID
            End Get
            Set(ByVal value As Integer)
                _DataTypeID = value
            End Set
        End Property

#Region " Daten "

#Region " Allgemein "
        ''' <summary>
        ''' Starts at -1 from the constructor, so FindByID(-1) matches the first record that never
        ''' received a database ID.
        ''' </summary>
        Private _DbID As Integer
        Public Property IDInt32() As Integer
            Get
                Return _DbID
            End Get
            Set(ByVal value As Integer)
                _DbID = value
            End Set
        End Property

        Private _fkRDStartRaw As Integer
        ''' <summary>
        ''' Any negative value is stored as -1. For example, setting -7 reads back as -1, which
        ''' keeps "no start record" to a single value.
        ''' </summary>
        Public Property fkRawDataStart() As Integer
            Get
                Return _fkRDStartRaw
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then
                    _fkRDStartRaw = -1
                Else
                    _fkRDStartRaw = value
                End If
            End Set
        End Property

        Private _fkRDEndRaw As Integer
        ''' <summary>
        ''' Same clamping to -1 as fkRawDataStart. GetLastDate treats a negative value here as "no
        ''' end yet" unless DataTypeID is 120.
        ''' </summary>
        Public Property fkRawDataEnd() As Integer
            Get
                Return _fkRDEndRaw
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then
                    _fkRDEndRaw = -1
                Else
                    _fkRDEndRaw = value
                End If
            End Set
        End Property

        Private _fkTaxi As Integer
        Public Property fkTaxiID() As Integer
            Get
                Return _fkTaxi
            End Get
            Set(ByVal value As Integer)
                _fkTaxi = value
            End Set
        End Property

#Region " Konzessionsnrummer "
        ''' <summary>
        ''' Not set by the constructor, so it is 0 until assigned. Licence falls back to this number
        ''' whenever the string form is empty.
        ''' </summary>
        Private _KonzNr As Integer
        Public Property LicenceID() As Integer
            Get
                Return _KonzNr
            End Get
            Set(ByVal value As Integer)
                _KonzNr = value
            End Set
        End Property

        Private _KonzNrS As String
        ''' <summary>Schnittstelle für eine eventl. 12-stellige Konzessionsnummer </summary>
        Public Property Licence() As String
            Get
                ' An empty string means no text licence was set. For example, with LicenceID 1234
                ' and no text, Licence returns "1234", and with nothing set at all it returns "0".
                If String.IsNullOrEmpty(_KonzNrS) Then
                    Return _KonzNr.ToString()
                End If
                Return _KonzNrS
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim, so assigning
                ' Nothing or spaces clears the text and re-enables the numeric fallback.
                _KonzNrS = (String.Empty + value).Trim()
            End Set
        End Property
#End Region

        Private _Kennz As String
        ''' <summary>Schnittstelle für eine 12-stellige Funknummer </summary>
        Public Property DispatchID() As String
            Get
                ' Backed by _FunkNr. CompareMode 3 and the dispatch comparers read it through
                ' PruefFunkNr, so numeric values sort by their number.
                Return _FunkNr
            End Get
            Set(ByVal value As String)
                ' Nothing becomes "" and surrounding spaces are removed, so the getter never
                ' returns Nothing.
                _FunkNr = (String.Empty + value).Trim
            End Set
        End Property

        Private _FunkNr As String
        ''' <summary>Schnittstelle für die Kennzeichen-Nr des Taxi</summary>
        Public Property TraficLicence() As String
            Get
                ' Backed by _Kennz and compared as plain text by the SortKennzStr comparers. The
                ' setter trims it and turns Nothing into "".
                Return _Kennz
            End Get
            Set(ByVal value As String)
                _Kennz = (String.Empty + value).Trim
            End Set
        End Property

        Private _TimTpID As String
        ''' <summary>Schnittstelle für die Tim-Box-ID</summary>
        Public Property TimTpID() As String
            Get
                Return _TimTpID
            End Get
            Set(ByVal value As String)
                _TimTpID = (String.Empty + value).Trim
            End Set
        End Property

        Private _TimTpIDNR As Integer
        ''' <summary>Schnittstelle für die TimTP-Geräte-Nummer</summary>
        Public Property TimTpIdNr() As Integer
            Get
                Return _TimTpIDNR
            End Get
            Set(ByVal value As Integer)
                _TimTpIDNR = value
            End Set
        End Property

        Private _FhrNr As Integer
        ''' <summary>Schnittstelle für die Fahrer-ID</summary>
        Public Property DriverID() As Integer
            Get
                Return _FhrNr
            End Get
            Set(ByVal value As Integer)
                _FhrNr = value
            End Set
        End Property

        Private _FhrNme As String
        ''' <summary>Schnittstelle für den Fahrernamen</summary>
        Public Property DriverName() As String
            Get
                Return _FhrNme
            End Get
            Set(ByVal value As String)
                ' Trimmed, with Nothing turned into "". The SortDriverNme comparers compare it as
                ' plain text.
                _FhrNme = (String.Empty + value).Trim
            End Set
        End Property
#End Region

#Region " Zeitdetails "
        ''' <summary>
        ''' Left at the default Date when unset. GetLastDate returns it whenever there is no usable
        ''' end time.
        ''' </summary>
        Private _Start As Date
        ''' <summary>Schnittstelle für Startzeitpunkt</summary>
        Public Property Start() As Date
            Get
                Return _Start
            End Get
            Set(ByVal value As Date)
                _Start = value
            End Set
        End Property

        ''' <summary>
        ''' Only taken into account by GetLastDate when fkRawDataEnd is set or DataTypeID is 120,
        ''' and only if it is not earlier than Start.
        ''' </summary>
        Private _End As Date
        ''' <summary>Schnittstelle für Endzeit </summary>
        Public Property [End]() As Date
            Get
                Return _End
            End Get
            Set(ByVal value As Date)
                _End = value
            End Set
        End Property
#End Region

#Region " Statistik "
        ''' <summary>
        ''' The kilometre and turnover values are stored as given, without range checks. Negative
        ''' values are possible.
        ''' </summary>
        Private _KmOcc As Decimal
        ''' <summary>Schnittstelle für Kilometer belegt </summary>
        Public Property KmOccupied() As Decimal
            Get
                Return _KmOcc
            End Get
            Set(ByVal value As Decimal)
                _KmOcc = value
            End Set
        End Property

        Private _KmTot As Decimal
        ''' <summary>Schnittstelle für Kilometer gesamt </summary>
        Public Property KmTotal() As Decimal
            Get
                Return _KmTot
            End Get
            Set(ByVal value As Decimal)
                _KmTot = value
            End Set
        End Property

        Private _Umsatz As Decimal
        ''' <summary>Schnittstelle für Umsatz</summary>
        Public Property TurnOver() As Decimal
            Get
                Return _Umsatz
            End Get
            Set(ByVal value As Decimal)
                _Umsatz = value
            End Set
        End Property
#End Region
#End Region

#Region " Clone "

        ''' <summary>
        ''' Returns the latest known time of the activity, which is the date key for CompareMode 2
        ''' and both SortDate comparers.
        ''' </summary>
        Public Function GetLastDate() As Date
            ' Without an end raw-data key, End is ignored and Start is returned, unless DataTypeID
            ' is 120, in which case End is considered anyway.
            If _fkRDEndRaw < 0 And _DataTypeID <> 120 Then
                Return _Start
            Else
                ' Returns the later of the two times. For example, Start 08:00 and End 07:30
                ' returns 08:00, while Start 08:00 and End 16:00 returns 16:00.
                If _End >= _Start Then
                    Return _End
                Else
                    Return _Start
                End If
            End If
        End Function

        ''' <summary>
        ''' Produces a deep copy by serialising the whole object graph into memory and reading it
        ''' back. Returns Nothing if either step throws.
        ''' </summary>
        Public Function MyClone() As QuavitoVehicleActivityData
            SyncLock _thrdObj
                Try
                    Dim bf As BinaryFormatter = New BinaryFormatter()
                    Dim ms As MemoryStream = New MemoryStream()
                    ' All fields are written, including _CompareMode, _DataTypeID and the lock
                    ' object, so the copy keeps the current sort mode.
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    ' Reads back bytes that were just written, without the type binder used by
                    ' Deserial.
                    Return DirectCast(bf.Deserialize(ms), QuavitoVehicleActivityData)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Serialises the record and returns the bytes as Base64, suitable for Deserial(String).
        ''' Returns String.Empty on any failure.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bf As BinaryFormatter = New BinaryFormatter()
                    Dim ms As MemoryStream = New MemoryStream()
                    bf.Serialize(ms, Me)
                    ' ToArray copies the whole buffer whatever the position is, so this reset does
                    ' not change the result.
                    ms.Position = 0
                    Return Convert.ToBase64String(ms.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' The counterpart of MyCloneStrB64. Nothing or invalid Base64 makes FromBase64String
        ''' throw, which is caught and returned as Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoVehicleActivityData
            Try
                Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' A Nothing array makes the MemoryStream constructor throw, which is caught here and
        ''' returned as Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data As Byte()) As QuavitoVehicleActivityData
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Every Deserial overload ends here, so the binder restriction applies to all of them.
        ''' Callers only see Nothing, which cannot tell a bad stream from a disallowed type or a
        ''' wrong root type.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As QuavitoVehicleActivityData
            Try
                Dim bf As BinaryFormatter = New BinaryFormatter()
                ' Any type outside the binder's short list aborts deserialisation with a
                ' SerializationException, which the Catch turns into Nothing.
                bf.Binder = New VehicleActivityTypeBinder()
                ' Reads from the start of the stream whatever position the caller left it at.
                MS.Position = 0
                Return DirectCast(bf.Deserialize(MS), QuavitoVehicleActivityData)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Uses only this instance's CompareMode and ignores the other item's mode. Items in one
        ''' list therefore need the same mode for a consistent order.
        ''' </summary>
        Public Function CompareTo(ByVal other As QuavitoVehicleActivityData) As Integer Implements System.IComparable(Of QuavitoVehicleActivityData).CompareTo
            ' A non-null item always sorts after Nothing.
            If other Is Nothing Then
                Return 1
            End If

            Select Case Me._CompareMode
                Case 0
                    'Nach Konzessionsnummer
                    Dim i As Integer
                    ' Returns -1 when this licence number is smaller, so ascending order results.
                    ' For example, 5 compared with 12 gives -1.
                    i = other.LicenceID
                    If i > Me.LicenceID Then
                        Return -1
                    ElseIf i = Me.LicenceID Then
                        Return 0
                    ElseIf i < Me.LicenceID Then
                        Return 1
                    Else
                        Return 0
                    End If
                ' Case 1 uses String.Compare, which is culture-aware. The texts are compared as
                ' strings, so "1234" sorts before "999".
                Case 1
                    'Nach Konzessionsnummer String
                    Return String.Compare(Me.Licence, other.Licence)
                ' Case 2 orders by GetLastDate, so records without an end time are placed by their
                ' Start.
                Case 2
                    'Nach Datum
                    Dim d As Date
                    d = other.GetLastDate()

                    If d > Me.GetLastDate() Then
                        Return -1
                    ElseIf d = Me.GetLastDate() Then
                        Return 0
                    ElseIf d < Me.GetLastDate() Then
                        Return 1
                    End If
                ' Case 3 normalises both dispatch numbers so that numeric values compare by
                ' magnitude. For example, "42" becomes "00000042" and sorts before "100", which
                ' becomes "00000100".
                Case 3
                    'Nach Funknummer String
                    Return String.Compare(PruefFunkNr(Me.DispatchID), PruefFunkNr(other.DispatchID))

                ' Any unknown mode behaves like mode 0.
                Case Else
                    'Nach Konzessionsnummer
                    Dim i As Integer
                    i = other.LicenceID
                    If i > Me.LicenceID Then
                        Return -1
                    ElseIf i = Me.LicenceID Then
                        Return 0
                    ElseIf i < Me.LicenceID Then
                        Return 1
                    Else
                        Return 0
                    End If
            End Select
        End Function

        ''' <summary>
        ''' Trims the text and, if it parses as an Int32, formats it with at least eight digits.
        ''' Non-numeric text and numbers outside Int32 range come back only trimmed.
        ''' </summary>
        Private Function PruefFunkNr(ByVal Data As String) As String
            Try
                Data = (String.Empty + Data).Trim()
                Dim i As Integer = 0
                If Integer.TryParse(Data, i) Then
                    ' For example, " 731 " gives "00000731". A negative value such as "-5" gives
                    ' "-00000005".
                    Return i.ToString("00000000")
                End If
                Return Data
            Catch ex As Exception
                ' Same normalisation as the Try path, but without the numeric padding.
                Return (String.Empty + Data).Trim()
            End Try
        End Function

    End Class
#End Region

#Region " QuavitoVehicleActivityList "

    ''' <summary>
    ''' A List of activity records that adds a bounds-tolerant indexer, lookup by ID, binary cloning
    ''' and nested comparers for List.Sort(IComparer).
    ''' </summary>
    <Serializable()> _
    Public Class QuavitoVehicleActivityDataList
        Inherits List(Of QuavitoVehicleActivityData)

        Private Const cTAGID As Int32 = 203776
        ''' <summary>
        ''' Lock object for the list's own MyClone and MyCloneStrB64. It does not guard Add, Remove
        ''' or enumeration.
        ''' </summary>
        Private _thrdObj As New Object()
        Private _SortMode As Boolean

#Region " Class Sort Konzession Asc "
        ''' <summary>
        ''' Ascending by GetLastDate. Nothing sorts before any record, and two Nothing entries are
        ''' equal.
        ''' </summary>
        Public Class SortDateAsc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)

            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare
                Dim ret As Integer = 0
                Dim tmpd As Date
                ' The Nothing checks come first, so mode changes and property reads only happen on
                ' real items.
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    ' Sets CompareMode 2 on each compared item as a side effect. A later Sort()
                    ' without a comparer then orders those items by date as well.
                    x.CompareMode = 2

                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 2

                        tmpd = y.GetLastDate()
                        If tmpd > x.GetLastDate Then
                            ret = -1
                        ElseIf tmpd = x.GetLastDate Then
                            ret = 0
                        ElseIf tmpd < x.GetLastDate Then
                            ret = 1
                        End If
                    End If
                End If
                Return ret
            End Function
        End Class
 
        ''' <summary>
        ''' Same comparison as SortDateAsc with the sign flipped, so the latest date comes first and
        ''' Nothing entries end up last.
        ''' </summary>
        Public Class SortDateDesc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)

            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                Dim tmpd As Date
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 2

                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 2

                        tmpd = y.GetLastDate()
                        If tmpd > x.GetLastDate Then
                            ret = -1
                        ElseIf tmpd = x.GetLastDate Then
                            ret = 0
                        ElseIf tmpd < x.GetLastDate Then
                            ret = 1
                        End If
                    End If
                End If
                ' Negating also reverses the Nothing handling: Nothing now compares greater than
                ' any record.
                Return (ret * -1)
            End Function

        End Class

        ''' <summary>
        ''' Ascending by the numeric LicenceID. It also sets CompareMode 0 on both items.
        ''' </summary>
        Public Class SortKonzAsc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 0
                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 0

                        If y.LicenceID > x.LicenceID Then
                            ret = -1
                        ElseIf y.LicenceID = x.LicenceID Then
                            ret = 0
                        ElseIf y.LicenceID < x.LicenceID Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret)
            End Function
        End Class

        ''' <summary>
        ''' Descending LicenceID, obtained by negating the ascending result. Nothing entries end up
        ''' last.
        ''' </summary>
        Public Class SortKonzDesc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 0
                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 0

                        If y.LicenceID > x.LicenceID Then
                            ret = -1
                        ElseIf y.LicenceID = x.LicenceID Then
                            ret = 0
                        ElseIf y.LicenceID < x.LicenceID Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret * -1)
            End Function
        End Class

        ''' <summary>
        ''' Compares the Licence text, so the numeric fallback applies. For example, LicenceID 1234
        ''' with no text compares as "1234", which sorts before "999".
        ''' </summary>
        Public Class SortKonzStrAsc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 2
                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 2

                        Dim Tmps As String = y.Licence
                        ' Uses the VB string operators, which follow the project's Option Compare
                        ' setting, not the culture rules of String.Compare used in CompareTo.
                        If Tmps > x.Licence Then
                            ret = -1
                        ElseIf Tmps = x.Licence Then
                            ret = 0
                        ElseIf Tmps < x.Licence Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret)
            End Function
        End Class

        ''' <summary>
        ''' Reverse of SortKonzStrAsc. Nothing entries move to the end.
        ''' </summary>
        Public Class SortKonzStrDesc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 2
                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 2

                        Dim Tmps As String = y.Licence
                        If Tmps > x.Licence Then
                            ret = -1
                        ElseIf Tmps = x.Licence Then
                            ret = 0
                        ElseIf Tmps < x.Licence Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret * -1)
            End Function
        End Class
     
        ''' <summary>
        ''' Ascending by dispatch number after PruefFunkNr, matching CompareMode 3, which it also
        ''' sets on both items.
        ''' </summary>
        Public Class SortFunkStrAsc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 3
                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 3

                        ' Normalises both sides on every comparison. For example, "7" and "0007"
                        ' both become "00000007" and compare equal.
                        Dim Tmps As String = PruefFunkNr(y.DispatchID)
                        If Tmps > PruefFunkNr(x.DispatchID) Then
                            ret = -1
                        ElseIf Tmps = PruefFunkNr(x.DispatchID) Then
                            ret = 0
                        ElseIf Tmps < PruefFunkNr(x.DispatchID) Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret)
            End Function
        End Class

        ''' <summary>
        ''' Reverse of SortFunkStrAsc.
        ''' </summary>
        Public Class SortFunkStrDesc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 3
                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 3

                        Dim Tmps As String = PruefFunkNr(y.DispatchID)
                        If Tmps > PruefFunkNr(x.DispatchID) Then
                            ret = -1
                        ElseIf Tmps = PruefFunkNr(x.DispatchID) Then
                            ret = 0
                        ElseIf Tmps < PruefFunkNr(x.DispatchID) Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret * -1)
            End Function
        End Class

        ''' <summary>
        ''' Ascending by the trimmed TraficLicence text, compared with the VB string operators.
        ''' </summary>
        Public Class SortKennzStrAsc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 2
                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 2

                        Dim Tmps As String = y.TraficLicence
                        If Tmps > x.TraficLicence Then
                            ret = -1
                        ElseIf Tmps = x.TraficLicence Then
                            ret = 0
                        ElseIf Tmps < x.TraficLicence Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret)
            End Function
        End Class

        ''' <summary>
        ''' Reverse of SortKennzStrAsc, with Nothing entries last.
        ''' </summary>
        Public Class SortKennzStrDesc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)

            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    x.CompareMode = 2
                    If y Is Nothing Then
                        ret = 1
                    Else
                        y.CompareMode = 2

                        Dim Tmps As String = y.TraficLicence
                        If Tmps > x.TraficLicence Then
                            ret = -1
                        ElseIf Tmps = x.TraficLicence Then
                            ret = 0
                        ElseIf Tmps < x.TraficLicence Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret * -1)
            End Function
        End Class

#Region " Class Sort DriverName "
        ''' <summary>
        ''' Ascending by DriverName text. Unlike the other comparers it leaves CompareMode
        ''' unchanged.
        ''' </summary>
        Public Class SortDriverNmeAsc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    If y Is Nothing Then
                        ret = 1
                    Else
                        Dim Tmps As String = y.DriverName
                        If Tmps > x.DriverName Then
                            ret = -1
                        ElseIf Tmps = x.DriverName Then
                            ret = 0
                        ElseIf Tmps < x.DriverName Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret)
            End Function
        End Class

        ''' <summary>
        ''' Reverse of SortDriverNmeAsc. It does not touch CompareMode either.
        ''' </summary>
        Public Class SortDriverNmeDesc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    If y Is Nothing Then
                        ret = 1
                    Else
                        Dim Tmps As String = y.DriverName
                        If Tmps > x.DriverName Then
                            ret = -1
                        ElseIf Tmps = x.DriverName Then
                            ret = 0
                        ElseIf Tmps < x.DriverName Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret * -1)
            End Function
        End Class
#End Region

#Region " Class Sort DriverID "
        ''' <summary>
        ''' Ascending by DriverID. Records never given a driver keep the constructor's -1 and sort
        ''' before real IDs.
        ''' </summary>
        Public Class SortDriverIDAsc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    If y Is Nothing Then
                        ret = 1
                    Else
                        Dim Tmpi As Integer = y.DriverID
                        If Tmpi > x.DriverID Then
                            ret = -1
                        ElseIf Tmpi = x.DriverID Then
                            ret = 0
                        ElseIf Tmpi < x.DriverID Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret)
            End Function
        End Class

        ''' <summary>
        ''' Reverse of SortDriverIDAsc, so records with -1 drivers move to the end.
        ''' </summary>
        Public Class SortDriverIDDesc
            Implements Generic.IComparer(Of QuavitoVehicleActivityData)
            Public Function Compare(ByVal x As QuavitoVehicleActivityData, ByVal y As QuavitoVehicleActivityData) As Integer _
            Implements Generic.IComparer(Of QuavitoVehicleActivityData).Compare

                Dim ret As Integer = 0
                If x Is Nothing Then
                    If y Is Nothing Then
                        ret = 0
                    Else
                        ret = -1
                    End If
                Else
                    If y Is Nothing Then
                        ret = 1
                    Else
                        Dim Tmpi As Integer = y.DriverID
                        If Tmpi > x.DriverID Then
                            ret = -1
                        ElseIf Tmpi = x.DriverID Then
                            ret = 0
                        ElseIf Tmpi < x.DriverID Then
                            ret = 1
                        End If
                    End If
                End If
                Return (ret * -1)
            End Function
        End Class
#End Region

#End Region

#Region " Properties "


        ''' <summary>
        ''' Shadows the base indexer: an index outside 0 to Count-1 returns Nothing instead of
        ''' throwing. The property is read-only through this type, so writing by index needs the
        ''' base List(Of QuavitoVehicleActivityData).
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As QuavitoVehicleActivityData
            Get
                ' An index outside the list's range makes the base indexer throw
                ' ArgumentOutOfRangeException, which is caught here.
                Try
                    Return MyBase.Item(Index)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>Gibt eine Fahrzeugaktivität mit einer bestimmten ID zurück<para></para>
        ''' Nothing wenn kein Eintrag mit der ID zu finden ist</summary>
        ''' <param name="ID"></param>
        Public Function FindByID(ByVal ID As Integer) As QuavitoVehicleActivityData
            ' Linear search that returns the first match, so with duplicate IDs the earliest entry
            ' wins. If the list is changed during the loop, the enumerator throws and the Catch
            ' returns Nothing.
            Try
                Dim lRet As QuavitoVehicleActivityData = Nothing
                For Each tmp As QuavitoVehicleActivityData In Me
                    ' Nothing entries in the list are skipped instead of causing a
                    ' NullReferenceException.
                    If tmp IsNot Nothing AndAlso tmp.IDInt32 = ID Then
                        lRet = tmp
                        Exit For
                    End If
                Next tmp
                Return lRet
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

#Region " Clone "

        ''' <summary>
        ''' Deep copy of the list and all its items through BinaryFormatter. Each copied item keeps
        ''' its CompareMode. Returns Nothing on any failure.
        ''' </summary>
        Public Function MyClone() As QuavitoVehicleActivityDataList
            SyncLock _thrdObj
                Try
                    Dim bf As BinaryFormatter = New BinaryFormatter()
                    Dim ms As MemoryStream = New MemoryStream()
                    ' The serialised graph holds the base list's internal item array, which is why
                    ' the binder admits the array type.
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Return DirectCast(bf.Deserialize(ms), QuavitoVehicleActivityDataList)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Base64 form of the whole list for Deserial(String). Returns String.Empty if
        ''' serialisation fails.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bf As BinaryFormatter = New BinaryFormatter()
                    Dim ms As MemoryStream = New MemoryStream()
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Return Convert.ToBase64String(ms.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Counterpart of the list's MyCloneStrB64. Nothing or malformed Base64 returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoVehicleActivityDataList
            Try
                Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal Data As Byte()) As QuavitoVehicleActivityDataList
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Same path as the single-record version, but the result must be a list. A stream that
        ''' holds a single record fails the cast and returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As QuavitoVehicleActivityDataList
            Try
                Dim bf As BinaryFormatter = New BinaryFormatter()
                ' Uses the same binder as the single record, so both root types pass it.
                bf.Binder = New VehicleActivityTypeBinder()
                MS.Position = 0
                Return DirectCast(bf.Deserialize(MS), QuavitoVehicleActivityDataList)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

#Region " Functions "

        ''' <summary>
        ''' Shared copy of the record's normalisation so the nested comparers can call it without an
        ''' instance. For example, "12" gives "00000012".
        ''' </summary>
        Private Shared Function PruefFunkNr(ByVal Data As String) As String
            Try
                Data = (String.Empty + Data).Trim()
                Dim i As Integer = 0
                If Integer.TryParse(Data, i) Then
                    Return i.ToString("00000000")
                End If
                Return Data
            Catch ex As Exception
                Return (String.Empty + Data).Trim()
            End Try
        End Function

#End Region

    End Class

#End Region

#Region " VehicleActivityTypeBinder "

    ''' <summary>Lässt beim Deserialisieren nur die Typen der Fahrzeugaktivitäten zu</summary>
    Friend NotInheritable Class VehicleActivityTypeBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' Called by BinaryFormatter for each type name in the stream. It resolves the name and
        ''' then accepts only the data record, the list, an array of records and Object.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            ' Passing False returns Nothing instead of throwing when the assembly-qualified name
            ' does not resolve.
            Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
            If t Is Nothing Then
                ' Falls back to looking up the bare type name in this assembly, which resolves
                ' names whose assembly name differs from the loaded one.
                t = GetType(QuavitoVehicleActivityData).Assembly.GetType(typeName, False)
            End If
            ' The array type is the list's internal storage and Object is the type of the lock
            ' fields. A type that resolved to Nothing fails every test and is rejected.
            If t Is GetType(QuavitoVehicleActivityData) OrElse t Is GetType(QuavitoVehicleActivityDataList) _
                OrElse t Is GetType(QuavitoVehicleActivityData()) OrElse t Is GetType(Object) Then
                Return t
            End If
            ' The exception aborts deserialisation, and each Deserial overload turns it into a
            ' Nothing result.
            Throw New SerializationException("Type not allowed: " & typeName)
        End Function

    End Class

#End Region

End Namespace
