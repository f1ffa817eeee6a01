' Holds one record of surcharge settings: a Von/Bis range, five surcharge values and MaxPrzSum
' (each kept between zero and its own upper limit), four fixed amounts, several flags and free
' text in AddData. ToKsRow writes every value into a KsDataRow under the named field constants,
' and FromKsRow reads such a row back by matching field names case-insensitively. ToDataString and
' FromDataString wrap that pair, turning the row into or out of a single data line. When
' IsPersItem is set, the row carries fkPersID and the Data* fields instead of the upper limits.
' Reading a row sets _IsPersItem only if an fkPersID field is present.
Namespace BruttoLohn

    ''' <summary>
    ''' Every field is a Date, Decimal, Boolean, Integer, String or Decimal array, so binary
    ''' serialization covers the whole state.
    ''' </summary>
    <Serializable()> _
    Public Class QuavitoBlAddData

#Region "Private Namen fuer Datenfelder"

        ''' <summary>
        ''' These constants are the field names used in the KsDataRow; FromKsRow compares them after
        ''' ToLower, so the case of an incoming name does not matter.
        ''' </summary>
        Private Const cDteVon As String = "Von"
        Private Const cDteBis As String = "Bis"
        Private Const cZuNACHT As String = "ZuNacht"
        Private Const cZuNACHTER As String = "ZuNachtErh"
        Private Const cZuSonn As String = "ZuSonn"
        Private Const cZuFeier As String = "ZuFeier"
        Private Const cZuWeihn As String = "ZuWeihn"

        Private Const cPrzSum As String = "PrzSum"
        Private Const cUsePrz As String = "PrzUse"
        Private Const cMhrVr8 As String = "MhrVer08"
        Private Const cMhr14P As String = "MhrVer14"
        Private Const cStdLhnEST As String = "StdEstGMax"
        Private Const cStdLhnSVG As String = "StdSVMax"
        Private Const cNacht2306 As String = "Nacht2306"
        Private Const cNachtMin2 As String = "NachtMin2"

        Private Const cFlgArbWeg As String = "CalcArbWeg"
        Private Const cFlgAddPrz As String = "PrzAddition"

        Private Const cAddData As String = "AddData"


#End Region

        ''' <summary>
        ''' Appended to cPrzSum to give "PrzSumMax", which FromKsRow matches as a literal; the other
        ''' upper-limit names are written as literals in both ToKsRow and FromKsRow, so a rename
        ''' must change both places.
        ''' </summary>
        Private Const cUprLimExt As String = "Max"

#Region "Daten-Variable"

        ''' <summary>
        ''' Start values equal the floor of the Von setter and the cap of the Bis setter.
        ''' </summary>
        Private _Von As Date = #1/1/1900#
        Private _Bis As Date = #1/1/2100#
        ''' <summary>
        ''' Each of these two-element arrays holds the current value at index 0 and its upper limit
        ''' at index 1; the properties clamp index 0 into the range from zero to index 1.
        ''' </summary>
        Private _ZshlgNht(1) As Decimal
        Private _ZshlgNhtE(1) As Decimal
        Private _ZshlgSonn(1) As Decimal
        Private _ZshlgFeier(1) As Decimal
        Private _ZshlgWeihn(1) As Decimal
        Private _MaxPrzSum(1) As Decimal
        ''' <summary>
        ''' No property exposes this flag; only FromKsRow sets it, and ToKsRow writes it out as
        ''' cUsePrz.
        ''' </summary>
        Private _UseMaxPrz As Boolean
        ''' <summary>
        ''' These four amounts change only through FromKsRow, because their property setters discard
        ''' the value passed in.
        ''' </summary>
        Private _MhrVpflAufw8 As Decimal
        Private _MhrVpflAufw14 As Decimal
        Private _MaxStdLohnE As Decimal
        Private _MaxStdLohnS As Decimal
        ''' <summary>
        ''' Neither flag has a property; they are only read from and written to the row.
        ''' </summary>
        Private _Nacht2306 As Boolean = False
        Private _NachtMin2 As Boolean = False

        Private _ArbWegBer As Boolean = True
        Private _PrzAddition As Boolean = True
        Private _AddData As String = String.Empty
#End Region

#Region "dataset data for che decimal table"
        ''' <summary>
        ''' These values are written to the row only when _IsPersItem is True.
        ''' </summary>
        Private _IsPersItem As Boolean = False
        Private _fkPersID As Integer = 0
        Private _DataUser As Integer = 0
        Private _DataComp As String = String.Empty
        Private _DataProg As String = String.Empty
        Private _DataTime As Date = #1/1/1900#
        Private _ResState As Integer = 0
