' Holds one pay template record for a person and moves it between three forms: JSON text, a server
' command, and a SHA-1 fingerprint. Property setters enforce value ranges: dates are clamped to
' cMinDate..cMaxDate, the modification time is kept in UTC, and negative amounts become zero. On
' the way in, text goes to KsJsnObject and then SetItemDataFromJsnObj fills the fields. On the way
' out, SetJsnObjFromItemData builds a KsJsnObject that ToJsonText serializes. GetDallavelCmd and
' MakeMyHash read the same fields directly, so a new field must be added to each of these paths to
' travel everywhere.
Imports ObleZa.Common.Json

Namespace BLA
Public Class QuavitoBlaTmplData : Implements IKsJsnItem, IKsJsnConvert
#Region "constants"
  ''' <summary>
  ''' Passed to every date read and write in the JSON handler, so From, UpTo and DataTime use one
  ''' text format in both directions.
  ''' </summary>
  Private Const cDteFmt As String = "ISO8601"                   ' Format: "ISO8601" for date sequence Year,Month,Day
  ''' <summary>
  ''' cMinDate and cMaxDate bound the Von, Bis and DataTimeUTC setters; an out-of-range value is
  ''' replaced by the nearer bound rather than rejected.
  ''' </summary>
  Private Const cMinDate As Date = #1/1/1900#
  Private Const cMaxDate As Date = #1/1/2100#
  Private Const cEntryType As Integer = 2
#End Region

#Region "declarations"
  ' json names
  Private Const cNmeID          As String = "ID"            ' ID of running number
  ''' <summary>
  ''' These key strings are shared by the JSON object and the server command parameters, so changing
  ''' one changes both formats at once.
  ''' </summary>
  Private Const cNmefkPersID    As String = "fkPersID"      ' Foreign Key to Person/Employee 
  Private Const cNmeEntryType   As String = "EntryType"     ' Type of Entry BLA/GPT
  Private Const cNmeFrom        As String = "From"          ' From date
  Private Const cNmeUpTo        As String = "UpTo"          ' Upto date
  Private Const cNmeDataTime    As String = "DataTime"      ' date of last modifification
  Private Const cNmePaymPerHour As String = "PaymPerHour"   ' Paym per hour
  Private Const cNmeFeePercent  As String = "FeePercent"    ' Fee in percent
  Private Const cNmeIsFeePaym   As String = "IsFeePaym"     ' Paym per fee
  Private Const cNmeIsPaymNet   As String = "IsPaymNet"     ' Paym net or gross
  Private Const cNmeAddNight    As String = "AddNight"      ' Addition for night
  Private Const cNmeAddNightPlus      As String = "AddNightPlus"  ' Addition for night-extra
  Private Const cNmeAddSunday         As String = "AddSunday"     ' Addition for sunday
  Private Const cNmeAddHoliday        As String = "AddHoliday"    ' Addition for holiday
  Private Const cNmeAddXmas           As String = "AddXmax"       ' Addition for xmax etc.
  Private Const cNmeAddPrcSum         As String = "AddPrcSum"     ' max pct of total addition
  Private Const cNmeUseMVA            As String = "UseMVA"        ' use amount for MVA calculation
  Private Const cNmeAmountMVA08       As String = "AmountMVA08"   ' amount for 8 pct MVA
  Private Const cNmeAmountMVA14       As String = "AmountMVA14"   ' amount for 14 pct MVA
  Private Const cNmePercentUse        As String = "PercentUse"    ' using quits in percent
  Private Const cNmeAddNight2306      As String = "AddNight2306"
  Private Const cNmeAddNightMin2      As String = "AddNightMin2"
  Private Const cNmeCalcDutyStroke    As String = "CalcDutyStroke"
  Private Const cNmeDutyStrokeSec     As String = "DutyStrokeSec"
  Private Const cNmePrcAddition       As String = "PrcAddition"   ' add addition for addition
  Private Const cNmeKurzePause        As String = "KurzePause"
  Private Const cNmeDeleted           As String = "Deleted"
  Private Const cNmeIgnoreDates       As String = "IgnoreDates"
  Private Const cNmeIgnoreChges       As String = "IgnoreChges"

  ''' <summary>
  ''' The backing fields are read directly by MakeMyHash, GetDallavelCmd and the JSON writers;
  ''' setting them directly bypasses the clamping done in the property setters.
  ''' </summary>
  Private _ID As Integer                        'ID
  Private _fkPersID As Integer                  'fkPersID
  Private _EntryType As Integer                 'Type of entry (BLA/GPT)
  Private _From As Date                         'Valid from
  Private _UpTo As Date                         'Valid upTo
  ''' <summary>
  ''' Kept in UTC with Kind Utc when written through DataTimeUTC; DataTimeUnspec exposes the same
  ''' clock values without the Kind.
  ''' </summary>
  Private _DataTime As Date                     'Entry in DB
  Private _PaymPerHour As Decimal               'Stundenlohn
  Private _FeePercent As Decimal                'Provision von Umsatz
  Private _IsFeePaym As Boolean                 'Paym by fee?
  Private _IsPaymNet As Boolean                'Paym calcutated from net price?
  Private _AddNight As Decimal                  'addition Nacht
  Private _AddNightPlus As Decimal              'max addition Nacht plus
  Private _AddSunday As Decimal                 'addition for sunday 
  Private _AddHoliday As Decimal                'addition for holiidy 
  Private _AddXmas As Decimal                   'addition for x-mas etc
  Private _AddPrcSum As Decimal                 'max percent of gross
  Private _UseMVA As Boolean                    'MVA act
  Private _AmountMVA08 As Decimal               'Amount of gross MVA-pflichtig 8 %
  Private _AmountMVA14 As Decimal               'Amount of gross MVA-pflichtig 14%
  Private _PercentUse As Boolean                'using percent of quits
  Private _AddNight2306 As Boolean              'addition Nacht 23 - 06 Uhr
  Private _AddNightMin2 As Boolean              'minimum 2 hours addition Nacht
  Private _CalcDutyStroke As Boolean            'calculate duty stroke
  Private _DutyStrokeSec As Integer             'duty stroke sec
  Private _PrcAddition As Boolean               'calculate addition for additions
  Private _KurzePause As Boolean                'Kurze Pause Ja/Nein

