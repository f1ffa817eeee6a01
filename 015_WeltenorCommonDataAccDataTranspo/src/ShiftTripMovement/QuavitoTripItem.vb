' Holds one trip record of a shift as a serializable data row: foreign keys, start and end times,
' distances, price, VAT and service-charge amounts, calendar classification fields and free text.
' Each setter normalises its input (negatives mapped to 0 or -1, indices and slices forced into
' fixed ranges, strings trimmed), so stored values stay inside known bounds. Fields with
' QuavitoGenHashHandle feed the row hash, and HasDataChanged compares that hash with RowHash.
' Properties carry TLV tags for binary exchange. Copies and restores go through BinaryFormatter,
' and the Deserial overloads all end in the stream overload, which installs a type-restricting
' binder and returns Nothing on any failure.
Option Strict On
Option Explicit On

Imports ObleZa.Common.DAP.TlvBinary

Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Tools.Misc

Namespace ShiftTripMovement

  ''' <summary>
  ''' The class-level QuavitoHandleTlv pairs the whole record with the ksTypeQuavitoTripItem
  ''' composite type, while each property carries its own tag; Serializable is required by the
  ''' BinaryFormatter round trips in MyClone, MyCloneStrB64 and Deserial.
  ''' </summary>
  <QuavitoCodeInfo("John Doe", "2010-09-13", "0.2.0", LastChangeDesc:="")>
  <QuavitoHandleTlv(203008, KsTlvBinDataTypes.ksTypeQuavitoTripItem)>
  <Serializable()> Public Class QuavitoTripItem
    Inherits QuavitoDbAccBase

#Region "Local Vars and Default Values"
    ''' <summary>
    ''' Per-instance lock used only by the two clone methods, so concurrent clones of the same
    ''' object do not serialize it at the same time; setters do not take it, so a clone can still
    ''' see a half-finished update from another thread.
    ''' </summary>
    Private _thrdObj As Object = New Object
    ''' <summary>
    ''' NonSerialized, so every clone or deserialized copy starts with display mode 0 and ToString
    ''' falls back to the base text until DisplayMode is set again.
    ''' </summary>
    <NonSerialized()> Dim _DiplMode As Int32 = 0
#End Region

#Region "data fields to be handled as DB row"

#Region "Foreign Key Fields"
    ''' <summary>
    ''' Fields marked QuavitoGenHashHandle, numbered 1 to 41 across both regions, are the ones
    ''' GetRowHashCode covers; unlike the other integer keys this one defaults to 0, not -1.
    ''' </summary>
    <QuavitoGenHashHandle(1)> Private _fkIdRD As Int32 ' RD Id in Fahrtliste
    ''' <summary>
    ''' -1 is the single "no reference" value: the matching setter turns any negative into -1, so
    ''' fkIdRS = -5 stores -1.
    ''' </summary>
    <QuavitoGenHashHandle(2)> Private _fkIdRdS As Int32 = -1 ' RD Id in Umsatz  -->  SHIFT TABLE !!
    <QuavitoGenHashHandle(3)> Private _fkIdShift As Int32 = -1 ' Schicht ID
    <QuavitoGenHashHandle(4)> Private _fkIdTaxiID As Int32 = -1 ' TaxiID
    <QuavitoGenHashHandle(5)> Private _fkPersID As Int32 = -1 ' Fahrer
    <QuavitoGenHashHandle(6)> Private _fkTarifID As Int32 = -1 ' TarifID
    <QuavitoGenHashHandle(7)> Private _fkTGeb As Int32 = -1 ' TgebTable
    <QuavitoGenHashHandle(8)> Private _fkDisp As Int32 = -1 ' Dispoware
    ''' <summary>
    ''' Both org IDs are strings rather than integer keys; their setters pass the value through
    ''' QuavitoTools.StringTrim with a limit of 16.
    ''' </summary>
    <QuavitoGenHashHandle(9)> Private _orgPersID As String = String.Empty
    <QuavitoGenHashHandle(10)> Private _orgTaxiID As String = String.Empty
#End Region

