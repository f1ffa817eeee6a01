Imports Weltenor.Common.TimTlv

Namespace ShiftTripMovement
  ''' <summary>
  ''' Shared structure named <see cref="TmxShiftRepairItem">TmxShiftRepairItem</see> <BR/>
  ''' ............. <BR/>
  ''' The following Database structure is used:<BR/>
  ''' ............. <BR/>
  ''' Name            Type          Default   Index
  ''' --------------- ------------- --------- ------------------------------- <BR/>
  ''' ItemID          int                     <b>Primary </b> NOT NULL AUTO_INCREMENT 	 	 
  ''' IsShiftStart    int            1      	<b>with fk </b> NOT NULL<BR/>
  ''' shiftDbID       int                     	<b>with IsShiftStart </b> NOT NULL<BR/>
  ''' RawDataType     int                      <b>with IsShiftStart </b> NOT NULL<BR/>
  ''' fkRawDataID     int                      <b>with shiftDbID </b> NOT NULL<BR/>
  ''' fkTaxiID        int                      <b>with IsShiftStart <BR/></b> <BR/>
  ''' fkPersID        int                      <b>with IsShiftStart <BR/></b> <BR/> 
  ''' fkTarifID       int                      <b>with IsShiftStart <BR/></b> <BR/>                             
  ''' EvtDate         bigint                   NOT NULL     <BR/>
  ''' SeqNrTrns       bigint         0                     <BR/>
  ''' SeqNrRept       bigint         0                     <BR/>
  ''' TrnsSqFrom      bigint         Null                  <BR/>
  ''' TrnsSqUpTo      bigint         Null                  <BR/>
  ''' ShiftTypeDB     int                      NOT NULL     <BR/>
  ''' StartDate       bigint                   NOT NULL     <BR/>
  ''' TpID            nvarchar(16)             NOT NULL     <BR/>
  ''' TpIdNr          int                      NOT NULL     <BR/>
  ''' KmTot           decimal(8,2)             NOT NULL     <BR/>
  ''' KmTotOF         decimal(8,2)   100000    NOT NULL     <BR/>
  ''' KmBes           decimal(8,2)             NOT NULL     <BR/>
  ''' KmBesOF         decimal(8,2)   100000    NOT NULL     <BR/>
  ''' FahrPr          decimal(12,4)            NOT NULL     <BR/>
  ''' FahrPrOF        decimal(12,4)  10000    NOT NULL     <BR/>
  ''' AnzTour         int                      NOT NULL     <BR/>
  ''' AnzTourOF       int            100000    NOT NULL     <BR/>
  ''' Zuschlg         decimal(12,4)            NOT NULL     <BR/>
  ''' ZuschlgOF       decimal(12,4)  10000     NOT NULL     <BR/>
  ''' RawDriver       nvarchar(16)             NOT NULL     <BR/>
  ''' UmsatzU1 ....6  decimal(12,4)            	NOT NULL     <BR/>
  ''' ID              int                      NOT NULL     <BR/>
  ''' </summary>
  Partial Public Class TmxShiftRepairItem

    ''' <summary>
    ''' Each constant is the line prefix of one field in the text format of ToDataString and
    ''' FromDataString. The trailing colon keeps prefixes apart, so "KmTot:" never matches a
    ''' "KmTotOF:" line. Renaming a constant changes the format and the hash of unchanged data.
    ''' </summary>
    Const cIsShiftStart = "IsShiftStart:"
    Const cshiftDbID = "shiftDbID:"
    Const cRawDataType = "RawDataType:"
    Const cfkTaxiID = "fkTaxiID:"
    Const cfkPersID = "fkPersID:"
    Const cfkTarifID = "fkTarifID:"
    Const cfkRawDataID = "fkRawDataID:"
    Const cSeqNrTrns = "SeqNrTrns:"
    Const cSeqNrRept = "SeqNrRept:"
    Const cTrnsSqFrom = "TrnsSqFrom:"
    Const cTrnsSqUpTo = "TrnsSqUpTo:"
    Const cEvtDate = "EvtDate:"
    Const cShiftTypeDB = "ShiftTypeDB:"
    Const cStartDate = "StartDate:"
    Const cRawDriver = "RawDriver:"

    Const cTpID = "TpID:"
    Const cTpIdNr = "TpIdNr:"
    Const cKmTot = "KmTot:"
    Const cKmTotOF = "KmTotOF:"
    Const cKmBes = "KmBes:"
    Const cKmBesOF = "KmBesOF:"
    Const cFahrPr = "FahrPr:"
    Const cFahrPrOF = "FahrPrOF:"
    Const cAnzTour = "AnzTour:"
    Const cAnzTourOF = "AnzTourOF:"
    Const cZuschlg = "Zuschlg:"
    Const cZuschlgOF = "ZuschlgOF:"
    Const cUmsatzU = "UmsatzU:"


    ''' <summary>
    ''' Kept as 0 or 1 so the text format writes a number. Any other nonzero value read back by
    ''' FromDataString still counts as True.
    ''' </summary>
    Private _IsShiftStart As Integer = 0
    Private _shiftDbID As Integer

    Private _RawDataType As Integer '            raw data type-->  0 = old filetype   1 = DAP-tlv    2 = FFU
    Private _fkTaxiID As Integer    '            Tabelle tmxTaxis Primärschlüssel: ItemID (Taxinr.)
    Private _fkPersID As Integer    '            Tabelle tmxPersonal Primärschlüssel: ItemID
    Private _fkTarifID As Integer   '            Tabelle tmxTarif Primärschlüssel: ItemID nicht gesetzt = 0
    Private _fkRawDataID As Integer

    Private _SeqNrTrns As Long = 0    ' transsaction lfd nr. empfangen
    Private _SeqNrRept As Long = 0      'list( seqnr. der Folge [dieser tlv wurde >>1<< Mal empfangen].. beim Nummeriert der Schichtbericht. -> ItemNr im tmxRawDataDAP_TLV )

    Private _TrnsSqFrom As Long = 0
    Private _TrnsSqUpTo As Long = 0

    Private _EvtDate As Date  'date-time yymmddhhnnss (LocDateTime) of report as will stored to database .. from 2000/01/01 - 2099/12/31

    Private _ShiftTypeDB As Integer
    Private _StartDate As Date 'solange keine Schicht offen ist = normal

    Private _RawDriver As String = String.Empty

    Private _TpID As String = String.Empty
    Private _TpIdNr As Integer
    Private _KmTot As Decimal
    ''' <summary>
    ''' The overflow fields start with these defaults and are written out with them unless set.
    ''' FromTimData never sets them.
    ''' </summary>
    Private _KmTotOF As Decimal = 100000
    Private _KmBes As Decimal
    Private _KmBesOF As Decimal = 100000
    Private _FahrPr As Decimal
    Private _FahrPrOF As Decimal = 10000
    Private _AnzTour As Integer
    Private _AnzTourOF As Integer = 100000
    Private _Zuschlg As Decimal
    Private _ZuschlgOF As Decimal = 10000

    ''' <summary>
    ''' Seven slots, 0 to 6. FromTimData, ToDataString and FromDataString only use 1 to 6, so a
    ''' value in slot 0 is neither filled nor saved.
    ''' </summary>
    Private _UmsatzU(6) As Decimal

#Region "Properties"


    ''' <summary>
    ''' in some classes it is needed to have a kind of ClassName in XML
    ''' </summary>
    ''' <remarks>Use this field to write a xml file to DB</remarks>
    ReadOnly Property DbDataFormat() As String
      Get
        Return "TmxShiftRepairData"
      End Get
    End Property


    Public Property IsShiftStart() As Boolean ' first / start record in the database ...
      Get
        Return (_IsShiftStart <> 0)
      End Get
      Set(ByVal value As Boolean)
        If (value) Then _IsShiftStart = 1 Else _IsShiftStart = 0
      End Set
    End Property

    Public Property ShiftDbID() As Integer ' Database ID of the first / start record .. AnzTour = 0
      Get
        Return _shiftDbID
      End Get
      Set(value As Integer)
        _shiftDbID = value
      End Set
    End Property



    Public Property RawDataType() As Integer     '            raw data type-->  0 = old filetype   1 = DAP-tlv    2 = FFU
      Get
        Return _RawDataType
      End Get
      Set(ByVal value As Integer)
        _RawDataType = value
      End Set
    End Property

    Public Property fkTaxiID() As Integer        '            Tabelle tmxTaxis Primärschlüssel: ItemID (Taxinr.)
      Get
        Return _fkTaxiID
      End Get
      Set(ByVal value As Integer)
        _fkTaxiID = value
      End Set
    End Property

    Public Property fkPersID() As Integer        '            Tabelle tmxPersonal Primärschlüssel: ItemID
      Get
        Return _fkPersID
      End Get
      Set(ByVal value As Integer)
        _fkPersID = value
      End Set
    End Property

    Public Property fkTarifID() As Integer       '            Tabelle tmxTarif Primärschlüssel: ItemID nicht gesetzt = 0
      Get
        Return _fkTarifID
      End Get
      Set(ByVal value As Integer)
        _fkTarifID = value
      End Set
    End Property

    Public Property fkRawDataID() As Integer
      Get
        Return _fkRawDataID
      End Get
      Set(ByVal value As Integer)
        _fkRawDataID = value
      End Set
    End Property

    Public Property SequenzNrTransaction() As Long ' transsaction lfd nr. empfangen
      Get
        Return _SeqNrTrns
      End Get
      Set(ByVal value As Long)
        _SeqNrTrns = value
        ' Negative values become 0. FromDataString writes the field directly and skips this clamp,
        ' as it does for SequenzNrReport.
        If _SeqNrTrns < 0 Then _SeqNrTrns = 0
      End Set
    End Property  ' as higher as better 


    Public Property SequenzNrReport() As Long 'list( seqnr. der Folge [dieser tlv wurde >>1<< Mal empfangen].. beim Nummeriert der Schichtbericht. -> ItemNr im tmxRawDataDAP_TLV )
      Get
        Return _SeqNrRept
      End Get
      Set(ByVal value As Long)
        _SeqNrRept = value
        If _SeqNrRept < 0 Then _SeqNrRept = 0
      End Set
    End Property  'as higher as worse 


    Public Property TransActnSqNrFrom() As Long
      Get
        Return _TrnsSqFrom
      End Get
      Set(ByVal value As Long)
        _TrnsSqFrom = value
      End Set
    End Property


    Public Property TransActnSqNrUpTo() As Long
      Get
        Return _TrnsSqUpTo
      End Get
      Set(ByVal value As Long)
        _TrnsSqUpTo = value
      End Set
    End Property

    Public Property EventDate() As Date  'date-time yymmddhhnnss (LocDateTime) of report as will stored to database
      Get
        Return _EvtDate
      End Get
      Set(ByVal value As Date)
        ' Years before 2000 become 1 Jan 1900 and years after 2099 become 1 Jan 2100. For example,
        ' an unset Date (year 1) is stored as 1 Jan 1900. Only 2000 to 2099 keep their value.
        ' FromDataString writes the field directly and skips this.
        Dim tYear As Integer = value.Year
        If tYear < 2000 Then
          _EvtDate = #1/1/1900#
        ElseIf tYear > 2099 Then
          _EvtDate = #1/1/2100#
        Else
          _EvtDate = value
        End If
      End Set
    End Property
    Public Property ShiftTypeDB() As Integer 'solange keine Schicht offen ist = normal
      Get
        Return _ShiftTypeDB
      End Get
      Set(ByVal value As Integer)
        _ShiftTypeDB = value
      End Set
    End Property
    Public Property StartDate() As Date 'solange keine Schicht offen ist = normal
      Get
        Return _StartDate
      End Get
      Set(ByVal value As Date)
        ' Same year clamp as EventDate, also skipped by FromDataString.
        Dim tYear As Integer = value.Year
        If tYear < 2000 Then
          _StartDate = #1/1/1900#
        ElseIf tYear > 2099 Then
          _StartDate = #1/1/2100#
        Else
          _StartDate = value
        End If
      End Set
    End Property

    ''' <summary>
    ''' the raw driver read with the report
    ''' </summary>
    ''' <remarks>nvarchar(16)</remarks>
    Public Property RawDriver() As String
      Get
        Return _RawDriver
      End Get
      Set(ByVal value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string. Padding to 16 before
        ' Substring lets short input pass without an exception. The result is cut to 16 characters
        ' and then trimmed. For example, "  AB12" gives "AB12", and a 20-character name keeps its
        ' first 16 less edge spaces, which fits nvarchar(16). FromDataString writes the field
        ' directly without this cut.
        _RawDriver = (String.Empty + value).PadRight(16).Substring(0, 16).Trim()
      End Set
    End Property

    Public Property TpID() As String          '            sa nvarchar(16)     NOT NULL    ' Tidentifikationsnummer >>JG0134<< 
      Get
        Return _TpID
      End Get
      Set(ByVal value As String)
        ' Same 16-character cut and trim as RawDriver. FromDataString also goes through this
        ' setter.
        _TpID = (String.Empty + value).PadRight(16).Substring(0, 16).Trim()
      End Set
    End Property


    Public Property TpIdNr() As Integer         '            int NOT NULL     'nur die Zahl/Nummer aus /JG0134/ 
      Get
        Return _TpIdNr
      End Get
      Set(ByVal value As Integer)
        _TpIdNr = value
      End Set
    End Property

    Public Property KmTotal() As Decimal           '            numeric(8,2) NOT NULL     A_D Kilometer gesamt KmBF KmT
      Get
        Return _KmTot
      End Get
      Set(ByVal value As Decimal)
        _KmTot = value
      End Set
    End Property
    Public Property KmTotalOverfl() As Decimal 'overflow count
      Get
        Return _KmTotOF
      End Get
      Set(ByVal value As Decimal)
        _KmTotOF = value
      End Set
    End Property
    Public Property KmBesetzt() As Decimal           '            numeric(8,2) NOT NULL     A_B Kilometer mit Passagier KmB
      Get
        Return _KmBes
      End Get
      Set(ByVal value As Decimal)
        _KmBes = value
      End Set
    End Property
    Public Property KmBesetztOverfl() As Decimal 'overflow count
      Get
        Return _KmBesOF
      End Get
      Set(ByVal value As Decimal)
        _KmBesOF = value
      End Set
    End Property
    Public Property FahrPreis() As Decimal           '            numeric(12,4) NOT NULL     A_F Fahrpreis ges    $ 0000000000.0123
      Get
        Return _FahrPr
      End Get
      Set(ByVal value As Decimal)
        _FahrPr = value
      End Set
    End Property
    Public Property FahrPreisOverfl() As Decimal 'overflow count
      Get
        Return _FahrPrOF
      End Get
      Set(ByVal value As Decimal)
        _FahrPrOF = value
      End Set
    End Property
    Public Property Touren() As Integer           '            int NOT NULL     A_A Anzahl Fahrten
      Get
        Return _AnzTour
      End Get
      Set(ByVal value As Integer)
        _AnzTour = value
      End Set
    End Property
    Public Property TourenOverfl() As Integer 'overflow count
      Get
        Return _AnzTourOF
      End Get
      Set(ByVal value As Integer)
        _AnzTourOF = value
      End Set
    End Property
    Public Property Zuschlag() As Decimal           '            numeric(12,4) NOT NULL     A_Z Zuschlag gesamt  $ 0000000000.0123
      Get
        Return _Zuschlg
      End Get
      Set(ByVal value As Decimal)
        _Zuschlg = value
      End Set
    End Property
    Public Property ZuschlagOverfl() As Decimal 'overflow count
      Get
        Return _ZuschlgOF
      End Get
      Set(ByVal value As Decimal)
        _ZuschlgOF = value
      End Set
    End Property


    ''' <summary>
    ''' This is the default property, so Me(i) addresses it. Valid indexes are 0 to 6. Outside that
    ''' range the exception is swallowed, the getter returns 0 and the setter does nothing.
    ''' </summary>
    Default Public Property UmsatzUhr(ByVal UstIdx As Integer) As Decimal
      ' Poskts(i)        in decimal PosKtsU[0...6]  numeric(12,4) NOT NULL    $ 0000000000.0123  sd. payMoney
      Get
        Try
          UmsatzUhr = _UmsatzU(UstIdx)
        Catch ex As Exception

        End Try
      End Get
      Set(ByVal value As Decimal)
        Try
          _UmsatzU(UstIdx) = value
        Catch ex As Exception

        End Try
      End Set
    End Property

#End Region

    ''' <summary> calls the function <see cref="FromTimData(TmxTimShiftItem)">FromTimData(TmxTimShiftItem)</see>
    ''' after decoding the TimXml string</summary>
    Public Function FromTimData(ByVal TimXml As String) As Boolean
      Try
        ' Returns False when decoding fails or anything throws. If decoding fails, no field is
        ' changed.
        FromTimData = True

        Dim tShift As New TmxTimShiftItem

        If tShift.DecodeData(TimXml, True) Then
          FromTimData = FromTimData(tShift)
        Else
          FromTimData = False
        End If
      Catch ex As Exception
        FromTimData = False
      End Try
    End Function

    ''' <summary> fill private fields with the values
    ''' from a decoded-data Shift item (TimShiftReport) </summary>
    Public Function FromTimData(ByVal Shift As TmxTimShiftItem) As Boolean
      Try
        ' There is no rollback. Properties assigned before an exception keep their new values
        ' while the result is False.
        FromTimData = True

        With Shift

          ' Distances are divided by 1000, so 123456 becomes 123.456. The decimal(8,2) column
          ' holds only two decimals.
          KmTotal = .Distance / 1000
          ' The RawDriver setter cuts the value to 16 characters and trims it.
          RawDriver = .DriverRaw
          KmBesetzt = .HiredDistance / 1000

          Touren = .Hirings

          With .Report
            ' Only slots 1 to 6 are filled, matching the text format. A missing container leaves
            ' that slot's previous value.
            For tIdx = 1 To 6
              If .Container(tIdx) Is Nothing Then Continue For
              ' Net turnover per slot. For example, TurnOver 120.50 minus NegTurnOver 20.00 stores
              ' 100.50.
              Me(tIdx) = .Container(tIdx).TurnOver - .Container(tIdx).NegTurnOver
            Next

            ' Goes through the EventDate setter, so the year clamp applies.
            EventDate = .ReportDate
          End With

          ' Goes through the setter, so a negative number is stored as 0.
          SequenzNrReport = .SeqNrI32

          StartDate = .StartDate
          TpID = .TaxPayerID
          TpIdNr = .TaxPayerTimNrI32
          FahrPreis = .TotalFare

          Zuschlag = .TotalSupplements

          TransActnSqNrFrom = .Report.TransActSeqNrStart
          TransActnSqNrUpTo = .Report.TransActSeqNrEnde


        End With
      Catch ex As Exception
        FromTimData = False
      End Try
    End Function


  End Class
End Namespace