#End Region

#Region "properties"
  Property ID() As Integer
    Get
      Return _ID
    End Get
    Set(ByVal value As Integer)
      _ID = value
    End Set
  End Property 'ID

  Property fkPersID() As Integer
    Get
      Return _fkPersID
    End Get
    Set(ByVal value As Integer)
      _fkPersID = value
    End Set
  End Property 'fkPersID

  Property EntryType() As Integer
    Get
      Return _EntryType
    End Get
    Set(ByVal value As Integer)
      _EntryType = value
    End Set
  End Property 'EntryType

  ' property From already in use!
  Property Von() As Date
    Get
      Return _From
    End Get
    Set(ByVal value As Date)
      ' The value is clamped into cMinDate..cMaxDate first, and only then is its time part
      ' dropped.
      Select Case value
        Case Is < cMinDate
          value = cMinDate
        Case Is > cMaxDate
          value = cMaxDate
      End Select
      ' Only the calendar day is kept; for example, an input at 14:30 is stored as midnight of the
      ' same day.
      _From = value.Date
    End Set
  End Property 'From

  ' property UpTo already in use!
  Property Bis() As Date
    Get
      Return _UpTo
    End Get
    Set(ByVal value As Date)
      ' Bis uses the same clamp-then-truncate rule as Von, so both ends of the validity range are
      ' whole days.
      Select Case value
        Case Is < cMinDate
          value = cMinDate
        Case Is > cMaxDate
          value = cMaxDate
      End Select
      _UpTo = value.Date
    End Set
  End Property 'UpTo

  Property DataTimeUTC() As DateTime
    Get
      Return _DataTime
    End Get
    Set(ByVal value As DateTime)
      ' Normalizes the Kind before clamping so that the stored value is always marked Utc,
      ' whatever the caller passes in.
      Select Case value.Kind
        Case DateTimeKind.Local       ' value is in local
          ' A Local value is shifted by the machine's UTC offset; at UTC+1, 10:00 local becomes
          ' 09:00 UTC.
          value = value.ToUniversalTime
        Case DateTimeKind.Utc         ' value is in UTC
        Case DateTimeKind.Unspecified ' value is in unknown, but presummably in UTC
          ' An Unspecified value keeps its clock digits and is only relabeled as Utc with no
          ' shift; DataTimeUnspec produces exactly this shape, so a JSON round trip does not move
          ' the time.
          value = New DateTime(value.Year, value.Month, value.Day, value.Hour, value.Minute, value.Second, value.Millisecond, DateTimeKind.Utc)
      End Select
      ' The Date comparison ignores Kind. The replacement bounds are built explicitly with
      ' DateTimeKind.Utc so that the Utc marking set above is not lost.
      Select Case value
        Case Is < cMinDate
          value = New DateTime(1900, 1, 1, 0, 0, 0, DateTimeKind.Utc)
        Case Is > cMaxDate
          value = New DateTime(2100, 1, 1, 0, 0, 0, DateTimeKind.Utc)
      End Select
      _DataTime = value
    End Set
  End Property 'DataTimeUTC

  ReadOnly Property DataTimeUnspec() As DateTime
    Get
      ' Copies the stored UTC clock values into a DateTime with Kind Unspecified;
      ' SetJsnObjFromItemData writes this form to JSON.
      Return New DateTime(_DataTime.Year, _DataTime.Month, _DataTime.Day,
                          _DataTime.Hour, _DataTime.Minute, _DataTime.Second, _DataTime.Millisecond,
                          DateTimeKind.Unspecified)
    End Get
  End Property 'DataTimeUnSpec

  ''' <summary>
  ''' Like every Decimal setter in this class, a negative input is stored as 0 and there is no upper
  ''' limit; setting -5 stores 0, and 12.5 is kept as given.
  ''' </summary>
  Property StdLohn() As Decimal
    Get
      Return _PaymPerHour
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _PaymPerHour = value
    End Set
  End Property 'StdLohn

  Property ProvisionPrz() As Decimal
    Get
      Return _FeePercent
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _FeePercent = value
    End Set
  End Property 'ProvisionPrz

  Property ZhlgPerProv() As Boolean
    Get
      Return _IsFeePaym
    End Get
    Set(ByVal value As Boolean)
      _IsFeePaym = value
    End Set
  End Property 'ZhlgPerProv

  Property ZhlgProvNetto() As Boolean
    Get
      Return _IsPaymNet
    End Get
    Set(ByVal value As Boolean)
      _IsPaymNet = value
    End Set
  End Property 'ZhlgProvNetto

  Property ZschlgNacht() As Decimal
    Get
      Return _AddNight
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _AddNight = value
    End Set
  End Property 'ZschlgNacht

  Property ZschlgNachtErh() As Decimal
    Get
      Return _AddNightPlus
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _AddNightPlus = value
    End Set
  End Property 'ZschlgNachtErh

  Property ZschlgSonntag() As Decimal
    Get
      Return _AddSunday
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _AddSunday = value
    End Set
  End Property 'ZschlgSonntag

  Property ZschlgFeiertag() As Decimal
    Get
      Return _AddHoliday
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _AddHoliday = value
    End Set
  End Property 'ZschlgFeiertag

  Property ZschlgWeihn() As Decimal
    Get
      Return _AddXmas
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _AddXmas = value
    End Set
  End Property 'ZschlgWeihn

  Property MaxProzent() As Decimal
    Get
      Return _AddPrcSum
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _AddPrcSum = value
    End Set
  End Property 'MaxProzent

  Property MvA() As Boolean
    Get
      Return _UseMVA
    End Get
    Set(ByVal value As Boolean)
      _UseMVA = value
    End Set
  End Property 'MvA

  Property MvABetrg08() As Decimal
    Get
      Return _AmountMVA08
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _AmountMVA08 = value
    End Set
  End Property 'MvABetrg08

  Property MvABetrg14() As Decimal
    Get
      Return _AmountMVA14
    End Get
    Set(ByVal value As Decimal)
      If value < 0 Then
        value = 0
      End If
      _AmountMVA14 = value
    End Set
  End Property 'MvABetrg14

  Property ProzentNutzen() As Boolean
    Get
      Return _PercentUse
    End Get
    Set(ByVal value As Boolean)
      _PercentUse = value
    End Set
  End Property 'ProzentNutzen

  Property Nacht2306() As Boolean
    Get
      Return _AddNight2306
    End Get
    Set(ByVal value As Boolean)
      _AddNight2306 = value
    End Set
  End Property 'Nacht2306

  Property NachtMin2Std() As Boolean
    Get
      Return _AddNightMin2
    End Get
    Set(ByVal value As Boolean)
      _AddNightMin2 = value
    End Set
  End Property 'NachtMin2Std

  Property ArbWegNutzen() As Boolean
    Get
      Return _CalcDutyStroke
    End Get
    Set(ByVal value As Boolean)
      _CalcDutyStroke = value
    End Set
  End Property 'ArbWegNutzen

  ''' <summary>
  ''' Same non-negative rule as the Decimal setters, here on an Integer count of seconds; -30 is
  ''' stored as 0.
  ''' </summary>
  Property ArbWegSek() As Integer
    Get
      Return _DutyStrokeSec
    End Get
    Set(ByVal value As Integer)
      If value < 0 Then
        value = 0
      End If
      _DutyStrokeSec = value
    End Set
  End Property 'ArbWegSek

  Property ZschlgAddieren() As Boolean
    Get
      Return _PrcAddition
    End Get
    Set(ByVal value As Boolean)
      _PrcAddition = value
    End Set
  End Property 'ZschlgAddieren

  Property KurzePause() As Boolean
    Get
      Return _KurzePause
    End Get
    Set(ByVal value As Boolean)
      _KurzePause = value
    End Set
  End Property 'KurzePause