#Region "further attributes"
    <QuavitoGenHashHandle(11)> Private _Start As Date ' Date, Time of begin
    <QuavitoGenHashHandle(12)> Private _Ende As Date ' Date, Time of completion
    <QuavitoGenHashHandle(13)> Private _kmOcc As Decimal ' Occupied distance
    ''' <summary>
    ''' Defaults to -1 and its setter keeps negatives at -1, whereas kmOcc maps negatives to 0, so
    ''' an empty distance of -1 differs from a real 0.
    ''' </summary>
    <QuavitoGenHashHandle(14)> Private _kmEmpty As Decimal = -1 ' Empty distance
    <QuavitoGenHashHandle(15)> Private _Price As Decimal ' Price
    <QuavitoGenHashHandle(16)> Private _PriceCorr As Decimal ' Cancellation  
    <QuavitoGenHashHandle(17)> Private _PriceCorrVAT As Decimal ' Cancellation VAT
    <QuavitoGenHashHandle(18)> Private _VAT As Decimal ' VAT
    <QuavitoGenHashHandle(19)> Private _VatRate As Decimal ' Mwst Satz
    ''' <summary>
    ''' Valid range 0..6; the setter replaces anything outside it with 0 rather than clamping to the
    ''' nearest bound.
    ''' </summary>
    <QuavitoGenHashHandle(20)> Private _VatIDX As Int32 ' Index des MwSt Satzes in der Datenliste 0..6
    <QuavitoGenHashHandle(21)> Private _ScChrge As Decimal ' SC Fees
    <QuavitoGenHashHandle(22)> Private _ScCorr As Decimal ' SC Cancell
    <QuavitoGenHashHandle(23)> Private _ScCorrVAT As Decimal ' SC Cancell VAT
    <QuavitoGenHashHandle(24)> Private _VATsc As Decimal ' VAT for SC
    <QuavitoGenHashHandle(25)> Private _VatRateSC As Decimal ' VAT Rate für SC
    <QuavitoGenHashHandle(26)> Private _VatIdxSC As Int32 ' VAT Index des SC Mwst Satzes in der Datenliste 0..6

    <QuavitoGenHashHandle(27)> Private _Tip As Decimal ' Bakhschisch
    <QuavitoGenHashHandle(28)> Private _SeatCon As Boolean ' accimplished Seat Connection (xxxSchein)
    ''' <summary>
    ''' The E/S calendar fields follow the same pattern: weekday 0..7 (else 0), time slice 0..96
    ''' (else -1), holiday flag unchecked.
    ''' </summary>
    <QuavitoGenHashHandle(29)> Private _cWeekDayE As Integer
    <QuavitoGenHashHandle(30)> Private _cIsHoliDayE As Boolean
    <QuavitoGenHashHandle(31)> Private _cTimeSliceE As Integer
    <QuavitoGenHashHandle(32)> Private _cWeekDayS As Integer
    <QuavitoGenHashHandle(33)> Private _cIsHoliDayS As Boolean
    <QuavitoGenHashHandle(34)> Private _cTimeSliceS As Integer
    <QuavitoGenHashHandle(35)> Private _cLasting As Integer
    <QuavitoGenHashHandle(36)> Private _AddData1 As String = String.Empty
    <QuavitoGenHashHandle(37)> Private _AddData1Fmt As String = String.Empty
    <QuavitoGenHashHandle(38)> Private _AddData2 As String = String.Empty
    <QuavitoGenHashHandle(39)> Private _AddData2Fmt As String = String.Empty
    <QuavitoGenHashHandle(40)> Private _Bem As String = String.Empty
    <QuavitoGenHashHandle(41)> Private _Deleted As Boolean = False
#End Region

#End Region

    ' Theser are not stored in Database table
#Region "properties transient"
    ''' <summary>
    ''' Transient to the database: no hash attribute and no TLV tag, but it is still serialized by
    ''' the clone and Deserial paths.
    ''' </summary>
    Private _RDType As Int32
#End Region

