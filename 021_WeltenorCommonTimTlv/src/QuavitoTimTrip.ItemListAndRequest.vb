Partial Public Class QuavitoTimTrip

    ''' <summary> Takes the occupied distance (meters), the price with its turnover container index
    ''' and the start date of the trip from the transaction's item list. </summary>
    Public Function DecodeItemList(ByVal Data() As Byte) As Boolean
        _EncItemList = System.Convert.ToBase64String(Data)
        Dim tLst As New ChkItemListTaxiTransact
        If Not tLst.DecodeItemList(Data) Then
            _TimDecodeResult = 1304
            Return False
        End If
        With tLst
            If .TagB0 IsNot Nothing Then _Dist = CInt(.TagB0.IntValue)
            If .TagPrice IsNot Nothing Then
                _Price = .TagPrice.DecValue
                _VatIdx = .PriceIndex
            End If
            _Start = .StartDate
        End With
        Return True
    End Function

    ''' <summary> Takes the end date and time (0xCD, 0xCE) and the V.A.T. of the turnover container
    ''' (0xE1 to 0xE9) from the transaction request. </summary>
    Public Function DecodeTransReq(ByVal Data() As Byte) As Boolean
        _EncTransReq = System.Convert.ToBase64String(Data)
        Try
            Dim tDte As IxlaLinBcdUnsigned = Nothing, tTme As IxlaLinBcdUnsigned = Nothing
            For Each tItm As Byte() In SplitTlv(Data)
                Select Case tItm(0)
                    Case &HCD
                        tDte = New IxlaLinBcdUnsigned
                        tDte.FromTLV(tItm)
                    Case &HCE
                        tTme = New IxlaLinBcdUnsigned
                        tTme.FromTLV(tItm)
                    Case &HE1 To &HE9
                        Dim tPrc As IxlaLinBcdSigned = Nothing, tVat As IxlaLinBcdSigned = Nothing
                        Dim tRate As IxlaLinBcdUnsigned = Nothing, tIdx As Integer
                        If Not DecodeVatContainer(tItm, tPrc, tVat, tRate, tIdx) Then
                            _TimDecodeResult = 1343
                            Return False
                        End If
                        If tVat IsNot Nothing Then _Vat = tVat.DecValue
                        _VatRate = tRate.DecValue / 100
                End Select
            Next
            If tDte IsNot Nothing Then _Ende = BcdDateTime(tDte, tTme)
        Catch ex As Exception
            _TimDecodeResult = &H2BC
            Return False
        End Try
        Return True
    End Function

End Class
