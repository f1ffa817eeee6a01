' Typed read and write helpers over a JSON object model, reporting success as a Boolean instead of
' throwing. Each getter looks up an element by name and checks that its value has the expected
' kind, a KsJsnValue of a given value type or a nested KsJsnObject or KsJsnArray. Only then does
' it copy the content out through a ByRef argument. Each setter appends a new element when the
' name is absent, and otherwise overwrites the existing element in place, but only when its kind
' matches. Nested objects and arrays are moved by serializing to JSON text and parsing that text
' back. The class keeps no state, so the methods can be called in any order.
#Region " Imports "

Imports ObleZa.Common.Json

#End Region

Namespace JSON
    ''' <summary>
    ''' Stateless. Every method takes the target object as an argument, and the class has no fields.
    ''' </summary>
    Public Class TmxJsonObjHandler
#Region " GetValue of JsonType Methods "
        ''' <summary>
        ''' Returns True only when the element exists and holds a KsJsnValue whose ValueType is
        ''' Number. In that case Value receives V.ValDouble. On every False path Value is left
        ''' exactly as the caller passed it, so a caller can preload a default and ignore the
        ''' result.
        ''' </summary>
        Public Function GetValOfObjDouble(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Double) As Boolean
            Try
                GetValOfObjDouble = True
                ' A missing name is detected by the indexer returning Nothing. If JsnObj itself is
                ' Nothing, the indexer access throws, and the Catch turns that into False.
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjDouble = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                ' An element whose value is a nested object or array fails this test. It falls
                ' through to the False assignment below rather than leaving the True set at the
                ' start.
                If TypeOf Elem.Value Is KsJsnValue Then
                    Dim V = DirectCast(Elem.Value, KsJsnValue)
                    ' Only the kind is checked here, not the range. Whether a Number converts
                    ' cleanly into the requested .NET type is decided by the ValDouble,
                    ' ValDecimal, ValInt32 or ValInt64 accessors.
                    If Not V.ValueType = KsJsnValueTypes.Number Then
                        GetValOfObjDouble = False
                        GoTo LExit
                    Else
                        Value = V.ValDouble
                        GetValOfObjDouble = True
                        GoTo LExit
                    End If
                End If
                ' Reached only when the element exists but is not a scalar KsJsnValue, for example
                ' {"a":{"b":1}} read with name "a".
                GetValOfObjDouble = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjDouble = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Same flow as GetValOfObjDouble, but reads through ValDecimal. Value is assigned only on
        ''' success.
        ''' </summary>
        Public Function GetValOfObjDecimal(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Decimal) As Boolean
            Try
                GetValOfObjDecimal = True
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjDecimal = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                If TypeOf Elem.Value Is KsJsnValue Then
                    Dim V = DirectCast(Elem.Value, KsJsnValue)
                    If Not V.ValueType = KsJsnValueTypes.Number Then
                        GetValOfObjDecimal = False
                        GoTo LExit
                    Else
                        Value = V.ValDecimal
                        GetValOfObjDecimal = True
                        GoTo LExit
                    End If
                End If
                GetValOfObjDecimal = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjDecimal = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Same Number check as the other numeric getters, reading through ValInt32. Any conversion
        ''' exception from that accessor lands in the Catch and returns False with Value unchanged.
        ''' </summary>
        Public Function GetValOfObjInt32(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Int32) As Boolean
            Try
                GetValOfObjInt32 = True
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjInt32 = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                If TypeOf Elem.Value Is KsJsnValue Then
                    Dim V = DirectCast(Elem.Value, KsJsnValue)
                    If Not V.ValueType = KsJsnValueTypes.Number Then
                        GetValOfObjInt32 = False
                        GoTo LExit
                    Else
                        Value = V.ValInt32
                        GetValOfObjInt32 = True
                        GoTo LExit
                    End If
                End If
                GetValOfObjInt32 = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjInt32 = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Same flow again, reading through ValInt64.
        ''' </summary>
        Public Function GetValOfObjInt64(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Int64) As Boolean
            Try
                GetValOfObjInt64 = True
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjInt64 = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                If TypeOf Elem.Value Is KsJsnValue Then
                    Dim V = DirectCast(Elem.Value, KsJsnValue)
                    If Not V.ValueType = KsJsnValueTypes.Number Then
                        GetValOfObjInt64 = False
                        GoTo LExit
                    Else
                        Value = V.ValInt64
                        GetValOfObjInt64 = True
                        GoTo LExit
                    End If
                End If
                GetValOfObjInt64 = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjInt64 = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Accepts only elements whose ValueType is Boolean. A Number 1 or a String "true" returns
        ''' False, and Value keeps its prior content.
        ''' </summary>
        Public Function GetValOfObjBool(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As Boolean) As Boolean
            Try
                GetValOfObjBool = True
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjBool = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                If TypeOf Elem.Value Is KsJsnValue Then
                    Dim V = DirectCast(Elem.Value, KsJsnValue)
                    If Not V.ValueType = KsJsnValueTypes.Boolean Then
                        GetValOfObjBool = False
                        GoTo LExit
                    Else
                        Value = V.ValBool
                        GetValOfObjBool = True
                        GoTo LExit
                    End If
                End If
                GetValOfObjBool = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjBool = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Accepts only String-typed values. A Number or Boolean element is not converted to text;
        ''' the call returns False instead.
        ''' </summary>
        Public Function GetValOfObjString(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As String) As Boolean
            Try
                GetValOfObjString = True
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjString = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                If TypeOf Elem.Value Is KsJsnValue Then
                    Dim V = DirectCast(Elem.Value, KsJsnValue)
                    If Not V.ValueType = KsJsnValueTypes.String Then
                        GetValOfObjString = False
                        GoTo LExit
                    Else
                        Value = V.ValStr
                        GetValOfObjString = True
                        GoTo LExit
                    End If
                End If
                GetValOfObjString = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjString = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Dates have no JSON type of their own, so they are read from String-typed values. The
        ''' text is parsed according to Format.
        ''' </summary>
        Public Function GetValOfObjDate(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Format As String, ByRef Value As Date) As Boolean
            Try
                GetValOfObjDate = True
                ' A null or empty Format falls back to "O", the round-trip pattern in .NET date
                ' format strings. This matches the default applied by SetValOfObjDate, so values
                ' written and read without a format agree.
                If String.IsNullOrEmpty(Format) Then Format = "O"
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjDate = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                If TypeOf Elem.Value Is KsJsnValue Then
                    Dim V = DirectCast(Elem.Value, KsJsnValue)
                    If Not V.ValueType = KsJsnValueTypes.String Then
                        GetValOfObjDate = False
                        GoTo LExit
                    Else
                        ' The result comes straight from V.ToDateTime, so a string that does not
                        ' match Format yields that call's False. Whatever ToDateTime does with
                        ' Value in that case is passed through unchanged.
                        GetValOfObjDate = V.ToDateTime(Format, Value)
                        GoTo LExit
                    End If
                End If
                GetValOfObjDate = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjDate = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Hands back a detached copy of a nested object, never the instance stored inside JsnObj.
        ''' Edits to the returned Value therefore do not alter the parent document; use
        ''' SetValOfObjJsObject to write changes back.
        ''' </summary>
        Public Function GetValOfObjJsObject(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As KsJsnObject) As Boolean
            Try
                GetValOfObjJsObject = True
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjJsObject = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                If TypeOf Elem.Value Is KsJsnObject Then
                    Dim Json As String = String.Empty
                    Dim V = DirectCast(Elem.Value, KsJsnObject)
                    ' The copy is made by serializing the stored object to JSON text and parsing
                    ' it into a new KsJsnObject. The False argument is passed through to ToJson
                    ' unchanged.
                    If V.ToJson(Json, False) Then
                        Value = New KsJsnObject
                        ' Value is replaced with the new object before parsing. If FromJson fails,
                        ' the caller's Value already points at that new object and no longer at
                        ' what it held before the call.
                        GetValOfObjJsObject = Value.FromJson(Json)
                        GoTo LExit
                    Else
                        GetValOfObjJsObject = False
                        GoTo LExit
                    End If
                End If
                GetValOfObjJsObject = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjJsObject = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Array counterpart of GetValOfObjJsObject. It produces an independent KsJsnArray built
        ''' from the stored array's JSON text.
        ''' </summary>
        Public Function GetValOfObjJsArray(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef Value As KsJsnArray) As Boolean
            Try
                GetValOfObjJsArray = True
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjJsArray = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                If TypeOf Elem.Value Is KsJsnArray Then
                    Dim Json As String = String.Empty
                    Dim V = DirectCast(Elem.Value, KsJsnArray)
                    ' When serialization fails, Value is left untouched and the method returns
                    ' False. Only a successful ToJson leads to Value being replaced.
                    If V.ToJson(Json, False) Then
                        Value = New KsJsnArray
                        GetValOfObjJsArray = Value.FromJson(Json)
                        GoTo LExit
                    Else
                        GetValOfObjJsArray = False
                        GoTo LExit
                    End If
                End If
                GetValOfObjJsArray = False
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjJsArray = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' The return value and IsNull answer different questions. The return is True whenever the
        ''' element exists, and IsNull says whether it holds JSON null. A missing name returns False
        ''' and leaves IsNull unchanged.
        ''' </summary>
        Public Function GetValOfObjNULL(ByVal JsnObj As KsJsnObject, ByVal ElementName As String, ByRef IsNull As Boolean) As Boolean
            Try
                GetValOfObjNULL = True
                If JsnObj(ElementName) Is Nothing Then
                    GetValOfObjNULL = False
                    GoTo LExit
                End If
                Dim Elem As KsJsnElement = JsnObj(ElementName)
                ' Any scalar value reports its own IsNull flag, whatever its ValueType.
                If TypeOf Elem.Value Is KsJsnValue Then
                    Dim V = DirectCast(Elem.Value, KsJsnValue)
                    IsNull = V.IsNull
                    V = Nothing
                Else
                    ' Nested objects and arrays are never null here. For example, {"a":[]} read
                    ' with name "a" returns True with IsNull False.
                    IsNull = False
                End If
                Elem = Nothing
            Catch ex As Exception
                GetValOfObjNULL = False
            End Try