#Region "Properties Foreign Key data fields"
    ''' <summary>
    ''' The only foreign-key property whose setter stores negative values unchanged.
    ''' </summary>
    <QuavitoHandleTlv(202497, KsTlvBinDataTypes.ksTypeSignedLong)>
    Public Property fkIdRD() As Int32
      Get
        Return _fkIdRD
      End Get
      Set(ByVal Value As Int32)
        _fkIdRD = Value
      End Set
    End Property

    ''' <summary>
    ''' The property name fkIdRS differs from its backing field _fkIdRdS; the TLV tag follows the
    ''' property.
    ''' </summary>
    <QuavitoHandleTlv(202498, KsTlvBinDataTypes.ksTypeSignedLong)>
    Public Property fkIdRS() As Int32  ' RD Id in Umsatz
      Get
        Return _fkIdRdS
      End Get
      Set(ByVal Value As Int32)
        If Value < 0 Then Value = -1
        _fkIdRdS = Value
      End Set
    End Property

    <QuavitoHandleTlv(202499, KsTlvBinDataTypes.ksTypeSignedLong)>
    Public Property fkIdShift() As Int32  ' ID der Schicht
      Get
        Return _fkIdShift
      End Get
      Set(ByVal Value As Int32)
        If Value < 0 Then Value = -1
        _fkIdShift = Value
      End Set
    End Property

    <QuavitoHandleTlv(202500, KsTlvBinDataTypes.ksTypeSignedLong)>
    Public Property fkIdTaxiID() As Int32
      Get
        Return _fkIdTaxiID
      End Get
      Set(ByVal Value As Int32)
        If Value < 0 Then Value = -1
        _fkIdTaxiID = Value
      End Set
    End Property

    <QuavitoHandleTlv(202501, KsTlvBinDataTypes.ksTypeSignedLong)>
    Public Property fkPersID() As Int32 ' ID des Fahrers
      Get
        Return _fkPersID
      End Get
      Set(ByVal Value As Int32)
        If Value < 0 Then Value = -1
        _fkPersID = Value
      End Set
    End Property

    <QuavitoHandleTlv(202502, KsTlvBinDataTypes.ksTypeSignedLong)>
    Public Property fkTarifID() As Int32
      Get
        Return _fkTarifID
      End Get
      Set(ByVal Value As Int32)
        If Value < 0 Then Value = -1
        _fkTarifID = Value
      End Set
    End Property

    <QuavitoHandleTlv(202503, KsTlvBinDataTypes.ksTypeSignedLong)>
    Public Property fkTGeb() As Int32
      Get
        Return _fkTGeb
      End Get
      Set(ByVal Value As Int32)
        If Value < 0 Then Value = -1
        _fkTGeb = Value
      End Set
    End Property

    <QuavitoHandleTlv(202504, KsTlvBinDataTypes.ksTypeSignedLong)>
    Public Property fkDisp() As Int32  ' FK zu Dispo
      Get
        Return _fkDisp
      End Get
      Set(ByVal Value As Int32)
        If Value < 0 Then Value = -1
        _fkDisp = Value
      End Set
    End Property

    <QuavitoHandleTlv(202505, KsTlvBinDataTypes.ksTypeString)>
    Public Property orgPersID() As String  ' fkPersID in Umsatz
      Get
        Return _orgPersID
      End Get
      Set(ByVal Value As String)
        ' Nothing or long input is handled by QuavitoTools.StringTrim with a 16 limit; the same
        ' rule applies to orgTaxiID.
        _orgPersID = QuavitoTools.StringTrim(Value, 16)
      End Set
    End Property

    <QuavitoHandleTlv(202506, KsTlvBinDataTypes.ksTypeString)>
    Public Property orgTaxiID() As String  ' Original Taxi ID 
      Get
        Return _orgTaxiID
      End Get
      Set(ByVal Value As String)
        _orgTaxiID = QuavitoTools.StringTrim(Value, 16)
      End Set
    End Property

#End Region

#Region "Properties above main data fields"
    <QuavitoHandleTlv(202507, KsTlvBinDataTypes.ksTypeDateTime)>
    Public Property Start() As Date ' Date, Time of begin
      Get
        Return _Start
      End Get
      Set(ByVal Value As Date)
        ' Every assigned date passes through DateConditioning, but BinaryFormatter writes fields
        ' directly, so deserialized dates skip this step, as they skip every other setter rule
        ' here.
        _Start = QuavitoGlobalConsts.DateConditioning(Value)
      End Set
    End Property

    <QuavitoHandleTlv(202508, KsTlvBinDataTypes.ksTypeDateTime)>
    Public Property [End]() As Date ' Date, Time of completion
      Get
        Return _Ende
      End Get
      Set(ByVal Value As Date)
        _Ende = QuavitoGlobalConsts.DateConditioning(Value)
      End Set
    End Property

    <QuavitoHandleTlv(202509, KsTlvBinDataTypes.ksTypeDecimal)>
    Property kmOcc() As Decimal ' Occupied distance
      Get
        Return Me._kmOcc
      End Get
      Set(ByVal value As Decimal)
        ' Negative occupied distance is stored as 0.
        If value < 0D Then value = 0D
        Me._kmOcc = value
      End Set
    End Property

    <QuavitoHandleTlv(202510, KsTlvBinDataTypes.ksTypeDecimal)>
    Property kmEmpty() As Decimal ' Empty distance
      Get
        Return Me._kmEmpty
      End Get
      Set(ByVal value As Decimal)
        If value < 0D Then value = -1D
        Me._kmEmpty = value
      End Set
    End Property

    <QuavitoHandleTlv(202511, KsTlvBinDataTypes.ksTypeDecimal)>
    Property Price() As Decimal
      Get
        Return Me._Price
      End Get
      Set(ByVal value As Decimal)
        If value < 0D Then value = 0D
        Me._Price = value
      End Set
    End Property

    <QuavitoHandleTlv(202512, KsTlvBinDataTypes.ksTypeDecimal)>
    Property PriceCorr() As Decimal
      Get
        Return Me._PriceCorr
      End Get
      Set(ByVal value As Decimal)
        ' No clamping: the correction may be negative, unlike Price, which refuses negatives.
        Me._PriceCorr = value
      End Set
    End Property

    <QuavitoHandleTlv(202513, KsTlvBinDataTypes.ksTypeDecimal)>
    Property PriceCorrVat() As Decimal
      Get
        Return Me._PriceCorrVAT
      End Get
      Set(ByVal value As Decimal)
        Me._PriceCorrVAT = value
      End Set
    End Property

    <QuavitoHandleTlv(202514, KsTlvBinDataTypes.ksTypeDecimal)>
    Property [VAT]() As Decimal
      Get
        Return Me._VAT
      End Get
      Set(ByVal value As Decimal)
        If value < 0D Then value = 0D
        Me._VAT = value
      End Set
    End Property

    <QuavitoHandleTlv(202515, KsTlvBinDataTypes.ksTypeDecimal)>
    Property VatRate() As Decimal
      Get
        Return Me._VatRate
      End Get
      Set(ByVal value As Decimal)
        If value < 0D Then value = 0D
        Me._VatRate = value
      End Set
    End Property

    <QuavitoHandleTlv(202516, KsTlvBinDataTypes.ksTypeSignedLong)>
    Property VatIDX() As Int32
      Get
        Return Me._VatIDX
      End Get
      Set(ByVal value As Int32)
        ' Out-of-range index resets to 0, so VatIDX = 7 stores 0 and VatIDX = 6 stores 6.
        Select Case value
          Case Is < 0 : Me._VatIDX = 0
          Case Is > 6 : Me._VatIDX = 0
          Case Else
            Me._VatIDX = value
        End Select
      End Set
    End Property

    <QuavitoHandleTlv(202517, KsTlvBinDataTypes.ksTypeDecimal)> Property ScChrge() As Decimal
      Get
        Return Me._ScChrge
      End Get
      Set(ByVal value As Decimal)
        If value < 0D Then value = 0D
        Me._ScChrge = value
      End Set
    End Property

    <QuavitoHandleTlv(202518, KsTlvBinDataTypes.ksTypeDecimal)> Property ScCorr() As Decimal
      Get
        Return Me._ScCorr
      End Get
      Set(ByVal value As Decimal)
        ' Like PriceCorr, the service-charge correction and its VAT keep negative values.
        Me._ScCorr = value
      End Set
    End Property

    <QuavitoHandleTlv(202519, KsTlvBinDataTypes.ksTypeDecimal)> Property ScCorrVat() As Decimal
      Get
        Return Me._ScCorrVAT
      End Get
      Set(ByVal value As Decimal)
        Me._ScCorrVAT = value
      End Set
    End Property

    <QuavitoHandleTlv(202520, KsTlvBinDataTypes.ksTypeDecimal)>
    Property VATsc() As Decimal
      Get
        Return Me._VATsc
      End Get
      Set(ByVal value As Decimal)
        If value < 0D Then value = 0D
        Me._VATsc = value
      End Set
    End Property

    <QuavitoHandleTlv(202521, KsTlvBinDataTypes.ksTypeDecimal)>
    Property VatRateSC() As Decimal
      Get
        Return Me._VatRateSC
      End Get
      Set(ByVal value As Decimal)
        If value < 0D Then value = 0D
        Me._VatRateSC = value
      End Set
    End Property

    <QuavitoHandleTlv(202522, KsTlvBinDataTypes.ksTypeSignedLong)>
    Property VatIDXsc() As Int32
      Get
        Return Me._VatIdxSC
      End Get
      Set(ByVal value As Int32)
        ' Same 0..6 rule as VatIDX, applied to the service-charge VAT index.
        Select Case value
          Case Is < 0 : Me._VatIdxSC = 0
          Case Is > 6 : Me._VatIdxSC = 0
          Case Else
            Me._VatIdxSC = value
        End Select
      End Set
    End Property

    <QuavitoHandleTlv(202523, KsTlvBinDataTypes.ksTypeDecimal)>
    Property Tip() As Decimal
      Get
        Return Me._Tip
      End Get
      Set(ByVal value As Decimal)
        If value < 0D Then value = 0D
        Me._Tip = value
      End Set
    End Property

    <QuavitoHandleTlv(202524, KsTlvBinDataTypes.ksTypeBoolean)>
    Property SeatCon() As Boolean
      Get
        Return Me._SeatCon
      End Get
      Set(ByVal value As Boolean)
        Me._SeatCon = value
      End Set
    End Property

    <QuavitoHandleTlv(202525, KsTlvBinDataTypes.ksTypeSignedLong)>
    Property cWeekDayE() As Integer
      Get
        Return Me._cWeekDayE
      End Get
      Set(ByVal value As Integer)
        ' Accepts 0..7 inclusive; -1 or 8 become 0.
        Select Case value
          Case Is < 0 : Me._cWeekDayE = 0
          Case Is > 7 : Me._cWeekDayE = 0
          Case Else
            Me._cWeekDayE = value
        End Select
      End Set
    End Property

    <QuavitoHandleTlv(202526, KsTlvBinDataTypes.ksTypeBoolean)>
    Property cIsHolidayE() As Boolean
      Get
        Return Me._cIsHoliDayE
      End Get
      Set(ByVal value As Boolean)
        Me._cIsHoliDayE = value
      End Set
    End Property

    <QuavitoHandleTlv(202527, KsTlvBinDataTypes.ksTypeSignedLong)>
    Property cTimeSliceE() As Integer
      Get
        Return Me._cTimeSliceE
      End Get
      Set(ByVal value As Integer)
        ' Accepts 0..96; anything outside becomes -1, so 97 stores -1 while 96 is kept.
        Select Case value
          Case Is < 0 : Me._cTimeSliceE = -1
          Case Is > 96 : Me._cTimeSliceE = -1
          Case Else
            Me._cTimeSliceE = value
        End Select
      End Set
    End Property

    <QuavitoHandleTlv(202528, KsTlvBinDataTypes.ksTypeSignedLong)>
    Property cWeekDayS() As Integer
      Get
        Return Me._cWeekDayS
      End Get
      Set(ByVal value As Integer)
        Select Case value
          Case Is < 0 : Me._cWeekDayS = 0
          Case Is > 7 : Me._cWeekDayS = 0
          Case Else
            Me._cWeekDayS = value
        End Select
      End Set
    End Property

    <QuavitoHandleTlv(202529, KsTlvBinDataTypes.ksTypeBoolean)>
    Property cIsHolidayS() As Boolean
      Get
        Return Me._cIsHoliDayS
      End Get
      Set(ByVal value As Boolean)
        Me._cIsHoliDayS = value
      End Set
    End Property

    <QuavitoHandleTlv(202530, KsTlvBinDataTypes.ksTypeSignedLong)>
    Property cTimeSliceS() As Integer
      Get
        Return Me._cTimeSliceS
      End Get
      Set(ByVal value As Integer)
        Select Case value
          Case Is < 0 : Me._cTimeSliceS = -1
          Case Is > 96 : Me._cTimeSliceS = -1
          Case Else
            Me._cTimeSliceS = value
        End Select
      End Set
    End Property

    <QuavitoHandleTlv(202531, KsTlvBinDataTypes.ksTypeSignedLong)>
    Property cLasting() As Integer
      Get
        Return Me._cLasting
      End Get
      Set(ByVal value As Integer)
        ' Accepts 0..86400; values outside become 0, not the nearest bound.
        Select Case value
          Case Is < 0 : Me._cLasting = 0
          Case Is > 86400 : Me._cLasting = 0
          Case Else
            Me._cLasting = value
        End Select
      End Set
    End Property

    <QuavitoHandleTlv(202532, KsTlvBinDataTypes.ksTypeString)>
    Property AddData1() As String
      Get
        Return Me._AddData1
      End Get
      Set(ByVal value As String)
        ' Concatenating with String.Empty turns Nothing into "" before Trim, so assigning Nothing
        ' cannot throw; unlike AddData1Fmt there is no length limit.
        Me._AddData1 = (String.Empty & value).Trim
      End Set
    End Property

    <QuavitoHandleTlv(202533, KsTlvBinDataTypes.ksTypeString)>
    Property AddData1Fmt() As String
      Get
        Return Me._AddData1Fmt
      End Get
      Set(ByVal value As String)
        ' The format strings are limited to 64 via QuavitoTools.StringTrim.
        Me._AddData1Fmt = QuavitoTools.StringTrim(value, 64)
      End Set
    End Property

    <QuavitoHandleTlv(202534, KsTlvBinDataTypes.ksTypeString)>
    Property AddData2() As String
      Get
        Return Me._AddData2
      End Get
      Set(ByVal value As String)
        Me._AddData2 = (String.Empty & value).Trim
      End Set
    End Property

    <QuavitoHandleTlv(202535, KsTlvBinDataTypes.ksTypeString)>
    Property AddData2Fmt() As String
      Get
        Return Me._AddData2Fmt
      End Get
      Set(ByVal value As String)
        Me._AddData2Fmt = QuavitoTools.StringTrim(value, 64)
      End Set
    End Property

    <QuavitoHandleTlv(202536, KsTlvBinDataTypes.ksTypeString)>
    Property Comment() As String
      Get
        Return Me._Bem
      End Get
      Set(ByVal value As String)
        ' The Comment property is backed by _Bem; same Nothing-to-empty and trim rule as AddData1.
        Me._Bem = (String.Empty & value).Trim
      End Set
    End Property

    <QuavitoHandleTlv(202537, KsTlvBinDataTypes.ksTypeBoolean)>
    Property IsDeleted() As Boolean
      Get
        Return _Deleted
      End Get
      Set(ByVal value As Boolean)
        Me._Deleted = value
      End Set
    End Property

#End Region

#Region "Properties transient control"

    ''' <summary>
    ''' Selects the ToString format (0 default, 1 short, 2 with currency); not TLV-tagged, not
    ''' hashed, and not serialized.
    ''' </summary>
    Public Property DisplayMode() As Int32
      Get
        Return Me._DiplMode
      End Get
      Set(ByVal value As Int32)
        Me._DiplMode = value
      End Set
    End Property

    Public Property RdType() As Int32
      Get
        Return Me._RDType
      End Get
      Set(ByVal value As Int32)
        Me._RDType = value
      End Set
    End Property

#End Region


    ''' <summary>
    ''' Declared outside the regions with no hash or TLV attribute, so RdName changes never affect
    ''' HasDataChanged; it is serialized.
    ''' </summary>
    Dim _RDName As String = String.Empty
    ''' <summary>
    ''' Setter converts Nothing to "" and trims, as the other free-text properties do.
    ''' </summary>
    Public Property RdName() As String
      Get
        Return Me._RDName
      End Get
      Set(ByVal value As String)
        Me._RDName = (String.Empty & value).Trim
      End Set
    End Property

