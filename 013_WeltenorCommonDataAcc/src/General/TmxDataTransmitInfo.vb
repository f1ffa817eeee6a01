Namespace General

  ''' <summary>
  ''' Informationen zur Serverantwort auf eine Anfrage gebündelt
  ''' </summary>
  <Serializable()> _
<TmxCodeInfo("Max Beispiel", "2009-11-26", "0.8.1", LastChangeDesc:="Klasse threadsicher gemacht")> _
Public Class TmxDataTransmitInfo
        ''' <summary>
        ''' Defaults to the creation time. A value set later must lie in the range the Date setter
        ''' allows.
        ''' </summary>
        Private _DteDate As Date = Now
        Private _IntState As Integer
        Private _StrStateMsg As String = String.Empty
        Private _Exc As Exception
        Private _TspDuration As TimeSpan
        Private _LngBytes As Long
        Private _StrID As String = String.Empty
        ''' <summary>
        ''' Each instance has its own lock object, so property access on one instance never blocks
        ''' another.
        ''' </summary>
        Private _lckObj As New Object()

        ''' <summary>
        ''' INstanzieren
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Erzeugen mit Rückgabewert und ausführlicher Meldung
        ''' </summary>
        ''' <param name="State">Status</param>
        ''' <param name="StateMsg">ausführliche Meldung</param>
        Public Sub New(ByVal State As Integer, _
                       ByVal StateMsg As String)
            ' The constructors go through the setters, so trimming, clamping and the date range
            ' check apply here too.
            Me.State = State
            Me.StateMessage = StateMsg
        End Sub

        ''' <summary>
        ''' Erzeugen mit Originalzeit, Rückgabewert und ausführlicher Meldung
        ''' </summary>
        ''' <param name="Date">Originalzeit</param>
        ''' <param name="State">Status</param>
        ''' <param name="StateMsg">ausführliche Meldung</param>
        Public Sub New(ByVal [Date] As Date, _
                       ByVal State As Integer, _
                       ByVal StateMsg As String)
            ' The date is set first. If it is out of range, the constructor throws before the
            ' other values are stored.
            Me.Date = [Date]
            Me.State = State
            Me.StateMessage = StateMsg
        End Sub

        ''' <summary>
        ''' Erzeugen mit Rückgabewert, ausführlicher Meldung und transferierter Byte-Anzahl
        ''' </summary>
        ''' <param name="State">Status</param>
        ''' <param name="StateMsg">ausführliche Meldung</param>
        ''' <param name="Bytes">transferierte Byte-Anzahl</param>
        Public Sub New(ByVal State As Integer, _
                       ByVal StateMsg As String, _
                       ByVal Bytes As Long)
            Me.State = State
            Me.StateMessage = StateMsg
            Me.Bytes = Bytes
        End Sub

        ''' <summary>
        ''' Erzeugen mit Originalzeit, Rückgabewert, ausführlicher Meldung und transferierter Byte-Anzahl
        ''' </summary>
        ''' <param name="Date">Originalzeit</param>
        ''' <param name="State">Status</param>
        ''' <param name="StateMsg">ausführliche Meldung</param>
        ''' <param name="Bytes">transferierte Byte-Anzahl</param>
        Public Sub New(ByVal [Date] As Date, _
                       ByVal State As Integer, _
                       ByVal StateMsg As String, _
                       ByVal Bytes As Long)
            Me.Date = [Date]
            Me.State = State
            Me.StateMessage = StateMsg
            Me.Bytes = Bytes
        End Sub

        ''' <summary>
        ''' Erzeugen mit Rückgabewert, ausführlicher Meldung, transferierter Byte-Anzahl und Transfer-Dauer
        ''' </summary>
        ''' <param name="State">Status</param>
        ''' <param name="StateMsg">ausführliche Meldung</param>
        ''' <param name="Bytes">transferierte Byd-Anzahl</param>
        ''' <param name="Durtation">Sende/Empfang-Dauer</param>
        Public Sub New(ByVal State As Integer, _
                       ByVal StateMsg As String, _
                       ByVal Bytes As Long, _
                       ByVal Durtation As TimeSpan)
            Me.State = State
            Me.StateMessage = StateMsg
            Me.Bytes = Bytes
            Me.TransmitDuration = Durtation
        End Sub

        ''' <summary>
        ''' Erzeugen mit Originalzeit, Rückgabewert, ausführlicher Meldung, transferierter Byte-Anzahl und Transfer-Dauer
        ''' </summary>
        ''' <param name="Date">Originalzeit</param>
        ''' <param name="State">Status</param>
        ''' <param name="StateMsg">ausführliche Meldung</param>
        ''' <param name="Bytes">transferierte Byd-Anzahl</param>
        ''' <param name="Durtation">Sende/Empfang-Dauer</param>
        Public Sub New(ByVal [Date] As Date, _
                       ByVal State As Integer, _
                       ByVal StateMsg As String, _
                       ByVal Bytes As Long, _
                       ByVal Durtation As TimeSpan)
            Me.Date = [Date]
            Me.State = State
            Me.StateMessage = StateMsg
            Me.Bytes = Bytes
            Me.TransmitDuration = Durtation
        End Sub

        ''' <summary>
        ''' Originalzeit
        ''' </summary>
        Public Property [Date]() As Date
            Get
                SyncLock _lckObj
                    Return _DteDate
                End SyncLock
            End Get
            Set(ByVal Value As Date)
                SyncLock _lckObj
                    ' The lower bound is inclusive and the upper bound exclusive. A date from 1
                    ' January 2000 up to and including the whole of 31 December 2100 is accepted, and
                    ' anything else throws ArgumentOutOfRangeException.
                    If Value < #1/1/2000# Or Value >= #1/1/2101# Then
                        Throw New ArgumentOutOfRangeException("TmxDataTransmitInfo.Value[s]", Value, "Es sind nur Werte zwischen dem 1.1.2000 und dem 31.12.2100 zulässig")
                    End If
                    _DteDate = Value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Status
        ''' </summary>
        Public Property State() As Integer
            Get
                SyncLock _lckObj
                    Return _IntState
                End SyncLock
            End Get
            Set(ByVal Value As Integer)
                SyncLock _lckObj
                    _IntState = Value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Ausführliche Statusmeldung
        ''' </summary>
        Public Property StateMessage() As String
            Get
                SyncLock _lckObj
                    Return _StrStateMsg
                End SyncLock
            End Get
            Set(ByVal Value As String)
                SyncLock _lckObj
                    ' Nothing becomes an empty string, and surrounding blanks are removed.
                    _StrStateMsg = (String.Empty & Value).Trim
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Fehler
        ''' </summary>
        Public Property Exception() As Exception
            Get
                SyncLock _lckObj
                    Return _Exc
                End SyncLock
            End Get
            Set(ByVal Value As Exception)
                SyncLock _lckObj
                    ' Nothing is allowed here and means no exception was recorded.
                    _Exc = Value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Sende/Empfangsdauer
        ''' </summary>
        Public Property TransmitDuration() As TimeSpan
            Get
                SyncLock _lckObj
                    Return _TspDuration
                End SyncLock
            End Get
            Set(ByVal Value As TimeSpan)
                SyncLock _lckObj
                    _TspDuration = Value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Übertragene Bytes
        ''' </summary>
        Public Property Bytes() As Long
            Get
                SyncLock _lckObj
                    Return _LngBytes
                End SyncLock
            End Get
            Set(ByVal Value As Long)
                SyncLock _lckObj
                    ' Negative byte counts are stored as 0, so Bytes is never negative. For
                    ' example, -1 gives 0.
                    If Value < 0 Then
                        _LngBytes = 0
                    Else
                        _LngBytes = Value
                    End If
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' Id der Transmission
        ''' </summary>
        Public Property TransmitID() As String
            Get
                SyncLock _lckObj
                    Return _StrID
                End SyncLock
            End Get
            Set(ByVal Value As String)
                SyncLock _lckObj
                    ' Trimmed like StateMessage, so IDs that differ only in surrounding blanks
                    ' compare equal.
                    _StrID = (String.Empty & Value).Trim
                End SyncLock
            End Set
        End Property

    End Class
End Namespace