LExit:
        End Function

#End Region

#Region " SetValue of JsonType Methods "
        ''' <summary>
        ''' Absent names are created; present names are overwritten only if they already hold a
        ''' Number. Existing elements never change kind: an element holding the string "x" makes
        ''' this return False and stay unchanged. JsnObj is not reassigned, so its caller-visible
        ''' reference stays the same.
        ''' </summary>
        Public Function SetValOfObjDouble(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Double) As Boolean
            Try
                SetValOfObjDouble = True
                ' Creating a new element always returns True. Add is not checked for a result, and
                ' the empty third argument is the format slot that only SetValOfObjDate fills.
                If JsnObj(ElementName) Is Nothing Then
                    Dim DatElem As New KsJsnElement(ElementName, Value, "")
                    JsnObj.Add(DatElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    If TypeOf Elem.Value Is KsJsnValue Then
                        Dim V = DirectCast(Elem.Value, KsJsnValue)
                        ' Any Number element may be overwritten by any of the four numeric
                        ' setters, because only the Number kind is checked. For example, an
                        ' element holding 2.5 can be rewritten through ValInt32.
                        If Not V.ValueType = KsJsnValueTypes.Number Then
                            SetValOfObjDouble = False
                            GoTo LExit
                        Else
                            V.ValDouble = Value
                            SetValOfObjDouble = True
                            GoTo LExit
                        End If
                    End If
                    ' Reached when the existing element is a nested object or array. It is left as
                    ' is and the call reports False.
                    SetValOfObjDouble = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjDouble = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Same add-or-overwrite rule as SetValOfObjDouble, writing through ValDecimal.
        ''' </summary>
        Public Function SetValOfObjDecimal(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Decimal) As Boolean
            Try
                SetValOfObjDecimal = True
                If JsnObj(ElementName) Is Nothing Then
                    Dim DatElem As New KsJsnElement(ElementName, Value, "")
                    JsnObj.Add(DatElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    If TypeOf Elem.Value Is KsJsnValue Then
                        Dim V = DirectCast(Elem.Value, KsJsnValue)
                        If Not V.ValueType = KsJsnValueTypes.Number Then
                            SetValOfObjDecimal = False
                            GoTo LExit
                        Else
                            V.ValDecimal = Value
                            SetValOfObjDecimal = True
                            GoTo LExit
                        End If
                    End If
                    SetValOfObjDecimal = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjDecimal = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Same rule, writing through ValInt32. An exception from that setter is caught and
        ''' returned as False.
        ''' </summary>
        Public Function SetValOfObjInt32(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Int32) As Boolean
            Try
                SetValOfObjInt32 = True
                If JsnObj(ElementName) Is Nothing Then
                    Dim DatElem As New KsJsnElement(ElementName, Value, "")
                    JsnObj.Add(DatElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    If TypeOf Elem.Value Is KsJsnValue Then
                        Dim V = DirectCast(Elem.Value, KsJsnValue)
                        If Not V.ValueType = KsJsnValueTypes.Number Then
                            SetValOfObjInt32 = False
                            GoTo LExit
                        Else
                            V.ValInt32 = Value
                            SetValOfObjInt32 = True
                            GoTo LExit
                        End If
                    End If
                    SetValOfObjInt32 = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjInt32 = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Same rule, writing through ValInt64.
        ''' </summary>
        Public Function SetValOfObjInt64(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Int64) As Boolean
            Try
                SetValOfObjInt64 = True
                If JsnObj(ElementName) Is Nothing Then
                    Dim DatElem As New KsJsnElement(ElementName, Value, "")
                    JsnObj.Add(DatElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    If TypeOf Elem.Value Is KsJsnValue Then
                        Dim V = DirectCast(Elem.Value, KsJsnValue)
                        If Not V.ValueType = KsJsnValueTypes.Number Then
                            SetValOfObjInt64 = False
                            GoTo LExit
                        Else
                            V.ValInt64 = Value
                            SetValOfObjInt64 = True
                            GoTo LExit
                        End If
                    End If
                    SetValOfObjInt64 = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjInt64 = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Overwrites only Boolean-typed elements. A Number or String element with the same name is
        ''' left as is and the call returns False.
        ''' </summary>
        Public Function SetValOfObjBool(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As Boolean) As Boolean
            Try
                SetValOfObjBool = True
                If JsnObj(ElementName) Is Nothing Then
                    Dim DatElem As New KsJsnElement(ElementName, Value, "")
                    JsnObj.Add(DatElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    If TypeOf Elem.Value Is KsJsnValue Then
                        Dim V = DirectCast(Elem.Value, KsJsnValue)
                        If Not V.ValueType = KsJsnValueTypes.Boolean Then
                            SetValOfObjBool = False
                            GoTo LExit
                        Else
                            V.ValBool = Value
                            SetValOfObjBool = True
                            GoTo LExit
                        End If
                    End If
                    SetValOfObjBool = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjBool = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Overwrites only String-typed elements. Note that a date stored by SetValOfObjDate is
        ''' also a String, so it can be replaced with arbitrary text here.
        ''' </summary>
        Public Function SetValOfObjString(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As String) As Boolean
            Try
                SetValOfObjString = True
                If JsnObj(ElementName) Is Nothing Then
                    Dim DatElem As New KsJsnElement(ElementName, Value, "")
                    JsnObj.Add(DatElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    If TypeOf Elem.Value Is KsJsnValue Then
                        Dim V = DirectCast(Elem.Value, KsJsnValue)
                        If Not V.ValueType = KsJsnValueTypes.String Then
                            SetValOfObjString = False
                            GoTo LExit
                        Else
                            V.ValStr = Value
                            SetValOfObjString = True
                            GoTo LExit
                        End If
                    End If
                    SetValOfObjString = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjString = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Writes a date as text in Format, which defaults to "O" when null or empty. An existing
        ''' element is accepted only if it is String-typed, mirroring GetValOfObjDate.
        ''' </summary>
        Public Function SetValOfObjDate(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Format As String, ByVal Value As Date) As Boolean
            Try
                SetValOfObjDate = True
                If String.IsNullOrEmpty(Format) Then Format = "O"
                If JsnObj(ElementName) Is Nothing Then
                    ' Unlike the other setters, the new element receives Format as its third
                    ' argument. This is how the date is rendered as text on creation.
                    Dim DatElem As New KsJsnElement(ElementName, Value, Format)
                    JsnObj.Add(DatElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    If TypeOf Elem.Value Is KsJsnValue Then
                        Dim V = DirectCast(Elem.Value, KsJsnValue)
                        If Not V.ValueType = KsJsnValueTypes.String Then
                            SetValOfObjDate = False
                            GoTo LExit
                        Else
                            ' An existing string is rewritten through FromDateTime, and its
                            ' success result becomes the method's result.
                            SetValOfObjDate = V.FromDateTime(Value, Format)
                            GoTo LExit
                        End If
                    End If
                    SetValOfObjDate = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjDate = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' When the name is absent, the Value instance is given to the new element directly. When
        ''' the name exists, Value's content is copied as JSON text into the object already stored
        ''' there. In that case Value is not linked to the document afterwards.
        ''' </summary>
        Public Function SetValOfObjJsObject(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As KsJsnObject) As Boolean
            Try
                SetValOfObjJsObject = True
                If JsnObj(ElementName) Is Nothing Then
                    ' Value is handed to the KsJsnElement constructor here without the JSON
                    ' round-trip used in the overwrite branch below.
                    Dim ObjElem As New KsJsnElement(ElementName, Value, "")
                    JsnObj.Add(ObjElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    If TypeOf Elem.Value Is KsJsnObject Then
                        Dim _jsonObj = DirectCast(Elem.Value, KsJsnObject)
                        Dim Json As String = String.Empty
                        ' If Value is Nothing, this call throws and the Catch returns False. The
                        ' text is then parsed with FromJson into the existing stored instance, so
                        ' other references to that instance see the new content.
                        If Value.ToJson(Json, False) Then
                            SetValOfObjJsObject = _jsonObj.FromJson(Json)
                            GoTo LExit
                        Else
                            SetValOfObjJsObject = False
                            GoTo LExit
                        End If
                    End If
                    SetValOfObjJsObject = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjJsObject = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Array counterpart of SetValOfObjJsObject, with the same split. A new element receives
        ''' Value itself, while an existing array element is updated by FromJson from Value's JSON
        ''' text.
        ''' </summary>
        Public Function SetValOfObjJsArray(ByRef JsnObj As KsJsnObject, ByVal ElementName As String, ByVal Value As KsJsnArray) As Boolean
            Try
                SetValOfObjJsArray = True
                If JsnObj(ElementName) Is Nothing Then
                    Dim ObjElem As New KsJsnElement(ElementName, Value, "")
                    JsnObj.Add(ObjElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    ' An existing element holding a scalar or an object rejects the array. It
                    ' falls through to False and is left unchanged.
                    If TypeOf Elem.Value Is KsJsnArray Then
                        Dim _jsonArr = DirectCast(Elem.Value, KsJsnArray)
                        Dim Json As String = String.Empty
                        If Value.ToJson(Json, False) Then
                            SetValOfObjJsArray = _jsonArr.FromJson(Json)
                            GoTo LExit
                        Else
                            SetValOfObjJsArray = False
                            GoTo LExit
                        End If
                    End If
                    SetValOfObjJsArray = False
                    Elem = Nothing
                End If
            Catch ex As Exception
                SetValOfObjJsArray = False
            End Try
LExit:
        End Function

        ''' <summary>
        ''' Marks an element as JSON null, creating it if needed. Any scalar kind can be nulled, but
        ''' nested objects and arrays cannot.
        ''' </summary>
        Public Function SetValOfObjJsNULL(ByRef JsnObj As KsJsnObject, ByVal ElementName As String) As Boolean
            Try
                SetValOfObjJsNULL = True
                If JsnObj(ElementName) Is Nothing Then
                    ' DBNull.Value is passed to the KsJsnElement constructor as the value for a
                    ' newly created null element.
                    Dim ObjElem As New KsJsnElement(ElementName, DBNull.Value, "")
                    JsnObj.Add(ObjElem)
                Else
                    Dim Elem As KsJsnElement = JsnObj(ElementName)
                    ' Only the IsNull flag is set; the value's type is not touched.
                    If TypeOf Elem.Value Is KsJsnValue Then
                        Dim V = DirectCast(Elem.Value, KsJsnValue)
                        V.IsNull = True
                        V = Nothing
                    Else
                        ' No early exit is needed here, since the method simply falls through to
                        ' End Function with False already set.
                        SetValOfObjJsNULL = False
                    End If
                    Elem = Nothing
                End If
            Catch ex As Exception
                ' Any exception during lookup or assignment, including one from a Nothing JsnObj,
                ' makes the method return False.
                SetValOfObjJsNULL = False
            End Try
        End Function

#End Region

    End Class
End Namespace
