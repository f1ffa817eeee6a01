' Reads typed values out of parsed KsJsn JSON nodes without throwing to the caller. Each
' Get...OfItem function accepts either a KsJsnElement, whose Value is unwrapped, or a bare
' KsJsnValue. Each Get...OfElement function accepts only an element. A value is returned only when
' the node's ValueType matches the requested kind. Every other case, including a null argument or
' a caught exception, yields a fixed default: an empty string, zero, False or a fixed DateTime.
' The one-argument date overloads pass an empty format to the two-argument ones, which replace it
' with "O".
Imports ObleZa.Common.Json

Namespace JSON
''' <summary>
''' KsJsn の値を取得する
''' </summary>
Public Class TmxJsonCnvValues
    ''' <summary>
    ''' JSON 要素を取り出し文字列化する
    ''' </summary>
    ''' <param name="Item">JSON 要素か値のインスタンス</param>
    ''' <returns>文字列</returns>
    Public Function GetStringOfItem(Item As ObleZa.Common.Json.IKsJsnConvert) As String
        ' Each Item function repeats this unwrapping. An element contributes its Value only when
        ' that Value is itself a KsJsnValue, so an element holding anything else ends up as
        ' Nothing, the same as an unsupported Item type.
        Try
            Dim wkVal As KsJsnValue = Nothing

            ' A null Item fails every TypeOf test and reaches the Else branch, so it returns the
            ' empty string rather than throwing.
            If TypeOf Item Is KsJsnElement Then
                Dim wkElm As KsJsnElement = DirectCast(Item, KsJsnElement)
                If TypeOf wkElm.Value Is KsJsnValue Then
                    wkVal = DirectCast(wkElm.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                wkVal = DirectCast(Item, KsJsnValue)
            Else
                wkVal = Nothing
            End If

            If wkVal Is Nothing Then
                Return String.Empty
            ElseIf wkVal.ValueType = KsJsnValueTypes.String Then
                ' Only String-typed values are returned and no conversion is attempted, so an
                ' element wrapping the number 5 gives an empty string, not "5".
                Return wkVal.ValStr
            End If
            ' Reached for a KsJsnValue of any non-String type, so this empty string cannot be told
            ' apart from a genuine empty JSON string.
            Return String.Empty
        Catch ex As Exception
            ' Any exception during the lookup, including one from ValStr, is swallowed and
            ' reported as the same empty result.
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素を取り出し整数化する
    ''' </summary>
    ''' <param name="Item">JSON 要素か値のインスタンス</param>
    ''' <returns>数値</returns>
    Public Function GetInt32OfItem(Item As ObleZa.Common.Json.IKsJsnConvert) As Integer
        Try
            Dim wkVal As KsJsnValue = Nothing

            If TypeOf Item Is KsJsnElement Then
                Dim wkElm As KsJsnElement = DirectCast(Item, KsJsnElement)
                If TypeOf wkElm.Value Is KsJsnValue Then
                    wkVal = DirectCast(wkElm.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                wkVal = DirectCast(Item, KsJsnValue)
            Else
                wkVal = Nothing
            End If

            If wkVal Is Nothing Then
                Return 0
            ElseIf wkVal.ValueType = KsJsnValueTypes.Number Then
                ' Number values are read through ValInt32; a String such as "42" is not parsed and
                ' falls through to 0.
                Return wkVal.ValInt32
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素を取り出し整数化する
    ''' </summary>
    ''' <param name="Item">JSON 要素か値のインスタンス</param>
    ''' <returns>数値</returns>
    Public Function GetInt64OfItem(Item As ObleZa.Common.Json.IKsJsnConvert) As Long
        Try
            Dim wkVal As KsJsnValue = Nothing

            If TypeOf Item Is KsJsnElement Then
                Dim wkElm As KsJsnElement = DirectCast(Item, KsJsnElement)
                If TypeOf wkElm.Value Is KsJsnValue Then
                    wkVal = DirectCast(wkElm.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                wkVal = DirectCast(Item, KsJsnValue)
            Else
                wkVal = Nothing
            End If

            If wkVal Is Nothing Then
                Return 0
            ElseIf wkVal.ValueType = KsJsnValueTypes.Number Then
                ' Same shape as the Int32 version but reads ValInt64; non-Number values and
                ' failures give 0.
                Return wkVal.ValInt64
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素を取り出し倍精度化する
    ''' </summary>
    ''' <param name="Item">JSON 要素か値のインスタンス</param>
    ''' <returns>数値</returns>
    Public Function GetDoubleOfItem(Item As ObleZa.Common.Json.IKsJsnConvert) As Double
        Try
            Dim wkVal As KsJsnValue = Nothing

            If TypeOf Item Is KsJsnElement Then
                Dim wkElm As KsJsnElement = DirectCast(Item, KsJsnElement)
                If TypeOf wkElm.Value Is KsJsnValue Then
                    wkVal = DirectCast(wkElm.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                wkVal = DirectCast(Item, KsJsnValue)
            Else
                wkVal = Nothing
            End If

            If wkVal Is Nothing Then
                Return 0
            ElseIf wkVal.ValueType = KsJsnValueTypes.Number Then
                ' Reads ValDouble; the Integer 0 returned on the other paths widens to 0.0 for the
                ' Double return type.
                Return wkVal.ValDouble
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素を取り出しブール値化する
    ''' </summary>
    ''' <param name="Item">JSON 要素か値のインスタンス</param>
    ''' <returns>ブール値</returns>
    Public Function GetBoolOfItem(Item As ObleZa.Common.Json.IKsJsnConvert) As Boolean
        Try
            Dim wkVal As KsJsnValue = Nothing

            If TypeOf Item Is KsJsnElement Then
                Dim wkElm As KsJsnElement = DirectCast(Item, KsJsnElement)
                If TypeOf wkElm.Value Is KsJsnValue Then
                    wkVal = DirectCast(wkElm.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                wkVal = DirectCast(Item, KsJsnValue)
            Else
                wkVal = Nothing
            End If

            If wkVal Is Nothing Then
                Return False
            ElseIf wkVal.ValueType = KsJsnValueTypes.Boolean Then
                ' Only a Boolean-typed value counts, so a String "true" or a Number 1 both return
                ' False.
                Return wkVal.ValBool
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' JSON 要素を取り出し日付化する
    ''' </summary>
    ''' <param name="Item">JSON 要素か値のインスタンス</param>
    ''' <returns>値</returns>
    Public Function GetDateOfItem(Item As ObleZa.Common.Json.IKsJsnConvert) As DateTime
        ' An empty format makes the two-argument overload substitute "O", so both overloads parse
        ' the same way unless a format is given.
        Return GetDateOfItem(Item, String.Empty)
    End Function

    ''' <summary>
    ''' JSON 要素を取り出し日付化する
    ''' </summary>
    ''' <param name="Item">JSON 要素か値のインスタンス</param>
    ''' <param name="Format">データ文字列の書式</param>
    ''' <returns>値</returns>
    Public Function GetDateOfItem(Item As ObleZa.Common.Json.IKsJsnConvert, Format As String) As DateTime
        Try
            Dim dtVal As DateTime

            ' Format is defaulted before the Item is inspected; "O" is the .NET round-trip
            ' date/time format specifier and is handed to ToDateTime when the caller gives none.
            If String.IsNullOrEmpty(Format) Then
                Format = "O"
            End If

            Dim wkVal As KsJsnValue = Nothing

            If TypeOf Item Is KsJsnElement Then
                Dim wkElm As KsJsnElement = DirectCast(Item, KsJsnElement)
                If TypeOf wkElm.Value Is KsJsnValue Then
                    wkVal = DirectCast(wkElm.Value, KsJsnValue)
                End If
            ElseIf TypeOf Item Is KsJsnValue Then
                wkVal = DirectCast(Item, KsJsnValue)
            Else
                wkVal = Nothing
            End If

            If wkVal Is Nothing Then
                ' The same DateTime, built from this tick count, is returned on every failure path
                ' of both date overloads, so comparing with it is the only way to spot a missing
                ' or unparsable date.
                Return New DateTime(599266080000000000)
            ElseIf wkVal.ValueType = KsJsnValueTypes.String Then
                ' Only a String value is parsed; ToDateTime's Boolean result decides whether dtVal
                ' is returned, and False falls through to the fixed default.
                If wkVal.ToDateTime(Format, dtVal) Then
                    Return dtVal
                End If
            End If
            Return New DateTime(599266080000000000)
        Catch ex As Exception
            Return New DateTime(599266080000000000)
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素の文字列要素を取り出す
    ''' </summary>
    ''' <param name="Element">JSON 要素</param>
    ''' <returns>文字列</returns>
    Public Function GetStringOfElement(Element As ObleZa.Common.Json.KsJsnElement) As String
        ' Unlike the Item functions, Element is dereferenced directly, so a null Element raises a
        ' NullReferenceException that the Catch turns into an empty string.
        Try
            ' An element whose Value is not a KsJsnValue, or whose ValueType is not String, falls
            ' through to the empty result.
            If TypeOf Element.Value Is KsJsnValue Then
                Dim wkVal As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If wkVal.ValueType = KsJsnValueTypes.String Then
                    Return wkVal.ValStr
                End If
            End If
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素の整数要素を取り出す
    ''' </summary>
    ''' <param name="Element">JSON 要素</param>
    ''' <returns>整数</returns>
    Public Function GetIntOfElement(Element As ObleZa.Common.Json.KsJsnElement) As Integer
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim wkVal As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If wkVal.ValueType = KsJsnValueTypes.Number Then
                    ' Only Number values are read, through ValInt32; anything else, or any
                    ' exception, returns 0, matching GetInt32OfItem for an element argument.
                    Return wkVal.ValInt32
                End If
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素の整数要素を取り出す
    ''' </summary>
    ''' <param name="Element">JSON 要素</param>
    ''' <returns>整数</returns>
    Public Function GetLongOfElement(Element As ObleZa.Common.Json.KsJsnElement) As Long
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim wkVal As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If wkVal.ValueType = KsJsnValueTypes.Number Then
                    ' The Int64 counterpart of GetIntOfElement, reading ValInt64 with the same 0
                    ' fallback.
                    Return wkVal.ValInt64
                End If
            End If
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素の倍精度要素を取り出す
    ''' </summary>
    ''' <param name="Element">JSON 要素</param>
    ''' <returns>倍精度浮動小数点</returns>
    Public Function GetDoubleOfElement(Element As ObleZa.Common.Json.KsJsnElement) As Double
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim wkVal As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If wkVal.ValueType = KsJsnValueTypes.Number Then
                    ' Non-Number values and failures return 0.0R, so a stored 0 and a missing
                    ' value look the same.
                    Return wkVal.ValDouble
                End If
            End If
            Return 0.0R
        Catch ex As Exception
            Return 0.0R
        End Try
    End Function
    ''' <summary>
    ''' JSON 要素のブール値要素を取り出す
    ''' </summary>
    ''' <param name="Element">JSON 要素</param>
    ''' <returns>ブール値</returns>
    Public Function GetBoolOfElement(Element As ObleZa.Common.Json.KsJsnElement) As Boolean
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim wkVal As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If wkVal.ValueType = KsJsnValueTypes.Boolean Then
                    ' Mirrors GetBoolOfItem for elements: only a Boolean ValueType yields ValBool,
                    ' and everything else gives False.
                    Return wkVal.ValBool
                End If
            End If
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' JSON 要素の日付要素を取り出す
    ''' </summary>
    ''' <param name="Element">JSON 要素</param>
    ''' <returns>日付</returns>
    Public Function GetDateOfElement(Element As ObleZa.Common.Json.KsJsnElement) As DateTime
        ' Passes an empty format so the two-argument overload falls back to "O".
        Return GetDateOfElement(Element, String.Empty)
    End Function
    ''' <summary>
    ''' JSON 要素の日付要素を取り出す
    ''' </summary>
    ''' <param name="Element">JSON 要素</param>
    ''' <param name="Format">データ文字列の書式</param>
    ''' <returns>日付</returns>
    Public Function GetDateOfElement(Element As ObleZa.Common.Json.KsJsnElement, Format As String) As DateTime
        Try
            If TypeOf Element.Value Is KsJsnValue Then
                Dim wkVal As KsJsnValue = DirectCast(Element.Value, KsJsnValue)
                If wkVal.ValueType = KsJsnValueTypes.String Then
                    ' Here the default format is applied only after the value is known to be a
                    ' String, whereas GetDateOfItem sets it up front. The result is the same
                    ' because Format is not used on other paths.
                    If String.IsNullOrEmpty(Format) Then
                        Format = "O"
                    End If
                    Dim dtVal As DateTime
                    If wkVal.ToDateTime(Format, dtVal) Then
                        Return dtVal
                    End If
                End If
            End If
            ' Returned when the Value is not a String KsJsnValue or when ToDateTime reports False;
            ' it equals the failure value GetDateOfItem uses.
            Return New DateTime(599266080000000000)
        Catch ex As Exception
            Return New DateTime(599266080000000000)
        End Try
    End Function

End Class
End Namespace
