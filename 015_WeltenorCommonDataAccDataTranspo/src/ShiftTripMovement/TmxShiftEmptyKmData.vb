' Defines two record types for empty kilometres, one for the gap between two shifts and one for a
' single trip. Each converts to and from a KsDataRow through IKsDataAccess. A row carries a type
' token under "$TDID". Reading checks that token, then walks every field by lower-cased name and
' assigns the matching property, ignoring names it does not know. The shift-gap record can also be
' filled by two SetPartitialData calls, one per shift, and derives its distance from the two
' odometer readings when KmDiff is read; only the single-row overloads do any work.
Option Explicit On
Option Strict On

Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.Server.Utilies

Namespace ShiftTripMovement

  <Serializable()> Public Class TmxShiftEmptyKmBtwnShiftsData
    Implements ObleZa.Common.Server.Data.IKsDataAccess

    ''' <summary>
    ''' ToKsData writes this under "$TDID", and FromKsData compares it case-insensitively, so a row
    ''' made for another type is rejected.
    ''' </summary>
    Private Const cDtIdTokken As String = "TmxShiftEmptyItem"

    Private _ShtIdEnd As Integer = 0
    Private _ShtDateEnd As DateTime
    Private _PersIDEnd As Integer = 0
    Private _PersNameEnd As String = String.Empty
    Private _PersNrEnd As Integer = 0

    Private _ShtIdStart As Integer = 0
    Private _ShtDateStart As DateTime
    Private _PersIDStart As Integer = 0
    Private _PersNameStart As String = String.Empty
    Private _PersNrStart As Integer = 0

    Private _KmDiff As Decimal = 0D
    ''' <summary>
    ''' -1 marks an unknown odometer reading; KmDiff derives a value only when both readings are
    ''' above -1.
    ''' </summary>
    Private _KmEnd As Decimal = -1
    Private _KmStart As Decimal = -1
    ''' <summary>
    ''' Span added when the end reading of the first shift is higher than the start reading of the
    ''' next, so the difference stays positive; see KmDiff.
    ''' </summary>
    Private _KmSprung As Decimal = 100000

    Private _Kennz As String = String.Empty
    Private _KonzNr As Integer = 0
    Private _KonzID As String = String.Empty

    Private _FzgID As Integer = 0

    ''' <summary>
    ''' Excluded from serialization, so after binary deserialization this field is Nothing;
    ''' ShiftColl recreates it on first access.
    ''' </summary>
    <NonSerialized()> Private _ShiftCol As New Collection

    Public Property ShiftIDEnd() As Integer
      Get
        Return _ShtIdEnd
      End Get
      Set(ByVal value As Integer)
        _ShtIdEnd = value
      End Set
    End Property

    Public ReadOnly Property KmEnd() As Decimal
      Get
        Return _KmEnd
      End Get
    End Property

    Public Property ShiftDateEnd() As DateTime
      Get
        Return _ShtDateEnd
      End Get
      Set(ByVal value As DateTime)
        _ShtDateEnd = value
      End Set
    End Property

    Public Property PersIDEnd() As Integer
      Get
        Return _PersIDEnd
      End Get
      Set(ByVal value As Integer)
        _PersIDEnd = value
      End Set
    End Property

    Public Property PersNrEnd() As Integer
      Get
        Return _PersNrEnd
      End Get
      Set(ByVal value As Integer)
        _PersNrEnd = value
      End Set
    End Property

    Public Property PersNameEnd() As String
      Get
        Return _PersNameEnd
      End Get
      Set(ByVal value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string before trimming, so
        ' the property never returns Nothing.
        _PersNameEnd = (String.Empty + value).Trim()
      End Set
    End Property

    Public Property ShiftIDStart() As Integer
      Get
        Return _ShtIdStart
      End Get
      Set(ByVal value As Integer)
        _ShtIdStart = value
      End Set
    End Property

    Public ReadOnly Property KmStart() As Decimal
      Get
        Return _KmStart
      End Get
    End Property

    Public Property ShiftDateStart() As DateTime
      Get
        Return _ShtDateStart
      End Get
      Set(ByVal value As DateTime)
        _ShtDateStart = value
      End Set
    End Property

    Public Property PersIDStart() As Integer
      Get
        Return _PersIDStart
      End Get
      Set(ByVal value As Integer)
        _PersIDStart = value
      End Set
    End Property

    Public Property PersNrStart() As Integer
      Get
        Return _PersNrStart
      End Get
      Set(ByVal value As Integer)
        _PersNrStart = value
      End Set
    End Property

    Public Property PersNameStart() As String
      Get
        Return _PersNameStart
      End Get
      Set(ByVal value As String)
        _PersNameStart = (String.Empty + value).Trim()
      End Set
    End Property

    Public Property KmDiff() As Decimal
      Get
        ' When both readings are known, the getter recomputes start minus end, corrected for a
        ' rollover, and overwrites the stored value, so reading the property can change it.
        If (_KmStart > -1) And (_KmEnd > -1) Then
          _KmDiff = _KmStart - _KmEnd
          ' Example with KmSprung 100000: start 50 and end 99980 give -99930, so the result
          ' becomes (100000 + 50) - 99980 = 70.
          If (_KmDiff < 0) Then _KmDiff = (_KmSprung + _KmStart) - _KmEnd
        End If
        Return _KmDiff
      End Get
      Set(ByVal value As Decimal)
        ' Setting a value discards both readings, so the getter returns exactly this value instead
        ' of recomputing it until new readings are stored.
        _KmDiff = value
        _KmStart = -1
        _KmEnd = -1
      End Set
    End Property

    Public Property KmSprung() As Decimal
      Get
        Return _KmSprung
      End Get
      Set(ByVal value As Decimal)
        _KmSprung = value
      End Set
    End Property

    Public Property Kennz() As String
      Get
        Return _Kennz
      End Get
      Set(ByVal value As String)
        ' Unlike the other text setters here, Kennz is not trimmed; Nothing still becomes an empty
        ' string.
        _Kennz = String.Empty + value
      End Set
    End Property

    Public Property KonzNr() As Integer
      Get
        Return _KonzNr
      End Get
      Set(ByVal value As Integer)
        _KonzNr = value
      End Set
    End Property

    Public Property KonzID() As String
      Get
        Return _KonzID
      End Get
      Set(ByVal value As String)
        _KonzID = (String.Empty + value).Trim()
      End Set
    End Property

    Public Property FzgID() As Integer
      Get
        Return _FzgID
      End Get
      Set(ByVal value As Integer)
        _FzgID = value
      End Set
    End Property

    Public Property ShiftColl() As Collection
      Get
        ' Needed because deserialization leaves the field Nothing and the setter also accepts
        ' Nothing.
        If _ShiftCol Is Nothing Then _ShiftCol = New Collection
        Return _ShiftCol
      End Get
      Set(ByVal Value As Collection)
        _ShiftCol = Value
      End Set
    End Property


    Public Function FromKsData(ByVal Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData
      Dim FieldCnt As Integer
      Dim lp As Integer
      Dim sTmp As String

      Try
        With Row
          ' A different token ends the read with False before any property is assigned.
          If (.Field("$TDID").GetString.ToLower <> cDtIdTokken.ToLower) Then Return False

          FieldCnt = .FieldCount
          ' Fields are visited by position from 1 to FieldCount and matched by lower-cased name,
          ' so letter case never matters and order matters only for KmDiff.
          For lp = 1 To FieldCnt
            sTmp = .Field(lp).Name.ToLower

            Select Case (sTmp)
              Case "ShiftIDEnd".ToLower : Me.ShiftIDEnd = .Field(lp).GetInt32
              Case "ShiftDateEnd".ToLower : Me.ShiftDateEnd = .Field(lp).GetDateTime
              Case "PersIDEnd".ToLower : Me.PersIDEnd = .Field(lp).GetInt32
              Case "PersNrEnd".ToLower : Me.PersNrEnd = .Field(lp).GetInt32
              Case "PersNameEnd".ToLower : Me.PersNameEnd = .Field(lp).GetString
              Case "ShiftIDStart".ToLower : Me.ShiftIDStart = .Field(lp).GetInt32
              Case "ShiftDateStart".ToLower : Me.ShiftDateStart = .Field(lp).GetDateTime
              Case "PersIDStart".ToLower : Me.PersIDStart = .Field(lp).GetInt32
              Case "PersNrStart".ToLower : Me.PersNrStart = .Field(lp).GetInt32
              Case "PersNameStart".ToLower : Me.PersNameStart = .Field(lp).GetString
              ' Assigning KmDiff resets both readings to -1; the "_kmend" and "_kmstart" fields
              ' restore them only if they come after KmDiff, which is the order ToKsData adds them
              ' in.
              Case "KmDiff".ToLower : Me.KmDiff = .Field(lp).GetDecimal
              Case "KmSprung".ToLower : Me.KmSprung = .Field(lp).GetDecimal
              Case "Kennz".ToLower : Me.Kennz = .Field(lp).GetString
              Case "KonzNr".ToLower : Me.KonzNr = .Field(lp).GetInt32
              Case "KonzID".ToLower : Me.KonzID = .Field(lp).GetString

              Case "FzgID".ToLower : Me.FzgID = .Field(lp).GetInt32

              ' Lower-casing matches the "_KmEnd" and "_kmStart" names ToKsData writes; these
              ' assign the fields directly because KmEnd and KmStart are read-only.
              Case "_kmEnd".ToLower : Me._KmEnd = .Field(lp).GetDecimal
              Case "_kmStart".ToLower : Me._KmStart = .Field(lp).GetDecimal

              Case Else
            End Select
          Next
        End With

        ' True means the token matched, not that any given field was present; an exception partway
        ' returns False with the earlier fields already set.
        Return True
      Catch oEx As Exception
        Return False
      End Try
    End Function

    Public Function FromKsData(ByVal RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData
      ' Always returns False; only single rows are read.
      Return False
    End Function


    ''' <summary>
    ''' Fills one side of the gap from a shift row. IsFirstShift True takes the ID, end date, person
    ''' and end reading into the End fields, and False takes them into the Start fields. The token
    ''' is not checked, and the person name and number come from the arguments rather than the row.
    ''' </summary>
    Public Function SetPartitialData(ByVal Row As KsDataRow, ByVal PersName As String, ByVal PersNr As Integer, ByVal IsFirstShift As Boolean) As Boolean
      Dim FieldCnt As Integer
      Dim lp As Integer
      Dim sTmp As String

      Try

        With Row
          FieldCnt = .FieldCount
          For lp = 1 To FieldCnt
            sTmp = .Field(lp).Name.ToLower

            Select Case (sTmp)
              ' ID and PersID go to one side or the other, while Ende, Start and the readings are
              ' read only for the side that uses them.
              Case "ID".ToLower : If IsFirstShift Then Me.ShiftIDEnd = .Field(lp).GetInt32 Else Me.ShiftIDStart = .Field(lp).GetInt32
              Case "Ende".ToLower : If IsFirstShift Then Me.ShiftDateEnd = .Field(lp).GetDateTime
              Case "PersID".ToLower : If IsFirstShift Then Me.PersIDEnd = .Field(lp).GetInt32 Else Me.PersIDStart = .Field(lp).GetInt32
              Case "Start".ToLower : If Not IsFirstShift Then Me.ShiftDateStart = .Field(lp).GetDateTime
              ' Vehicle and company fields are taken on both calls, so the later call overwrites
              ' the earlier one's values.
              Case "Kennz".ToLower : Me.Kennz = .Field(lp).GetString
              Case "Konznr".ToLower : Me.KonzNr = .Field(lp).GetInt32
              Case "KonzID".ToLower : Me.KonzID = .Field(lp).GetString

              Case "FzgID".ToLower : Me.FzgID = .Field(lp).GetInt32

              ' Readings go straight into the fields, so unlike the KmDiff setter nothing is
              ' cleared.
              Case "KmEnde".ToLower : If IsFirstShift Then Me._KmEnd = .Field(lp).GetDecimal
              Case "KmStart".ToLower : If Not IsFirstShift Then Me._KmStart = .Field(lp).GetDecimal
              Case "KmSprung".ToLower : Me.KmSprung = .Field(lp).GetDecimal
              Case Else
            End Select
          Next

          ' Going through the properties trims the name and turns Nothing into an empty string.
          If IsFirstShift Then
            PersNrEnd = PersNr
            PersNameEnd = PersName
          Else
            PersNrStart = PersNr
            PersNameStart = PersName
          End If

          ' KmDiff is derived by its getter once both calls have supplied a reading, so the two
          ' calls may come in either order.

        End With

        Return True

      Catch oEx As Exception
        Return False
      End Try
    End Function



    Public Function ToKsData(ByRef Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData
      Try
        ' Row is ByRef, so a caller passing Nothing receives the newly created row.
        If Row Is Nothing Then Row = New KsDataRow

        With Row

          .AddField("$TDID", cDtIdTokken)
          .AddField("ShiftIDEnd", Me.ShiftIDEnd)
          .AddField("ShiftDateEnd", Me.ShiftDateEnd)
          .AddField("PersIDEnd", Me.PersIDEnd)
          .AddField("PersNrEnd", Me.PersNrEnd)
          .AddField("PersNameEnd", Me.PersNameEnd)

          .AddField("ShiftIDStart", Me.ShiftIDStart)
          .AddField("ShiftDateStart", Me.ShiftDateStart)
          .AddField("PersIDStart", Me.PersIDStart)
          .AddField("PersNrStart", Me.PersNrStart)
          .AddField("PersNameStart", Me.PersNameStart)

          ' Written through the getter, so a difference derived from the readings is stored; the
          ' raw readings follow so a later read can derive it again.
          .AddField("KmDiff", Me.KmDiff)
          .AddField("KmSprung", Me.KmSprung)
          .AddField("Kennz", Me.Kennz)
          .AddField("KonzNr", Me.KonzNr)
          .AddField("KonzID", Me.KonzID)

          .AddField("FzgID", Me.FzgID)

          .AddField("_KmEnd", Me._KmEnd)
          .AddField("_kmStart", Me._KmStart)

        End With
        Return True

      Catch oEx As Exception
        Return False
      End Try
    End Function

    Public Function ToKsData(ByRef RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData
      ' Always returns False; only single rows are written.
      Return False
    End Function

    ''' <summary>
    ''' Gives the same token as the shared sTypeTokken, so callers can check a row's type with or
    ''' without an instance.
    ''' </summary>
    Public ReadOnly Property TypeTokken() As String
      Get
        Return cDtIdTokken
      End Get
    End Property

    Public Shared ReadOnly Property sTypeTokken() As String
      Get
        Return cDtIdTokken
      End Get
    End Property

  End Class

  ''' <summary>
  ''' Holds one trip record and exchanges it with a KsDataRow the same way as the shift-gap type,
  ''' under its own token.
  ''' </summary>
  Public Class TmxTripEmptyKmData
    Implements ObleZa.Common.Server.Data.IKsDataAccess

    Private Const cDtIdTokken As String = "TmxTripEmptyKmData"

    Private _ID As Integer
    Private _SID As Integer
    Private _FzgID As Integer
    ''' <summary>
    ''' Backs both PersID and PersNr, so setting either one changes the other.
    ''' </summary>
    Private _PersID As Integer
    Private _Start As DateTime
    Private _Ende As DateTime
    Private _SStart As DateTime
    Private _SEnde As DateTime
    Private _KmLeer As Decimal
    Private _KmBes As Decimal
    Private _Preis As Decimal

    Private _Kennz As String = String.Empty
    Private _KonzNr As Integer
    Private _KonzID As String = String.Empty
    Private _PersNr As Integer
    Private _PersName As String = String.Empty

    Public Property ID() As Integer
      Get
        Return _ID
      End Get
      Set(ByVal value As Integer)
        _ID = value
      End Set
    End Property

    Public Property SID() As Integer
      Get
        Return _SID
      End Get
      Set(ByVal value As Integer)
        _SID = value
      End Set
    End Property

    Public Property FzgID() As Integer
      Get
        Return _FzgID
      End Get
      Set(ByVal value As Integer)
        _FzgID = value
      End Set
    End Property
    Public Property PersID() As Integer
      Get
        Return _PersID
      End Get
      Set(ByVal value As Integer)
        _PersID = value
      End Set
    End Property

    Public Property Start() As DateTime
      Get
        Return _Start
      End Get
      Set(ByVal value As DateTime)
        _Start = value
      End Set
    End Property

    Public Property Ende() As DateTime
      Get
        Return _Ende
      End Get
      Set(ByVal value As DateTime)
        _Ende = value
      End Set
    End Property

    Public Property SStart() As DateTime
      Get
        Return _SStart
      End Get
      Set(ByVal value As DateTime)
        _SStart = value
      End Set
    End Property

    Public Property SEnde() As DateTime
      Get
        Return _SEnde
      End Get
      Set(ByVal value As DateTime)
        _SEnde = value
      End Set
    End Property

    Public Property KmEmpty() As Decimal
      Get
        Return _KmLeer
      End Get
      Set(ByVal value As Decimal)
        _KmLeer = value
      End Set
    End Property


    Public Property KmOcc() As Decimal
      Get
        Return _KmBes
      End Get
      Set(ByVal value As Decimal)
        _KmBes = value
      End Set
    End Property


    Public Property Price() As Decimal
      Get
        Return _Preis
      End Get
      Set(ByVal value As Decimal)
        _Preis = value
      End Set
    End Property

    Public Property Kennz() As String
      Get
        Return _Kennz
      End Get
      Set(ByVal value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string before trimming.
        _Kennz = (String.Empty + value).Trim
      End Set
    End Property


    Public Property KonzNr() As Integer
      Get
        Return _KonzNr
      End Get
      Set(ByVal value As Integer)
        _KonzNr = value
      End Set
    End Property


    Public Property KonzID() As String
      Get
        Return _KonzID
      End Get
      Set(ByVal value As String)
        _KonzID = (String.Empty + value).Trim
      End Set
    End Property

    Public Property PersNr() As Integer
      Get
        Return _PersID 'Ist das Feld PersNr
      End Get
      Set(ByVal value As Integer)
        _PersID = value 'Ist das Feld PersNr
      End Set
    End Property

    Public Property PersName() As String
      Get
        Return _PersName
      End Get
      Set(ByVal value As String)
        _PersName = (String.Empty + value).Trim
      End Set
    End Property


    Public Function FromKsData(ByVal Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData
      Dim FieldCnt As Integer
      Dim lp As Integer
      Dim sTmp As String

      Try
        With Row
          ' A row made for another type returns False before any property is assigned.
          If (.Field("$TDID").GetString.ToLower <> cDtIdTokken.ToLower) Then Return False

          FieldCnt = .FieldCount
          For lp = 1 To FieldCnt
            sTmp = .Field(lp).Name.ToLower

            Select Case (sTmp)
              Case "ID".ToLower : Me.ID = .Field(lp).GetInt32
              Case "SID".ToLower : Me.SID = .Field(lp).GetInt32

              Case "FzgID".ToLower : Me.FzgID = .Field(lp).GetInt32
              ' PersID and PersNr both land in _PersID, so whichever of the two columns comes
              ' later in the row wins.
              Case "PersID".ToLower : Me.PersID = .Field(lp).GetInt32

              ' Row names "FStart" and "Fende" map to Start and Ende; the sorter orders trips by
              ' Start.
              Case "FStart".ToLower : Me.Start = .Field(lp).GetDateTime
              Case "Fende".ToLower : Me.Ende = .Field(lp).GetDateTime

              Case "SStart".ToLower : Me.SStart = .Field(lp).GetDateTime
              Case "SEnde".ToLower : Me.SEnde = .Field(lp).GetDateTime

              Case "KmEmpty".ToLower : Me.KmEmpty = .Field(lp).GetDecimal
              Case "KmOcc".ToLower : Me.KmOcc = .Field(lp).GetDecimal
              Case "Price".ToLower : Me.Price = .Field(lp).GetDecimal

              Case "Kennz".ToLower : Me.Kennz = .Field(lp).GetString
              Case "Konznr".ToLower : Me.KonzNr = .Field(lp).GetInt32
              Case "KonzID".ToLower : Me.KonzID = .Field(lp).GetString

              Case "PersNr".ToLower : Me.PersNr = .Field(lp).GetInt32
              Case "PersName".ToLower : Me.PersName = .Field(lp).GetString

              Case Else
            End Select
          Next
        End With

        ' True means the token matched; an exception partway returns False with the earlier fields
        ' already set.
        Return True
      Catch oEx As Exception
        Return False
      End Try
    End Function

    Public Function FromKsData(ByVal RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.FromKsData
      ' Always returns False; only single rows are read.
      Return False
    End Function

    Public Function ToKsData(ByRef Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData
      Try
        ' Row is ByRef, so a caller passing Nothing receives the newly created row.
        If Row Is Nothing Then Row = New KsDataRow

        With Row

          .AddField("$TDID", cDtIdTokken)
          .AddField("ID", Me.ID)
          .AddField("SID", Me.SID)

          .AddField("FzgID", Me.FzgID)
          ' PersID and PersNr, written below, carry the same value because both properties share
          ' one field.
          .AddField("PersID", Me.PersID)

          .AddField("FStart", Me.Start)
          .AddField("Fende", Me.Ende)

          .AddField("SStart", Me.SStart)
          .AddField("SEnde", Me.SEnde)

          .AddField("KmEmpty", Me.KmEmpty)
          .AddField("KmOcc", Me.KmOcc)
          .AddField("Price", Me.Price)

          .AddField("Kennz", Me.Kennz)
          .AddField("Konznr", Me.KonzNr)
          .AddField("KonzID", Me.KonzID)

          .AddField("PersNr", Me.PersNr)
          .AddField("PersName", Me.PersName)

        End With
        Return True

      Catch oEx As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Always returns False; only single rows are written.
    ''' </summary>
    Public Function ToKsData(ByRef RowSet As ObleZa.Common.Server.Data.KsDataRowSet) As Boolean Implements ObleZa.Common.Server.Data.IKsDataAccess.ToKsData
      Return False
    End Function

    Public ReadOnly Property TypeTokken() As String
      Get
        Return cDtIdTokken
      End Get
    End Property

    Public Shared ReadOnly Property sTypeTokken() As String
      Get
        Return cDtIdTokken
      End Get
    End Property

  End Class

End Namespace
