''' <summary>
''' Turns one shift record into read-only values, decoding either a selection item whose ValueString
''' packs the figures as pipe-separated text or a data row read by column name. Each constructor
''' catches its own errors and records the outcome in _DataValid and _ValidTmWrk instead of
''' throwing. Callers therefore check IsValidData before using the other properties.
''' GetOkForTmWrkChange combines those flags with the edit, closed, fkAbrID, deleted and incomplete
''' state into one yes/no answer.
''' </summary>
Friend Class ShiftListDataDecoder
    Private _ShiftID As Integer
    Private _ShiftStart As DateTime
    ''' <summary>
    ''' Filled only by the data-row constructor, where it stands in for ShiftStart; the
    ''' selection-item constructor leaves it at DateTime.MinValue.
    ''' </summary>
    Private _ShiftSortDate As DateTime
    Private _Umsatz As Decimal
    Private _UmsatzOhne As Decimal
    Private _TotKm As Decimal
    Private _BesKm As Decimal
    Private _IsClosed As Boolean = False
    Private _fkAbrId As Integer
    Private _fkTaxiID As Integer
    ''' <summary>
    ''' Defaults to True and stays so when the source has no edit flag, for example a selection
    ''' string with fewer than 7 parts.
    ''' </summary>
    Private _FreeForEdit As Boolean = True
    Private _fkPersID As Integer
    ''' <summary>
    ''' "???" remains wherever the source supplies no value for these columns or positions.
    ''' </summary>
    Private _Kennz As String = "???"
    Private _Konz As String = "???"
    Private _TpID As String = "???"
    Private _TpIdNr As Integer = 0
    Private _IsWerkst As Boolean
    Private _IsTmWechsel As Boolean
    Private _IsDeleted As Boolean
    Private _ValidTmWrk As Boolean = False
    Private _DataValid As Boolean = False
    ''' <summary>
    ''' Only the data-row constructor sets this; after the selection-item constructor it stays False
    ''' and never blocks GetOkForTmWrkChange.
    ''' </summary>
    Private _NotComplete As Boolean = False
    Friend Sub New(ByVal ListItem As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem)
        Try
            _DataValid = False
            With ListItem
                _ShiftID = .IDint32
                _fkTaxiID = .ChildOfInt32
                _IsDeleted = .IsDeleted
                _ShiftStart = .ValueDate
                ' CType turns the one-character string into a Char array holding "|", so that is
                ' the only separator. Empty parts between two pipes stay in place and keep the
                ' positions aligned.
                Dim TmpItems() As String = ListItem.ValueString.Split(CType("|", Char()))
                ' Checked before parsing: a string with 3 parts parses them, leaves the rest at
                ' defaults and still ends with _DataValid True, but _ValidTmWrk is False. Parts
                ' past index 13 are ignored.
                _ValidTmWrk = TmpItems.Count >= 14
                For Idx As Integer = 0 To TmpItems.GetUpperBound(0)
                    Select Case Idx
                        Case 0
                            ' Exit Try skips the _DataValid = True below, so a failed number
                            ' leaves the object invalid. TryParse has already set the target to 0,
                            ' fields parsed earlier keep their values, and later ones keep their
                            ' defaults. Parsing follows the current culture's number format.
                            If Decimal.TryParse(TmpItems(Idx), _Umsatz) = False Then _DataValid = False : Exit Try
                        Case 1
                            If Decimal.TryParse(TmpItems(Idx), _UmsatzOhne) = False Then _DataValid = False : Exit Try
                        Case 2
                            If Decimal.TryParse(TmpItems(Idx), _TotKm) = False Then _DataValid = False : Exit Try
                        Case 3
                            If Decimal.TryParse(TmpItems(Idx), _BesKm) = False Then _DataValid = False : Exit Try
                        Case 4
                            ' Only the exact text "1" gives True; "true", " 1" or an empty part
                            ' all give False.
                            _IsClosed = TmpItems(Idx).Equals("1")
                        Case 5
                            If Integer.TryParse(TmpItems(Idx), _fkAbrId) = False Then _DataValid = False : Exit Try
                        Case 6
                            _FreeForEdit = TmpItems(Idx).Equals("1")
                        Case 7
                            If Integer.TryParse(TmpItems(Idx), _fkPersID) = False Then _DataValid = False : Exit Try
                        Case 8
                            _Kennz = TmpItems(Idx)
                        Case 9
                            _Konz = TmpItems(Idx)
                        Case 10
                            _TpID = TmpItems(Idx)
                        Case 11
                            If Integer.TryParse(TmpItems(Idx), _TpIdNr) = False Then _DataValid = False : Exit Try
                        Case 12
                            _IsWerkst = TmpItems(Idx).Equals("1")
                        Case 13
                            _IsTmWechsel = TmpItems(Idx).Equals("1")
                        Case Else
                    End Select
                Next
            End With
            _DataValid = True
        Catch ex As Exception
            _DataValid = False
        End Try
    End Sub
    ''' <summary>
    ''' Matches column names case-insensitively from field index 1 to FieldCount. Any column not
    ''' present leaves that field's initial value, so results depend on the source naming its
    ''' columns as listed here.
    ''' </summary>
    Friend Sub New(ByVal ListItem As ObleZa.Common.Server.Data.KsDataRow)
        Try
            _DataValid = False
            With ListItem
                For Idx As Integer = 1 To .FieldCount
                    Select Case .Field(Idx).Name.ToLower
                        Case "ShiftID".ToLower
                            _ShiftID = .Field(Idx).GetInt32
                        Case "ChildOfInt32".ToLower
                            _fkTaxiID = .Field(Idx).GetInt32
                        Case "IsDeleted".ToLower
                            _IsDeleted = .Field(Idx).GetBoolean
                        Case "ShiftStart".ToLower
                            _ShiftStart = .Field(Idx).GetDateTime
                        Case "SortDate".ToLower
                            _ShiftSortDate = .Field(Idx).GetDateTime
                        Case "UmsTaxam".ToLower
                            _Umsatz = .Field(Idx).GetDecimal
                        Case "UmsGesamt".ToLower
                            _UmsatzOhne = .Field(Idx).GetDecimal
                        Case "KmTot".ToLower
                            _TotKm = .Field(Idx).GetDecimal
                        Case "KmBes".ToLower
                            _BesKm = .Field(Idx).GetDecimal
                        Case "AbrID".ToLower
                            _fkAbrId = .Field(Idx).GetInt32
                        Case "PersID".ToLower
                            _fkPersID = .Field(Idx).GetInt32
                        Case "TpIdNr".ToLower
                            _TpIdNr = .Field(Idx).GetInt32
                        Case "Kennz".ToLower
                            _Kennz = .Field(Idx).GetString
                        Case "KonzID".ToLower
                            _Konz = .Field(Idx).GetString
                        Case "TpId".ToLower
                            _TpID = .Field(Idx).GetString
                        Case "WerkSt".ToLower
                            _IsWerkst = .Field(Idx).GetBoolean
                        Case "TaxamProb".ToLower
                            _IsTmWechsel = .Field(Idx).GetBoolean
                        Case "ToEdit".ToLower
                            _FreeForEdit = .Field(Idx).GetBoolean
                        Case "Closed".ToLower
                            _IsClosed = .Field(Idx).GetBoolean
                        Case "Unfertig".ToLower
                            _NotComplete = .Field(Idx).GetBoolean

                        Case "".ToLower
                        Case "".ToLower
                        Case "".ToLower
                        Case "".ToLower
                        Case "".ToLower
                        Case "".ToLower
                        Case "".ToLower

                        Case Else
                    End Select
                Next
            End With
            ' Runs after the loop because columns may arrive in any order. A missing or early
            ' ShiftStart, for example the default year 1, is replaced by SortDate.
            If _ShiftStart.Year < 2000 Then _ShiftStart = _ShiftSortDate
            _DataValid = True
            ' Set regardless of which columns were present; only an exception in the loop clears
            ' both flags.
            _ValidTmWrk = True
        Catch ex As Exception
            _DataValid = False
            _ValidTmWrk = False
        End Try
    End Sub
    Friend ReadOnly Property ShiftID As Integer
        Get
            Return _ShiftID
        End Get
    End Property
    Friend ReadOnly Property ShiftStart As DateTime
        Get
            Return _ShiftStart
        End Get
    End Property
    Friend ReadOnly Property Umsatz As Decimal
        Get
            Return _Umsatz
        End Get
    End Property
    Friend ReadOnly Property UmsatzOhne As Decimal
        Get
            Return _UmsatzOhne
        End Get
    End Property
    Friend ReadOnly Property TotalKm As Decimal
        Get
            Return _TotKm
        End Get
    End Property
    Friend ReadOnly Property BesetztKm As Decimal
        Get
            Return _BesKm
        End Get
    End Property
    Friend ReadOnly Property IsClosed As Boolean
        Get
            Return _IsClosed
        End Get
    End Property
    Friend ReadOnly Property fkAbrID As Integer
        Get
            Return _fkAbrId
        End Get
    End Property
    Friend ReadOnly Property fkTaxiID As Integer
        Get
            Return _fkTaxiID
        End Get
    End Property
    Friend ReadOnly Property FreeForEdit As Boolean
        Get
            Return _FreeForEdit
        End Get
    End Property
    Friend ReadOnly Property fkPersID As Integer
        Get
            Return _fkPersID
        End Get
    End Property
    Friend ReadOnly Property Kennzeichen As String
        Get
            Return _Kennz
        End Get
    End Property
    Friend ReadOnly Property Konzession As String
        Get
            Return _Konz
        End Get
    End Property
    Friend ReadOnly Property TpId As String
        Get
            Return _TpID
        End Get
    End Property
    Friend ReadOnly Property TpIdNr As Integer
        Get
            Return _TpIdNr
        End Get
    End Property
    Friend ReadOnly Property IsWerkstatt As Boolean
        Get
            Return _IsWerkst
        End Get
    End Property
    Friend ReadOnly Property IsTaxamWechsel As Boolean
        Get
            Return _IsTmWechsel
        End Get
    End Property
    ''' <summary>
    ''' For a selection item this reflects only the part count, even when a later parse failed; for
    ''' a data row it is True unless reading threw.
    ''' </summary>
    Friend ReadOnly Property IsValidTmWrk As Boolean
        Get
            Return _ValidTmWrk
        End Get
    End Property
    Friend ReadOnly Property IsValidData As Boolean
        Get
            Return _DataValid
        End Get
    End Property
    Friend ReadOnly Property IsDeleted As Boolean
        Get
            Return _IsDeleted
        End Get
    End Property
    ''' <summary>
    ''' VB's Not binds tighter than And, so each Not negates only its own flag. Every condition must
    ''' hold: editable, not closed, fkAbrID 0 or below, both validity flags set, not deleted and not
    ''' incomplete. A shift with fkAbrID 1 gives False even when all else fits. And evaluates every
    ''' term, which has no side effects here since all are plain fields.
    ''' </summary>
    Friend Function GetOkForTmWrkChange() As Boolean
        Return _FreeForEdit And Not _IsClosed And _fkAbrId < 1 And _DataValid And _ValidTmWrk And Not _IsDeleted And Not _NotComplete
    End Function
End Class
