' Holds one dated record of additional person data, normalises values as properties are set, and
' moves the record to and from a KsDataRow and a BinaryFormatter byte image. GetKsRowData writes
' each property under a fixed field name after the base class has written its part. SetKsRowData
' reads the fields back by case-insensitive name through the same property setters, so loaded
' values get the same clamping and trimming as values set in code. MyClone and MyCloneStrB64
' serialise the whole object under a per-instance lock, and the shared Deserial overloads turn
' Base64, bytes or a stream back into an object. GetRowHashCode and HasDataChanged compare a
' SHA-256 hash of the object with the RowHash held by the base class.
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General
Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.PrimDatCls
Imports ObleZa.Common.TimeFuncs
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Namespace Personal

    ''' <summary>
    ''' Serializable is required because every clone and Deserial path goes through BinaryFormatter,
    ''' which rejects types that lack this attribute.
    ''' </summary>
    <Serializable()>
    <QuavitoCodeInfo("John Doe", "2013-04-01", "0.1.0", LastChangeDesc:="")>
   Public Class QuavitoPersonAddData01
        Inherits QuavitoDbAccBase

        ''' <summary>
        ''' Defaults of the date range: a new object spans from DATEMIN to DATEMAX until DteVon or
        ''' DteBis is assigned.
        ''' </summary>
        Private Const DATEMIN As Date = #1/1/1900#
        Private Const DATEMAX As Date = #12/31/2100#
        ''' <summary>
        ''' Per-instance lock object. Both clone methods lock on it, so two serialisations of the
        ''' same instance do not run at the same time. The property setters do not take this lock.
        ''' </summary>
        Private _thrdObj As Object = New Object()

        ''' <summary>
        ''' Each field from here to _IsDeleted carries a distinct QuavitoGenHashHandle number from 1
        ''' to 19. The display fields declared further down carry no such attribute.
        ''' </summary>
        <QuavitoGenHashHandle(1)> Private _IdVers As Int32 = 0
        <QuavitoGenHashHandle(2)> Private _fkLhnMod As Int32 = 0
        <QuavitoGenHashHandle(3)> Private _DteFrom As Date = DATEMIN
        <QuavitoGenHashHandle(4)> Private _DteUpTo As Date = DATEMAX
        <QuavitoGenHashHandle(5)> Private _Abschl As Decimal
        <QuavitoGenHashHandle(6)> Private _AbschlTyp As Int32 = 1
        <QuavitoGenHashHandle(7)> Private _LohnBtr As Decimal
        <QuavitoGenHashHandle(8)> Private _LohnTyp As Int32 = 1
        <QuavitoGenHashHandle(9)> Private _AbschlgNetto As Boolean = True
        <QuavitoGenHashHandle(10)> Private _LohnNetto As Boolean = True
        <QuavitoGenHashHandle(11)> Private _IsUntern As Boolean = False
        <QuavitoGenHashHandle(12)> Private _IsGering As Boolean = False
        <QuavitoGenHashHandle(13)> Private _IsStrfZul As Boolean = False
        <QuavitoGenHashHandle(14)> Private _IsMehrVer As Boolean = False
        <QuavitoGenHashHandle(15)> Private _ArbWeg As Int32
        <QuavitoGenHashHandle(16)> Private _MinKmSchn As Decimal
        <QuavitoGenHashHandle(17)> Private _AddData As String = String.Empty
        <QuavitoGenHashHandle(18)> Private _Bem As String = String.Empty
        <QuavitoGenHashHandle(19)> Private _IsDeleted As Boolean = False

        ''' <summary>
        ''' Display and user fields, filled from the $-prefixed row fields in SetKsRowData.
        ''' </summary>
        Private _PersName As String = String.Empty
        Private _PersNr As Int32
        Private _PersNrStr As String = String.Empty
        Private _RowUsrNme As String = String.Empty
        Private _DataUsrNme As String = String.Empty

        Public Property IdVers() As Int32
            Get
                Return _IdVers
            End Get
            Set(value As Int32)
                _IdVers = value
            End Set
        End Property
        ''' <summary>
        ''' FkPers has no field of its own. It reads and writes ChildOfInt32 from QuavitoDbAccBase
        ''' and is written to the row as fkPers.
        ''' </summary>
        Public Property FkPers() As Int32
            Get
                Return ChildOfInt32
            End Get
            Set(value As Int32)
                ChildOfInt32 = value
            End Set
        End Property

        Public Property PersName() As String
            Get
                Return _PersName
            End Get
            Set(value As String)
                ' Concatenating with String.Empty turns a Nothing value into an empty string, so
                ' the following Trim cannot fail on Nothing.
                _PersName = String.Empty & value
                _PersName = _PersName.Trim
            End Set
        End Property
        Public Property PersNummer() As Int32
            Get
                Return _PersNr
            End Get
            Set(value As Int32)
                _PersNr = value
            End Set
        End Property
        Public Property PersNummerStr() As String
            Get
                Return _PersNrStr
            End Get
            Set(value As String)
                _PersNrStr = String.Empty & value
                _PersNrStr = _PersNrStr.Trim
            End Set
        End Property
        Public Property RowUserName() As String
            Get
                Return _RowUsrNme
            End Get
            Set(value As String)
                ' Unlike PersName, the two user-name values are stored without trimming.
                _RowUsrNme = String.Empty & value
            End Set
        End Property
        Public Property DataUsrName() As String
            Get
                Return _DataUsrNme
            End Get
            Set(value As String)
                _DataUsrNme = String.Empty & value
            End Set
        End Property
        Public Property LohnModus() As Int32
            Get
                Return _fkLhnMod
            End Get
            Set(value As Int32)
                _fkLhnMod = value
            End Set
        End Property
        Public Property DteVon() As Date
            Get
                Return _DteFrom
            End Get
            Set(value As Date)
                ' .Date drops the time of day. If the new start lies after the current end, the
                ' end is moved up to the start instead of being swapped. For example, a start on
                ' day 10 with the end on day 3 gives the range 10 to 10.
                _DteFrom = value.Date
                If _DteFrom > _DteUpTo Then _DteUpTo = _DteFrom
            End Set
        End Property
        Public Property DteBis() As Date
            Get
                Return _DteUpTo
            End Get
            Set(value As Date)
                ' Here the start is kept, and SetDates swaps the two bounds when the new end lies
                ' before the start. For example, an end on day 3 with the start on day 10 gives
                ' the range 3 to 10. Because DteVon and DteBis resolve a conflict differently, the
                ' order in which they are assigned changes the result.
                _DteUpTo = value.Date
                SetDates()
            End Set
        End Property
        Public Property Abschlag() As Decimal
            Get
                Return _Abschl
            End Get
            Set(value As Decimal)
                ' Negative amounts are stored as 0, while zero and positive values pass unchanged.
                ' LohnBetrag, ArbWegZeit and MinKmSchn clamp the same way.
                If value < 0 Then
                    _Abschl = 0
                Else
                    _Abschl = value
                End If
            End Set
        End Property

        Public Property AbschlagTyp() As Int32
            Get
                Return _AbschlTyp
            End Get
            Set(value As Int32)
                _AbschlTyp = value
            End Set
        End Property

        Public Property LohnBetrag() As Decimal
            Get
                Return _LohnBtr
            End Get
            Set(value As Decimal)
                If value < 0 Then
                    _LohnBtr = 0
                Else
                    _LohnBtr = value
                End If
            End Set
        End Property

        Public Property LohnTyp() As Int32
            Get
                Return _LohnTyp
            End Get
            Set(value As Int32)
                _LohnTyp = value
            End Set
        End Property

        Public Property IsAbschlgNetto() As Boolean
            Get
                Return _AbschlgNetto
            End Get
            Set(value As Boolean)
                _AbschlgNetto = value
            End Set
        End Property

        Public Property IsLohnNetto() As Boolean
            Get
                Return _LohnNetto
            End Get
            Set(value As Boolean)
                _LohnNetto = value
            End Set
        End Property
        Public Property IsUntern() As Boolean
            Get
                Return _IsUntern
            End Get
            Set(value As Boolean)
                _IsUntern = value
            End Set
        End Property
        Public Property IsGering() As Boolean
            Get
                Return _IsGering
            End Get
            Set(value As Boolean)
                _IsGering = value
            End Set
        End Property
        Public Property IsStfrZul() As Boolean
            Get
                Return _IsStrfZul
            End Get
            Set(value As Boolean)
                _IsStrfZul = value
            End Set
        End Property
        Public Property IsMehrVerpfl() As Boolean
            Get
                Return _IsMehrVer
            End Get
            Set(value As Boolean)
                _IsMehrVer = value
            End Set
        End Property
        Public Property ArbWegZeit() As Int32
            Get
                Return _ArbWeg
            End Get
            Set(value As Int32)
                If value < 0 Then
                    _ArbWeg = 0
                Else
                    _ArbWeg = value
                End If
            End Set
        End Property
        Public Property MinKmSchn() As Decimal
            Get
                Return _MinKmSchn
            End Get
            Set(value As Decimal)
                If value < 0 Then
                    _MinKmSchn = 0
                Else
                    _MinKmSchn = value
                End If
            End Set
        End Property
        Public Property AddData() As String
            Get
                Return _AddData
            End Get
            Set(value As String)
                _AddData = String.Empty & value
                _AddData = _AddData.Trim
            End Set
        End Property
        Public Property Bemerkung() As String
            Get
                Return _Bem
            End Get
            Set(value As String)
                _Bem = String.Empty & value
                _Bem = _Bem.Trim
            End Set
        End Property
        Public Property IsDeleted() As Boolean
            Get
                Return _IsDeleted
            End Get
            Set(value As Boolean)
                _IsDeleted = value
            End Set
        End Property

        ''' <summary>
        ''' Makes a deep copy by serialising into a MemoryStream and deserialising straight back.
        ''' The Return inside the Try leaves the SyncLock block, which releases the lock. Any
        ''' exception makes the method return Nothing, so callers have to check for it. Unlike
        ''' Deserial, no Binder is set here.
        ''' </summary>
        Public Function MyClone() As QuavitoPersonAddData01
            Dim o As QuavitoPersonAddData01
            SyncLock _thrdObj
                Try
                    Dim br As BinaryFormatter = New BinaryFormatter()
                    Dim stm As MemoryStream = New MemoryStream()
                    br.Serialize(stm, Me)
                    stm.Position = 0
                    Return CType(br.Deserialize(stm), QuavitoPersonAddData01)
                Catch ex As Exception
                    o = Nothing
                Finally

                End Try
                Return o
            End SyncLock
        End Function
        ''' <summary>
        ''' Produces the Base64 form that Deserial(String) accepts. ToArray copies the whole buffer
        ''' whatever the stream's Position is. On failure this method returns String.Empty rather
        ''' than Nothing.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            Dim o As String
            SyncLock _thrdObj
                Try
                    Dim br As BinaryFormatter = New BinaryFormatter()
                    Dim stm As MemoryStream = New MemoryStream()
                    br.Serialize(stm, Me)
                    stm.Position = 0

                    Dim targetBytes As Byte() = Nothing
                    targetBytes = stm.ToArray()

                    Return Convert.ToBase64String(targetBytes)

                Catch ex As Exception
                    o = String.Empty
                Finally

                End Try
                Return o
            End SyncLock
        End Function

        ''' <summary>
        ''' Invalid Base64 raises an exception inside the Try. Bad input therefore yields Nothing,
        ''' the same as a failed deserialisation.
        ''' </summary>
        Public Shared Function Deserial(DataB64 As String) As QuavitoPersonAddData01
            Try
                Return QuavitoPersonAddData01.Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Wraps the bytes in a stream and hands them to the MemoryStream overload. Any failure
        ''' yields Nothing.
        ''' </summary>
        Public Shared Function Deserial(Data As Byte()) As QuavitoPersonAddData01
            Try
                Return QuavitoPersonAddData01.Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Position is reset to 0, so the whole stream is read even if the caller has already
        ''' written to it or read from it.
        ''' </summary>
        Public Shared Function Deserial(MS As MemoryStream) As QuavitoPersonAddData01
            Try
                Dim br As BinaryFormatter = New BinaryFormatter()
                ' BinaryFormatter consults this binder, TmxPersonItem.PersonalBinder, to resolve
                ' the type names stored in the stream.
                br.Binder = New TmxPersonItem.PersonalBinder
                MS.Position = 0
                ' If the stream holds an object of another type, the CType cast throws and the
                ' Catch returns Nothing.
                Return CType(br.Deserialize(MS), QuavitoPersonAddData01)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Hashes this object through QuavitoDataAccHashing with SHA-256 and returns the hash as
        ''' Base64. HasDataChanged compares against this value.
        ''' </summary>
        Public Overrides Function GetRowHashCode() As String
            Return QuavitoDataAccHashing.GetQuavitoHashB64(Me, QuavitoHashTypes.Sha256)
        End Function

        ''' <summary>
        ''' Returns True when the freshly computed hash differs from RowHash, that is, when a hashed
        ''' value no longer matches the state RowHash was taken from.
        ''' </summary>
        Public Overrides Function HasDataChanged() As Boolean
            Return Not RowHash.Equals(GetRowHashCode())
        End Function
        ''' <summary>
        ''' The base class writes its own fields first. If that fails, nothing from this class is
        ''' added and False is returned. An exception partway through also returns False, but the
        ''' fields already added stay in KsRow. The names used here must match the Case labels in
        ''' SetKsRowData; for example, LohnBetrag is written as LohnBetr and IsUntern as IstUntern.
        ''' </summary>
        Public Overrides Function GetKsRowData(ByRef KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean
            Try
                If (MyBase.GetKsRowData(KsRow)) Then
                    With KsRow
                        .AddField("IdVers", IdVers)
                        .AddField("fkPers", FkPers)
                        .AddField("fkLhnMod", LohnModus)
                        .AddField("von", DteVon)
                        .AddField("bis", DteBis)
                        .AddField("Abschlag", Abschlag)
                        .AddField("AbschlagTyp", AbschlagTyp)
                        .AddField("LohnBetr", LohnBetrag)
                        .AddField("LohnTyp", LohnTyp)
                        .AddField("AbschlgNetto", IsAbschlgNetto)
                        .AddField("LohnNetto", IsLohnNetto)
                        .AddField("IstUntern", IsUntern)
                        .AddField("IstGering", IsGering)
                        .AddField("IstStrfZul", IsStfrZul)
                        .AddField("IstMehrver", IsMehrVerpfl)
                        .AddField("ArbWeg", ArbWegZeit)
                        .AddField("MinKmSchn", MinKmSchn)
                        .AddField("AddData", AddData)
                        .AddField("Bem", Bemerkung)
                        .AddField("Deleted", IsDeleted)

                        ' The $-prefixed entries pass the object itself as the value, not the
                        ' property value. SetKsRowData reads them back as plain String or Int32
                        ' values under the same names.
                        .AddField("$PersName", Me)
                        .AddField("$PersNummer", Me)
                        .AddField("$PersNummerStr", Me)
                        .AddField("$RowUserName", Me)
                        .AddField("$DataUsrName", Me)
                    End With
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Runs the base class first and only reads this class's fields if that succeeds. Each
        ''' value passes through its property setter, so negative amounts become 0, strings are
        ''' trimmed and dates lose their time of day.
        ''' </summary>
        Public Overrides Function SetKsRowData(ByVal KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean
            Try
                If (MyBase.SetKsRowData(KsRow)) Then
                    With KsRow
                        Dim i As Integer
                        ' Fields are indexed from 1 to FieldCount. Each name is lowercased and
                        ' compared with the lowercased labels, so matching ignores case. Unknown
                        ' names are skipped, and a name that appears twice is applied twice, with
                        ' the later value winning.
                        For i = 1 To .FieldCount
                            Select Case (.GetNameOfField(i).ToLower())
                                Case "IdVers".ToLower
                                    IdVers = .Field(i).GetInt32()
                                Case "fkPers".ToLower
                                    FkPers = .Field(i).GetInt32()
                                Case "fkLhnMod".ToLower
                                    LohnModus = .Field(i).GetInt32()
                                ' Because the setters resolve date conflicts, the field order in
                                ' the row matters. On a fresh object with von on day 10 and bis on
                                ' day 3, reading von before bis ends as 3 to 10 through SetDates,
                                ' while reading bis before von ends as 10 to 10.
                                Case "von".ToLower
                                    DteVon = .Field(i).GetDateTime()
                                Case "bis".ToLower
                                    DteBis = .Field(i).GetDateTime()
                                Case "Abschlag".ToLower
                                    Abschlag = .Field(i).GetDecimal()
                                Case "AbschlagTyp".ToLower
                                    AbschlagTyp = .Field(i).GetInt32()
                                Case "LohnBetr".ToLower
                                    LohnBetrag = .Field(i).GetDecimal()
                                Case "LohnTyp".ToLower
                                    LohnTyp = .Field(i).GetInt32()
                                Case "AbschlgNetto".ToLower
                                    IsAbschlgNetto = .Field(i).GetBoolean()
                                Case "LohnNetto".ToLower
                                    IsLohnNetto = .Field(i).GetBoolean()
                                Case "IstUntern".ToLower
                                    IsUntern = .Field(i).GetBoolean()
                                Case "IstGering".ToLower
                                    IsGering = .Field(i).GetBoolean()
                                Case "IstStrfZul".ToLower
                                    IsStfrZul = .Field(i).GetBoolean()
                                Case "IstMehrver".ToLower
                                    IsMehrVerpfl = .Field(i).GetBoolean()
                                Case "ArbWeg".ToLower
                                    ArbWegZeit = .Field(i).GetInt32()
                                Case "MinKmSchn".ToLower
                                    MinKmSchn = .Field(i).GetDecimal()
                                Case "AddData".ToLower
                                    AddData = .Field(i).GetString()
                                Case "Bem".ToLower
                                    Bemerkung = .Field(i).GetString()
                                Case "Deleted".ToLower
                                    IsDeleted = .Field(i).GetBoolean()

                                ' The display fields are read by the same $-prefixed names that
                                ' GetKsRowData writes. PersName and PersNummerStr are trimmed by
                                ' their setters; the two user names are not.
                                Case "$PersName".ToLower
                                    PersName = .Field(i).GetString()
                                Case "$PersNummer".ToLower
                                    PersNummer = .Field(i).GetInt32
                                Case "$PersNummerStr".ToLower
                                    PersNummerStr = .Field(i).GetString
                                Case "$RowUserName".ToLower
                                    RowUserName = .Field(i).GetString
                                Case "$DataUsrName".ToLower
                                    DataUsrName = .Field(i).GetString
                            End Select
                        Next
                    End With
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                ' An exception stops the loop and returns False, and fields assigned before it
                ' keep their new values.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Called only from the DteBis setter. It swaps the bounds so that _DteFrom is not after
        ''' _DteUpTo, and leaves equal dates as they are.
        ''' </summary>
        Private Sub SetDates()
            Try
                If (_DteFrom > _DteUpTo) Then
                    Dim dtNow As Date = _DteFrom
                    _DteFrom = _DteUpTo
                    _DteUpTo = dtNow
                End If
            Catch ex As Exception

            End Try

        End Sub

    End Class
End Namespace
