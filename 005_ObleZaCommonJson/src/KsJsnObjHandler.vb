' Reads and writes typed values of named elements inside a KsJsnObject, with each method reporting
' success as True or False. Every method finds the element through the object's two-argument
' indexer, passing the instance's case flag. It then checks whether the element holds a plain
' KsJsnValue, a nested KsJsnObject or a KsJsnArray, and for plain values it checks ValueType
' before using a typed accessor. Getters return their result through a ByRef parameter. Setters
' append a new KsJsnElement when the name is absent, or overwrite the existing value in place
' without changing its JSON kind. Binary data is stored as Base64 text and dates as formatted
' text, so each Binary and Date getter pairs with the matching setter through that encoding.
Option Explicit On

''' <summary>
''' Holds no state besides the case flag, so one instance can serve any number of KsJsnObject
''' instances, and every call reads the flag at the moment it runs.
''' </summary>
Public Class KsJsnObjHandler

    ''' <summary>
    ''' Starts as True and is handed unchanged to every indexer lookup in this class, so changing it
    ''' alters how all later get and set calls locate elements.
    ''' </summary>
    Private _CaseSensitive As Boolean = True

    ''' <summary>
    ''' Leaves the lookup flag at its default of True.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Sets the flag through the property rather than the field, which gives the same result as
    ''' setting HandleCaseSensitive after construction.
    ''' </summary>
    Public Sub New(ByVal xCaseSensitive As Boolean)
        MyBase.New()
        HandleCaseSensitive = xCaseSensitive
    End Sub

    ''' <summary>
    ''' A change here takes effect on the next lookup, because no lookup result is kept between
    ''' calls.
    ''' </summary>
    Public Property HandleCaseSensitive() As Boolean
        Get
            Return _CaseSensitive
        End Get
        Set(ByVal value As Boolean)
            _CaseSensitive = value
        End Set
    End Property

