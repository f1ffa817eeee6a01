''' <summary>
''' Reads typed values out of parsed JSON nodes and returns a fixed default whenever the node is
''' absent, holds another kind of value, or the read throws: an empty string, zero, False,
''' 1900/01/01, or an empty byte array. The *OfItem methods take any IKsJsnConvert and either unwrap
''' a KsJsnElement to its Value or use a KsJsnValue directly. The *OfElement methods take a
''' KsJsnElement and read its Value. Every getter checks KsJsnValue.ValueType before calling the
''' matching accessor, so a number stored as text yields the default instead of being parsed. Date
''' getters hand a resolved format to KsJsnValue.ToDateTime, and binary getters Base64-decode
''' RawData. The class keeps no fields, so its methods share no state and need no call order.
''' </summary>
Public Class KsJsnValueConverter


    ''' <summary>
    ''' 値のタイプが文字列の場合、値を返す。
    ''' それ以外の場合は空文字をかえす
    ''' </summary>
    ''' <param name="Item">IKsJsnConvertからの派生型</param>
    ''' <returns>文字列の場合、その値を返す。それ以外の場合は空文字を返す</returns>
    ''' <remarks></remarks>
    Public Function GetStringOfItem(ByVal Item As IKsJsnConvert) As String
        ' The same unwrap sequence opens every *OfItem method: a KsJsnElement contributes its
        ' Value, a bare KsJsnValue is used as is, and anything else ends as Nothing. A Nothing
        ' Item fails both TypeOf tests, so it reaches the default without raising.
        Try
            Dim tmpVal As KsJsnValue = Nothing
            If TypeOf Item Is KsJsnElement Then
                Dim tmpElem As KsJsnElement = DirectCast(Item, KsJsnElement)

                ' An element whose Value is not a KsJsnValue leaves tmpVal as Nothing, so it is
                ' treated like a missing value.
                If TypeOf tmpElem.Value Is KsJsnValue Then
                    tmpVal = DirectCast(tmpElem.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                tmpVal = DirectCast(Item, KsJsnValue)
            Else
                tmpVal = Nothing
            End If

            ' A missing value and a value of the wrong type return the same empty string, so
            ' callers cannot tell these cases apart.
            If tmpVal Is Nothing Then
                Return String.Empty
            Else
                ' Only String-typed values are returned. A Number or Boolean yields an empty
                ' string rather than its text form.
                If tmpVal.ValueType = KsJsnValueTypes.String Then
                    Return tmpVal.ValStr
                Else
                    Return String.Empty
                End If
            End If
        Catch ex As Exception
            ' Any exception, including one from ValStr, is swallowed here, and the result is the
            ' same empty string as for a missing value.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Int32値を取得します。
    ''' </summary>
    ''' <param name="Item">値です。</param>
    ''' <returns>値がない場合は0になります。</returns>
    ''' <remarks></remarks>
    Public Function GetInt32OfItem(ByVal Item As IKsJsnConvert) As Int32
        ' Unwraps Item exactly as GetStringOfItem does. Only the type check and the default
        ' differ.
        Try
            Dim tmpVal As KsJsnValue = Nothing
            If TypeOf Item Is KsJsnElement Then
                Dim tmpElem As KsJsnElement = DirectCast(Item, KsJsnElement)

                If TypeOf tmpElem.Value Is KsJsnValue Then
                    tmpVal = DirectCast(tmpElem.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                tmpVal = DirectCast(Item, KsJsnValue)
            Else
                tmpVal = Nothing
            End If

            If tmpVal Is Nothing Then
                Return 0
            Else
                ' Only Number-typed values reach ValInt32. A numeric string such as "12" is not
                ' parsed and gives 0.
                If tmpVal.ValueType = KsJsnValueTypes.Number Then
                    Return tmpVal.ValInt32
                Else
                    Return 0
                End If
            End If
        Catch ex As Exception
            ' Any exception from the accessor also becomes 0, so a returned 0 may mean a stored
            ' zero, a missing value or a failed read.
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Int64値を取得します。
    ''' </summary>
    ''' <param name="Item">値です。</param>
    ''' <returns>値がない場合は0になります。</returns>
    ''' <remarks></remarks>
    Public Function GetInt64OfItem(ByVal Item As IKsJsnConvert) As Int64
        ' Same unwrap and fallback pattern as GetInt32OfItem, with 0L as the 64-bit default.
        Try
            Dim tmpVal As KsJsnValue = Nothing
            If TypeOf Item Is KsJsnElement Then
                Dim tmpElem As KsJsnElement = DirectCast(Item, KsJsnElement)

                If TypeOf tmpElem.Value Is KsJsnValue Then
                    tmpVal = DirectCast(tmpElem.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                tmpVal = DirectCast(Item, KsJsnValue)
            Else
                tmpVal = Nothing
            End If

            If tmpVal Is Nothing Then
                Return 0L
            Else
                ' Reads through ValInt64 only when the value is typed Number. Every other type
                ' returns 0L.
                If tmpVal.ValueType = KsJsnValueTypes.Number Then
                    Return tmpVal.ValInt64
                Else
                    Return 0L
                End If
            End If
        Catch ex As Exception
            Return 0L
        End Try
    End Function

    ''' <summary>
    ''' Double値を取得します。
    ''' </summary>
    ''' <param name="Item">値です。</param>
    ''' <returns>値がない場合は0になります。</returns>
    ''' <remarks></remarks>
    Public Function GetDoubleOfItem(ByVal Item As IKsJsnConvert) As Double
        ' Same pattern again, returning the Double default 0.0R on every failure path.
        Try
            Dim tmpVal As KsJsnValue = Nothing
            If TypeOf Item Is KsJsnElement Then
                Dim tmpElem As KsJsnElement = DirectCast(Item, KsJsnElement)

                If TypeOf tmpElem.Value Is KsJsnValue Then
                    tmpVal = DirectCast(tmpElem.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                tmpVal = DirectCast(Item, KsJsnValue)
            Else
                tmpVal = Nothing
            End If

            If tmpVal Is Nothing Then
                Return 0.0R
            Else
                ' Only Number-typed values are converted through ValDouble.
                If tmpVal.ValueType = KsJsnValueTypes.Number Then
                    Return tmpVal.ValDouble
                Else
                    Return 0.0R
                End If
            End If
        Catch ex As Exception
            Return 0.0R
        End Try
    End Function

    ''' <summary>
    ''' Boolean値を取得します。
    ''' </summary>
    ''' <param name="Item">値です。</param>
    ''' <returns>値がない場合はFalseになります。</returns>
    ''' <remarks></remarks>
    Public Function GetBoolOfItem(ByVal Item As IKsJsnConvert) As Boolean
        ' Same unwrap pattern, with False as the default on every failure path.
        Try
            Dim tmpVal As KsJsnValue = Nothing
            If TypeOf Item Is KsJsnElement Then
                Dim tmpElem As KsJsnElement = DirectCast(Item, KsJsnElement)

                If TypeOf tmpElem.Value Is KsJsnValue Then
                    tmpVal = DirectCast(tmpElem.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                tmpVal = DirectCast(Item, KsJsnValue)
            Else
                tmpVal = Nothing
            End If

            If tmpVal Is Nothing Then
                Return False
            Else
                ' Requires ValueType Boolean. A string such as "true" or a number such as 1 yields
                ' False, not a conversion.
                If tmpVal.ValueType = KsJsnValueTypes.Boolean Then
                    Return tmpVal.ValBool
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Date値を取得します。
    ''' </summary>
    ''' <param name="Item">値です。</param>
    ''' <returns>値がない場合は1900/01/01になります。</returns>
    ''' <remarks></remarks>
    Public Function GetDateOfItem(ByVal Item As IKsJsnConvert) As DateTime
        ' Passing String.Empty makes the two-argument overload fall back to the "O" round-trip
        ' format.
        Return Me.GetDateOfItem(Item, String.Empty)
    End Function

    ''' <summary>
    ''' Date値を取得します。
    ''' </summary>
    ''' <param name="Item">値です。</param>
    ''' <param name="Format">Date->string時のフォーマットです。nullの場合はISO8601になります。また。UTCを指定した場合は yyyyMMddHHmmssfffffffで取得を行います。</param>
    ''' <returns>値がない場合は1900/01/01になります。</returns>
    ''' <remarks></remarks>
    Public Function GetDateOfItem(ByVal Item As IKsJsnConvert, ByVal Format As String) As DateTime
        Try
            Dim bolUTC As Boolean = False
            ' The format is resolved before the value is examined. Nothing or an empty string
            ' selects the .NET "O" round-trip pattern.
            If String.IsNullOrEmpty(Format) Then
                Format = "O"
            Else
                ' The match on "UTC" ignores case and surrounding spaces, so " utc " also
                ' qualifies. It maps to a 21-character pattern: 4 year digits, 2 digits each for
                ' month, day, hour, minute and second, and 7 fractional-second digits. Any other
                ' string is passed unchanged to ToDateTime as a custom format.
                If Format.ToUpper.Trim.Equals("UTC") Then
                    Format = "yyyyMMddHHmmssfffffff"
                    bolUTC = True
                End If
            End If

            Dim tmpVal As KsJsnValue = Nothing
            If TypeOf Item Is KsJsnElement Then
                Dim tmpElem As KsJsnElement = DirectCast(Item, KsJsnElement)

                If TypeOf tmpElem.Value Is KsJsnValue Then
                    tmpVal = DirectCast(tmpElem.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                tmpVal = DirectCast(Item, KsJsnValue)
            Else
                tmpVal = Nothing
            End If

            If tmpVal Is Nothing Then
                ' 1900/01/01 is the sentinel for every failure in this method, whether the value
                ' is missing, has the wrong type, fails to parse or throws.
                Return #1/1/1900#
            Else
                ' Dates are read only from String-typed values. A Number such as an epoch count is
                ' not interpreted and returns the sentinel.
                If tmpVal.ValueType = KsJsnValueTypes.String Then
                    Dim dtm As DateTime
                    ' ToDateTime reports success through its Boolean result and fills dtm through
                    ' the ByRef argument. A False result returns the sentinel rather than dtm's
                    ' default value.
                    If Not tmpVal.ToDateTime(Format, dtm) Then
                        Return #1/1/1900#
                    End If
                    ' Only in UTC mode is the Kind forced to Utc. New DateTime(dtm.Ticks, Utc)
                    ' keeps the same ticks, so the clock reading is relabelled, not shifted by any
                    ' time-zone offset.
                    If bolUTC Then
                        If dtm.Kind <> DateTimeKind.Utc Then
                            dtm = New DateTime(dtm.Ticks, DateTimeKind.Utc)
                        End If
                    End If
                    Return dtm
                Else
                    Return #1/1/1900#
                End If
            End If
        Catch ex As Exception
            ' Exceptions raised while parsing or relabelling collapse to the same sentinel date.
            Return #1/1/1900#
        End Try
    End Function

    ''' <summary>
    ''' Byte配列を取得します
    ''' </summary>
    ''' <param name="Item"></param>
    ''' <returns>Byte配列</returns>
    ''' <remarks></remarks>
    Public Function GetBinaryOfItem(ByVal Item As IKsJsnConvert) As Byte()
        ' Same unwrap pattern as the other *OfItem getters, defaulting to a new empty array rather
        ' than Nothing.
        Try
            Dim tmpVal As KsJsnValue = Nothing
            If TypeOf Item Is KsJsnElement Then
                Dim tmpElem As KsJsnElement = DirectCast(Item, KsJsnElement)

                If TypeOf tmpElem.Value Is KsJsnValue Then
                    tmpVal = DirectCast(tmpElem.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                tmpVal = DirectCast(Item, KsJsnValue)
            Else
                tmpVal = Nothing
            End If

            If tmpVal Is Nothing Then
                Return New Byte() {}
            Else
                If tmpVal.ValueType = KsJsnValueTypes.String Then
                    ' Decodes RawData rather than ValStr as Base64. Input that is not valid Base64
                    ' makes Convert.FromBase64String throw FormatException, which the catch below
                    ' turns into an empty array.
                    Return Convert.FromBase64String(tmpVal.RawData)
                Else
                    Return New Byte() {}
                End If
            End If
        Catch ex As Exception
            ' Each failure path creates a fresh zero-length array, so callers can check Length
            ' without a null test.
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' 値のタイプが文字列の場合、値を返す。
    ''' それ以外の場合は空文字をかえす
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、string値を返します。</returns>
    ''' <remarks></remarks>
    Public Function GetStringOfElement(ByVal Element As KsJsnElement) As String
        ' Unlike the *OfItem forms, Element is not type-checked. A Nothing argument raises on
        ' Element.Value, and the catch returns the default.
        Try
            ' A non-KsJsnValue Value gives the empty string, just as a wrong ValueType does.
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.String Then
                    Return tmpValue.ValStr
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' 範囲(0 to 255)内の整数を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、byteです。</returns>
    ''' <remarks></remarks>
    Public Function GetByteOfElement(ByVal Element As KsJsnElement) As Byte
        ' From here on, each numeric *OfElement getter follows one shape: check for a KsJsnValue,
        ' require ValueType Number, and call the width-specific accessor.
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' The range given in the summary is the Byte range of ValByte. If the accessor
                    ' throws for a value outside it, the catch returns 0.
                    Return tmpValue.ValByte
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' 範囲(-32768 to 32767)内の整数を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、int16です。</returns>
    ''' <remarks></remarks>
    Public Function GetShortOfElement(ByVal Element As KsJsnElement) As Int16
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' Reads through ValInt16. Any non-Number type returns 0.
                    Return tmpValue.ValInt16
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' 範囲(-2147483648 to 2147483647)内の整数を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、int32です。</returns>
    ''' <remarks></remarks>
    Public Function GetIntOfElement(ByVal Element As KsJsnElement) As Int32
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' Gives the same result as GetInt32OfItem when that method is given an
                    ' element, because both call ValInt32 on the element's Value.
                    Return tmpValue.ValInt32
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' 範囲(-9223372036854775808  to 9223372036854775807)内の整数を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、int64です。</returns>
    ''' <remarks></remarks>
    Public Function GetLongOfElement(ByVal Element As KsJsnElement) As Int64
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' Reads through ValInt64. The literal 0 widens to Int64 on the fallback paths.
                    Return tmpValue.ValInt64
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' 範囲(-128 to 127)内の整数を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、sbyteです。</returns>
    ''' <remarks></remarks>
    Public Function GetSByteOfElement(ByVal Element As KsJsnElement) As SByte
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' Reads through ValSByte. CType(0, SByte) on the fallback paths makes the
                    ' default's type explicit.
                    Return tmpValue.ValSByte
                Else
                    Return CType(0, SByte)
                End If
            Else
                Return CType(0, SByte)
            End If
        Catch ex As Exception
            Return CType(0, SByte)
        End Try
    End Function

    ''' <summary>
    ''' 範囲(0 to 65535)内の整数を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、ushortです。</returns>
    ''' <remarks></remarks>
    Public Function GetUShortOfElement(ByVal Element As KsJsnElement) As UShort
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' Unsigned 16-bit read through ValUInt16. Non-Number values and exceptions
                    ' both give 0.
                    Return tmpValue.ValUInt16
                Else
                    Return CType(0, UShort)
                End If
            Else
                Return CType(0, UShort)
            End If
        Catch ex As Exception
            Return CType(0, UShort)
        End Try
    End Function

    ''' <summary>
    ''' 範囲(0 to 4294967295)内の整数を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、uintです。</returns>
    ''' <remarks></remarks>
    Public Function GetUIntOfElement(ByVal Element As KsJsnElement) As UInteger
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' Unsigned 32-bit read through ValUInt32, with the same fallbacks.
                    Return tmpValue.ValUInt32
                Else
                    Return CType(0, UInteger)
                End If
            Else
                Return CType(0, UInteger)
            End If
        Catch ex As Exception
            Return CType(0, UInteger)
        End Try
    End Function

    ''' <summary>
    ''' 範囲(0 to 18446744073709551615)内の整数を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、ulongです。</returns>
    ''' <remarks></remarks>
    Public Function GetULongOfElement(ByVal Element As KsJsnElement) As ULong
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' Unsigned 64-bit read through ValUInt64, with the same fallbacks.
                    Return tmpValue.ValUInt64
                Else
                    Return CType(0, ULong)
                End If
            Else
                Return CType(0, ULong)
            End If
        Catch ex As Exception
            Return CType(0, ULong)
        End Try
    End Function

    ''' <summary>
    ''' double値を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、doubleです。</returns>
    ''' <remarks></remarks>
    Public Function GetDoubleOfElement(ByVal Element As KsJsnElement) As Double
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.Number Then
                    ' Reads through ValDouble. CDbl(0) is the Double default on all three fallback
                    ' paths.
                    Return tmpValue.ValDouble
                Else
                    Return CDbl(0)
                End If
            Else
                Return CDbl(0)
            End If
        Catch ex As Exception
            Return CDbl(0)
        End Try
    End Function

    ''' <summary>
    ''' Boolean値を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、boolean値です。</returns>
    ''' <remarks></remarks>
    Public Function GetBoolOfElement(ByVal Element As KsJsnElement) As Boolean
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                ' Requires ValueType Boolean, so strings and numbers fall back to False.
                If tmpValue.ValueType = KsJsnValueTypes.Boolean Then
                    Return tmpValue.ValBool
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Date値を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、Date値です。</returns>
    ''' <remarks></remarks>
    Public Function GetDateOfElement(ByVal Element As KsJsnElement) As DateTime
        ' An empty format selects "O" in the two-argument overload.
        Return Me.GetDateOfElement(Element, String.Empty)
    End Function

    ''' <summary>
    ''' Date値を取得します。
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <param name="Format">Date->string時のフォーマットです。nullの場合はISO8601になります。また。UTCを指定した場合は yyyyMMddHHmmssfffffffで取得を行います。</param>
    ''' <returns>値がある場合、Date値です。</returns>
    ''' <remarks></remarks>
    Public Function GetDateOfElement(ByVal Element As KsJsnElement, ByVal Format As String) As DateTime
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                ' Format resolution happens only after the String type check here. The result
                ' matches GetDateOfItem because the rules are the same: empty means "O", and "UTC"
                ' means the 21-digit pattern with Kind set to Utc.
                If tmpValue.ValueType = KsJsnValueTypes.String Then
                    Dim bolUTC As Boolean = False
                    If String.IsNullOrEmpty(Format) Then
                        Format = "O"
                    Else
                        If Format.ToUpper.Trim.Equals("UTC") Then
                            Format = "yyyyMMddHHmmssfffffff"
                            bolUTC = True
                        End If
                    End If

                    Dim dtm As DateTime
                    ' A successful parse returns dtm. A failed parse returns 1900/01/01, the same
                    ' value as a missing or wrongly typed Value.
                    If tmpValue.ToDateTime(Format, dtm) Then
                        If bolUTC Then
                            If dtm.Kind <> DateTimeKind.Utc Then
                                ' Keeps the ticks and changes only the Kind, so no hours are added
                                ' or removed.
                                dtm = New DateTime(dtm.Ticks, DateTimeKind.Utc)
                            End If
                        End If
                        Return dtm
                    Else
                        Return #1/1/1900#
                    End If
                Else
                    Return #1/1/1900#
                End If
            Else
                Return #1/1/1900#
            End If
        Catch ex As Exception
            ' Any exception, including one from a null Element, yields the 1900/01/01 sentinel.
            Return #1/1/1900#
        End Try
    End Function

    ''' <summary>
    ''' Byte配列を取得します
    ''' </summary>
    ''' <param name="Element">値です。</param>
    ''' <returns>値がある場合、Byte()です。</returns>
    ''' <remarks></remarks>
    Public Function GetBinaryOfElement(ByVal Element As KsJsnElement) As Byte()
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim tmpValue As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If tmpValue.ValueType = KsJsnValueTypes.String Then
                    ' Decodes RawData as Base64. Malformed input throws, and the catch returns an
                    ' empty array.
                    Return Convert.FromBase64String(tmpValue.RawData)
                Else
                    Return New Byte() {}
                End If
            Else
                Return New Byte() {}
            End If
        Catch ex As Exception
            ' Returns a zero-length array, never Nothing, on every failure path.
            Return New Byte() {}
        End Try
    End Function

End Class
