Imports System.Windows.Forms

''' <summary>
''' Vereinfacht die Verwendung von Invoke() zur Anzeige von Daten aus TCP-Sockets über 
''' einen eigene Steuerelemente.
''' </summary>
Public Class KsCtrlInvoker


    ''' <summary>
    ''' BAsis-Steuerelement einer Anzahl zur handhabung bereitgestellter Daten.
    ''' </summary>
    Private _mCtrl As Control

    ''' <summary>
    ''' Standard-Format für Fließkommazahlen mit Tausendern und zwei Stellen.
    ''' </summary>
    Private _FmtFloating As String = "#,##0.00"

    ''' <summary>
    ''' Standard-Format für Ganzzahlen mit Tausendern.
    ''' </summary>
    Private _FmtInteger As String = "#,##0"

    ''' <summary>
    ''' Standard-Format für Zeitstempel.
    ''' </summary>
    Private _FmtDate As String = "dd/MM/yyyy HH:mm:ss.fff"

    ''' <summary>
    ''' Zuletzt bereitgestellter Dezimalwert.
    ''' </summary>
    Private _DecVal As Decimal
    ''' <summary>
    ''' Zuletzt bereitgestellter 64-Bit-Ganzzahlwert.
    ''' </summary>
    Private _Int64Val As Long
    ''' <summary>
    ''' Zuletzt bereitgestellter 32-Bit-Ganzzahlwert.
    ''' </summary>
    Private _Int32Val As Integer
    ''' <summary>
    ''' Der anzuzeigende Text.
    ''' </summary>
    Private _StrngVal As String
    ''' <summary>
    ''' Zuletzt bereitgestellter Datumswert.
    ''' </summary>
    Private _DateVal As Date
    ''' <summary>
    ''' Zuletzt bereitgestellter Wahrheitswert.
    ''' </summary>
    Private _BoolVal As Boolean
    ''' <summary>
    ''' Minimum für einen Fortschrittmesser.
    ''' </summary>
    Private _PrgrMin As Integer = 0
    ''' <summary>
    ''' Maximum für einen Fortschrittmesser.
    ''' </summary>
    Private _PrgrMax As Integer = 100
    ''' <summary>
    ''' Gibt an, welcher Datentyp zuletzt
    ''' bereitgestellt wurde.
    ''' </summary>
    Private _Modus As Integer = 0
    ''' <summary>
    ''' Gibt das Synchronisationsobjekt wieder.
    ''' </summary>
    Private _SyncObj As Object = New Object()


    ''' <summary>
    ''' Erstellt eine neue Instanze der Klasse.
    ''' </summary>
    ''' <param name="CtrlToHndle">Das Visuelle Control, in denm die Werte
    ''' bereitgestelltt werden.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal CtrlToHndle As Control)

        ' Control.Invoke needs the control to have a created handle. SetData calls made before
        ' that, or after disposal, throw at the caller.
        _mCtrl = CtrlToHndle

    End Sub

    ''' <summary>
    ''' Erstellt eine neue Instanze der Klasse.
    ''' </summary>
    ''' <param name="CtrlToHndle">Das Visuelle Control, in denm die Werte
    ''' bereitgestelltt werden.</param>
    ''' <param name="FmtInt">Das Format für Ganzzahlwerte.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal CtrlToHndle As Control, ByVal FmtInt As String)

        _mCtrl = CtrlToHndle
        FormatInteger = FmtInt

    End Sub

    ''' <summary>
    ''' Erstellt eine neue Instanze der Klasse.
    ''' </summary>
    ''' <param name="CtrlToHndle">Das Visuelle Control, in denm die Werte
    ''' bereitgestelltt werden.</param>
    ''' <param name="FmtFloat">Das Format für Fließkommazahlen.</param>
    ''' <param name="FmtInt">Das Format für Ganzzahlwerte.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal CtrlToHndle As Control, ByVal FmtFloat As String, ByVal FmtInt As String)

        _mCtrl = CtrlToHndle
        FormatInteger = FmtInt
        FormatFlaot = FmtFloat

    End Sub

    ''' <summary>
    ''' Erstellt eine neue Instanze der Klasse.
    ''' </summary>
    ''' <param name="CtrlToHndle">Das Visuelle Control, in denm die Werte
    ''' bereitgestelltt werden.</param>
    ''' <param name="FmtFloat">Das Format für Fließkommazahlen.</param>
    ''' <param name="FmtInt">Das Format für Ganzzahlwerte.</param>
    ''' <param name="FmtDate">Das Format für Datumswerte.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal CtrlToHndle As Control, ByVal FmtFloat As String, ByVal FmtInt As String, ByVal FmtDate As String)

        _mCtrl = CtrlToHndle
        FormatDate = FmtDate
        FormatInteger = FmtInt
        FormatFlaot = FmtFloat

    End Sub


    ''' <summary>
    ''' Legt das Format für Fließkommazahlen fest, oder gibt dieses ab.
    ''' </summary>
    ''' <value>Das Format für Fließkommazahlen.</value>
    ''' <returns>Das Fließkommaformat</returns>
    ''' <remarks></remarks>
    Public Property FormatFlaot() As String
        Get

            Return _FmtFloating

        End Get
        Set(ByVal value As String)

            ' Concatenating with String.Empty turns Nothing into "", and Trim drops
            ' surrounding blanks. An empty format makes ToString use the general format.
            _FmtFloating = (String.Empty & value).Trim()

        End Set
    End Property

    ''' <summary>
    ''' Legt das Format für ganzzahlen fest, oder gibt dieses ab.
    ''' </summary>
    ''' <value>Das Format für Ganzzahlen.</value>
    ''' <returns>Das Ganzzahlformat</returns>
    ''' <remarks></remarks>
    Public Property FormatInteger() As String
        Get

            Return _FmtInteger

        End Get
        Set(ByVal value As String)

            _FmtInteger = (String.Empty & value).Trim()

        End Set
    End Property

    ''' <summary>
    ''' Legt das Format für datumsangaben fest, oder gibt dieses ab.
    ''' </summary>
    ''' <value>Das Format für Datumsangaben.</value>
    ''' <returns>Das Datumsformat</returns>
    ''' <remarks></remarks>
    Public Property FormatDate() As String
        Get

            Return _FmtDate

        End Get
        Set(ByVal value As String)

            _FmtDate = (String.Empty & value).Trim()

        End Set
    End Property

    ''' <summary>
    ''' Legt die anzuzeigenden Daten fest.
    ''' </summary>
    ''' <param name="Data">Die Daten</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Data As Date)

        SyncLock _SyncObj

            ' Date updates leave _Modus unchanged, since SetText reads only _StrngVal.
            _StrngVal = Data.ToString(_FmtDate)
            _DateVal = Data
            ' Invoke waits until the UI thread has run the delegate, and the lock is held
            ' meanwhile. Another thread therefore cannot overwrite the shared fields before
            ' they are shown. The UI thread must not take _SyncObj while such a call is
            ' pending, or both threads wait on each other.
            _mCtrl.Invoke(New MethodInvoker(AddressOf SetText))

        End SyncLock

    End Sub

    ''' <summary>
    ''' Legt die anzuzeigenden Daten fest.
    ''' </summary>
    ''' <param name="Data">Die Daten</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Data As Integer)

        SyncLock _SyncObj

            _StrngVal = Data.ToString(_FmtInteger)
            _Int32Val = Data
            ' _Modus tells SetProgress and SetTrackBar which field holds the value: 2 Integer,
            ' 3 Long, 4 Decimal, 5 String, 6 Boolean or a full range update.
            _Modus = 2

            If TypeOf _mCtrl Is ProgressBar Then

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetProgress))

            ElseIf TypeOf _mCtrl Is TrackBar Then

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetTrackBar))

            Else

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetText))

            End If

        End SyncLock

    End Sub

    ''' <summary>
    ''' Legt die anzuzeigenden Daten fest.
    ''' </summary>
    ''' <param name="Data">Die Daten</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Data As Long)

        SyncLock _SyncObj

            _StrngVal = Data.ToString(_FmtInteger)
            _Int64Val = Data
            _Modus = 3

            If TypeOf _mCtrl Is ProgressBar Then

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetProgress))

            ElseIf TypeOf _mCtrl Is TrackBar Then

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetTrackBar))

            Else

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetText))

            End If

        End SyncLock

    End Sub

    ''' <summary>
    ''' Legt die anzuzeigenden Daten fest.
    ''' </summary>
    ''' <param name="Data">Die Daten</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Data As Decimal)

        SyncLock _SyncObj

            _StrngVal = Data.ToString(_FmtFloating)
            _DecVal = Data
            _Modus = 4

            If TypeOf _mCtrl Is ProgressBar Then

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetProgress))

            ElseIf TypeOf _mCtrl Is TrackBar Then

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetTrackBar))

            Else

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetText))

            End If

        End SyncLock

    End Sub

    ''' <summary>
    ''' Legt die anzuzeigenden Daten fest.
    ''' </summary>
    ''' <param name="Data">Die Daten</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Data As String)

        SyncLock _SyncObj

            _StrngVal = String.Empty & Data
            _Modus = 5
            _mCtrl.Invoke(New MethodInvoker(AddressOf SetText))

        End SyncLock

    End Sub

    ''' <summary>
    ''' Legt die anzuzeigenden Daten fest.
    ''' </summary>
    ''' <param name="Data">Die Daten</param>
    ''' <remarks></remarks>
    Public Sub SetData(ByVal Data As Boolean)

        SyncLock _SyncObj

            ' Boolean.ToString ignores the format provider, so the text is always "True" or
            ' "False".
            _StrngVal = Data.ToString(System.Globalization.CultureInfo.CurrentCulture)
            _BoolVal = Data
            _Modus = 6
            _mCtrl.Invoke(New MethodInvoker(AddressOf SetBoolean))

        End SyncLock

    End Sub

    ''' <summary>
    ''' Legt M(inimum, Wert und Maximumdaten eines Fortschrittbalkens bzw. einer Trackbar fest.
    ''' </summary>
    ''' <param name="Min">Minimum.</param>
    ''' <param name="Max">Maximum.</param>
    ''' <param name="Value">Die Daten</param>
    ''' <remarks></remarks>
    Public Sub SetComplete(ByVal Min As Integer, ByVal Max As Integer, ByVal Value As Integer)

        Dim tmp As Integer

        SyncLock _SyncObj

            _Modus = 6

            ' Controls other than ProgressBar and TrackBar are left untouched, but _Modus is
            ' already set to 6.
            If Not (TypeOf _mCtrl Is ProgressBar Or
               TypeOf _mCtrl Is TrackBar) Then

                Return

            End If

            _PrgrMin = Min
            _PrgrMax = Max
            _Int32Val = Value

            ' Prüfen, dass Maximum größer ist, als das Mimimum

            If _PrgrMax < _PrgrMin Then

                ' A reversed range is swapped, e.g. Min 100 and Max 0 become 0..100.
                tmp = _PrgrMax
                _PrgrMax = _PrgrMin
                _PrgrMin = tmp

            End If

            ' Sicherstellen, das der Wert zwischen Minimum und Maximum liegt.

            If _Int32Val < _PrgrMin Then

                ' The value is clamped into the range, e.g. 150 in 0..100 becomes 100.
                _Int32Val = _PrgrMin

            End If

            If _Int32Val > _PrgrMax Then

                _Int32Val = _PrgrMax

            End If


            If TypeOf _mCtrl Is ProgressBar Then

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetProgressComplete))

            ElseIf TypeOf _mCtrl Is TrackBar Then

                _mCtrl.Invoke(New MethodInvoker(AddressOf SetTrackBarComplete))

            End If

        End SyncLock

    End Sub

#Region "Eigentliche Funktionen für die Setup-Daten."

    ''' <summary>
    ''' Legt den Wert eines Fortschrittbalkens fest.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetProgress()

        Try

            Select Case _Modus

                Case 2

                Case 3
                    ' A Long outside the Int32 range leaves _Int32Val at its previous value.
                    ' For example, 5,000,000,000 keeps the last shown position.
                    If _Int64Val >= Int32.MinValue And
                       _Int64Val <= Int32.MaxValue Then

                        _Int32Val = CInt(_Int64Val)

                    End If

                Case 4
                    ' Decimal.ToInt32 truncates toward zero, e.g. 42.9 becomes 42 and -1.5
                    ' becomes -1.
                    If _DecVal >= Int32.MinValue And
                       _DecVal <= Int32.MaxValue Then

                        _Int32Val = Decimal.ToInt32(_DecVal)

                    End If

            End Select

            ' A value outside Minimum..Maximum throws in the setter. The empty Catch keeps the
            ' previous value without reporting it.
            With DirectCast(_mCtrl, ProgressBar)

                .Value = _Int32Val
                .Refresh()

            End With

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Legt M(inimum, Wert und Maximumdaten eines Fortschrittbalkens fest.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetProgressComplete()

        With DirectCast(_mCtrl, ProgressBar)

            ' Min and Max are already ordered and Value is clamped, so Value lies within the
            ' new range. There is no Catch here: an exception reaches the SetComplete caller
            ' through Invoke.
            .Maximum = _PrgrMax
            .Minimum = _PrgrMin
            .Value = _Int32Val
            .Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Legt den Wert einer TrackBar fest.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetTrackBar()

        Try

            Select Case _Modus

                ' Integer values are already in _Int32Val.
                Case 2

                Case 3
                    ' A Long outside the Int32 range leaves the previous position, as for the
                    ' progress bar.
                    If _Int64Val >= Int32.MinValue And
                       _Int64Val <= Int32.MaxValue Then

                        _Int32Val = CInt(_Int64Val)

                    End If

                Case 4
                    If _DecVal >= Int32.MinValue And
                       _DecVal <= Int32.MaxValue Then

                        _Int32Val = Decimal.ToInt32(_DecVal)

                    End If

            End Select

            With DirectCast(_mCtrl, TrackBar)

                .Value = _Int32Val
                .Refresh()

            End With

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Legt M(inimum, Wert und Maximumdaten einer TrackBar fest.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetTrackBarComplete()

        With DirectCast(_mCtrl, TrackBar)

            .Maximum = _PrgrMax
            .Minimum = _PrgrMin
            .Value = _Int32Val
            .Refresh()

        End With

    End Sub

    ''' <summary>
    ''' Legt einen Text für ein Control (eine Bezeichung) fest.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetText()

        ' Refresh repaints at once instead of waiting for the next paint message.
        _mCtrl.Text = _StrngVal
        _mCtrl.Refresh()

    End Sub

    ''' <summary>
    ''' Legt einen Boolean-Wert  fest, sofern es sich um eine 
    ''' CheckBox handelt.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetBoolean()

        ' Checked is set only for CheckBox and RadioButton. Any other control shows "True" or
        ' "False" as text.
        If TypeOf _mCtrl Is CheckBox Then

            With DirectCast(_mCtrl, CheckBox)

                .Checked = _BoolVal

            End With

        ElseIf TypeOf _mCtrl Is RadioButton Then

            With DirectCast(_mCtrl, RadioButton)

                .Checked = _BoolVal

            End With

        Else

            _mCtrl.Text = _StrngVal

        End If

    End Sub

#End Region '"Eigentliche Funktionen für die Setup-Daten."


End Class