#Region "Get-Val-Of-Object"

    ''' <summary>
    ''' value of object binary / Byte[]
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">binary value (in Byte[])</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjBinary(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Byte()) As Boolean

        ' The element's text is decoded as Base64 into a new array, and Value is assigned only
        ' after decoding succeeds. Text that is not valid Base64 therefore throws into the Catch,
        ' returns False and leaves the caller's array untouched.
        Try
            GetValOfObjBinary = True
            ' The indexer runs twice, once for this existence test and once for the With block
            ' below. Both runs use the same name and flag, so they find the same element, and an
            ' absent name gives False here.
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjBinary = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                ' Only a plain value can carry Base64 text, so a nested object or array skips this
                ' block and reaches the False at the end of the With.
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' Binary data lives under the String kind, so a Number or Boolean element
                        ' is refused rather than converted.
                        If .ValueType <> KsJsnValueTypes.String Then
                            GetValOfObjBinary = False
                            Exit Try
                        End If
                        ' Example: the text "AQID" decodes to the three bytes 1, 2 and 3.
                        Value = Convert.FromBase64String(.ValStr)
                        GetValOfObjBinary = True
                        Exit Try
                    End With
                End If
                GetValOfObjBinary = False
            End With
        Catch ex As Exception
            GetValOfObjBinary = False
        End Try

    End Function

    ''' <summary>
    ''' get part of value ohject (base64 string) and return as binary
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">binary value (in Byte[])</param>
    ''' <param name="Offset">offset from zero</param>
    ''' <param name="Length">length in byte</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjBinary(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Byte(), ByVal Offset As Int32, ByVal Length As Int32) As Boolean

        ' The whole Base64 text is decoded first and only the requested window is copied out, so
        ' the decode costs the same whatever Length is. Any exception from decoding, sizing or
        ' reading ends in the Catch as False.
        Try
            GetValOfObjBinary = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjBinary = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.String Then
                            GetValOfObjBinary = False
                            Exit Try
                        End If
                        ' The MemoryStream wraps the decoded bytes so that Position and Read can
                        ' select the window starting at Offset.
                        Dim MS As New System.IO.MemoryStream(Convert.FromBase64String(.ValStr))
                        MS.Position = Offset
                        ' Length is clamped to the bytes that remain after Offset. Example: with
                        ' 10 decoded bytes, Offset 6 and Length 8, the sum 14 exceeds 10, so
                        ' Length becomes 4 and Value receives bytes 6 to 9.
                        If (Offset + Length) > MS.Length Then Length = MS.Length - Offset
                        ' ReDim discards whatever array the caller passed and allocates one with
                        ' exactly Length elements, whose upper bound is Length - 1.
                        ReDim Value(Length - 1)
                        ' Read copies into Value from index 0 onward, taking bytes from the stream
                        ' position set to Offset above.
                        MS.Read(Value, 0, Length)
                        GetValOfObjBinary = True
                        Exit Try
                    End With
                End If
                GetValOfObjBinary = False
            End With
        Catch ex As Exception
            GetValOfObjBinary = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Double
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Double</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjDouble(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Double) As Boolean

        ' The number is read through ValDouble, and only the Number kind is accepted. A
        ' numeric-looking String element such as "3.5" therefore gives False instead of being
        ' parsed.
        Try
            GetValOfObjDouble = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjDouble = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                ' A nested object or array under the name skips this block and falls to the False
                ' below it.
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjDouble = False
                            Exit Try
                        End If
                        ' Value is written only on this path, so every False path leaves the
                        ' caller's variable as it was.
                        Value = .ValDouble
                        GetValOfObjDouble = True
                        Exit Try
                    End With
                End If
                ' This is reached only when the element exists but is not a KsJsnValue.
                GetValOfObjDouble = False
            End With
        Catch ex As Exception
            GetValOfObjDouble = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Decimal
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Decimal</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjDecimal(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Decimal) As Boolean

        ' Uses the same lookup and Number check as the Double getter but reads through ValDecimal.
        ' Any exception ValDecimal raises becomes False, and Value is not assigned.
        Try
            GetValOfObjDecimal = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjDecimal = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' Rejecting every kind except Number keeps strings and booleans from
                        ' reaching the Decimal accessor.
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjDecimal = False
                            Exit Try
                        End If
                        Value = .ValDecimal
                        GetValOfObjDecimal = True
                        Exit Try
                    End With
                End If
                GetValOfObjDecimal = False
            End With
        Catch ex As Exception
            GetValOfObjDecimal = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Int08 / Byte
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Int08</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjInt08(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Byte) As Boolean

        ' Reads an unsigned 8-bit value through ValByte after the Number check. How fractions or
        ' numbers outside 0 to 255 are handled is left to ValByte, and anything it throws is
        ' caught here as False.
        Try
            GetValOfObjInt08 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjInt08 = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' The kind test runs before the accessor, so a Boolean or String element
                        ' never reaches ValByte.
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjInt08 = False
                            Exit Try
                        End If
                        Value = .ValByte
                        GetValOfObjInt08 = True
                        Exit Try
                    End With
                End If
                GetValOfObjInt08 = False
            End With
        Catch ex As Exception
            GetValOfObjInt08 = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Int16
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Int16</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjInt16(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Int16) As Boolean

        ' Follows the same order as the other numeric getters: lookup, KsJsnValue test, Number
        ' test, then ValInt16. A conversion that throws returns False and leaves Value as passed.
        Try
            GetValOfObjInt16 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjInt16 = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjInt16 = False
                            Exit Try
                        End If
                        ' Narrowing from the stored number to Int16 is done by ValInt16 itself,
                        ' and this method adds no range check of its own.
                        Value = .ValInt16
                        GetValOfObjInt16 = True
                        Exit Try
                    End With
                End If
                GetValOfObjInt16 = False
            End With
        Catch ex As Exception
            GetValOfObjInt16 = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Int32
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Int32</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjInt32(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Int32) As Boolean

        ' Int32 form of the numeric getter. A missing name, a non-plain element and a non-Number
        ' kind all give the same False, so the caller cannot tell these cases apart from the
        ' result.
        Try
            GetValOfObjInt32 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjInt32 = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjInt32 = False
                            Exit Try
                        End If
                        ' The accessor result is written straight into the caller's variable only
                        ' after it returns without throwing.
                        Value = .ValInt32
                        GetValOfObjInt32 = True
                        Exit Try
                    End With
                End If
                GetValOfObjInt32 = False
            End With
        Catch ex As Exception
            GetValOfObjInt32 = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Int64
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Int64</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjInt64(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Int64) As Boolean

        ' Reads the element as Int64 through ValInt64 after confirming the Number kind. Any
        ' failure inside the accessor is converted to False by the Catch.
        Try
            GetValOfObjInt64 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjInt64 = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjInt64 = False
                            Exit Try
                        End If
                        ' Assignment happens last, so on every False path Value keeps its incoming
                        ' content.
                        Value = .ValInt64
                        GetValOfObjInt64 = True
                        Exit Try
                    End With
                End If
                GetValOfObjInt64 = False
            End With
        Catch ex As Exception
            GetValOfObjInt64 = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as SInt08 / SByte
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value SInt08</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjSInt08(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As SByte) As Boolean

        ' Signed 8-bit counterpart of GetValOfObjInt08, read through ValSByte. Numbers that do not
        ' fit in -128 to 127 are handled however ValSByte handles them, and a throw becomes False.
        Try
            GetValOfObjSInt08 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjSInt08 = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjSInt08 = False
                            Exit Try
                        End If
                        ' This path is reached only after the element was proved to be a plain
                        ' Number value.
                        Value = .ValSByte
                        GetValOfObjSInt08 = True
                        Exit Try
                    End With
                End If
                GetValOfObjSInt08 = False
            End With
        Catch ex As Exception
            GetValOfObjSInt08 = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as UInt16
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value UInt16</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjUInt16(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As UInt16) As Boolean

        ' Reads an unsigned 16-bit value through ValUInt16, with the same lookup and kind gates as
        ' every other numeric getter in this region.
        Try
            GetValOfObjUInt16 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjUInt16 = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjUInt16 = False
                            Exit Try
                        End If
                        ' Range handling for values outside 0 to 65535 belongs to ValUInt16, and
                        ' an exception from it ends as False.
                        Value = .ValUInt16
                        GetValOfObjUInt16 = True
                        Exit Try
                    End With
                End If
                GetValOfObjUInt16 = False
            End With
        Catch ex As Exception
            GetValOfObjUInt16 = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as UInt32
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value UInt32</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjUInt32(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As UInt32) As Boolean

        ' UInt32 form of the numeric getter. It returns True only when the element exists, is a
        ' plain value, has the Number kind, and ValUInt32 returns without throwing.
        Try
            GetValOfObjUInt32 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjUInt32 = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjUInt32 = False
                            Exit Try
                        End If
                        ' Value changes only here and only on success.
                        Value = .ValUInt32
                        GetValOfObjUInt32 = True
                        Exit Try
                    End With
                End If
                GetValOfObjUInt32 = False
            End With
        Catch ex As Exception
            GetValOfObjUInt32 = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as UInt64
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value UInt64</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjUInt64(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As UInt64) As Boolean

        ' Reads the element as UInt64 through ValUInt64. A negative stored number is handled by
        ' that accessor, and any exception it raises makes this method return False.
        Try
            GetValOfObjUInt64 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjUInt64 = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjUInt64 = False
                            Exit Try
                        End If
                        ' The caller's variable is written only after all checks have passed.
                        Value = .ValUInt64
                        GetValOfObjUInt64 = True
                        Exit Try
                    End With
                End If
                GetValOfObjUInt64 = False
            End With
        Catch ex As Exception
            GetValOfObjUInt64 = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Boolean / ...
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Boolean</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjBool(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Boolean) As Boolean

        ' Accepts only the Boolean kind. A Number 0 or 1, or a String "true", is not interpreted
        ' and gives False.
        Try
            GetValOfObjBool = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjBool = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' The kind check is Boolean rather than Number, unlike the numeric getters
                        ' above.
                        If .ValueType <> KsJsnValueTypes.Boolean Then
                            GetValOfObjBool = False
                            Exit Try
                        End If
                        Value = .ValBool
                        GetValOfObjBool = True
                        Exit Try
                    End With
                End If
                GetValOfObjBool = False
            End With
        Catch ex As Exception
            GetValOfObjBool = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as String
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value string</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjString(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As String) As Boolean

        ' Accepts only the String kind and returns the stored text as is. A Number element is not
        ' turned into text, so its value is read through a numeric getter instead.
        Try
            GetValOfObjString = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjString = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' Base64 text written by SetValOfObjBinary and date text written by
                        ' SetValOfObjDate also pass this check, so this getter returns their
                        ' encoded form.
                        If .ValueType <> KsJsnValueTypes.String Then
                            GetValOfObjString = False
                            Exit Try
                        End If
                        Value = .ValStr
                        GetValOfObjString = True
                        Exit Try
                    End With
                End If
                GetValOfObjString = False
            End With
        Catch ex As Exception
            GetValOfObjString = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Single
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Single</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjSingle(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Single) As Boolean

        ' Reads the number as Single through ValSingle after the Number check. Any precision lost
        ' in narrowing from the stored number is decided by that accessor.
        Try
            GetValOfObjSingle = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjSingle = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            GetValOfObjSingle = False
                            Exit Try
                        End If
                        ' Value is assigned only on this successful path.
                        Value = .ValSingle
                        GetValOfObjSingle = True
                        Exit Try
                    End With
                End If
                GetValOfObjSingle = False
            End With
        Catch ex As Exception
            GetValOfObjSingle = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as KsJsnObject
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value KsJsnObject</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjJsObject(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As KsJsnObject) As Boolean

        ' Returns a new KsJsnObject built by serializing the stored object with ToJson and parsing
        ' that text back with FromJson. Value is therefore a different instance from the one held
        ' inside JsnObj.
        Try
            GetValOfObjJsObject = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjJsObject = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                ' Only a nested object qualifies, so a plain value or an array under the name
                ' returns False.
                If TypeOf .Value Is KsJsnObject Then
                    Dim JsnStr As String = String.Empty
                    If DirectCast(.Value, KsJsnObject).ToJson(JsnStr, False) Then
                        ' Value is replaced before parsing, so when FromJson returns False the
                        ' caller still receives this new object in whatever state the parse left
                        ' it.
                        Value = New KsJsnObject()
                        GetValOfObjJsObject = Value.FromJson(JsnStr)
                    Else
                        ' When serialization fails, Value is not touched and the result is False.
                        GetValOfObjJsObject = False
                    End If
                    Exit Try
                End If
                GetValOfObjJsObject = False
            End With
        Catch ex As Exception
            GetValOfObjJsObject = False
        End Try

    End Function

    ''' <summary>
    ''' value of object as Date, read from its string with Format ("O" when empty), the
    ''' counterpart of SetValOfObjDate
    ''' </summary>
    Public Function GetValOfObjDate(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Format As String, ByRef Value As DateTime) As Boolean

        ' Reads the element's text back into a DateTime through KsJsnValue.ToDateTime, using the
        ' same Format rules as SetValOfObjDate. A value written with a given Format must therefore
        ' be read with that same Format.
        Try
            ' IsNullOrEmpty runs first, so ToUpper below is never called on Nothing, and an empty
            ' Format falls back to "O", the .NET round-trip pattern.
            If String.IsNullOrEmpty(Format) Then
                Format = "O"
            ElseIf Format.ToUpper.Trim.Equals("UTC") Then
                Format = "yyyyMMddHHmmssfffffff"
            End If
            ' Unlike the other getters, this method returns directly instead of setting the
            ' function name and using Exit Try.
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                Return False
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' Dates are stored as text, so only a String element can be parsed.
                        If .ValueType <> KsJsnValueTypes.String Then
                            Return False
                        End If
                        ' The result of ToDateTime is returned as is, and it alone decides whether
                        ' Value was filled.
                        Return .ToDateTime(Format, Value)
                    End With
                End If
            End With
            ' This is reached when the element is a nested object or array.
            Return False
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' value of object as KsJsnArray
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value KsJsnArray</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjJsArray(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As KsJsnArray) As Boolean

        ' Returns a new KsJsnArray built by serializing the stored array with ToJson and parsing
        ' the text back with FromJson. The caller therefore works on a separate instance rather
        ' than the array held in JsnObj.
        Try
            GetValOfObjJsArray = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjJsArray = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                ' Only an array qualifies, so a plain value or nested object under the name gives
                ' False.
                If TypeOf .Value Is KsJsnArray Then
                    Dim JsnStr As String = String.Empty
                    If DirectCast(.Value, KsJsnArray).ToJson(JsnStr, False) Then
                        ' Value is replaced before parsing, so a False from FromJson still hands
                        ' the caller this new array.
                        Value = New KsJsnArray()
                        GetValOfObjJsArray = Value.FromJson(JsnStr)
                    Else
                        ' When ToJson fails, Value keeps the caller's original reference.
                        GetValOfObjJsArray = False
                    End If
                    Exit Try
                End If
                GetValOfObjJsArray = False
            End With
        Catch ex As Exception
            GetValOfObjJsArray = False
        End Try

    End Function

    ''' <summary>
    ''' value of object is null
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="IsNull">value null is true else false</param>
    ''' <returns>true/false</returns>
    Public Function GetValOfObjNULL(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef IsNull As Boolean) As Boolean

        ' False means the element is missing, is not a plain value, or the lookup threw. It does not mean "not null";
        ' that answer comes back through IsNull.
        Try
            ' The True set here is kept for every plain-value element, whatever its kind.
            GetValOfObjNULL = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                GetValOfObjNULL = False
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' IsNull is read for any plain kind, so a String, Number or Boolean
                        ' element that is not null gives a True result with IsNull False.
                        IsNull = .IsNull
                    End With
                    ' Exit Try skips the False below and keeps the True set at the start.
                    Exit Try
                End If
                ' This is reached when the element is a nested object or array, and in that case
                ' IsNull is not assigned.
                GetValOfObjNULL = False
            End With
        Catch ex As Exception
            GetValOfObjNULL = False
        End Try

    End Function

#End Region

#Region "Set-Val-Of-Object"

    ''' <summary>
    ''' set new element and value as binary or set the binary value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value byte()</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjBinary(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Byte()) As Boolean

        ' Stores the bytes as Base64 text. A missing name is appended as a new KsJsnElement built
        ' from the Byte array, and an existing String value has its text replaced. An existing
        ' Number, Boolean, object or array is left unchanged and False is returned.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjBinary = True
            ' No type check is needed when appending, because no element of this name exists yet,
            ' and the result stays True.
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' The element keeps its original kind, so binary data can only overwrite a
                        ' String value.
                        If .ValueType <> KsJsnValueTypes.String Then
                            SetValOfObjBinary = False
                            Exit Try
                        End If
                        ' Example: the bytes 1, 2 and 3 become the text "AQID", which
                        ' GetValOfObjBinary decodes back into the same three bytes.
                        .ValStr = Convert.ToBase64String(Value)
                        SetValOfObjBinary = True
                        Exit Try
                    End With
                End If
                SetValOfObjBinary = False
            End With
        Catch ex As Exception
            SetValOfObjBinary = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as binary or set the binary value with offset and length of partial byte()
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value byte()</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjBinary(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Byte(), ByVal Offset As Int32, ByVal Length As Int32) As Boolean

        ' Has the same add-or-overwrite structure as the full-array setter, but it encodes only a
        ' window of Value when it overwrites an existing String element.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjBinary = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' Any kind other than String is refused without changing the element.
                        If .ValueType <> KsJsnValueTypes.String Then
                            SetValOfObjBinary = False
                            Exit Try
                        End If
                        ' Example: with a Value of 10 bytes, Offset 2 and Length 3, bytes 2, 3 and
                        ' 4 are encoded. A window that runs past the end of the array makes
                        ' ToBase64String throw, so the element is not changed and the Catch
                        ' returns False.
                        .ValStr = Convert.ToBase64String(Value, Offset, Length)
                        SetValOfObjBinary = True
                        Exit Try
                    End With
                End If
                SetValOfObjBinary = False
            End With
        Catch ex As Exception
            SetValOfObjBinary = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Double / ... or set the Double value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Double</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjDouble(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Double) As Boolean

        ' Appends a new numeric element, or overwrites an existing Number in place through
        ' ValDouble. The element's kind is never changed, so a String that holds digits is
        ' refused.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjDouble = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' This check keeps a String, Boolean or null-kind element from being
                        ' silently turned into a number.
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjDouble = False
                            Exit Try
                        End If
                        ' The same KsJsnValue object is updated in place, so the element keeps its
                        ' name and position in JsnObj.
                        .ValDouble = Value
                        SetValOfObjDouble = True
                        Exit Try
                    End With
                End If
                SetValOfObjDouble = False
            End With
        Catch ex As Exception
            SetValOfObjDouble = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Decimal or set the Decimal value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Decimal</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjDecimal(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Decimal) As Boolean

        ' Decimal setter built like the Double one: it appends when the name is absent, and
        ' otherwise writes through ValDecimal only if the existing value is a Number.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjDecimal = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjDecimal = False
                            Exit Try
                        End If
                        ' How ValDecimal stores the value is up to KsJsnValue, and an exception
                        ' there ends as False.
                        .ValDecimal = Value
                        SetValOfObjDecimal = True
                        Exit Try
                    End With
                End If
                SetValOfObjDecimal = False
            End With
        Catch ex As Exception
            SetValOfObjDecimal = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Int08 / Byte or set the Int08 / Byte value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Int08</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjInt08(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Byte) As Boolean

        ' Writes an unsigned 8-bit number. A new element is created from the Byte itself, and an
        ' existing Number element is updated through ValByte.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjInt08 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' A Number of any width can be overwritten, because the kind check does
                        ' not look at the stored size.
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjInt08 = False
                            Exit Try
                        End If
                        .ValByte = Value
                        SetValOfObjInt08 = True
                        Exit Try
                    End With
                End If
                SetValOfObjInt08 = False
            End With
        Catch ex As Exception
            SetValOfObjInt08 = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Int16 or set the Int16 value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Int16</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjInt16(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Int16) As Boolean

        ' Int16 setter. It appends when the name is absent, updates an existing Number in place,
        ' and returns False for every other existing element.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjInt16 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjInt16 = False
                            Exit Try
                        End If
                        ' The previous number is overwritten whatever numeric type it was written
                        ' with.
                        .ValInt16 = Value
                        SetValOfObjInt16 = True
                        Exit Try
                    End With
                End If
                SetValOfObjInt16 = False
            End With
        Catch ex As Exception
            SetValOfObjInt16 = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Int32 or set the Int32 value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Int32</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjInt32(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Int32) As Boolean

        ' Int32 setter with the same three outcomes: append, overwrite a Number, or refuse a
        ' mismatched kind or structure with False.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjInt32 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjInt32 = False
                            Exit Try
                        End If
                        ' The update is made in place on the existing KsJsnValue rather than by
                        ' adding a second element with the same name.
                        .ValInt32 = Value
                        SetValOfObjInt32 = True
                        Exit Try
                    End With
                End If
                SetValOfObjInt32 = False
            End With
        Catch ex As Exception
            SetValOfObjInt32 = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Int64 or set the Int64 value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Int64</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjInt64(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Int64) As Boolean

        ' Writes an Int64, either as a new element or into an existing Number value.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjInt64 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' A String, Boolean or other non-Number kind is refused here, and nothing
                        ' is written.
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjInt64 = False
                            Exit Try
                        End If
                        .ValInt64 = Value
                        SetValOfObjInt64 = True
                        Exit Try
                    End With
                End If
                SetValOfObjInt64 = False
            End With
        Catch ex As Exception
            SetValOfObjInt64 = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as SInt08 / SByte or set the SInt08 value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value SInt08</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjSInt08(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As SByte) As Boolean

        ' Signed 8-bit setter. It follows the same append or in-place update rules as the other
        ' numeric setters, through ValSByte.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjSInt08 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjSInt08 = False
                            Exit Try
                        End If
                        ' Exceptions from the accessor are caught below and returned as False.
                        .ValSByte = Value
                        SetValOfObjSInt08 = True
                        Exit Try
                    End With
                End If
                SetValOfObjSInt08 = False
            End With
        Catch ex As Exception
            SetValOfObjSInt08 = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as UInt16 or set the UInt16 value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value UInt16</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjUInt16(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As UInt16) As Boolean

        ' Writes an unsigned 16-bit value through ValUInt16 when the element exists as a Number,
        ' and otherwise appends a new element when the name is absent.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjUInt16 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjUInt16 = False
                            Exit Try
                        End If
                        ' The element keeps the Number kind, so any numeric getter can read this
                        ' value back.
                        .ValUInt16 = Value
                        SetValOfObjUInt16 = True
                        Exit Try
                    End With
                End If
                SetValOfObjUInt16 = False
            End With
        Catch ex As Exception
            SetValOfObjUInt16 = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as UInt32 or set the UInt32 value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value UInt32</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjUInt32(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As UInt32) As Boolean

        ' UInt32 setter. A structured element (object or array) under the name is never replaced,
        ' and the method returns False for it.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjUInt32 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjUInt32 = False
                            Exit Try
                        End If
                        ' The existing value is changed in place, so other references to this
                        ' KsJsnValue see the new number.
                        .ValUInt32 = Value
                        SetValOfObjUInt32 = True
                        Exit Try
                    End With
                End If
                SetValOfObjUInt32 = False
            End With
        Catch ex As Exception
            SetValOfObjUInt32 = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as UInt64 or set the UInt64 value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value UInt64</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjUInt64(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As UInt64) As Boolean

        ' Writes a UInt64 as a new element, or into an existing Number value through ValUInt64.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjUInt64 = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjUInt64 = False
                            Exit Try
                        End If
                        ' Only a plain value of the Number kind reaches this assignment.
                        .ValUInt64 = Value
                        SetValOfObjUInt64 = True
                        Exit Try
                    End With
                End If
                SetValOfObjUInt64 = False
            End With
        Catch ex As Exception
            SetValOfObjUInt64 = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Boolean / ... or set the Boolean value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Boolean</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjBool(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Boolean) As Boolean

        ' Boolean setter. It overwrites only an existing Boolean kind, so a Number 0 or 1 under
        ' the same name is not turned into a Boolean.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjBool = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' Any kind other than Boolean makes the method return False without
                        ' changing anything.
                        If .ValueType <> KsJsnValueTypes.Boolean Then
                            SetValOfObjBool = False
                            Exit Try
                        End If
                        .ValBool = Value
                        SetValOfObjBool = True
                        Exit Try
                    End With
                End If
                SetValOfObjBool = False
            End With
        Catch ex As Exception
            SetValOfObjBool = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as String or set the String value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value String</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjString(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As String) As Boolean

        ' Appends a String element or replaces the text of an existing String value. Base64 and
        ' date text are stored under the same kind, so this setter can overwrite them as well.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjString = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' A Number or Boolean is not converted to text, and the method returns
                        ' False for it.
                        If .ValueType <> KsJsnValueTypes.String Then
                            SetValOfObjString = False
                            Exit Try
                        End If
                        .ValStr = Value
                        SetValOfObjString = True
                        Exit Try
                    End With
                End If
                SetValOfObjString = False
            End With
        Catch ex As Exception
            SetValOfObjString = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Single or set the Single value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value Single</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjSingle(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Single) As Boolean

        ' Single setter. It follows the same add-or-overwrite rules as the Double setter, through
        ' ValSingle.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjSingle = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        If .ValueType <> KsJsnValueTypes.Number Then
                            SetValOfObjSingle = False
                            Exit Try
                        End If
                        ' The Number kind is kept, so the value can be read back through either
                        ' GetValOfObjSingle or GetValOfObjDouble.
                        .ValSingle = Value
                        SetValOfObjSingle = True
                        Exit Try
                    End With
                End If
                SetValOfObjSingle = False
            End With
        Catch ex As Exception
            SetValOfObjSingle = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as Date or set the Date value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Format">"UTC", string.Empty or DateTimeFormatInfo</param>
    ''' <param name="Value">value Date</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjDate(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Format As String, ByVal Value As DateTime) As Boolean

        ' Formats the date as text under the String kind. The resolved Format is given to the new
        ' KsJsnElement when appending, or to FromDateTime when an existing String element is
        ' overwritten.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjDate = True
            ' An empty or Nothing Format falls back to "O", and IsNullOrEmpty is checked first so
            ' that ToUpper is never called on Nothing.
            If String.IsNullOrEmpty(Format) Then
                Format = "O"
            ElseIf Format.ToUpper.Trim.Equals("UTC") Then
                ' This is the same 21-digit pattern the getter uses. The pattern itself holds no
                ' zone marker, so the value is brought to UTC before it is formatted.
                Format = "yyyyMMddHHmmssfffffff"
                ' A Local value is converted and shifted by the machine's offset. An Unspecified
                ' value keeps its ticks and is only relabelled as UTC, with no shift. A Utc value
                ' passes through unchanged.
                Select Case Value.Kind
                    Case DateTimeKind.Local
                        Value = Value.ToUniversalTime()
                    Case DateTimeKind.Unspecified
                        ' Example: an Unspecified value at 12:00 is still 12:00 after this line,
                        ' now treated as UTC.
                        Value = New DateTime(Value.Ticks, DateTimeKind.Utc)
                    Case Else
                        ' nothing changes
                End Select
            End If

            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                ' The date setter is the only one that passes a non-empty third argument to the
                ' element constructor.
                JsnElement = New KsJsnElement(ElementName, Value, Format)
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' Dates can overwrite only a String element, which matches how
                        ' GetValOfObjDate reads them back.
                        If .ValueType <> KsJsnValueTypes.String Then
                            SetValOfObjDate = False
                            Exit Try
                        End If
                        ' The result is FromDateTime's own success flag, so a formatting failure
                        ' gives False even though the element was found.
                        SetValOfObjDate = .FromDateTime(Value, Format)
                        Exit Try
                    End With
                End If
                SetValOfObjDate = False
            End With
        Catch ex As Exception
            SetValOfObjDate = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as KsJsnObject or set the KsJsnObject value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value KsJsnObject</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjJsObject(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As KsJsnObject) As Boolean

        ' Appends the passed object as a new element, or refills an existing nested object from
        ' Value's serialized text so that the element stays in place in JsnObj. A plain value or
        ' array under the name is not replaced, and False is returned.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjJsObject = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                ' Only an existing nested object can be refilled this way.
                If TypeOf .Value Is KsJsnObject Then
                    Dim JsnStr As String = String.Empty
                    ' If Value is Nothing while the element exists, this call throws, and the
                    ' Catch returns False.
                    If Value.ToJson(JsnStr, False) Then
                        ' FromJson on the stored object decides the result, and the element object
                        ' itself is never swapped out.
                        SetValOfObjJsObject = DirectCast(.Value, KsJsnObject).FromJson(JsnStr)
                    Else
                        SetValOfObjJsObject = False
                    End If
                    Exit Try
                End If
                SetValOfObjJsObject = False
            End With
        Catch ex As Exception
            SetValOfObjJsObject = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as KsJsnArray or set the KsJsnArray value
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <param name="Value">value KsJsnArray</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjJsArray(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As KsJsnArray) As Boolean

        ' Array setter. It appends the passed array when the name is absent, or refills an
        ' existing array from Value's serialized text, and it returns False when the existing
        ' element is a plain value or object.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjJsArray = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                ' Only an existing KsJsnArray can be refilled, so the element's structure never
                ' changes from object or plain value to array.
                If TypeOf .Value Is KsJsnArray Then
                    Dim JsnStr As String = String.Empty
                    ' A Value of Nothing with an existing element throws here and ends as False.
                    If Value.ToJson(JsnStr, False) Then
                        ' The result comes from FromJson on the stored array.
                        SetValOfObjJsArray = DirectCast(.Value, KsJsnArray).FromJson(JsnStr)
                    Else
                        SetValOfObjJsArray = False
                    End If
                    Exit Try
                End If
                SetValOfObjJsArray = False
            End With
        Catch ex As Exception
            SetValOfObjJsArray = False
        End Try

    End Function

    ''' <summary>
    ''' set new element and value as NULL or set the value to NULL without any change in Element-Name
    ''' </summary>
    ''' <param name="JsnObj">KsJsnObject</param>
    ''' <param name="ElementName">Element name</param>
    ''' <returns>true/false</returns>
    Public Function SetValOfObjJsNULL(ByRef JsnObj As KsJsnObject, ByVal ElementName As String) As Boolean

        ' Marks the element null. A missing name is appended as a new element built from
        ' DBNull.Value, and an existing plain value of any kind gets IsNull set without a
        ' ValueType check. A nested object or array gives False.
        Dim JsnElement As KsJsnElement
        Try
            SetValOfObjJsNULL = True
            If JsnObj(ElementName, _CaseSensitive) Is Nothing Then
                JsnElement = New KsJsnElement(ElementName, DBNull.Value, "")
                JsnObj.Add(JsnElement)
                Exit Try
            End If

            With JsnObj(ElementName, _CaseSensitive)
                ' There is no kind test here, unlike the other setters, so String, Number and
                ' Boolean values can all be marked null.
                If TypeOf .Value Is KsJsnValue Then
                    With DirectCast(.Value, KsJsnValue)
                        ' Only the null flag is set, and the element object and its name stay
                        ' where they are in JsnObj.
                        .IsNull = True
                    End With
                    ' Exit Try skips the False below and keeps the True set at the start.
                    Exit Try
                End If
                ' This is reached when the element is a nested object or array, and such an
                ' element is not turned into null.
                SetValOfObjJsNULL = False
            End With
        Catch ex As Exception
            SetValOfObjJsNULL = False
        End Try

    End Function

#End Region

End Class