#End Region

        Private Const cfkPersID As String = "fkPersID"
        Private Const cDataUser As String = "DataUser"
        Private Const cDataComp As String = "DataComp"
        Private Const cDataProg As String = "DataProg"
        Private Const cDataTime As String = "DataTime"
        Private Const cResState As String = "ResState"

        ''' <summary>
        ''' Sets only the upper limits; each current value stays zero until set. With these limits,
        ''' setting ZuschlagNacht to 30 stores 25.
        ''' </summary>
        Sub New()
            _ZshlgFeier(1) = 125
            _ZshlgNht(1) = 25
            _ZshlgNhtE(1) = 40
            _ZshlgSonn(1) = 50
            _ZshlgWeihn(1) = 150
            _MaxPrzSum(1) = 200 'mehr als 150
        End Sub

        Property Von() As Date
            Get
                Return _Von
            End Get
            Set(ByVal Wert As Date)
                _Von = Wert
                ' The value is stored first and then raised to the floor if it is earlier; there
                ' is no upper bound here.
                If _Von < #1/1/1900# Then _Von = #1/1/1900#
            End Set
        End Property

        Property Bis() As Date
            Get
                Return _Bis
            End Get
            Set(ByVal Wert As Date)
                _Bis = Wert
                ' The value is lowered to the cap only if it is later; there is no lower bound
                ' here.
                If _Bis > #1/1/2100# Then _Bis = #1/1/2100#
            End Set
        End Property

        Property ZuschlagNacht() As Decimal
            Get
                Return _ZshlgNht(0)
            End Get
            Set(ByVal Wert As Decimal)
                ' Clamps against the limit at index 1: with a limit of 25, 30 becomes 25 and -5
                ' becomes zero (New Decimal), while 10 is kept.
                Select Case Wert
                    Case Is > _ZshlgNht(1)
                        Wert = _ZshlgNht(1)
                    Case Is < Decimal.Zero
                        Wert = New Decimal
                End Select
                _ZshlgNht(0) = Wert
            End Set
        End Property

        Property ZuschlagNachtErh() As Decimal
            Get
                Return _ZshlgNhtE(0)
            End Get
            Set(ByVal Wert As Decimal)
                Select Case Wert
                    Case Is > _ZshlgNhtE(1)
                        Wert = _ZshlgNhtE(1)
                    Case Is < Decimal.Zero
                        Wert = New Decimal
                End Select
                _ZshlgNhtE(0) = Wert
            End Set
        End Property

        Property ZuschlagSonn() As Decimal
            Get
                Return _ZshlgSonn(0)
            End Get
            Set(ByVal Wert As Decimal)
                Select Case Wert
                    Case Is > _ZshlgSonn(1)
                        Wert = _ZshlgSonn(1)
                    Case Is < Decimal.Zero
                        Wert = New Decimal
                End Select
                _ZshlgSonn(0) = Wert
            End Set
        End Property

        Property ZuschlagFeiert() As Decimal
            Get
                Return _ZshlgFeier(0)
            End Get
            Set(ByVal Wert As Decimal)
                Select Case Wert
                    Case Is > _ZshlgFeier(1)
                        Wert = _ZshlgFeier(1)
                    Case Is < Decimal.Zero
                        Wert = New Decimal
                End Select
                _ZshlgFeier(0) = Wert
            End Set
        End Property

        Property ZuschlagWeihn() As Decimal
            Get
                Return _ZshlgWeihn(0)
            End Get
            Set(ByVal Wert As Decimal)
                Select Case Wert
                    Case Is > _ZshlgWeihn(1)
                        Wert = _ZshlgWeihn(1)
                    Case Is < Decimal.Zero
                        Wert = New Decimal
                End Select
                _ZshlgWeihn(0) = Wert
            End Set
        End Property

        ''' <summary>
        ''' Clamps against _MaxPrzSum(1), which the constructor sets to 200, so 250 is stored as
        ''' 200.
        ''' </summary>
        Property MaxPrzSum() As Decimal
            Get
                Return _MaxPrzSum(0)
            End Get
            Set(ByVal Wert As Decimal)
                Select Case Wert
                    Case Is > _MaxPrzSum(1)
                        Wert = _MaxPrzSum(1)
                    Case Is < Decimal.Zero
                        Wert = New Decimal
                End Select
                _MaxPrzSum(0) = Wert
            End Set
        End Property

        ''' <summary>
        ''' The setter ignores Wert; a value can be set only by FromKsRow from the cMhrVr8 field.
        ''' </summary>
        Property VerpflgMehr08() As Decimal
            Get
                Return _MhrVpflAufw8
            End Get
            Set(ByVal Wert As Decimal)
            End Set
        End Property

        Property VerpflgMehr14() As Decimal
            Get
                Return _MhrVpflAufw14
            End Get
            Set(ByVal Wert As Decimal)
            End Set
        End Property

        Property MaxStdLhnEStG() As Decimal
            Get
                Return _MaxStdLohnE
            End Get
            Set(ByVal Wert As Decimal)
            End Set
        End Property

        Property MaxStdLhnSV() As Decimal
            Get
                Return _MaxStdLohnS
            End Get
            Set(ByVal Wert As Decimal)
            End Set
        End Property

        Property BerechneArbWeg() As Boolean
            Get
                Return _ArbWegBer
            End Get
            Set(ByVal Wert As Boolean)
                _ArbWegBer = Wert
            End Set
        End Property

        Property PrzAddition() As Boolean
            Get
                Return _PrzAddition
            End Get
            Set(ByVal Wert As Boolean)
                _PrzAddition = Wert
            End Set
        End Property

        Property AddData() As String
            Get
                Return _AddData
            End Get
            Set(ByVal Wert As String)
                ' Concatenating with String.Empty turns a Nothing argument into an empty string,
                ' so the getter never returns Nothing after a set.
                _AddData = String.Empty & Wert
            End Set
        End Property

        Property IsPersItem() As Boolean
            Get
                Return _IsPersItem
            End Get
            Set(ByVal Wert As Boolean)
                _IsPersItem = Wert
            End Set
        End Property
        Property fkPersID() As Integer
            Get
                Return _fkPersID
            End Get
            Set(ByVal Wert As Integer)
                _fkPersID = Wert
            End Set
        End Property
        Property DataUser() As Integer
            Get
                Return _DataUser
            End Get
            Set(ByVal Wert As Integer)
                _DataUser = Wert
            End Set
        End Property
        Property DataComp() As String
            Get
                Return _DataComp
            End Get
            Set(ByVal Wert As String)
                ' A Nothing argument becomes an empty string, and surrounding white space is
                ' removed before storing.
                _DataComp = (String.Empty & Wert).Trim
            End Set
        End Property
        Property DataProg() As String
            Get
                Return _DataProg
            End Get
            Set(ByVal Wert As String)
                _DataProg = (String.Empty & Wert).Trim
            End Set
        End Property
        Property DataTime() As Date
            Get
                Return _DataTime
            End Get
            Set(ByVal Wert As Date)
                _DataTime = Wert
            End Set
        End Property
        Property ResState() As Integer
            Get
                Return _ResState
            End Get
            Set(ByVal Wert As Integer)
                _ResState = Wert
            End Set
        End Property
        ''' <summary>
        ''' Builds a new row field by field; each AddField result goes into IsOkX, and IsOk receives
        ''' its final BoolVal. Any exception sets IsOk to False and returns Nothing instead of a
        ''' partly filled row.
        ''' </summary>
        Public Function ToKsRow(ByRef IsOk As Boolean) As ObleZa.Common.Server.Data.KsDataRow
            Try
                IsOk = True
                Dim IsOkX As FlgBoolean
                Dim DRow As New ObleZa.Common.Server.Data.KsDataRow
                IsOkX = New FlgBoolean(True)
                IsOkX.TriggerTrue = False
                IsOkX.BoolVal = DRow.AddField(cDteBis, _Bis)
                IsOkX.BoolVal = DRow.AddField(cDteVon, _Von)

                IsOkX.BoolVal = DRow.AddField(cFlgAddPrz, _PrzAddition)
                IsOkX.BoolVal = DRow.AddField(cFlgArbWeg, _ArbWegBer)

                IsOkX.BoolVal = DRow.AddField(cMhr14P, _MhrVpflAufw14)
                IsOkX.BoolVal = DRow.AddField(cMhrVr8, _MhrVpflAufw8)

                IsOkX.BoolVal = DRow.AddField(cNacht2306, _Nacht2306)
                IsOkX.BoolVal = DRow.AddField(cNachtMin2, _NachtMin2)

                ' Only the current values at index 0 are written here; the limits at index 1 are
                ' written only in the non-personal branch below.
                IsOkX.BoolVal = DRow.AddField(cPrzSum, _MaxPrzSum(0))
                IsOkX.BoolVal = DRow.AddField(cStdLhnEST, _MaxStdLohnE)

                IsOkX.BoolVal = DRow.AddField(cStdLhnSVG, _MaxStdLohnS)
                IsOkX.BoolVal = DRow.AddField(cUsePrz, _UseMaxPrz)

                IsOkX.BoolVal = DRow.AddField(cZuFeier, _ZshlgFeier(0))
                IsOkX.BoolVal = DRow.AddField(cZuNACHT, _ZshlgNht(0))
                IsOkX.BoolVal = DRow.AddField(cZuNACHTER, _ZshlgNhtE(0))
                IsOkX.BoolVal = DRow.AddField(cZuSonn, _ZshlgSonn(0))
                IsOkX.BoolVal = DRow.AddField(cZuWeihn, _ZshlgWeihn(0))

                IsOkX.BoolVal = DRow.AddField(cAddData, _AddData)


                ' A personal row carries fkPersID, and FromKsRow uses the presence of that field
                ' to set _IsPersItem again when reading. ResState is always written as 0, whatever
                ' _ResState holds.
                If _IsPersItem Then
                    IsOkX.BoolVal = DRow.AddField(cfkPersID, _fkPersID)
                    IsOkX.BoolVal = DRow.AddField(cDataComp, _DataComp)
                    IsOkX.BoolVal = DRow.AddField(cDataProg, _DataProg)
                    IsOkX.BoolVal = DRow.AddField(cDataTime, _DataTime)
                    IsOkX.BoolVal = DRow.AddField(cDataUser, _DataUser)
                    IsOkX.BoolVal = DRow.AddField(cResState, 0)
                Else
                    ' Writes the upper limits under names that FromKsRow matches literally, so a
                    ' non-personal row keeps the limits when read back.
                    IsOkX.BoolVal = DRow.AddField(cPrzSum & cUprLimExt, _MaxPrzSum(1))
                    IsOkX.BoolVal = DRow.AddField("ZuFeierMax", _ZshlgFeier(1))
                    IsOkX.BoolVal = DRow.AddField("ZuNachtMax", _ZshlgNht(1))
                    IsOkX.BoolVal = DRow.AddField("ZuNachtErhMax", _ZshlgNhtE(1))
                    IsOkX.BoolVal = DRow.AddField("ZuSonnMax", _ZshlgSonn(1))
                    IsOkX.BoolVal = DRow.AddField("ZuWeihnMax", _ZshlgWeihn(1))
                End If
                IsOk = IsOkX.BoolVal
                Return DRow
            Catch ex As Exception
                IsOk = False
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads the fields in row order into the backing fields. Names that do not match any case
        ''' are skipped. A field whose read throws is ignored by the inner Try and does not change
        ''' the result. Fields missing from the row keep their earlier values, except _IsPersItem,
        ''' which is reset first. Returns False only when the loop itself or the final clamping
        ''' throws.
        ''' </summary>
        Public Function FromKsRow(ByVal Row As ObleZa.Common.Server.Data.KsDataRow) As Boolean
            Try
                FromKsRow = True
                _IsPersItem = False
                ' Field indexes run from 1 to FieldCount inclusive; an empty row leaves the loop
                ' without changes.
                For FldN As Integer = 1 To Row.FieldCount
                    Dim Fld As ObleZa.Common.Server.Data.KsDataField
                    Fld = Row.Field(FldN)
                    Try
                        Select Case Fld.Name.ToLower
                            Case cDteBis.ToLower
                                ' Goes through the properties, so the floor on Von and the cap on
                                ' Bis apply to values read here.
                                Bis = Fld.GetDateTime
                            Case cDteVon.ToLower
                                Von = Fld.GetDateTime

                            Case cMhr14P.ToLower
                                _MhrVpflAufw14 = Fld.GetDecimal
                            Case cMhrVr8.ToLower
                                _MhrVpflAufw8 = Fld.GetDecimal

                            Case cPrzSum.ToLower
                                ' Current values and limits go straight into the arrays without
                                ' clamping, because a limit may come later in the row than its
                                ' value. For example, ZuNacht 30 read before ZuNachtMax 35 would
                                ' otherwise be cut to the old limit of 25.
                                _MaxPrzSum(0) = Fld.GetDecimal
                            Case "PrzSumMax".ToLower
                                _MaxPrzSum(1) = Fld.GetDecimal
                            Case cUsePrz.ToLower
                                _UseMaxPrz = Fld.GetBoolean

                            Case cStdLhnEST.ToLower
                                _MaxStdLohnE = Fld.GetDecimal
                            Case cStdLhnSVG.ToLower
                                _MaxStdLohnS = Fld.GetDecimal

                            Case cZuFeier.ToLower
                                _ZshlgFeier(0) = Fld.GetDecimal
                            Case "ZuFeierMax".ToLower
                                _ZshlgFeier(1) = Fld.GetDecimal
                            Case cZuNACHT.ToLower
                                _ZshlgNht(0) = Fld.GetDecimal
                            Case "ZuNachtMax".ToLower
                                _ZshlgNht(1) = Fld.GetDecimal
                            Case cZuNACHTER.ToLower
                                _ZshlgNhtE(0) = Fld.GetDecimal
                            Case "ZuNachtErhMax".ToLower
                                _ZshlgNhtE(1) = Fld.GetDecimal
                            Case cZuSonn.ToLower
                                _ZshlgSonn(0) = Fld.GetDecimal
                            Case "ZuSonnMax".ToLower
                                _ZshlgSonn(1) = Fld.GetDecimal
                            Case cZuWeihn.ToLower
                                _ZshlgWeihn(0) = Fld.GetDecimal
                            Case "ZuWeihnMax".ToLower
                                _ZshlgWeihn(1) = Fld.GetDecimal

                            Case cNacht2306.ToLower
                                _Nacht2306 = Fld.GetBoolean
                            Case cNachtMin2.ToLower
                                _NachtMin2 = Fld.GetBoolean

                            Case cFlgAddPrz.ToLower
                                _PrzAddition = Fld.GetBoolean
                            Case cFlgArbWeg.ToLower
                                _ArbWegBer = Fld.GetBoolean

                            Case cAddData.ToLower
                                _AddData = Fld.GetString
                            ' Finding this field is the only thing that marks the item as
                            ' personal.
                            Case cfkPersID.ToLower
                                _IsPersItem = True
                                _fkPersID = Fld.GetInt32
                            Case cDataComp.ToLower
                                ' Goes through the property so the string is trimmed and Nothing
                                ' becomes empty.
                                DataComp = Fld.GetString
                            Case cDataProg.ToLower
                                DataProg = Fld.GetString
                            Case cDataTime.ToLower
                                DataTime = Fld.GetDateTime
                            Case cDataUser.ToLower
                                DataUser = Fld.GetInt32
                            Case cResState.ToLower
                                _ResState = Fld.GetInt32
                        End Select
                    Catch ex1 As Exception

                    End Try
                Next
                ' Assigning each property to itself runs the clamping setter after all limits have
                ' been read. For example, ZuFeier 140 with no ZuFeierMax in the row meets the
                ' constructor limit of 125 and is stored as 125, and a negative value becomes
                ' zero.
                ZuschlagFeiert = ZuschlagFeiert
                ZuschlagNacht = ZuschlagNacht
                ZuschlagNachtErh = ZuschlagNachtErh
                ZuschlagSonn = ZuschlagSonn
                ZuschlagWeihn = ZuschlagWeihn
                MaxPrzSum = MaxPrzSum
            Catch ex As Exception
                ' Any exception escaping the loop or the clamping makes the result False, even
                ' though fields read before the error keep their new values.
                FromKsRow = False
            End Try
        End Function

        ''' <summary>
        ''' Turns ToKsRow's result into one text line with ToDataLine. IsOk ends False when the row
        ''' could not be built, when an exception occurs, or when the line is Nothing or empty. In
        ''' the last case the empty or Nothing line is still returned.
        ''' </summary>
        Public Function ToDataString(ByRef IsOk As Boolean) As String
            Try
                IsOk = True
                ' IsOk is passed by reference, so ToKsRow's success flag decides which branch
                ' runs.
                Dim Row As ObleZa.Common.Server.Data.KsDataRow = ToKsRow(IsOk)
                If IsOk Then
                    Dim DString As String = Row.ToDataLine
                    IsOk = Not String.IsNullOrEmpty(DString)
                    Return DString
                Else
                    Return String.Empty
                End If
            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Parses the line into a fresh KsDataRow and then applies it with FromKsRow, so properties
        ''' without a field in the line keep their current values. The result is False when
        ''' FromDataLine reports failure or an exception occurs; otherwise it is FromKsRow's result.
        ''' </summary>
        Public Function FromDataString(ByVal Data As String) As Boolean
            Try
                FromDataString = True
                Dim DRow As New ObleZa.Common.Server.Data.KsDataRow
                Dim IsOk As Boolean
                IsOk = DRow.FromDataLine(Data)
                If IsOk Then
                    Return FromKsRow(DRow)
                Else
                    Return False
                End If
            Catch ex As Exception
                FromDataString = False
            End Try
        End Function

    End Class

End Namespace