#End Region

#Region "internals"
  ''' <summary>
  ''' Serializes the fields in a fixed order into memory and returns their SHA-1 digest, so two
  ''' records with equal fields give equal hashes. Reordering or adding writes changes every hash.
  ''' </summary>
  Public Function MakeMyHash() As Byte()
    Dim bWer As IO.BinaryWriter
    Dim ooMS As IO.MemoryStream
    Dim hash() As Byte

    Try
      ooMS = New IO.MemoryStream
      bWer = New IO.BinaryWriter(ooMS)
      hash = Nothing

      bWer.Write(_ID)
      bWer.Write(_fkPersID)
      bWer.Write(_EntryType)
      ' ToBinary encodes the Kind together with the ticks, so the same clock time marked Utc or
      ' Unspecified hashes differently.
      bWer.Write(_From.ToBinary)
      bWer.Write(_UpTo.ToBinary)
      bWer.Write(_DataTime.ToBinary)
      bWer.Write(_PaymPerHour)
      bWer.Write(_FeePercent)
      bWer.Write(_IsFeePaym)
      bWer.Write(_IsPaymNet)
      bWer.Write(_AddNight)
      bWer.Write(_AddNightPlus)
      bWer.Write(_AddSunday)
      bWer.Write(_AddHoliday)
      bWer.Write(_AddXmas)
      bWer.Write(_AddPrcSum)
      bWer.Write(_UseMVA)
      bWer.Write(_AmountMVA08)
      bWer.Write(_AmountMVA14)
      bWer.Write(_PercentUse)
      bWer.Write(_AddNight2306)
      bWer.Write(_AddNightMin2)
      bWer.Write(_CalcDutyStroke)
      bWer.Write(_DutyStrokeSec)
      bWer.Write(_PrcAddition)
      ' ComputeHash reads from the stream's current position; without rewinding, it would hash an
      ' empty remainder and give the same digest for every record.
      ooMS.Position = 0
      hash = New System.Security.Cryptography.SHA1Managed().ComputeHash(ooMS)
      bWer.Close()
      ooMS.Dispose()
      Return hash
    Catch ex As Exception
      ' On any failure the caller receives an empty array rather than Nothing, so a length check
      ' distinguishes failure from a real digest.
      Return New Byte() {}
    End Try
  End Function 'MakeMyHash

  ''' <summary>
  ''' Builds the server command that stores (with Delete: deletes) this template. Returns Nothing if building fails, so
  ''' callers must check before sending.
  ''' </summary>
  Public Function GetDallavelCmd(ByVal Delete As Boolean, ByVal IgnoreDates As Boolean, ByVal IgnoreChges As Boolean) As Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
    ' Parameters are added in the same order and under the same names as the JSON keys, followed
    ' by the three call flags.
    Dim DallavelCmd As Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand

    Try
      DallavelCmd = New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelCommand
      With DallavelCmd
        .Command = "SetEmplGPTData"                           ' name of DALLAVEL command
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeID, CObj(_ID)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmefkPersID, CObj(_fkPersID)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeEntryType, CObj(_EntryType)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeFrom, CObj(_From)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeUpTo, CObj(_UpTo)))
        ' Sends the stored value as it is, marked Utc, unlike the JSON writer, which sends the
        ' Unspecified copy.
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeDataTime, CObj(_DataTime)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmePaymPerHour, CObj(_PaymPerHour)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeFeePercent, CObj(_FeePercent)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeIsFeePaym, CObj(_IsFeePaym)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeIsPaymNet, CObj(_IsPaymNet)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAddNight, CObj(_AddNight)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAddNightPlus, CObj(_AddNightPlus)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAddSunday, CObj(_AddSunday)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAddHoliday, CObj(_AddHoliday)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAddXmas, CObj(_AddXmas)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAddPrcSum, CObj(_AddPrcSum)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeUseMVA, CObj(_UseMVA)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAmountMVA08, CObj(_AmountMVA08)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAmountMVA14, CObj(_AmountMVA14)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmePercentUse, CObj(_PercentUse)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAddNight2306, CObj(_AddNight2306)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeAddNightMin2, CObj(_AddNightMin2)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeCalcDutyStroke, CObj(_CalcDutyStroke)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeDutyStrokeSec, CObj(_DutyStrokeSec)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmePrcAddition, CObj(_PrcAddition)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeKurzePause, CObj(_KurzePause)))
        ' Delete, IgnoreDates and IgnoreChges come from the caller and are not part of the
        ' record's state, so they appear only in this command.
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeDeleted, CObj(Delete)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeIgnoreDates, CObj(IgnoreDates)))
        .AddParameter(New Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelParameter(cNmeIgnoreChges, CObj(IgnoreChges)))
      End With
      Return DallavelCmd
    Catch ex As Exception
      Return Nothing
    End Try
  End Function 'GetDallavelCmd

  ''' <summary>
  ''' Parses the text into a fresh KsJsnObject, then fills this instance from it; it returns False
  ''' if either step fails or throws.
  ''' </summary>
  Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
    Dim ooJsnObj As KsJsnObject

    Try
      ooJsnObj = New KsJsnObject
      If ooJsnObj.FromJson(JsnText) Then
        ' Fields read before a failing key keep their new values, so a False result may leave the
        ' instance partly updated.
        If SetItemDataFromJsnObj(ooJsnObj) Then
          Return True
        Else
          Return False
        End If
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function 'FromJsonText

  ''' <summary>
  ''' Hook for derived types to read extra keys using the same handler, object and result flag;
  ''' returning False makes SetItemDataFromJsnObj fail even when every base key was read.
  ''' </summary>
  Protected Overridable Function FromJsonInherited(ByVal Cnv As KsJsnObjHandler,
                                                   ByRef TmpObj As KsJsnObject, ByRef FlgTrg As KsBoolFlag) As Boolean
    Return True
  End Function 'FromJsonInherited

  ''' <summary>
  ''' Reads each key into its field or property and assigns each read's result to the shared flag,
  ''' whose final BoolVal becomes the return value.
  ''' </summary>
  Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
    Dim bRes As Boolean
    Dim ooCnv As KsJsnObjHandler
    Dim bFlg As KsBoolFlag
    Dim ooJsnObj As KsJsnObject

    Dim sNme As String
    Dim iTmp As Integer

    Try
      bRes = True
      ' Only a KsJsnObject is accepted; any other IKsJsnConvert makes DirectCast throw, which is
      ' caught and returned as False.
      ooJsnObj = DirectCast(JsnObj, KsJsnObject)
      ooCnv = New KsJsnObjHandler
      ' The flag starts True, and every key read below writes its result into it.
      bFlg = New KsBoolFlag(True)
      bFlg.TriggerTrue = False
      sNme = String.Empty
      iTmp = 0

      With ooCnv
        ' ID, the person key, the entry type, From, UpTo and PercentUse go straight into fields,
        ' so these values are taken without the setters' clamping.
        bFlg.BoolVal = .GetValOfObjInt32(ooJsnObj, cNmeID, _ID)
        bFlg.BoolVal = .GetValOfObjInt32(ooJsnObj, cNmefkPersID, _fkPersID)
        bFlg.BoolVal = .GetValOfObjInt32(ooJsnObj, cNmeEntryType, _EntryType)
        bFlg.BoolVal = .GetValOfObjDate(ooJsnObj, cNmeFrom, cDteFmt, _From)
        bFlg.BoolVal = .GetValOfObjDate(ooJsnObj, cNmeUpTo, cDteFmt, _UpTo)
        ' Passing a property ByRef in Visual Basic copies the value back through the setter after
        ' the call, so DataTime is normalized to UTC and negative amounts become 0.
        bFlg.BoolVal = .GetValOfObjDate(ooJsnObj, cNmeDataTime, cDteFmt, Me.DataTimeUTC)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmePaymPerHour, Me.StdLohn)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeFeePercent, Me.ProvisionPrz)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmeIsFeePaym, Me.ZhlgPerProv)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmeIsPaymNet, Me.ZhlgProvNetto)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeAddNight, Me.ZschlgNacht)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeAddNightPlus, Me.ZschlgNachtErh)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeAddSunday, Me.ZschlgSonntag)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeAddHoliday, Me.ZschlgFeiertag)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeAddXmas, Me.ZschlgWeihn)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeAddPrcSum, Me.MaxProzent)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmeUseMVA, Me.MvA)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeAmountMVA08, Me.MvABetrg08)
        bFlg.BoolVal = .GetValOfObjDecimal(ooJsnObj, cNmeAmountMVA14, Me.MvABetrg14)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmePercentUse, _PercentUse)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmeAddNight2306, Me.Nacht2306)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmeAddNightMin2, Me.NachtMin2Std)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmeCalcDutyStroke, Me.ArbWegNutzen)
        bFlg.BoolVal = .GetValOfObjInt32(ooJsnObj, cNmeDutyStrokeSec, Me.ArbWegSek)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmePrcAddition, Me.ZschlgAddieren)
        bFlg.BoolVal = .GetValOfObjBool(ooJsnObj, cNmeKurzePause, Me.KurzePause)
      End With

      ' The hook runs after all base keys, so it can rely on the base fields already being filled.
      If FromJsonInherited(ooCnv, ooJsnObj, bFlg) Then
        Return bFlg.BoolVal
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function 'SetItemDataFromJsnObj

  ''' <summary>
  ''' Builds a new KsJsnObject from the current state and hands it out through JsnObj only when
  ''' every write succeeded; otherwise JsnObj is set to Nothing.
  ''' </summary>
  Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
    Dim bRes As Boolean
    Dim ooCnv As KsJsnObjHandler
    Dim bFlg As KsBoolFlag
    Dim ooJsnObj As KsJsnObject

    Dim sNme As String
    Dim iTmp As Integer

    Try
      bRes = True
      ooJsnObj = New KsJsnObject
      ooCnv = New KsJsnObjHandler
      bFlg = New KsBoolFlag(True)
      bFlg.TriggerTrue = False
      sNme = String.Empty
      iTmp = 0

      With ooCnv
        bFlg.BoolVal = .SetValOfObjInt32(ooJsnObj, cNmeID, _ID)
        bFlg.BoolVal = .SetValOfObjInt32(ooJsnObj, cNmefkPersID, _fkPersID)
        bFlg.BoolVal = .SetValOfObjInt32(ooJsnObj, cNmeEntryType, _EntryType)
        bFlg.BoolVal = .SetValOfObjDate(ooJsnObj, cNmeFrom, cDteFmt, _From)
        bFlg.BoolVal = .SetValOfObjDate(ooJsnObj, cNmeUpTo, cDteFmt, _UpTo)
        ' Written as DataTimeUnspec; when read back, the DataTimeUTC setter relabels this
        ' Unspecified value as Utc with no shift.
        bFlg.BoolVal = .SetValOfObjDate(ooJsnObj, cNmeDataTime, cDteFmt, Me.DataTimeUnspec)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmePaymPerHour, Me.StdLohn)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeFeePercent, Me.ProvisionPrz)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmeIsFeePaym, Me.ZhlgPerProv)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmeIsPaymNet, Me.ZhlgProvNetto)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeAddNight, Me.ZschlgNacht)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeAddNightPlus, Me.ZschlgNachtErh)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeAddSunday, Me.ZschlgSonntag)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeAddHoliday, Me.ZschlgFeiertag)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeAddXmas, Me.ZschlgWeihn)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeAddPrcSum, Me.MaxProzent)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmeUseMVA, Me.MvA)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeAmountMVA08, Me.MvABetrg08)
        bFlg.BoolVal = .SetValOfObjDecimal(ooJsnObj, cNmeAmountMVA14, Me.MvABetrg14)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmePercentUse, _PercentUse)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmeAddNight2306, Me.Nacht2306)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmeAddNightMin2, Me.NachtMin2Std)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmeCalcDutyStroke, Me.ArbWegNutzen)
        bFlg.BoolVal = .SetValOfObjInt32(ooJsnObj, cNmeDutyStrokeSec, Me.ArbWegSek)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmePrcAddition, Me.ZschlgAddieren)
        bFlg.BoolVal = .SetValOfObjBool(ooJsnObj, cNmeKurzePause, Me.KurzePause)
      End With

      ' The hook may add keys to the same object and change the flag before the decision to
      ' publish the object is made.
      If ToJsonInherited(ooCnv, ooJsnObj, bFlg) Then
        If bFlg.BoolVal Then
          JsnObj = ooJsnObj
        Else
          JsnObj = Nothing
        End If
        Return bFlg.BoolVal
      Else
        Return False
      End If
    Catch ex As Exception
      JsnObj = Nothing
      Return False
    End Try
  End Function 'SetJsnObjFromItemData

  ''' <summary>
  ''' Converts through SetJsnObjFromItemData, then lets the resulting object produce the text;
  ''' WithFormat is passed through unchanged.
  ''' </summary>
  Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
    Dim ooJsnObj As IKsJsnConvert = Nothing

    Try
      If Me.SetJsnObjFromItemData(ooJsnObj) Then
        ' If SetJsnObjFromItemData returns False, JsnText is left unchanged; it is cleared only
        ' when an exception is caught.
        Return ooJsnObj.ToJson(JsnText, WithFormat)
      Else
        Return False
      End If
    Catch ex As Exception
      JsnText = String.Empty
      Return False
    End Try
  End Function 'ToJsonText

  ''' <summary>
  ''' Hook for derived types to write extra keys into the object before it is published; returning
  ''' False makes SetJsnObjFromItemData fail and leaves JsnObj untouched.
  ''' </summary>
  Protected Overridable Function ToJsonInherited(ByVal Cnv As KsJsnObjHandler,
                                                   ByRef TmpObj As KsJsnObject, ByRef FlgTrg As KsBoolFlag) As Boolean
    Return True
  End Function 'ToJsonInherited

  ''' <summary>
  ''' Lets this record be handled as an IKsJsnConvert by routing string input to FromJsonText.
  ''' </summary>
  Public Function FromJson(ByVal JsnTxt As String) As Boolean Implements IKsJsnConvert.FromJson
    Return Me.FromJsonText(JsnTxt)
  End Function

  ''' <summary>
  ''' Stream input is not read; this overload returns False for any stream.
  ''' </summary>
  Public Function FromJson(ByVal Stream As IO.Stream) As Boolean Implements IKsJsnConvert.FromJson
    Return False
  End Function

  ''' <summary>
  ''' The getter returns 0 and the setter discards the value, so nothing the caller assigns here is
  ''' kept.
  ''' </summary>
  Public Property Intent() As Integer Implements IKsJsnConvert.Intent
    Get
      Return 0
    End Get
    Set(ByVal value As Integer)
    End Set
  End Property 'Intent

  Public Property Level() As Integer Implements IKsJsnConvert.Level
    Get
      Return 0
    End Get
    Set(ByVal value As Integer)
    End Set
  End Property 'Level

  ''' <summary>
  ''' Routes string output through ToJsonText, so both interface entry points produce the same text.
  ''' </summary>
  Public Function ToJson(ByRef JsnTxt As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnConvert.ToJson
    Return Me.ToJsonText(JsnTxt, WithFormat)
  End Function

  ''' <summary>
  ''' Stream output is not written; this overload returns False for any stream.
  ''' </summary>
  Public Function ToJson(ByVal Stream As IO.Stream) As Boolean Implements IKsJsnConvert.ToJson
    Return False
  End Function

#End Region

End Class 'QuavitoBlaTmplData
End Namespace
