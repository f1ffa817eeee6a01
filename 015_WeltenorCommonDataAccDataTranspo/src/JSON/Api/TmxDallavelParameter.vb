' Holds one named parameter whose value is paired with a short type code, and converts it to and
' from a JSON object with the members "Name", "Type" and "Value". Assigning Value, or calling one
' of the typed setters, stores the value and its code together. The typed getters convert the
' stored value and return a fixed fallback when the conversion throws. SetJsnObjFromItemData
' chooses a writer by the code, and SetItemDataFromJsnObj reads "Type" first so it knows which
' reader to use for "Value". ToJsonText and FromJsonText wrap these two with text conversion, and
' unsigned numbers travel as signed integers of the same width.
Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On


Imports Weltenor.Common
Imports Weltenor.Common.JSON

Imports ObleZa.Common.Json


Namespace JSON.Api

Public Class TmxDallavelParameter
    Implements IKsJsnItem

    Public Const MyType As String = "TmxDallavelParamObj"

    ''' <summary>
    ''' Name and Type start empty rather than Nothing, and their setters keep them that way.
    ''' </summary>
    Private _Name As String = String.Empty
    ''' <summary>
    ''' Holds one of the codes N, S, B, DTE, I32, U32, I64, U64, DEC or BIN; serialization chooses
    ''' its branch from this code alone.
    ''' </summary>
    Private _Type As String = String.Empty
    ''' <summary>
    ''' A null value is stored as DBNull.Value, so _Value always holds an object and the Value
    ''' getter can call Equals on it.
    ''' </summary>
    Private _Value As Object = DBNull.Value

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Assigning through the Value property derives the type code from the runtime type of
    ''' ParamValue.
    ''' </summary>
    Public Sub New(ByVal ParamName As String, ByVal ParamValue As Object)
        Name = ParamName
        [Value] = ParamValue
    End Sub

    Public Property [Name] As String
        Get
            Return _Name
        End Get
        Set(value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so "
            ' id " becomes "id" and Nothing becomes "".
            _Name = (String.Empty & value).Trim()
        End Set
    End Property

    ''' <summary>
    ''' Assigning Type here leaves _Value unchanged, so the code and the value can disagree;
    ''' serialization then converts the value by the code.
    ''' </summary>
    Public Property [Type] As String
        Get
            Return _Type
        End Get
        Set(value As String)
            _Type = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property [Value] As Object
        Get
            ' Maps the internal DBNull back to Nothing, so callers never see DBNull through this
            ' property.
            Return If(_Value.Equals(DBNull.Value), Nothing, _Value)
        End Get
        Set(value As Object)
            _Value = value
            If _Value Is Nothing Then
                _Value = DBNull.Value
                _Type = "N"
            Else
                ' Short and Byte share the I32 code, and Single and Double share DEC. A value of
                ' any type not listed, such as Char, is stored but keeps the previous code.
                Select Case True
                    Case TypeOf _Value Is String
                        _Type = "S"
                    Case TypeOf _Value Is Boolean
                        _Type = "B"
                    Case TypeOf _Value Is DBNull
                        _Type = "N"
                    Case TypeOf _Value Is DateTime
                        _Type = "DTE"
                    Case TypeOf _Value Is Integer, TypeOf _Value Is Short, TypeOf _Value Is Byte
                        _Type = "I32"
                    Case TypeOf _Value Is UInteger
                        _Type = "U32"
                    Case TypeOf _Value Is Long
                        _Type = "I64"
                    Case TypeOf _Value Is ULong
                        _Type = "U64"
                    Case TypeOf _Value Is Decimal, TypeOf _Value Is Double, TypeOf _Value Is Single
                        _Type = "DEC"
                    Case TypeOf _Value Is Byte()
                        _Type = "BIN"
                End Select
            End If
        End Set
    End Property

    Public Function GetBoolean() As Boolean
        Try
            ' A DBNull value or an unconvertible value makes CBool throw, so the result is False.
            Return CBool(_Value)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetString() As String
        Try
            ' Any conversion failure, including a stored DBNull, yields an empty string.
            Return CStr(_Value)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    Public Function GetDateTime() As DateTime
        Try
            ' Reads through Value rather than _Value, so a null reaches CDate as Nothing instead
            ' of DBNull.
            Return CDate(Value)
        Catch ex As Exception
            Return New DateTime(1900, 1, 1)
        End Try
    End Function

    Public Function GetInt32() As Int32
        Try
            ' CInt rounds half to even, so a stored 2.5D gives 2. A stored Long of 5000000000
            ' overflows, and the catch returns 0.
            Return CInt(_Value)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetUInt32() As UInt32
        Try
            Return CUInt(_Value)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetInt64() As Int64
        Try
            Return CLng(_Value)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetUInt64() As UInt64
        Try
            Return CULng(_Value)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function GetDecimal() As Decimal
        Try
            Return CType(_Value, Decimal)
        Catch ex As Exception
            Return 0D
        End Try
    End Function

    Public Function GetBinary() As Byte()
        Try
            ' A null value arrives here as Nothing and is returned as Nothing. Only a non-null
            ' value that is not a byte array falls to the empty array.
            Return CType(Me.Value, Byte())
        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Each typed setter stores the value and its code in one step, without the type inspection
    ''' done by the Value setter.
    ''' </summary>
    Public Sub SetBoolean(ByVal Data As Boolean)
        Try
            _Value = Data
            _Type = "B"
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

    Public Sub SetString(ByVal Data As String)
        Try
            ' Nothing is mapped to the null code N, matching how the Value setter treats Nothing.
            If Data Is Nothing Then
                _Value = DBNull.Value
                _Type = "N"
            Else
                _Value = Data
                _Type = "S"
            End If
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

    Public Sub SetDateTime(ByVal Data As DateTime)
        Try
            _Value = Data
            _Type = "DTE"
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

    Public Sub SetInt32(ByVal Data As Int32)
        Try
            _Value = Data
            _Type = "I32"
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

    Public Sub SetUInt32(ByVal Data As UInt32)
        Try
            _Value = Data
            _Type = "U32"
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

    Public Sub SetInt64(ByVal Data As Int64)
        Try
            _Value = Data
            _Type = "I64"
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

    Public Sub SetUInt64(ByVal Data As UInt64)
        Try
            _Value = Data
            _Type = "U64"
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

    Public Sub SetDecimal(ByVal Data As Decimal)
        Try
            _Value = Data
            _Type = "DEC"
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

    Public Sub SetBinary(ByVal Data As Byte())
        Try
            If Data Is Nothing Then
                _Value = DBNull.Value
                _Type = "N"
            Else
                _Value = Data
                _Type = "BIN"
            End If
        Catch ex As Exception
            _Value = DBNull.Value
            _Type = "N"
        End Try
    End Sub

#Region "Implementing IKsJsnItem"

    ''' <summary>
    ''' Parses the text into a new KsJsnObject and fills this item only if the parse reports
    ''' success.
    ''' </summary>
    Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
        Try
            Dim LclJsnObj As New KsJsnObject()
            If LclJsnObj.FromJson(JsnText) Then
                Return SetItemDataFromJsnObj(LclJsnObj)
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetItemDataFromJsnObj(JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
        Try
            ' The cast throws for any IKsJsnConvert that is not a KsJsnObject, and the catch then
            ' returns False.
            Dim LclJsnObj As KsJsnObject = CType(JsnObj, KsJsnObject)
            Dim TmxJOH As New TmxJsonObjHandler()
            ' Each read result is assigned to this flag, and its final BoolVal becomes the return
            ' value.
            Dim ValOK As New FlgBoolean(True)
            ValOK.TriggerTrue = False
            ValOK.BoolVal = TmxJOH.GetValOfObjString(LclJsnObj, "Name", Name)
            ' Type must be read before the Select, because the code read here chooses which reader
            ' handles "Value".
            ValOK.BoolVal = TmxJOH.GetValOfObjString(LclJsnObj, "Type", Type)
            Select Case Type
                Case "S"
                    Dim TmpStr As String = String.Empty
                    ValOK.BoolVal = TmxJOH.GetValOfObjString(LclJsnObj, "Value", TmpStr)
                    ' Assigning through Value re-derives the code, which stays S for a string.
                    [Value] = TmpStr
                Case "N"
                    Dim IsVal As Boolean
                    ValOK.BoolVal = TmxJOH.GetValOfObjNULL(LclJsnObj, "Value", IsVal)
                    ' When the member is not reported as JSON null, the previous _Value is kept
                    ' even though the code read says N.
                    If IsVal Then
                        _Value = DBNull.Value
                    End If
                Case "B"
                    Dim TmpFlg As Boolean
                    ValOK.BoolVal = TmxJOH.GetValOfObjBool(LclJsnObj, "Value", TmpFlg)
                    [Value] = TmpFlg
                Case "DTE"
                    Dim TmpDate As DateTime
                    ' Dates are read with the same "ISO8601" format name that
                    ' SetJsnObjFromItemData writes with.
                    ValOK.BoolVal = TmxJOH.GetValOfObjDate(LclJsnObj, "Value", "ISO8601", TmpDate)
                    [Value] = TmpDate
                Case "I32"
                    Dim TmpInt32 As Int32 = 0
                    ValOK.BoolVal = TmxJOH.GetValOfObjInt32(LclJsnObj, "Value", TmpInt32)
                    [Value] = TmpInt32
                Case "U32"
                    Dim TmpInt32 As Int32 = 0
                    ValOK.BoolVal = TmxJOH.GetValOfObjInt32(LclJsnObj, "Value", TmpInt32)
                    ' Reinterprets the 32 bits of the signed number, so a JSON value of -1 becomes
                    ' 4294967295.
                    [Value] = CType(BitConverter.ToUInt32(BitConverter.GetBytes(TmpInt32), 0), UInt32)
                Case "I64"
                    Dim TmpInt64 As Int64 = 0
                    ValOK.BoolVal = TmxJOH.GetValOfObjInt64(LclJsnObj, "Value", TmpInt64)
                    [Value] = TmpInt64
                Case "U64"
                    Dim TmpInt64 As Int64 = 0
                    ValOK.BoolVal = TmxJOH.GetValOfObjInt64(LclJsnObj, "Value", TmpInt64)
                    ' Same bit reinterpretation at 64 bits, so -1 becomes 18446744073709551615.
                    [Value] = CType(BitConverter.ToUInt64(BitConverter.GetBytes(TmpInt64), 0), UInt64)
                Case "DEC"
                    Dim TmpDec As Decimal = 0D
                    ValOK.BoolVal = TmxJOH.GetValOfObjDecimal(LclJsnObj, "Value", TmpDec)
                    [Value] = TmpDec
                Case "BIN"
                    Dim TmpBinStr As String = String.Empty
                    ValOK.BoolVal = TmxJOH.GetValOfObjString(LclJsnObj, "Value", TmpBinStr)
                    ' Binary data travels as Base64 text. Malformed text throws FormatException,
                    ' which is caught and returns False, and an empty string gives an empty array.
                    [Value] = Convert.FromBase64String(TmpBinStr)
                Case Else
                    ' Unknown codes, including any starting with "OBJ", return False after Name
                    ' and Type have already been assigned.
                    If Type.StartsWith("OBJ") Then
                        Return False
                    Else
                        Return False
                    End If
            End Select
            Return ValOK.BoolVal
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
        Try
            ' Builds a fresh object, so JsnObj is replaced rather than amended.
            Dim LclJsnObj As New KsJsnObject()
            Dim TmxJOH As New TmxJsonObjHandler()
            Dim ValOK As New FlgBoolean(True)
            ValOK.TriggerTrue = False
            ValOK.BoolVal = TmxJOH.SetValOfObjString(LclJsnObj, "Name", Name)
            ValOK.BoolVal = TmxJOH.SetValOfObjString(LclJsnObj, "Type", Type)
            Select Case Type
                Case "S"
                    ' The casts in these branches assume _Value matches Type. A mismatch throws,
                    ' and the catch clears JsnObj and returns False.
                    ValOK.BoolVal = TmxJOH.SetValOfObjString(LclJsnObj, "Value", CStr(_Value))
                Case "N"
                    ValOK.BoolVal = TmxJOH.SetValOfObjJsNULL(LclJsnObj, "Value")
                Case "B"
                    ValOK.BoolVal = TmxJOH.SetValOfObjBool(LclJsnObj, "Value", CBool(_Value))
                Case "DTE"
                    ValOK.BoolVal = TmxJOH.SetValOfObjDate(LclJsnObj, "Value", "ISO8601", CDate(_Value))
                Case "I32"
                    ValOK.BoolVal = TmxJOH.SetValOfObjInt32(LclJsnObj, "Value", CInt(_Value))
                Case "U32"
                    ' The reverse of the reading reinterpretation, so 4294967295 is written as -1
                    ' and fits the Int32 writer.
                    Dim IntVal As Integer = BitConverter.ToInt32(BitConverter.GetBytes(CUInt(_Value)), 0)
                    ValOK.BoolVal = TmxJOH.SetValOfObjInt32(LclJsnObj, "Value", IntVal)
                Case "I64"
                    ValOK.BoolVal = TmxJOH.SetValOfObjInt64(LclJsnObj, "Value", CLng(_Value))
                Case "U64"
                    ' Same reinterpretation at 64 bits, so UInt64.MaxValue is written as -1.
                    Dim LngVal As Int64 = BitConverter.ToInt64(BitConverter.GetBytes(CULng(_Value)), 0)
                    ValOK.BoolVal = TmxJOH.SetValOfObjInt64(LclJsnObj, "Value", LngVal)
                Case "DEC"
                    ValOK.BoolVal = TmxJOH.SetValOfObjDecimal(LclJsnObj, "Value", CDec(_Value))
                Case "BIN"
                    ValOK.BoolVal = TmxJOH.SetValOfObjString(LclJsnObj, "Value", Convert.ToBase64String(CType(_Value, Byte())))
                Case Else
                    If Type.StartsWith("OBJ") Then
                        Return False
                    Else
                        Return False
                    End If
            End Select
            ' JsnObj receives the built object only on overall success, otherwise Nothing.
            If ValOK.BoolVal Then
                JsnObj = LclJsnObj
            Else
                JsnObj = Nothing
            End If
            Return ValOK.BoolVal
        Catch ex As Exception
            JsnObj = Nothing
            Return False
        End Try
    End Function

    Public Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
        Try
            Dim LclJsnObj As IKsJsnConvert = Nothing
            ' When building the object fails without an exception, JsnText is left as the caller
            ' passed it. Only the exception path clears it.
            If SetJsnObjFromItemData(LclJsnObj) Then
                Return LclJsnObj.ToJson(JsnText, WithFormat)
            Else
                Return False
            End If
        Catch ex As Exception
            JsnText = String.Empty
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Sets Name before Value, like the constructor, but returns Nothing instead of throwing if
    ''' either step fails.
    ''' </summary>
    Public Shared Function NewParameter(Name As String, Value As Object) As TmxDallavelParameter
        Try
            Dim RetVal As New TmxDallavelParameter()
            With RetVal
                .Name = Name
                .Value = Value
            End With
            Return RetVal
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class

End Namespace
