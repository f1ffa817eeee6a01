' Turns an encoded shift report, given as an XML document, as "Key: value" text or as three
' separate Base64 texts, into shift figures such as distances, hirings, fares, supplements,
' driver, vehicle, tax payer and sequence number. Each DecodeData overload stores the report
' request, report response and item list texts, builds a QuavitoTimReport from them and calls its
' DecodeData. On success it copies the report's figures into private fields that the properties
' expose. DecodeReport reruns only the report step from stored texts and records a result code.
' GetBinDataOfString pulls one text out of the input by DataType, DecodeVatContainer splits a byte
' block into price, VAT and rate values, and QuavitoDummyShiftItem repeats the same fields and
' steps with fewer public members.
Imports Weltenor.Common.TimCrypt

''' <summary>
''' Holds the encoded texts of one shift and, once a decode succeeds, the figures read from its
''' report. Until then numbers are zero, strings are empty and dates are DateTime.MinValue, unless a
''' caller sets them through the properties.
''' </summary>
Public Class QuavitoTimShiftItem
    Private _EncItemList As String = String.Empty
    ''' <summary>
    ''' The transaction texts are filled only by GetBinDataOfString with DataType 1 or 2. No
    ''' DecodeData overload in this class asks for those types, so EncTransRequest and
    ''' EncTransResponse stay empty after decoding.
    ''' </summary>
    Private _EncTransReq As String = String.Empty
    Private _EncTransRsp As String = String.Empty
    ''' <summary>
    ''' The three report texts are what DecodeReport checks and passes to QuavitoTimReport, in the
    ''' order request, response, item list.
    ''' </summary>
    Private _EncReportReq As String = String.Empty
    Private _EncReportRsp As String = String.Empty
    Private _EncRptItmLst As String = String.Empty
    Private _RawData As String = String.Empty
    ''' <summary>
    ''' Holds 1305, 1306 or 1304 when the report request, response or item list is empty, and 1100
    ''' when DecodeReport throws. Otherwise it holds the report's own code after DecodeReport.
    ''' DecodeData writes it only on the empty-text failures.
    ''' </summary>
    Private _TimDecodeResult As Integer
    Private _CalcItemHash As String = String.Empty
    ''' <summary>
    ''' Set to Nothing on every empty-text failure but kept when its own DecodeData returns False,
    ''' so a caller can still inspect a report that failed to decode.
    ''' </summary>
    Private _Report As QuavitoTimReport

    Private _Start As DateTime
    Private _Ende As DateTime
    Private _Dist As UInteger = 0
    Private _HiredDist As UInteger = 0
    Private _HiringsNo As Integer = 0
    ''' <summary>
    ''' Assigning Nothing to a Decimal yields zero, so both totals start at 0.
    ''' </summary>
    Private _TotFare As Decimal = Nothing
    Private _TotSupplements As Decimal = Nothing

    ''' <summary>
    ''' DecodeData fills _Price from the report's TotalFare, the same value as _TotFare. _Vat,
    ''' _VatRate and _VatIdx change only through their setters.
    ''' </summary>
    Private _Price As Decimal
    Private _Vat As Decimal
    Private _VatRate As Decimal
    Private _VatIdx As Integer

    Private _Vehicle As String = String.Empty
    Private _Driver As Integer = 0
    ''' <summary>
    ''' Copied from the report only on the XML path of DecodeData; the Key: value and three-text
    ''' paths leave it unchanged.
    ''' </summary>
    Private _DriverRaw As String = String.Empty
    Private _TpID As String = String.Empty
    Private _TpIdNr As UInteger
    Private _Seqnr As UInteger
    Private _IsDummyItem As Boolean


    Property StartDate() As DateTime
        Get
            Return (_Start)
        End Get
        Set(ByVal value As DateTime)
            _Start = value
        End Set

    End Property
    Property EndDate() As DateTime
        Get
            Return (_Ende)
        End Get
        Set(ByVal value As DateTime)
            _Ende = value
        End Set

    End Property
    Property Distance() As UInteger
        Get
            Return (_Dist)
        End Get
        Set(ByVal value As UInteger)
            _Dist = value
        End Set

    End Property
    Property HiredDistance() As UInteger
        Get
            Return (_HiredDist)
        End Get
        Set(ByVal value As UInteger)
            _HiredDist = value
        End Set

    End Property
    Property Hirings() As Integer
        Get
            Return (_HiringsNo)
        End Get
        Set(ByVal value As Integer)
            _HiringsNo = value
        End Set

    End Property

    Property TotalFare() As Decimal
        Get
            Return (_TotFare)
        End Get
        Set(ByVal value As Decimal)
            _TotFare = value
        End Set

    End Property
    Property TotalSupplements() As Decimal
        Get
            Return (_TotSupplements)
        End Get
        Set(ByVal value As Decimal)
            _TotSupplements = value
        End Set

    End Property


    Property Price() As Decimal
        Get
            Return (_Price)
        End Get
        Set(ByVal value As Decimal)
            _Price = value
        End Set

    End Property
    Property VAT() As Decimal
        Get
            Return (_Vat)
        End Get
        Set(ByVal value As Decimal)
            _Vat = value
        End Set
    End Property
    Property VatRate() As Decimal
        Get
            Return (_VatRate)
        End Get
        Set(ByVal value As Decimal)
            _VatRate = value
        End Set

    End Property
    Property VatIdx() As Integer
        Get
            Return (_VatIdx)
        End Get
        Set(ByVal value As Integer)
            _VatIdx = value
        End Set
    End Property
    '_Vehicle
    Property Vehicle() As String
        Get
            Return (_Vehicle)
        End Get
        Set(ByVal value As String)
            ' Concatenating with an empty string turns Nothing into an empty string, so this
            ' setter never stores Nothing. DecodeData assigns the field directly and does not pass
            ' through here.
            _Vehicle = "" & value
        End Set

    End Property
    '_Driver
    Property Driver() As Integer
        Get
            Return (_Driver)
        End Get
        Set(ByVal value As Integer)
            _Driver = value
        End Set

    End Property
    '_DriverRaw
    Property DriverRaw() As String
        Get
            Return (_DriverRaw)
        End Get
        Set(ByVal value As String)
            ' Same Nothing-to-empty conversion as Vehicle.
            _DriverRaw = String.Empty & value
        End Set

    End Property
    '_TpID
    Property TaxPayerID() As String
        Get
            Return (_TpID)
        End Get
        Set(ByVal value As String)
            _TpID = String.Empty & value
        End Set

    End Property
    '_TpIdNr
    Property TaxPayerTimNr() As UInteger
        Get
            Return (_TpIdNr)
        End Get
        Set(ByVal value As UInteger)
            _TpIdNr = value
        End Set

    End Property
    '_Seqnr
    Property SeqNr() As UInteger
        Get
            Return (_Seqnr)
        End Get
        Set(ByVal value As UInteger)
            _Seqnr = value
        End Set

    End Property

    Property TaxPayerTimNrI32() As Integer
        Get
            ' Reinterprets the 32 bits of the unsigned number as signed: 4294967295 reads as -1,
            ' while values up to 2147483647 come back unchanged.
            Return (System.BitConverter.ToInt32(System.BitConverter.GetBytes(_TpIdNr), 0))
        End Get
        Set(ByVal value As Integer)
            ' The reverse reinterpretation, so -1 stores 4294967295 and the pair round-trips any
            ' Integer without overflow.
            _TpIdNr = System.BitConverter.ToUInt32(System.BitConverter.GetBytes(value), 0)
        End Set
    End Property
    Property SeqNrI32() As Integer
        Get
            ' Same bit-for-bit conversion as TaxPayerTimNrI32, applied to the sequence number.
            Return (System.BitConverter.ToInt32(System.BitConverter.GetBytes(_Seqnr), 0))
        End Get
        Set(ByVal value As Integer)
            _Seqnr = System.BitConverter.ToUInt32(System.BitConverter.GetBytes(value), 0)
        End Set
    End Property
    Public ReadOnly Property RawData As String
        Get
            Return (_RawData)
        End Get
    End Property

    Public ReadOnly Property EncItemListData() As String
        Get
            Return (_EncItemList)
        End Get
    End Property

    Public ReadOnly Property EncTransRequest() As String
        Get
            Return (_EncTransReq)
        End Get
    End Property

    Public ReadOnly Property EncTransResponse() As String
        Get
            Return (_EncTransRsp)
        End Get
    End Property

    Public ReadOnly Property EncReportReq() As String
        Get
            Return (_EncReportReq)
        End Get
    End Property
    Public ReadOnly Property EncReportRsp() As String
        Get
            Return (_EncReportRsp)
        End Get
    End Property

    Public ReadOnly Property EncReportItmLst() As String
        Get
            Return (_EncRptItmLst)
        End Get
    End Property

    Public ReadOnly Property Report() As QuavitoTimReport
        Get
            Return (_Report)
        End Get

    End Property
    ''' <summary>
    ''' True whenever a report object exists, including one whose own DecodeData failed, so it does
    ''' not mean the figures were decoded.
    ''' </summary>
    Public ReadOnly Property HasReport() As Boolean
        Get
            Return (Not (_Report Is Nothing))
        End Get
    End Property
    Public ReadOnly Property TimDecodeResult() As Integer
        Get
            Return (_TimDecodeResult)
        End Get
    End Property

    <CLSCompliant(False)>
    Public Function FromQuavitoString(ByVal DataStr As String) As Boolean
        Return False
    End Function
    <CLSCompliant(False)>
    Public Function ToQuavitoString(ByRef IsOk As Boolean) As String
        Dim RetStr As String = String.Empty
        Try
            IsOk = True
        Catch ex As Exception
            IsOk = False
        End Try
        Return (RetStr)
    End Function
    ''' <summary>
    ''' Rebuilds the report from the three stored texts, which an earlier decode must have filled.
    ''' Unlike DecodeData it copies no figures into the fields, and it records a result code on
    ''' every route. It returns the report's own DecodeData result.
    ''' </summary>
    Public Function DecodeReport() As Boolean
        Try
            ' Assigning the function name sets the value returned if the Try runs to its end; the
            ' report's result overwrites it before that.
            DecodeReport = True
            ' Only the first empty text is reported, so with request and response both empty the
            ' code is 1305.
            If _EncReportReq.Length = 0 Then
                _TimDecodeResult = 1305
                _Report = Nothing
                Return (False)
            End If
            If _EncReportRsp.Length = 0 Then
                _Report = Nothing
                _TimDecodeResult = 1306
                Return (False)
            End If

            If _EncRptItmLst.Length = 0 Then
                _Report = Nothing
                _TimDecodeResult = 1304
                Return (False)
            End If
            _Report = New QuavitoTimReport(_EncReportReq, _EncReportRsp, _EncRptItmLst)
            DecodeReport = _Report.DecodeData()
            ' The code is copied whether the report decode succeeded or not.
            _TimDecodeResult = _Report.TimDecodeResult

        Catch ex As Exception
            _TimDecodeResult = 1100
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Decodes either an XML document or plain Key: value text. It returns True only after a report
    ''' was built and its own DecodeData succeeded. Every other route returns False, and exceptions
    ''' in either branch are caught rather than passed to the caller.
    ''' </summary>
    Public Function DecodeData(ByVal DataStr As String, ByVal IsXml As Boolean) As Boolean
        Dim RetVal As Boolean = True
        Dim IsOldFormat As Boolean = False
        If IsXml Then
            Try
                ' Only DataIsValid, Profile, IsReport, Request, Response and ItemList are read
                ' from the parsed document.
                Dim XmlData As New quavitoXmlAnalyst(DataStr)
                With XmlData
                    If .DataIsValid Then
                        ' The profile matches case-insensitively, so TAXI and Taxi pass. Or
                        ' evaluates both sides, so a Profile of Nothing would throw in ToLower and
                        ' end in the Catch with False.
                        If .Profile.ToLower = "taxi" Or String.IsNullOrEmpty(.Profile) Then
                            ' These texts are stored before IsReport is checked, so a valid
                            ' document that is not a report still leaves them in the fields while
                            ' the method returns False.
                            _EncItemList = .ItemList
                            _EncReportReq = .Request
                            _EncReportRsp = .Response
                            ' An empty profile marks the old format; the flag is handed to the
                            ' report before it decodes.
                            IsOldFormat = String.IsNullOrEmpty(.Profile)
                            If .IsReport Then
                                _EncReportReq = .Request
                                If _EncReportReq.Length = 0 Then
                                    _TimDecodeResult = 1305
                                    _Report = Nothing
                                    Return (False)
                                End If
                                _EncReportRsp = .Response
                                If _EncReportRsp.Length = 0 Then
                                    _Report = Nothing
                                    _TimDecodeResult = 1306
                                    Return (False)
                                End If

                                ' The item list also goes to _EncRptItmLst, the field DecodeReport
                                ' checks, so DecodeReport can later rerun this report from the
                                ' stored texts.
                                _EncRptItmLst = .ItemList
                                If _EncRptItmLst.Length = 0 Then
                                    _Report = Nothing
                                    _TimDecodeResult = 1304
                                    Return (False)
                                End If
                                _Report = New QuavitoTimReport(_EncReportReq, _EncReportRsp, _EncRptItmLst)
                                _Report.IsOldFormat = IsOldFormat
                                ' On failure nothing is copied, so the figure fields keep whatever
                                ' values they held before this call.
                                If Not _Report.DecodeData() Then
                                    Return (False)
                                Else
                                    With _Report
                                        ' _Price and _TotFare both take TotalFare, _Ende takes
                                        ' ReportDate and _Start takes ShiftStartDate.
                                        _Dist = .TotalDistance
                                        _Driver = .Driver
                                        _DriverRaw = .DriverRaw
                                        _Ende = .ReportDate
                                        _HiredDist = .HiredDistance
                                        _HiringsNo = .Hirings
                                        _Price = .TotalFare
                                        _Seqnr = .ReportSeqNr
                                        _Start = .ShiftStartDate
                                        _TotFare = .TotalFare
                                        _TotSupplements = .Supplements
                                        _TpID = .TpId
                                        _TpIdNr = .TpIdNr
                                        _Vehicle = .VehicleID
                                    End With
                                End If
                            Else
                                ' Valid taxi or old-format data that is not a report ends here
                                ' without a result code.
                                Return (False)
                            End If


                        Else
                            ' Any other profile is refused.
                            Return (False)
                        End If
                    Else
                        Return (False)
                    End If
                End With
            Catch ex As Exception
                Return (False)
            End Try
        Else
            Try
                ' Each call extracts one Base64 text (3 request, 4 response, 5 item list) and
                ' stores it in the matching field; the returned bytes are discarded. The store
                ' happens before conversion, so text that is not valid Base64 stays in the field
                ' while FromBase64String throws and the Catch returns False.
                GetBinDataOfString(DataStr, IsXml, 3, True)
                If _EncReportReq.Length = 0 Then
                    _TimDecodeResult = 1305
                    _Report = Nothing
                    Return (False)
                End If
                GetBinDataOfString(DataStr, IsXml, 4, True)
                If _EncReportRsp.Length = 0 Then
                    _Report = Nothing
                    _TimDecodeResult = 1306
                    Return (False)
                End If
                ' With no colon anywhere in the input, all three calls take the whole text, so
                ' request, response and item list hold the same string.
                GetBinDataOfString(DataStr, IsXml, 5, True)
                If _EncRptItmLst.Length = 0 Then
                    _Report = Nothing
                    _TimDecodeResult = 1304
                    Return (False)
                End If
                ' This path leaves IsOldFormat as the report was constructed, unlike the XML path.
                _Report = New QuavitoTimReport(_EncReportReq, _EncReportRsp, _EncRptItmLst)
                If Not _Report.DecodeData() Then
                    Return (False)
                Else
                    With _Report
                        _Dist = .TotalDistance
                        _Driver = .Driver
                        _Ende = .ReportDate
                        _HiredDist = .HiredDistance
                        _HiringsNo = .Hirings
                        _Price = .TotalFare
                        _Seqnr = .ReportSeqNr
                        _Start = .ShiftStartDate
                        _TotFare = .TotalFare
                        _TotSupplements = .Supplements
                        _TpID = .TpId
                        _TpIdNr = .TpIdNr
                        _Vehicle = .VehicleID
                    End With
                End If
            Catch ex As Exception
                Return (False)
            End Try
        End If


        Return True

    End Function

    ''' <summary>
    ''' Takes the three Base64 texts directly and always decodes in the new format. It does no empty
    ''' checks of its own, so empty input goes straight to the report and no 1304 to 1306 code is
    ''' set.
    ''' </summary>
    Public Function DecodeData(ByVal ItemList As String, ByVal Request As String, ByVal Response As String) As Boolean
        Dim RetVal As Boolean = True
        Dim IsOldFormat As Boolean = False

        Try
            ' The item list lands in _EncItemList only. With request and response non-empty, a
            ' later DecodeReport on this object stops at 1304 unless _EncRptItmLst was filled by
            ' another call.
            _EncItemList = ItemList
            _EncReportReq = Request
            _EncReportRsp = Response


            _Report = New QuavitoTimReport(_EncReportReq, _EncReportRsp, _EncItemList)
            _Report.IsOldFormat = False
            If Not _Report.DecodeData() Then
                Return (False)
            Else
                With _Report
                    _Dist = .TotalDistance
                    _Driver = .Driver
                    _Ende = .ReportDate
                    _HiredDist = .HiredDistance
                    _HiringsNo = .Hirings
                    _Price = .TotalFare
                    _Seqnr = .ReportSeqNr
                    _Start = .ShiftStartDate
                    _TotFare = .TotalFare
                    _TotSupplements = .Supplements
                    _TpID = .TpId
                    _TpIdNr = .TpIdNr
                    _Vehicle = .VehicleID
                End With
            End If

        Catch ex As Exception
            Return (False)
        End Try

        Return True

    End Function
    ''' <summary>
    ''' Splits a byte block into price, VAT amount and VAT rate. Data(0) gives the index and Data(1)
    ''' is skipped. From offset 2 on, each element is a tag byte, a length byte and that many value
    ''' bytes. Tags 216, 218 and 219 fill Price, Vat and VatRate, and other tags are stepped over.
    ''' Returns False when any read or copy throws, with earlier outputs possibly already set.
    ''' </summary>
    Private Function DecodeVatContainer(ByVal Data() As Byte, ByRef Price As IxlaLinBcdSigned, ByRef Vat As IxlaLinBcdSigned, _
                                            ByRef VatRate As IxlaLinBcdUnsigned, ByRef Index As Integer) As Boolean
        Dim RetVal As Boolean = True
        Try
            ' Byte minus Integer gives an Integer, so the result can be negative: a first byte of
            ' 15 gives 1 and one of 10 gives -4.
            Index = Data(0) - &HE
            Dim CurIdx As Integer = 2
            Dim MaxIdx As Integer = Data.GetUpperBound(0)
            Dim CurLength As Integer = 0
            Dim CurTlvArray() As Byte = Nothing
            ' Example: Data = {15, 8, 216, 2, p1, p2, 219, 2, r1, r2} has upper bound 9. CurIdx 2
            ' reads a 2-byte price, CurIdx 6 reads a 2-byte rate, then CurIdx 10 ends the loop. A
            ' single byte left at the upper bound is never read.
            While (CurIdx < MaxIdx)
                CurLength = Data(CurIdx + 1)
                ' ReDim takes the upper bound, so the array holds CurLength + 2 bytes: tag, length
                ' and value, which is the whole element FromTLV receives.
                ReDim CurTlvArray(CurLength + 1)
                ' A length that runs past the end of Data makes Array.Copy throw, which the Catch
                ' turns into False.
                Array.Copy(Data, CurIdx, CurTlvArray, 0, CurLength + 2)

                Select Case Data(CurIdx)
                    Case 216
                        Price = New IxlaLinBcdSigned
                        Price.FromTLV(CurTlvArray)
                        Exit Select
                    Case 218
                        Vat = New IxlaLinBcdSigned
                        Vat.FromTLV(CurTlvArray)
                        Exit Select
                    Case 219
                        VatRate = New IxlaLinBcdUnsigned
                        VatRate.FromTLV(CurTlvArray)
                        Exit Select
                End Select
                ' Steps over tag, length and value to the next element. A length of 0 still
                ' advances by 2, so the loop always ends.
                CurIdx = CurIdx + CurLength + 2

            End While
        Catch ex As Exception
            Return (False)
        End Try
        Return (RetVal)

    End Function
    ''' <summary>
    ''' Pulls one encoded text out of the input and returns its decoded bytes. DataType selects the
    ''' field, 0 to 5: item list, transaction request, transaction response, report request, report
    ''' response, report item list. With SetMember the text is also stored in the matching field
    ''' before decoding.
    ''' </summary>
    Private Function GetBinDataOfString(ByVal DataStr As String, ByVal IsXml As Boolean, ByVal DataType As Integer, ByVal SetMember As Boolean) As Byte()

        ' The three arrays are indexed by DataType; entries 0 and 5 share the item-list key, so
        ' both find the same text.
        Dim KeyWordArrayNormal() As String = _
            New String() {"ItemListEncoded", "TransactionRequest", "TransactionResponse", "ReportRequest", "ReportResponse", "ItemListEncoded"}
        Dim BeginKeys() As String = _
                New String() {"<ItemListEncoded>", "<TransactionRequest>", "<TransactionResponse>", "<ReportRequest>", "<ReportResponse>", "<ItemListEncoded>"}
        Dim EndKeys() As String = _
                New String() {"</ItemListEncoded>", "</TransactionRequest>", "</TransactionResponse>", "</ReportRequest>", "</ReportResponse>", "</ItemListEncoded>"}

        Dim RetData() As Byte = Nothing
        Dim Base64Data As String = String.Empty
        Dim SubStart As Integer
        Dim SubEnd As Integer
        If IsXml Then
            ' The search is case-insensitive. For "<ReportRequest>ab</ReportRequest>" the begin
            ' tag is 15 characters at index 0, so SubStart is 15. The end tag is at 17, so SubEnd
            ' is 16 and the length 16 - 15 + 1 = 2 gives "ab".
            SubStart = (DataStr.ToLower.IndexOf(BeginKeys(DataType).ToLower) + BeginKeys(DataType).Length)
            SubEnd = (DataStr.ToLower.IndexOf(EndKeys(DataType).ToLower) - 1)
            Try
                ' A missing end tag makes SubEnd -2, the length negative and Substring throw; the
                ' Catch turns that into an empty text.
                Base64Data = DataStr.Substring(SubStart, SubEnd - SubStart + 1)
            Catch ex As Exception
                Base64Data = String.Empty
            End Try

        Else
            ' A colon anywhere switches to line mode; text with none is taken whole as one Base64
            ' value.
            SubStart = (DataStr.IndexOf(":"))
            If SubStart > -1 Then
                ' Removing carriage returns before splitting on line feeds handles both CRLF and
                ' LF line ends.
                DataStr = DataStr.Replace(Chr(13), "")
                Dim ReadStr() As String = DataStr.Split(Chr(10))
                For i As Integer = ReadStr.GetLowerBound(0) To ReadStr.GetUpperBound(0)
                    ' The match is a case-insensitive prefix on the trimmed line, and the first
                    ' matching line wins. If no line matches, the text stays empty.
                    If ReadStr(i).Trim.ToLower.StartsWith(KeyWordArrayNormal(DataType).ToLower) Then
                        Base64Data = ReadStr(i).Trim
                        SubStart = (Base64Data.IndexOf(":"))
                        ' Takes everything after the first colon of that line, trimmed: "
                        ' reportrequest :  xyzw  " gives "xyzw".
                        Base64Data = (Base64Data.Substring(SubStart + 1, Base64Data.Length - (SubStart + 1))).Trim
                        Exit For
                    End If
                Next
            Else
                Base64Data = DataStr
            End If

        End If
        ' Only DataType 0 to 5 map to a field; any other value stores nothing.
        If SetMember Then

            Select Case DataType

                Case 0
                    _EncItemList = Base64Data
                    Exit Select
                Case 1
                    _EncTransReq = Base64Data
                    Exit Select
                Case 2
                    _EncTransRsp = Base64Data
                    Exit Select
                Case 3
                    _EncReportReq = Base64Data
                    Exit Select
                Case 4
                    _EncReportRsp = Base64Data
                    Exit Select
                Case 5
                    _EncRptItmLst = Base64Data
                    Exit Select
            End Select
        End If

        ' An empty text yields an empty array rather than a call to FromBase64String.
        If Base64Data.Length > 0 Then

            Return (Convert.FromBase64String(Base64Data))

        Else
            Return (New Byte(-1) {})
        End If


    End Function
End Class
''' <summary>
''' Holds the same shift figures and uses the same decoding steps as QuavitoTimShiftItem. It
''' exposes no report, result code or encoded texts, so callers see only True or False and the
''' figures.
''' </summary>
Public Class QuavitoDummyShiftItem
    Private _EncItemList As String = String.Empty
    Private _EncTransReq As String = String.Empty
    Private _EncTransRsp As String = String.Empty
    ''' <summary>
    ''' DecodeReport needs these three texts, and only DecodeData fills them, so it must follow a
    ''' DecodeData call on the same object.
    ''' </summary>
    Private _EncReportReq As String = String.Empty
    Private _EncReportRsp As String = String.Empty
    Private _EncRptItmLst As String = String.Empty
    Private _RawData As String = String.Empty
    Private _TimDecodeResult As Integer
    Private _CalcItemHash As String = String.Empty
    Private _Report As QuavitoTimReport

    Private _Start As DateTime
    Private _Ende As DateTime
    Private _Dist As UInteger = 0
    Private _HiredDist As UInteger = 0
    Private _HiringsNo As Integer = 0
    ''' <summary>
    ''' Nothing as a Decimal is zero, so both totals start at 0.
    ''' </summary>
    Private _TotFare As Decimal = Nothing
    Private _TotSupplements As Decimal = Nothing

    ''' <summary>
    ''' As in QuavitoTimShiftItem, decoding fills _Price from TotalFare and leaves the VAT fields to
    ''' their setters.
    ''' </summary>
    Private _Price As Decimal
    Private _Vat As Decimal
    Private _VatRate As Decimal
    Private _VatIdx As Integer

    Private _Vehicle As String = String.Empty
    Private _Driver As Integer = 0
    ''' <summary>
    ''' No decode path in this class sets _DriverRaw; it changes only through the DriverRaw setter.
    ''' </summary>
    Private _DriverRaw As String = String.Empty
    Private _TpID As String = String.Empty
    Private _TpIdNr As UInteger
    Private _Seqnr As UInteger


    Property StartDate() As DateTime
        Get
            Return (_Start)
        End Get
        Set(ByVal value As DateTime)
            _Start = value
        End Set

    End Property
    Property EndDate() As DateTime
        Get
            Return (_Ende)
        End Get
        Set(ByVal value As DateTime)
            _Ende = value
        End Set

    End Property
    Property Distance() As UInteger
        Get
            Return (_Dist)
        End Get
        Set(ByVal value As UInteger)
            _Dist = value
        End Set

    End Property
    Property HiredDistance() As UInteger
        Get
            Return (_HiredDist)
        End Get
        Set(ByVal value As UInteger)
            _HiredDist = value
        End Set

    End Property
    Property Hirings() As Integer
        Get
            Return (_HiringsNo)
        End Get
        Set(ByVal value As Integer)
            _HiringsNo = value
        End Set

    End Property

    Property TotalFare() As Decimal
        Get
            Return (_TotFare)
        End Get
        Set(ByVal value As Decimal)
            _TotFare = value
        End Set

    End Property
    Property TotalSupplements() As Decimal
        Get
            Return (_TotSupplements)
        End Get
        Set(ByVal value As Decimal)
            _TotSupplements = value
        End Set

    End Property


    Property Price() As Decimal
        Get
            Return (_Price)
        End Get
        Set(ByVal value As Decimal)
            _Price = value
        End Set

    End Property
    Property VAT() As Decimal
        Get
            Return (_Vat)
        End Get
        Set(ByVal value As Decimal)
            _Vat = value
        End Set
    End Property
    Property VatRate() As Decimal
        Get
            Return (_VatRate)
        End Get
        Set(ByVal value As Decimal)
            _VatRate = value
        End Set

    End Property
    Property VatIdx() As Integer
        Get
            Return (_VatIdx)
        End Get
        Set(ByVal value As Integer)
            _VatIdx = value
        End Set
    End Property
    '_Vehicle
    Property Vehicle() As String
        Get
            Return (_Vehicle)
        End Get
        Set(ByVal value As String)
            ' Nothing becomes an empty string here, as in the other class's setters.
            _Vehicle = "" & value
        End Set

    End Property
    '_Driver
    Property Driver() As Integer
        Get
            Return (_Driver)
        End Get
        Set(ByVal value As Integer)
            _Driver = value
        End Set

    End Property
    '_DriverRaw
    Property DriverRaw() As String
        Get
            Return (_DriverRaw)
        End Get
        Set(ByVal value As String)
            _DriverRaw = String.Empty & value
        End Set

    End Property
    '_TpID
    Property TaxPayerID() As String
        Get
            Return (_TpID)
        End Get
        Set(ByVal value As String)
            _TpID = String.Empty & value
        End Set

    End Property
    '_TpIdNr
    Property TaxPayerTimNr() As UInteger
        Get
            Return (_TpIdNr)
        End Get
        Set(ByVal value As UInteger)
            _TpIdNr = value
        End Set

    End Property
    '_Seqnr
    Property SeqNr() As UInteger
        Get
            Return (_Seqnr)
        End Get
        Set(ByVal value As UInteger)
            _Seqnr = value
        End Set

    End Property

    Property TaxPayerTimNrI32() As Integer
        Get
            ' Bit-for-bit reinterpretation: 4294967295 reads as -1 and back.
            Return (System.BitConverter.ToInt32(System.BitConverter.GetBytes(_TpIdNr), 0))
        End Get
        Set(ByVal value As Integer)
            _TpIdNr = System.BitConverter.ToUInt32(System.BitConverter.GetBytes(value), 0)
        End Set
    End Property
    Property SeqNrI32() As Integer
        Get
            Return (System.BitConverter.ToInt32(System.BitConverter.GetBytes(_Seqnr), 0))
        End Get
        Set(ByVal value As Integer)
            _Seqnr = System.BitConverter.ToUInt32(System.BitConverter.GetBytes(value), 0)
        End Set
    End Property
    Public ReadOnly Property RawData As String
        Get
            Return (_RawData)
        End Get
    End Property



    ''' <summary>
    ''' Same checks and codes as in QuavitoTimShiftItem: 1305, then 1306, then 1304, and 1100 on
    ''' any exception.
    ''' </summary>
    Public Function DecodeReport() As Boolean
        Try
            DecodeReport = True
            If _EncReportReq.Length = 0 Then
                _TimDecodeResult = 1305
                _Report = Nothing
                Return (False)
            End If
            If _EncReportRsp.Length = 0 Then
                _Report = Nothing
                _TimDecodeResult = 1306
                Return (False)
            End If

            If _EncRptItmLst.Length = 0 Then
                _Report = Nothing
                _TimDecodeResult = 1304
                Return (False)
            End If
            _Report = New QuavitoTimReport(_EncReportReq, _EncReportRsp, _EncRptItmLst)
            ' Returns the report's own result and copies no figures into the fields.
            DecodeReport = _Report.DecodeData()
            _TimDecodeResult = _Report.TimDecodeResult

        Catch ex As Exception
            _TimDecodeResult = 1100
            Return (False)
        End Try

    End Function
    ''' <summary>
    ''' Same two paths and return rules as QuavitoTimShiftItem.DecodeData, but neither path copies
    ''' DriverRaw here.
    ''' </summary>
    Public Function DecodeData(ByVal DataStr As String, ByVal IsXml As Boolean) As Boolean
        Dim RetVal As Boolean = True
        Dim IsOldFormat As Boolean = False
        If IsXml Then
            Try
                Dim XmlData As New quavitoXmlAnalyst(DataStr)
                With XmlData
                    If .DataIsValid Then
                        If .Profile.ToLower = "taxi" Or String.IsNullOrEmpty(.Profile) Then
                            ' These texts are stored before IsReport is checked, so a non-report
                            ' document leaves them set while False is returned.
                            _EncItemList = .ItemList
                            _EncReportReq = .Request
                            _EncReportRsp = .Response
                            IsOldFormat = String.IsNullOrEmpty(.Profile)
                            If .IsReport Then
                                _EncReportReq = .Request
                                If _EncReportReq.Length = 0 Then
                                    _TimDecodeResult = 1305
                                    _Report = Nothing
                                    Return (False)
                                End If
                                _EncReportRsp = .Response
                                If _EncReportRsp.Length = 0 Then
                                    _Report = Nothing
                                    _TimDecodeResult = 1306
                                    Return (False)
                                End If

                                _EncRptItmLst = .ItemList
                                If _EncRptItmLst.Length = 0 Then
                                    _Report = Nothing
                                    _TimDecodeResult = 1304
                                    Return (False)
                                End If
                                _Report = New QuavitoTimReport(_EncReportReq, _EncReportRsp, _EncRptItmLst)
                                ' An empty profile means old format, which is passed on before
                                ' decoding.
                                _Report.IsOldFormat = IsOldFormat
                                ' On failure the report is kept but no figures are copied.
                                If Not _Report.DecodeData() Then
                                    Return (False)
                                Else
                                    With _Report
                                        _Dist = .TotalDistance
                                        _Driver = .Driver
                                        _Ende = .ReportDate
                                        _HiredDist = .HiredDistance
                                        _HiringsNo = .Hirings
                                        _Price = .TotalFare
                                        _Seqnr = .ReportSeqNr
                                        _Start = .ShiftStartDate
                                        _TotFare = .TotalFare
                                        _TotSupplements = .Supplements
                                        _TpID = .TpId
                                        _TpIdNr = .TpIdNr
                                        _Vehicle = .VehicleID
                                    End With
                                End If
                            Else
                                Return (False)
                            End If


                        Else
                            Return (False)
                        End If
                    Else
                        Return (False)
                    End If
                End With
            Catch ex As Exception
                Return (False)
            End Try
        Else
            Try
                ' Each call stores one text (3, 4, 5) before Base64 conversion; an invalid text
                ' throws and the Catch returns False.
                GetBinDataOfString(DataStr, IsXml, 3, True)
                If _EncReportReq.Length = 0 Then
                    _TimDecodeResult = 1305
                    _Report = Nothing
                    Return (False)
                End If
                GetBinDataOfString(DataStr, IsXml, 4, True)
                If _EncReportRsp.Length = 0 Then
                    _Report = Nothing
                    _TimDecodeResult = 1306
                    Return (False)
                End If
                GetBinDataOfString(DataStr, IsXml, 5, True)
                If _EncRptItmLst.Length = 0 Then
                    _Report = Nothing
                    _TimDecodeResult = 1304
                    Return (False)
                End If
                ' IsOldFormat is left as constructed on this path.
                _Report = New QuavitoTimReport(_EncReportReq, _EncReportRsp, _EncRptItmLst)
                If Not _Report.DecodeData() Then
                    Return (False)
                Else
                    With _Report
                        _Dist = .TotalDistance
                        _Driver = .Driver
                        _Ende = .ReportDate
                        _HiredDist = .HiredDistance
                        _HiringsNo = .Hirings
                        _Price = .TotalFare
                        _Seqnr = .ReportSeqNr
                        _Start = .ShiftStartDate
                        _TotFare = .TotalFare
                        _TotSupplements = .Supplements
                        _TpID = .TpId
                        _TpIdNr = .TpIdNr
                        _Vehicle = .VehicleID
                    End With
                End If
            Catch ex As Exception
                Return (False)
            End Try
        End If


        Return True

    End Function

    ''' <summary>
    ''' Same layout as in QuavitoTimShiftItem: a tag and length pair, then tag-length-value
    ''' elements. The index is the first byte minus 14.
    ''' </summary>
    Private Function DecodeVatContainer(ByVal Data() As Byte, ByRef Price As IxlaLinBcdSigned, ByRef Vat As IxlaLinBcdSigned, _
                                            ByRef VatRate As IxlaLinBcdUnsigned, ByRef Index As Integer) As Boolean
        Dim RetVal As Boolean = True
        Try
            ' Byte minus Integer is an Integer, so a first byte below 14 gives a negative index,
            ' for example 10 gives -4.
            Index = Data(0) - &HE
            Dim CurIdx As Integer = 2
            Dim MaxIdx As Integer = Data.GetUpperBound(0)
            Dim CurLength As Integer = 0
            Dim CurTlvArray() As Byte = Nothing
            ' Each pass copies the tag, the length and CurLength value bytes. An overrunning
            ' length throws and returns False, and a lone byte at the upper bound is not read.
            While (CurIdx < MaxIdx)
                CurLength = Data(CurIdx + 1)
                ReDim CurTlvArray(CurLength + 1)
                Array.Copy(Data, CurIdx, CurTlvArray, 0, CurLength + 2)

                Select Case Data(CurIdx)
                    Case 216
                        Price = New IxlaLinBcdSigned
                        Price.FromTLV(CurTlvArray)
                        Exit Select
                    Case 218
                        Vat = New IxlaLinBcdSigned
                        Vat.FromTLV(CurTlvArray)
                        Exit Select
                    Case 219
                        VatRate = New IxlaLinBcdUnsigned
                        VatRate.FromTLV(CurTlvArray)
                        Exit Select
                End Select
                CurIdx = CurIdx + CurLength + 2

            End While
        Catch ex As Exception
            Return (False)
        End Try
        Return (RetVal)

    End Function
    ''' <summary>
    ''' Same DataType meaning as in QuavitoTimShiftItem: 0 to 5, where 0 and 5 share the item-list
    ''' key. Text with no colon is taken whole.
    ''' </summary>
    Private Function GetBinDataOfString(ByVal DataStr As String, ByVal IsXml As Boolean, ByVal DataType As Integer, ByVal SetMember As Boolean) As Byte()

        Dim KeyWordArrayNormal() As String = _
            New String() {"ItemListEncoded", "TransactionRequest", "TransactionResponse", "ReportRequest", "ReportResponse", "ItemListEncoded"}
        Dim BeginKeys() As String = _
                New String() {"<ItemListEncoded>", "<TransactionRequest>", "<TransactionResponse>", "<ReportRequest>", "<ReportResponse>", "<ItemListEncoded>"}
        Dim EndKeys() As String = _
                New String() {"</ItemListEncoded>", "</TransactionRequest>", "</TransactionResponse>", "</ReportRequest>", "</ReportResponse>", "</ItemListEncoded>"}

        Dim RetData() As Byte = Nothing
        Dim Base64Data As String = String.Empty
        Dim SubStart As Integer
        Dim SubEnd As Integer
        If IsXml Then
            ' The search is case-insensitive and takes the text between the tags; a missing end
            ' tag ends in an empty text through the Catch.
            SubStart = (DataStr.ToLower.IndexOf(BeginKeys(DataType).ToLower) + BeginKeys(DataType).Length)
            SubEnd = (DataStr.ToLower.IndexOf(EndKeys(DataType).ToLower) - 1)
            Try
                Base64Data = DataStr.Substring(SubStart, SubEnd - SubStart + 1)
            Catch ex As Exception
                Base64Data = String.Empty
            End Try

        Else
            SubStart = (DataStr.IndexOf(":"))
            If SubStart > -1 Then
                DataStr = DataStr.Replace(Chr(13), "")
                Dim ReadStr() As String = DataStr.Split(Chr(10))
                For i As Integer = ReadStr.GetLowerBound(0) To ReadStr.GetUpperBound(0)
                    ' The first trimmed line that starts with the key, in any case, wins; its text
                    ' after the first colon is trimmed.
                    If ReadStr(i).Trim.ToLower.StartsWith(KeyWordArrayNormal(DataType).ToLower) Then
                        Base64Data = ReadStr(i).Trim
                        SubStart = (Base64Data.IndexOf(":"))
                        Base64Data = (Base64Data.Substring(SubStart + 1, Base64Data.Length - (SubStart + 1))).Trim
                        Exit For
                    End If
                Next
            Else
                Base64Data = DataStr
            End If

        End If
        ' The field is set before conversion, so it keeps text that FromBase64String then rejects.
        If SetMember Then

            Select Case DataType

                Case 0
                    _EncItemList = Base64Data
                    Exit Select
                Case 1
                    _EncTransReq = Base64Data
                    Exit Select
                Case 2
                    _EncTransRsp = Base64Data
                    Exit Select
                Case 3
                    _EncReportReq = Base64Data
                    Exit Select
                Case 4
                    _EncReportRsp = Base64Data
                    Exit Select
                Case 5
                    _EncRptItmLst = Base64Data
                    Exit Select
            End Select
        End If

        If Base64Data.Length > 0 Then

            Return (Convert.FromBase64String(Base64Data))

        Else
            ' Empty text gives an empty array.
            Return (New Byte(-1) {})
        End If


    End Function
End Class
