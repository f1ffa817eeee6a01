Partial Public Class QuavitoTimCheckObj

    ''' <summary>
    ''' Reads one tag-length-value item (Base64) and fills tag, type name, lengths and the value in
    ''' the form its tag calls for; a container (0xE1 to 0xE9) gets its child items in DataObj.
    ''' Problems are listed in DataErrors: 101 unknown tag, 102 item too short, 103 length byte does
    ''' not match the data, 104 value not readable, 106 container item not readable.
    ''' </summary>
    ''' <returns>True when no problem was found.</returns>
    Public Function CheckData(ByVal Data As String) As Boolean
        Try
            _Data = Convert.FromBase64String(Data)
            If _Data.Length < 2 Then
                _DataErr.Add(102, "Item too short!")
                _DataType = QuavitoTimChckValType.NotValid
                Return False
            End If
            _TagHex = _Data(0).ToString("X2")
            _TagLen = _Data(1)
            _Datalen = _Data.Length - 2
            If _DataTypes.ContainsKey(_TagHex) Then
                _TagTypeName = _DataTypes(_TagHex)
            Else
                _DataErr.Add(101, "Unknown tag " & _TagHex & "!")
            End If
            If _TagLen <> _Datalen Then _DataErr.Add(103, "Length " & _TagLen.ToString & " does not match the data length " & _Datalen.ToString & "!")

            Select Case _Data(0)
                Case &HA0, &HA1, &HC1, &HC2, &HC3, &HC4, &HC6, &HC8
                    _DataType = QuavitoTimChckValType.ASCII
                    Dim tTxt As New IxlaLinAscii
                    tTxt.FromTLV(_Data)
                    _DataStr = tTxt.AsciiVal
                Case &HA5, &HA6, &HA7, &HB0, &HC5, &HCB, &HCC, &HCF, &HD0, &HD1, &HD2, &HD3
                    _DataType = QuavitoTimChckValType.BinaryNbr
                    Dim tNbr As New IxlaLinInteger
                    tNbr.FromTLV(_Data)
                    _DataUInt32 = tNbr.IntValue
                    _DataInt32 = tNbr.IntValueSigned
                    _DataStr = _DataUInt32.ToString
                Case &HA8, &HA9, &HB1 To &HB6, &HD8, &HD9, &HDA
                    _DataType = QuavitoTimChckValType.BCDS
                    Dim tDec As New IxlaLinBcdSigned
                    tDec.FromTLV(_Data)
                    _DataDec = tDec.DecValue
                    _DataStr = _DataDec.ToString
                Case &HDB, &HDC
                    _DataType = QuavitoTimChckValType.BCDU
                    Dim tDec As New IxlaLinBcdUnsigned
                    tDec.FromTLV(_Data)
                    _DataDec = tDec.DecValue
                    _DataStr = _DataDec.ToString
                Case &HAD, &HBD, &HCD
                    _DataType = QuavitoTimChckValType.Date
                    Dim tDte As New IxlaLinBcdUnsigned
                    tDte.FromTLV(_Data)
                    _DataDte = BcdDateTime(tDte, Nothing)
                    _DataStr = _DataDte.ToString("dd.MM.yyyy")
                Case &HAE, &HBE, &HCE
                    _DataType = QuavitoTimChckValType.Time
                    Dim tTme As New IxlaLinBcdUnsigned
                    tTme.FromTLV(_Data)
                    Dim tDte As New IxlaLinBcdUnsigned
                    tDte.DecValue = 19000101
                    _DataDte = BcdDateTime(tDte, tTme)
                    _DataStr = _DataDte.ToString("HH:mm:ss")
                Case &HC0, &HC9, &HCA, &HDD, &HDE
                    _DataType = QuavitoTimChckValType.TlvFlag
                    _DataStr = BitConverter.ToString(TlvValue(_Data))
                Case &HE1 To &HE9
                    _DataType = QuavitoTimChckValType.TlvObject
                    If Not MakeContainer(Convert.ToBase64String(TlvValue(_Data)), _DataObj) Then
                        If Not _DataErr.ContainsKey(106) Then _DataErr.Add(106, "Container-Item conversion error!")
                    End If
                Case &H9E, &HC7, &HD4
                    _DataType = QuavitoTimChckValType.Binary
                    _DataStr = Convert.ToBase64String(TlvValue(_Data))
                Case Else
                    _DataType = QuavitoTimChckValType.Unknown
                    _DataStr = BitConverter.ToString(TlvValue(_Data))
            End Select
        Catch ex As Exception
            If Not _DataErr.ContainsKey(104) Then _DataErr.Add(104, "Value conversion error: " & ex.Message)
        End Try
        Return _DataErr.Count = 0
    End Function

End Class