#Region "db access base methods"

    Public Overrides Function GetRowHashCode() As String
      ' Hashes the whole instance with CRC64 and returns it as Base64, so the result is a string
      ' comparable with RowHash.
      Return QuavitoDataAccHashing.GetQuavitoHashB64(Me, QuavitoHashTypes.CRC64)
    End Function

    Public Overrides Function HasDataChanged() As Boolean
      ' Reports a change when the current hash differs from the stored RowHash; RowHash must not
      ' be Nothing, since Equals is called on it.
      Return Not (RowHash.Equals(GetRowHashCode))
    End Function

#End Region

#Region "other methods"

    Public Overrides Function ToString() As String
      ' The "/" and ":" in the date pattern and the grouping in "#,##0.00" follow the current
      ' culture; with a Price of 1234.5 and en-US settings, mode 1 gives "Fht <start> -> 1,234.50"
      ' and mode 2 appends " €" after "Fahrt <start> / 1,234.50".
      Select Case Me._DiplMode
        Case 0 ' Default
          Return MyBase.ToString
        Case 1 ' without currency
          Return ("Fht " & Me._Start.ToString("dd/MM/ HH:mm") & " -> " & Me._Price.ToString("#,##0.00"))
        Case 2
          Return ("Fahrt " & Me._Start.ToString("dd/MM/ HH:mm") & " / " & Me._Price.ToString("#,##0.00") & " €")
        Case Else
          Return MyBase.ToString
      End Select
    End Function

    ''' <summary>
    ''' Deep copy by serializing into memory and reading back; no binder is set because the bytes
    ''' come from this instance. Any exception yields Nothing, and the copy's DisplayMode is 0.
    ''' </summary>
    Public Function MyClone() As QuavitoTripItem
      SyncLock _thrdObj
        Try
          Dim MyBFR As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
          Dim MyMS As New System.IO.MemoryStream()
          MyBFR.Serialize(MyMS, Me)
          ' The stream must be rewound, or Deserialize would start reading at the end of the bytes
          ' just written.
          MyMS.Position = 0
          Return CType(MyBFR.Deserialize(MyMS), QuavitoTripItem)
        Catch ex As Exception
          Return Nothing
        End Try
      End SyncLock
    End Function

    ''' <summary>
    ''' Produces the same serialized bytes as MyClone, but returns them as Base64; Deserial(String)
    ''' reverses this. Failure returns String.Empty instead of Nothing.
    ''' </summary>
    Public Function MyCloneStrB64() As String
      SyncLock _thrdObj
        Try
          Dim MyBFR As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
          Dim MyMS As New System.IO.MemoryStream()
          MyBFR.Serialize(MyMS, Me)
          MyMS.Position = 0
          Return Convert.ToBase64String(MyMS.ToArray())
        Catch ex As Exception
          Return String.Empty
        End Try
      End SyncLock
    End Function

    Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoTripItem
      Try
        ' Invalid Base64 raises FormatException, which is caught and turned into Nothing.
        Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoTripItem
      Try
        ' A Nothing array makes the MemoryStream constructor throw; the catch turns that into
        ' Nothing.
        Return Deserial(New System.IO.MemoryStream(Data))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' All overloads end here, so every deserialization runs through TripItemBinder.
    ''' </summary>
    Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As QuavitoTripItem
      Try
        Dim MyBFR As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        MyBFR.Binder = New TripItemBinder()
        ' Rewinds first, so the whole stream is read no matter where the caller left its position.
        MS.Position = 0
        ' A payload whose root is another permitted type fails the CType, and that also returns
        ' Nothing.
        Return CType(MyBFR.Deserialize(MS), QuavitoTripItem)
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Resolves each type named in the payload and permits only types from this class's assembly or
    ''' QuavitoDbAccBase's assembly, plus Object, primitives, String, Decimal and Date.
    ''' </summary>
    Private NotInheritable Class TripItemBinder
      Inherits System.Runtime.Serialization.SerializationBinder
      Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        ' Passing False makes an unresolvable name return Nothing instead of throwing, and the
        ' check below then rejects it.
        Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
        If t IsNot Nothing AndAlso (t.Assembly Is GetType(QuavitoTripItem).Assembly OrElse t.Assembly Is GetType(QuavitoDbAccBase).Assembly OrElse t Is GetType(Object) OrElse t.IsPrimitive OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(Date)) Then
          Return t
        End If
        ' Any other type ends deserialization with SerializationException, which Deserial catches
        ' and turns into Nothing.
        Throw New System.Runtime.Serialization.SerializationException("Type not permitted: " & typeName)
      End Function
    End Class

#End Region

  End Class


End Namespace
