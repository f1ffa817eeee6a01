Partial Public Class QuavitoTimReport

    ''' <summary> The ten container slots of the report; slot n holds container 0xEn. </summary>
    Public ReadOnly Property ContainersOfReport() As QuavitoTimContainer()
        Get
            Return _Container
        End Get
    End Property

    ''' <summary>
    ''' Decodes the stored report request (containers 0xE1 to 0xE9, report sequence number, report
    ''' date and time, first and last transaction number), the report response (tax payer, TIM
    ''' number, signature) and, when present, the item list (vehicle, driver, distances, hirings,
    ''' supplements, fare, shift start).
    ''' </summary>
    ''' <returns>True when all present parts decode.</returns>
    Public Function DecodeData() As Boolean
        If String.IsNullOrEmpty(_EncReportReq) Then
            _TimDecodeResult = 1305
            Return False
        End If
        If String.IsNullOrEmpty(_EncReportRsp) Then
            _TimDecodeResult = 1306
            Return False
        End If

        Try
            Dim tDte As IxlaLinBcdUnsigned = Nothing, tTme As IxlaLinBcdUnsigned = Nothing
            For Each tItm As Byte() In SplitTlv(System.Convert.FromBase64String(_EncReportReq))
                Select Case tItm(0)
                    Case &HE1 To &HE9
                        _Container(tItm(0) - &HE0) = New QuavitoTimContainer(System.Convert.ToBase64String(TlvValue(tItm)), tItm(0) - &HE0)
                    Case &HCC : _SeqRpt = ReadInteger(tItm)
                    Case &HD2 : _SeqTrnsStart = ReadInteger(tItm)
                    Case &HD3 : _SeqTrnsEnde = ReadInteger(tItm)
                    Case &HCD
                        tDte = New IxlaLinBcdUnsigned
                        tDte.FromTLV(tItm)
                    Case &HCE
                        tTme = New IxlaLinBcdUnsigned
                        tTme.FromTLV(tItm)
                    Case &HC4 : _TpId = ReadAscii(tItm)
                    Case &HC5 : _TpIdNo = ReadInteger(tItm)
                End Select
            Next
            If tDte IsNot Nothing Then _ReportDate = BcdDateTime(tDte, tTme)

            For Each tItm As Byte() In SplitTlv(System.Convert.FromBase64String(_EncReportRsp))
                Select Case tItm(0)
                    Case &HC4 : _TpId = ReadAscii(tItm)
                    Case &HC5 : _TpIdNo = ReadInteger(tItm)
                    Case &HCC : _SeqRpt = ReadInteger(tItm)
                    Case &H9E : _Sig = System.Convert.ToBase64String(TlvValue(tItm))
                End Select
            Next
        Catch ex As Exception
            _TimDecodeResult = &H2BC
            Return False
        End Try

        If String.IsNullOrEmpty(_EncRptItmLst) Then
            _TimDecodeResult = 0
            Return True
        End If
        Try
            Return DecodeItemList(System.Convert.FromBase64String(_EncRptItmLst))
        Catch ex As Exception
            _TimDecodeResult = &H2BC
            Return False
        End Try
    End Function

    ''' <summary> Takes vehicle, driver, distances (meters), hirings, supplements, total fare and the
    ''' shift start from the report's item list. A list without start date and time marks a shift
    ''' start. </summary>
    Private Function DecodeItemList(ByVal Data() As Byte) As Boolean
        Dim tLst As New ChkItemListTaxiReport
        If Not tLst.DecodeItemList(Data) Then
            _TimDecodeResult = 1304
            Return False
        End If
        With tLst
            _FzgID = .VehicleID
            Me.DriverRaw = .DriverID
            If Not Integer.TryParse(_DriverRaw, _Driver) Then _Driver = 0
            If .TagA5 IsNot Nothing Then _TotKm = .TagA5.IntValue
            If .TagA6 IsNot Nothing Then _BesKm = .TagA6.IntValue
            If .TagA7 IsNot Nothing Then _Touren = CInt(.TagA7.IntValue)
            If .TagA8 IsNot Nothing Then _Zuschl = .TagA8.DecValue
            If .TagA9 IsNot Nothing Then _TotUms = .TagA9.DecValue
            _IsShiftStart = .IsShiftStart
            If .IsShiftStart Then _Datum = _ReportDate Else _Datum = .StartDate
        End With
        _TimDecodeResult = 0
        Return True
    End Function

    Private Shared Function ReadInteger(ByVal Item() As Byte) As UInteger
        Dim tNbr As New IxlaLinInteger
        tNbr.FromTLV(Item)
        Return tNbr.IntValue
    End Function

    Private Shared Function ReadAscii(ByVal Item() As Byte) As String
        Dim tTxt As New IxlaLinAscii
        tTxt.FromTLV(Item)
        Return tTxt.AsciiVal
    End Function

End Class
