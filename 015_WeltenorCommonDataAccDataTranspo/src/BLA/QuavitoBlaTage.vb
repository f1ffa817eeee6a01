' Represents one day item with its period, day-type flags for both ends, turnover, second counts
' for work, standby, night, Sunday and holiday time, matching break seconds, an amount, and
' edit/delete flags. FromReader fills the fields from a data reader row after confirming that its
' Type column names a day item. IsDataOk then checks the period against the total seconds and
' hands the findings back in a fresh error list. MakeMyHash writes the data fields in a fixed
' order and hashes them with SHA-1, so a change to any field changes the hash. Most numeric
' setters clamp negatives to zero, but FromReader writes the fields directly and bypasses that
' clamping.
Namespace BLA

    ''' <summary>
    ''' a BLA List Item. One Item for every single service day
    ''' </summary>
    Public Class QuavitoBlaTage

#Region "must"

        ' ID    bigint not null identity(1,1)
        ' fkBlaIdx  bigint not null
        ' fkPers    bigint not null
        ' SatzTyp       bigint not null

#End Region

        ' -- Datum/Zeit des aktuellen Eintrages
        ' Mitarbeiter, die die Datensaetze ausfuellen und Datum
        ' sind in der übergeordneten Hauptstruktur enthalten

        ' -- sonst unverändert
        ' erster Tag des Bereitschaftszeitraumes
        ' Von Datum        smalldatetime           not null
        ' Von ist Sonntag  bit   default 0         not null
        ' Von ist Feiertag bit   default 0         not null
        ' Von ist 1. Mai   bit   default 0         not null

        ' letzter Tag des Bereitschaftszeitraumes
        ' Bis Datum        smalldatetime           not null
        ' Bis ist Sonntag  bit   default 0         not null
        ' Bis ist Feiertag bit   default 0         not null
        ' Bis ist 1. Mai   bit   default 0         not null

        ' -- sonst unverändert
        ' Umsatz netto     Decimal                 not null
        ' Umsatz brutto    Decimal                 not null

        '------------- kodierte Zeiten ------------------
        ' (String mit 6 Ziffern (Stunden,Minuten,Sekunden) oder leerer String)
        ' Zeiten-Typen:
        ' -1 gefuellt aber fehlerhaft
        ' 0. nicht gefuellt (fehlt)
        ' 1. nur Stunden
        ' 2. Stunden + Minuten
        ' 3. Stunden + Minuten + Sekunden

        ' Gesamtzeit
        ' Std Gesamt smallint                    not null
        ' in Sekunden
        Private Const cNmeID As String = "ID"
        ''' <summary>
        ''' FromReader matches only cNmeID, cNmefkShftID, cNmeEditDate, cNmeIsToEdit and cNmeIsDel
        ''' from this set and uses literal names such as "fkBlaIdx", "Von" and "StdGes" for the
        ''' rest, so changing a constant here does not change those other column names.
        ''' </summary>
        Private Const cNmefkGrssMain As String = "fkGrssMain"
        Private Const cNmefkEmplID As String = "fkEmplID"
        Private Const cNmefkShftID As String = "fkShftID"
        Private Const cNmeDataType As String = "DataType"
        Private Const cNmeEditDate As String = "EditDate"
        Private Const cNmeFrom As String = "From"
        Private Const cNmeFromIsSunday As String = "FromIsSunday"
        Private Const cNmeFromIsHoliday As String = "FromIsHoliday"
        Private Const cNmeFromIsXMas As String = "FromIsXMas"
        Private Const cNmeUpTo As String = "UpTo"
        Private Const cNmeUpToIsSunday As String = "UpToIsSunday"
        Private Const cNmeUpToIsHoliday As String = "UpToIsHoliday"
        Private Const cNmeUpToIsXMas As String = "UpToIsXMas"

        Private Const cNmeTurnOverN As String = "TurnOverN"
        Private Const cNmeTurnOverB As String = "TurnOverB"

        Private Const cNmeSecsTotal As String = "SecsTotal"
        Private Const cNmeSecsWork As String = "SecsWork"
        Private Const cNmeSecsStandBy As String = "SecsStandBy"
        Private Const cNmeSecsNight As String = "SecsNight"
        Private Const cNmeSecsNightPlus As String = "SecsNightPlus"
        Private Const cNmeSecsSunday As String = "SecsSunday"
        Private Const cNmeSecsHoliday As String = "SecsHoliday"
        Private Const cNmeSecs1May As String = "Secs1May"

        Private Const cNmeSecsDurNight As String = "SecsDurNight"

        Private Const cNmeSecsBreakNrm As String = "SecsBreakNrm"
        Private Const cNmeSecsBreakNight As String = "SecsBreakNight"
        Private Const cNmeSecsBreakNightPlus As String = "SecsBreakNightPlus"
        Private Const cNmeSecsBreakSunday As String = "SecsBreakSunday"
        Private Const cNmeSecsBreakHoliday As String = "SecsBreakHoliday"
        Private Const cNmeSecsBreak1May As String = "SecsBreak1May"

        Private Const cNmeAmountMVA As String = "AmountMVA"
        Private Const cNmeIsToEdit As String = "IsToEdit"
        Private Const cNmeIsDel As String = "IsDel"

        Private _ID As Integer
        Private _fkGrssMain As Integer
        Private _fkEmplID As Integer
        ''' <summary>
        ''' Becomes -1 when FromReader finds the column null, so after loading -1 marks an item
        ''' without a shift link.
        ''' </summary>
        Private _fkShftID As Integer
        Private _DataType As Integer
        ' der kleinste nutzbare Datums/Zeittyp: minuten!
        Private _EditDate As DateTime = DateTime.UtcNow
        ''' <summary>
        ''' Von and Bis accept any DateTimeKind unchanged; IsDataOk reports an error when their
        ''' Kinds differ, and the span between them must match _SecsTotal.
        ''' </summary>
        Private _From As DateTime
        Private _FromIsSunday As Boolean
        Private _FromIsHoliday As Boolean
        Private _FromIsXMas As Boolean
        Private _UpTo As DateTime
        Private _UpToIsSunday As Boolean
        Private _UpToIsHoliday As Boolean
        Private _UpToIsXMas As Boolean
        Private _TurnOverN As Decimal
        Private _TurnOverB As Decimal

        ''' <summary>
        ''' IsDataOk compares only _SecsTotal with the exact Von-to-Bis span; the other second
        ''' counts are not checked against it or against each other in this class.
        ''' </summary>
        Private _SecsTotal As Integer
        Private _SecsWork As Integer
        Private _SecsStandBy As Integer
        Private _SecsNight As Integer
        Private _SecsNightPlus As Integer
        Private _SecsSunday As Integer
        Private _SecsHoliday As Integer
        Private _Secs1May As Integer

        '*******************************************************
        ' Achtung: ist Bestandteil der Arbeitszeit !
        '
        ' nur Rückrechnung, für die Nachtzulage im PDF
        ' (nur direkt einstellbar wenn Nacht+Sonn+Feier gleich Null sind
        ' sonst Berechnung über die "Timelines-Klasse" aus den Überschneidungs-
        ' zeiten (Sekunden) im jeweiligen Intervall)
        ' sonst zu aufwendig, da bei (fast) jedem Eintrag, bei dem Nachtzulage
        ' > 0 eine Timelines-Klasse passend aufzubauen ist)
        ' muss intern verarbeitet werden, interessanter ist die "rohe" Nachtzeit
        ' (vor Sonder-Feierabend-NaZe)
        Private _SecsBreakTotal As Integer
        ''' <summary>
        ''' The break fields are hashed and loaded independently; nothing in this class requires
        ''' PauseGesamt to equal the sum of the other break counts.
        ''' </summary>
        Private _SecsBreakNrm As Integer
        Private _SecsBreakNight As Integer
        Private _SecsBreakNightPlus As Integer
        Private _SecsBreakSunday As Integer
        Private _SecsBreakHoliday As Integer
        Private _SecsBreak1May As Integer
        Private _SecsDurNight As Integer

        Private _AmountMVA As Decimal

        Private _IsToEdit As Boolean
        Private _IsDel As Boolean

        ''' <summary>
        ''' Reused by every IsDataOk call: it is cleared first and then refilled, so it only
        ''' reflects the latest check.
        ''' </summary>
        Private _MyErrors As New QuavitoBlaErrList

        Public Property ID() As Integer
            Get
                Return _ID
            End Get
            Set(ByVal value As Integer)
                _ID = value
            End Set
        End Property


        Public Property fkBLHaupt() As Integer
            Get
                Return _fkGrssMain
            End Get
            Set(ByVal value As Integer)
                _fkGrssMain = value
            End Set
        End Property

        Public Property fkPersID() As Integer
            Get
                Return _fkEmplID
            End Get
            Set(ByVal value As Integer)
                _fkEmplID = value
            End Set
        End Property


        Public Property fkShftID() As Integer
            Get
                Return _fkShftID
            End Get
            Set(ByVal value As Integer)
                _fkShftID = value
            End Set
        End Property

        Public Property SatzTyp() As Integer
            Get
                Return _DataType
            End Get
            Set(ByVal value As Integer)
                _DataType = value
            End Set
        End Property

        ''' <summary>
        ''' Same conversion as the record's EditDate: Utc values are kept, all others, including
        ''' Unspecified, go through ToUniversalTime.
        ''' </summary>
        Public Property DatumBearb() As DateTime
            Get
                Return _EditDate
            End Get
            Set(ByVal value As DateTime)
                If value.Kind = DateTimeKind.Utc Then
                    _EditDate = value
                Else
                    _EditDate = value.ToUniversalTime
                End If
            End Set
        End Property

        Public Property Von() As DateTime
            Get
                Return _From
            End Get
            Set(ByVal value As DateTime)
                _From = value
            End Set
        End Property

        Public Property VonIstSonn() As Boolean
            Get
                Return _FromIsSunday
            End Get
            Set(ByVal value As Boolean)
                _FromIsSunday = value
            End Set
        End Property

        Public Property VonIstFeier() As Boolean
            Get
                Return _FromIsHoliday
            End Get
            Set(ByVal value As Boolean)
                _FromIsHoliday = value
            End Set
        End Property

        Public Property VonIst1Mai() As Boolean
            Get
                Return _FromIsXMas
            End Get
            Set(ByVal value As Boolean)
                _FromIsXMas = value
            End Set
        End Property

        Public Property Bis() As DateTime
            Get
                Return _UpTo
            End Get
            Set(ByVal value As DateTime)
                _UpTo = value
            End Set
        End Property

        Public Property BisIstSonn() As Boolean
            Get
                Return _UpToIsSunday
            End Get
            Set(ByVal value As Boolean)
                _UpToIsSunday = value
            End Set
        End Property

        Public Property BisIstFeier() As Boolean
            Get
                Return _UpToIsHoliday
            End Get
            Set(ByVal value As Boolean)
                _UpToIsHoliday = value
            End Set
        End Property

        Public Property BisIst1Mai() As Boolean
            Get
                Return _UpToIsXMas
            End Get
            Set(ByVal value As Boolean)
                _UpToIsXMas = value
            End Set
        End Property

        Public Property UmsBrutto() As Decimal
            Get
                Return _TurnOverB
            End Get
            Set(ByVal value As Decimal)
                ' A negative turnover is stored as 0, so setting UmsBrutto to -5 reads back 0; the
                ' same clamp applies to the other amount and second setters here, while IDs, flags
                ' and dates are stored unchanged.
                If value < 0 Then value = 0
                _TurnOverB = value
            End Set
        End Property

        Public Property UmsNetto() As Decimal
            Get
                Return _TurnOverN
            End Get
            Set(ByVal value As Decimal)
                If value < 0 Then value = 0
                _TurnOverN = value
            End Set
        End Property

        Public Property StdGesamt() As Integer
            Get
                Return _SecsTotal
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsTotal = value
            End Set
        End Property

        Public Property StdArbeit() As Integer
            Get
                Return _SecsWork
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsWork = value
            End Set
        End Property

        Public Property StdBereit() As Integer
            Get
                Return _SecsStandBy
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsStandBy = value
            End Set
        End Property

        Public Property StdNacht() As Integer
            Get
                Return _SecsNight
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsNight = value
            End Set
        End Property

        Public Property StdNachtErh() As Integer
            Get
                Return _SecsNightPlus
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsNightPlus = value
            End Set
        End Property

        Public Property StdSonntag() As Integer
            Get
                Return _SecsSunday
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsSunday = value
            End Set
        End Property

        Public Property StdFeiertag() As Integer
            Get
                Return _SecsHoliday
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsHoliday = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike its neighbours, this setter has no negative clamp, so a negative value is stored
        ''' as given.
        ''' </summary>
        Public Property StdWeihn1Mai() As Integer
            Get
                Return _Secs1May
            End Get
            Set(ByVal value As Integer)
                _Secs1May = value
            End Set
        End Property

        Public Property PauseGesamt() As Integer
            Get
                Return _SecsBreakTotal
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsBreakTotal = value
            End Set
        End Property

        Public Property PauseNormal() As Integer
            Get
                Return _SecsBreakNrm
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsBreakNrm = value
            End Set
        End Property

        Public Property PauseNacht() As Integer
            Get
                Return _SecsBreakNight
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsBreakNight = value
            End Set
        End Property

        Public Property PauseNachtErh() As Integer
            Get
                Return _SecsBreakNightPlus
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsBreakNightPlus = value
            End Set
        End Property

        Public Property PauseSonntag() As Integer
            Get
                Return _SecsBreakSunday
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsBreakSunday = value
            End Set
        End Property

        Public Property PauseFeiertag() As Integer
            Get
                Return _SecsBreakHoliday
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsBreakHoliday = value
            End Set
        End Property

        Public Property Pause1Mai() As Integer
            Get
                Return _SecsBreak1May
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsBreak1May = value
            End Set
        End Property

        Public Property DauerNacht() As Integer
            Get
                Return _SecsDurNight
            End Get
            Set(ByVal value As Integer)
                If value < 0 Then value = 0
                _SecsDurNight = value
            End Set
        End Property

        Public Property BetrMVA() As Decimal
            Get
                Return _AmountMVA
            End Get

            Set(ByVal value As Decimal)
                If value < 0 Then value = 0
                _AmountMVA = value
            End Set
        End Property

        Public Property IsToEdit() As Boolean
            Get
                Return _IsToEdit
            End Get
            Set(ByVal value As Boolean)
                _IsToEdit = value
            End Set
        End Property


        Public Property IsDel() As Boolean
            Get
                Return _IsDel
            End Get
            Set(ByVal value As Boolean)
                _IsDel = value
            End Set
        End Property

        ''' <summary>
        ''' Runs three checks: Von and Bis must share the same DateTimeKind (code 1), Von must not
        ''' be after Bis (code 2), and _SecsTotal must equal the span in seconds as rounded by CInt
        ''' (code 3). Example: Von 08:00 and Bis 16:30 give 30600, so StdGesamt must be 30600, and a
        ''' value of 30000 adds code 3. The return value stays True whenever the checks finish, so
        ''' callers must test Result's count to see findings.
        ''' </summary>
        Public Function IsDataOk(ByRef Result As QuavitoBlaErrList) As Boolean
            Try

                IsDataOk = True

                _MyErrors.Clear()

                ' datentypen gemischt: fehler
                If _From.Kind <> _UpTo.Kind Then _
                    _MyErrors.Add(New QuavitoBlaErrItem(1, "Datumstypen unterschiedlich", "Dayitem.Datacheck"))

                ' enddatum < = anfang: fehler
                If _From > _UpTo Then _
                    _MyErrors.Add(New QuavitoBlaErrItem(2, "Enddatum vor Anfang", "Dayitem.Datacheck"))
                ' alle zeiten korrekt gefühlt ? (normalerweise wird dieser eintrag durch die
                ' FromRDR - initialisierung sichergestellt
                If _SecsTotal <> CInt(_UpTo.Subtract(_From).TotalSeconds) Then _
                    _MyErrors.Add(New QuavitoBlaErrItem(3, "Zeitraum Anfang/Ende entspricht nicht der angegebenen Gesamtzeit", "Dayitem.Datacheck"))

                ' Result is replaced by a new list holding the same item objects as _MyErrors, so
                ' the caller's list is not emptied by the next Clear on the internal one; an empty
                ' Result means no findings.
                Result = New QuavitoBlaErrList
                For Each myItm As QuavitoBlaErrItem In _MyErrors
                    Result.Add(myItm)
                Next

            Catch ex As Exception
                ' On an exception, error 9999 goes only into the internal list, not into Result,
                ' and the function returns False.
                _MyErrors.Add(New QuavitoBlaErrItem(9999, ex.Message, "Dayitem.Datacheck"))
                IsDataOk = False
            End Try
        End Function

        ''' <summary>
        ''' Produces a 20-byte SHA-1 digest over the item's data fields, written in a fixed binary
        ''' order, or an empty array if anything fails. The order and widths of the writes define
        ''' the digest, so adding, removing or reordering a Write changes every hash and digests
        ''' stored earlier no longer match.
        ''' </summary>
        Public Function MakeMyHash() As Byte()
            Try

                Dim myStrmM As New IO.MemoryStream
                Dim myStrmW As New IO.BinaryWriter(myStrmM)
                Dim myErg() As Byte = Nothing

                ' ID and fkPersID are read through their properties and the rest through fields;
                ' both paths return the same backing values, so the bytes are identical.
                myStrmW.Write(ID)
                myStrmW.Write(_fkGrssMain)
                myStrmW.Write(fkPersID)
                myStrmW.Write(_fkShftID)
                myStrmW.Write(_DataType)
                ' ToBinary encodes the Kind together with the ticks, so a Utc and a Local date
                ' give different bytes; because the edit date is included, setting DatumBearb
                ' alone changes the hash.
                myStrmW.Write(_EditDate.ToBinary)

                myStrmW.Write(_From.ToBinary)
                myStrmW.Write(_FromIsSunday)
                myStrmW.Write(_FromIsHoliday)
                myStrmW.Write(_FromIsXMas)

                myStrmW.Write(_UpTo.ToBinary)
                myStrmW.Write(_UpToIsSunday)
                myStrmW.Write(_UpToIsHoliday)
                myStrmW.Write(_UpToIsXMas)
                ' Decimals are written as their full bit pattern including the scale, so 1.0 and
                ' 1.00 hash differently even though they compare equal.
                myStrmW.Write(_TurnOverN)
                myStrmW.Write(_TurnOverB)

                myStrmW.Write(_SecsTotal)
                myStrmW.Write(_SecsWork)
                myStrmW.Write(_SecsStandBy)
                myStrmW.Write(_SecsNight)
                myStrmW.Write(_SecsNightPlus)
                myStrmW.Write(_SecsSunday)
                myStrmW.Write(_SecsHoliday)
                myStrmW.Write(_Secs1May)

                '******* Achtung: keine Pausen in Bereitschaftszeiten !************************
                myStrmW.Write(_SecsBreakTotal)
                myStrmW.Write(_SecsBreakNrm)
                myStrmW.Write(_SecsBreakNight)
                myStrmW.Write(_SecsBreakNightPlus)
                myStrmW.Write(_SecsBreakSunday)
                myStrmW.Write(_SecsBreakHoliday)
                myStrmW.Write(_SecsBreak1May)

                myStrmW.Write(_SecsDurNight)
                myStrmW.Write(_AmountMVA)
                myStrmW.Write(_IsToEdit)
                myStrmW.Write(_IsDel)

                ' ComputeHash reads from the stream's current position, which is at the end after
                ' writing; without rewinding, no bytes would be hashed and every item would get
                ' the same digest.
                myStrmM.Position = 0
                Dim myShaEng As New Security.Cryptography.SHA1Managed
                myErg = myShaEng.ComputeHash(myStrmM)

                myStrmW.Close()
                myStrmM.Dispose()

                Return myErg

            Catch ex As Exception
                ' Failure is signalled by an empty array rather than Nothing, so callers can test
                ' Length = 0.
                Return New Byte() {}
            End Try
        End Function

        ''' <summary>
        ''' Copies one row into the fields by matching each column name, ignoring case, against
        ''' fixed names. Unknown columns are skipped, and fields without a matching column keep
        ''' their current values. Returns True only if a Type column holds BlaDays in any letter
        ''' case; with no Type column the fields are still filled but the result is False. A null in
        ''' any column other than fkShftID makes the typed getter throw, which returns False with
        ''' the fields read so far already changed.
        ''' </summary>
        Public Function FromReader(ByRef Reader As Data.Common.DbDataReader) As Boolean
            Try
                FromReader = True
                Dim RecTypOk As Boolean = False

                With Reader
                    For ndx1 As Integer = 0 To .FieldCount - 1
                        ' Lower-casing both sides makes the comparison case-insensitive, so
                        ' columns named VON or von both fill _From.
                        Dim myName As String = .GetName(ndx1).ToLower
                        ' When Type is present but not BlaDays the function leaves at once;
                        ' columns earlier in the row have already been written, later ones are not
                        ' read.
                        If myName = "Type".ToLower Then
                            RecTypOk = .GetString(ndx1).ToLower.Equals("BlaDays".ToLower)
                            If Not RecTypOk Then Return False
                        ElseIf myName = cNmeID.ToLower Then
                            _ID = .GetInt32(ndx1)
                        ElseIf myName = "fkBlaIdx".ToLower Then
                            _fkGrssMain = .GetInt32(ndx1)
                        ElseIf myName = "fkPers".ToLower Then
                            _fkEmplID = .GetInt32(ndx1)
                        ElseIf myName = cNmefkShftID.ToLower Then
                            ' A null shift link is mapped to -1 rather than 0; this is the only
                            ' null handling in the loop.
                            If .IsDBNull(ndx1) Then
                                _fkShftID = -1
                            Else
                                _fkShftID = .GetInt32(ndx1)
                            End If
                        ElseIf myName = "SatzTyp".ToLower Then
                            _DataType = .GetInt32(ndx1)
                        ElseIf myName = cNmeEditDate.ToLower Then
                            ' Assigned to the field directly, so the UTC conversion in DatumBearb
                            ' is skipped and the value keeps the Kind the reader returns.
                            _EditDate = .GetDateTime(ndx1)
                        ElseIf myName = "Von".ToLower Then
                            _From = .GetDateTime(ndx1)
                        ElseIf myName = "VonIstSonn".ToLower Then
                            _FromIsSunday = .GetBoolean(ndx1)
                        ElseIf myName = "VonIstFeier".ToLower Then
                            _FromIsHoliday = .GetBoolean(ndx1)
                        ElseIf myName = "VonIst1Mai".ToLower Then
                            _FromIsXMas = .GetBoolean(ndx1)
                        ElseIf myName = "Bis".ToLower Then
                            _UpTo = .GetDateTime(ndx1)
                        ElseIf myName = "BisIstSonn".ToLower Then
                            _UpToIsSunday = .GetBoolean(ndx1)
                        ElseIf myName = "BisIstFeier".ToLower Then
                            _UpToIsHoliday = .GetBoolean(ndx1)
                        ElseIf myName = "BisIst1Mai".ToLower Then
                            _UpToIsXMas = .GetBoolean(ndx1)
                        ElseIf myName = "UmsB".ToLower Then
                            ' Amounts and seconds are assigned to the fields directly, so negative
                            ' stored values are kept, unlike values set through the clamping
                            ' properties.
                            _TurnOverB = .GetDecimal(ndx1)
                        ElseIf myName = "UmsN".ToLower Then
                            _TurnOverN = .GetDecimal(ndx1)
                        ElseIf myName = "StdGes".ToLower Then
                            _SecsTotal = .GetInt32(ndx1)
                        ElseIf myName = "StdArb".ToLower Then
                            _SecsWork = .GetInt32(ndx1)
                        ElseIf myName = "StdBrt".ToLower Then
                            _SecsStandBy = .GetInt32(ndx1)
                        ElseIf myName = "StdNacht".ToLower Then
                            _SecsNight = .GetInt32(ndx1)
                        ElseIf myName = "StdNachtErh".ToLower Then
                            _SecsNightPlus = .GetInt32(ndx1)
                        ElseIf myName = "StdSonn".ToLower Then
                            _SecsSunday = .GetInt32(ndx1)
                        ElseIf myName = "StdFeier".ToLower Then
                            _SecsHoliday = .GetInt32(ndx1)
                        ElseIf myName = "Std1Mai".ToLower Then
                            _Secs1May = .GetInt32(ndx1)
                        ElseIf myName = "PauseGes".ToLower Then
                            _SecsBreakTotal = .GetInt32(ndx1)
                        ElseIf myName = "PauseNorm".ToLower Then
                            _SecsBreakNrm = .GetInt32(ndx1)
                        ElseIf myName = "PauseNacht".ToLower Then
                            _SecsBreakNight = .GetInt32(ndx1)
                        ElseIf myName = "PauseNachtErh".ToLower Then
                            _SecsBreakNightPlus = .GetInt32(ndx1)
                        ElseIf myName = "PauseSonn".ToLower Then
                            _SecsBreakSunday = .GetInt32(ndx1)
                        ElseIf myName = "PauseFeier".ToLower Then
                            _SecsBreakHoliday = .GetInt32(ndx1)
                        ElseIf myName = "Pause1Mai".ToLower Then
                            _SecsBreak1May = .GetInt32(ndx1)
                        ElseIf myName = "DauerNacht".ToLower Then
                            _SecsDurNight = .GetInt32(ndx1)
                        ElseIf myName = "BetrMV".ToLower Then
                            _AmountMVA = .GetDecimal(ndx1)
                        ElseIf myName = cNmeIsToEdit.ToLower Then
                            _IsToEdit = .GetBoolean(ndx1)
                        ElseIf myName = cNmeIsDel.ToLower Then
                            _IsDel = .GetBoolean(ndx1)

                        End If
                    Next
                End With

                ' The result depends only on the Type check; the loaded values are not validated
                ' here, which is left to IsDataOk.
                FromReader = RecTypOk

            Catch ex As Exception
                ' Any reader error, including a column of an unexpected type, yields False, and no
                ' error detail is kept.
                Return False
            End Try
        End Function
    End Class

End Namespace
