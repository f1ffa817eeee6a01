' Defines progress records and name/value parameters that are written to and read from compact
' text, plus event argument types that carry a progress record or a data payload. A progress
' record (KsHttpChnkPrgr) holds a min/max/value range with a message and encodes as four
' comma-separated fields. KsHttpPrgrChnk bundles three such records and a data-type tag into one
' Base64 string behind a fixed prefix. KsHttpParameter converts one name/value pair to and from
' URL-encoded query form or "Name:Value" header form, and KsHttpParamDict applies that to each
' item of '&'-joined or line-separated text, keying entries by upper-cased name. Parsing and
' formatting methods catch their own exceptions and report failure through a Boolean result, an
' IsOk flag or an empty string instead of throwing.
Imports System.IO
Imports System.Text

Namespace Data.Http
	''' <summary>
	''' Range-plus-message progress value. Every constructor and FromData end in CheckData, so Min
	''' &lt;= Val &lt;= Max holds after them; the property setters do not run that check.
	''' </summary>
	Public Structure KsHttpChnkPrgr
		Private _Min As Int64
		Private _Max As Int64
		Private _Val As Int64
		Private _Msg As String
		''' <summary>
		''' Marks a record with no data: ToData then writes ",,,", and FromData sets it when all
		''' four fields are empty. Constructors leave it False.
		''' </summary>
		Private _IsEmpty As Boolean

		''' <summary>
		''' The Integer overloads widen into the same Int64 fields as the Int64 overloads below.
		''' </summary>
		Public Sub New(ByVal Max As Integer)
			_Min = 0
			_Max = Max
			_Val = 0
			_Msg = String.Empty
			CheckData()
		End Sub

		Public Sub New(ByVal Max As Integer, ByVal Msg As String)
			_Min = 0
			_Max = Max
			_Val = 0
			' The Message setter trims, while the Max-only constructors write _Msg directly.
			Message = Msg
			CheckData()
		End Sub

		Public Sub New(ByVal Max As Integer, ByVal Val As Integer, ByVal Msg As String)
			_Min = 0
			_Max = Max
			_Val = Val
			Message = Msg
			CheckData()
		End Sub

		Public Sub New(ByVal Min As Integer, ByVal Max As Integer, ByVal Val As Integer, ByVal Msg As String)
			_Min = Min
			_Max = Max
			_Val = Val
			Message = Msg
			CheckData()
		End Sub

		Public Sub New(ByVal Max As Int64)
			_Min = 0
			_Max = Max
			_Val = 0
			_Msg = String.Empty
			CheckData()
		End Sub

		Public Sub New(ByVal Max As Int64, ByVal Msg As String)
			_Min = 0
			_Max = Max
			_Val = 0
			Message = Msg
			CheckData()
		End Sub

		Public Sub New(ByVal Max As Int64, ByVal Val As Int64, ByVal Msg As String)
			_Min = 0
			_Max = Max
			_Val = Val
			Message = Msg
			CheckData()
		End Sub

		Public Sub New(ByVal Min As Int64, ByVal Max As Int64, ByVal Val As Int64, ByVal Msg As String)
			_Min = Min
			_Max = Max
			_Val = Val
			Message = Msg
			CheckData()
		End Sub

		''' <summary>
		''' Clamps to the Int32 range instead of overflowing; for example, _Min = -3,000,000,000
		''' yields Int32.MinValue. MaxI32 and ValI32 follow the same pattern.
		''' </summary>
		Public ReadOnly Property MinI32() As Integer
			Get
				If _Min < Int32.MinValue Then Return Int32.MinValue
				If _Min > Int32.MaxValue Then Return Int32.MaxValue

				Return CInt(_Min)
			End Get
		End Property

		Public ReadOnly Property MaxI32() As Integer
			Get
				If _Max < Int32.MinValue Then Return Int32.MinValue
				If _Max > Int32.MaxValue Then Return Int32.MaxValue

				Return CInt(_Max)
			End Get
		End Property

		Public ReadOnly Property ValI32() As Integer
			Get
				If _Val < Int32.MinValue Then Return Int32.MinValue
				If _Val > Int32.MaxValue Then Return Int32.MaxValue

				Return CInt(_Val)
			End Get
		End Property


		''' <summary>
		''' These setters store values as given without CheckData, so Val can sit outside [Min, Max]
		''' until the next ToData call normalizes it.
		''' </summary>
		Public Property MinI64() As Int64
			Get
				Return _Min
			End Get
			Set(ByVal value As Int64)
				_Min = value
			End Set
		End Property

		Public Property MaxI64() As Int64
			Get
				Return _Max
			End Get
			Set(ByVal value As Int64)
				_Max = value
			End Set
		End Property

		Public Property ValI64() As Int64
			Get
				Return _Val
			End Get
			Set(ByVal value As Int64)
				_Val = value
			End Set
		End Property

		Public Property IsEmpty() As Boolean
			Get
				Return _IsEmpty
			End Get
			Set(ByVal value As Boolean)
				_IsEmpty = value
			End Set
		End Property

		''' <summary>
		''' Grows Max to keep Val inside the range; for example, Min 0, Max 10, Val 10 becomes Val
		''' 11, Max 11.
		''' </summary>
		Public Sub ValIncr()
			_Val = _Val + 1

			If _Val > _Max Then
				_Max = _Val
			End If
		End Sub

		''' <summary>
		''' Mirror of ValIncr: it lowers Min when Val drops below it.
		''' </summary>
		Public Sub ValDecr()
			_Val = _Val - 1

			If _Val < _Min Then
				_Min = _Val
			End If
		End Sub

		''' <summary>
		''' Produces "Min,Max,Val,Base64(UTF-8 message)"; for example, Min 0, Max 100, Val 42 gives
		''' "0,100,42," followed by the encoded message. The Base64 alphabet has no comma, so the
		''' message can never add a field.
		''' </summary>
		Public Function ToData() As String
			Try
				' Normalizes the range first, so serialized text satisfies Min <= Val <= Max.
				CheckData()
				Dim Tmp As String = String.Empty

				If _IsEmpty Then
					Tmp = ",,,"
				Else
					Tmp = _Min.ToString + ","
					Tmp = Tmp + _Max.ToString + ","
					Tmp = Tmp + _Val.ToString + ","
					Tmp = Tmp + System.Convert.ToBase64String((New System.Text.UTF8Encoding()).GetBytes(Message))
				End If

				Return Tmp
			Catch ex As Exception
				Return String.Empty
			End Try
		End Function

		''' <summary>
		''' Reverse of ToData. Input with fewer than four comma fields makes DatArr(3) raise, which
		''' the outer handler turns into an empty record and False.
		''' </summary>
		Public Function FromData(ByVal Data As String) As Boolean
			Try
				FromData = True
				Dim DatArr() As String = Data.Split(New Char() {","c})

				' Uses non-short-circuit And, so all four indexes are evaluated and a short array
				' fails here.
				If String.IsNullOrEmpty(DatArr(0)) And String.IsNullOrEmpty(DatArr(1)) And String.IsNullOrEmpty(DatArr(2)) And String.IsNullOrEmpty(DatArr(3)) Then
					_IsEmpty = True
					_Min = 0
					_Max = 0
					_Val = 0
					_Msg = String.Empty
					Return True
				End If

				_IsEmpty = False

				' Unparsable numbers fall back to 0 instead of failing the whole record.
				If Not Int64.TryParse(DatArr(0), _Min) Then _Min = 0
				If Not Int64.TryParse(DatArr(1), _Max) Then _Max = 0
				If Not Int64.TryParse(DatArr(2), _Val) Then _Val = 0

				CheckData()

				' A bad message field only blanks the message; the numbers already parsed are kept
				' and the result stays True.
				Try
					_Msg = String.Empty
					_Msg = (New System.Text.UTF8Encoding()).GetString(System.Convert.FromBase64String(DatArr(3)))
				Catch ex As Exception
					_Msg = String.Empty
				End Try
			Catch ex As Exception
				_IsEmpty = True
				Return False
			End Try
		End Function

		Property Message() As String
			Get
				' The concatenation turns a Nothing field, as in a default-constructed structure,
				' into an empty string.
				Return String.Empty + _Msg
			End Get
			Set(ByVal value As String)
				_Msg = (String.Empty + value).Trim
			End Set
		End Property

		''' <summary>
		''' Returns the exponent of 1024 needed for the range to fit Int32; see GetFactor.
		''' </summary>
		Public Function GetBinaryFactor() As Integer
			Try
				Return GetFactor(1024)
			Catch ex As Exception
				Return 0
			End Try
		End Function

		Public Function GetDecimalFactor() As Integer
			Try
				Return GetFactor(1000)
			Catch ex As Exception
				Return 0
			End Try
		End Function



		''' <summary>
		''' Returns how often the largest magnitude can be divided by Base before it falls below
		''' Base, capped at six steps. A failure returns 0.
		''' </summary>
		Public Function GetTotalFactor(ByVal Base As Integer) As Integer
			Try
				' The largest magnitude is the bigger of |Min| and Max. Math.Abs on Int64.MinValue
				' raises OverflowException, which the handler turns into 0.
				Dim Max As Long = Math.Abs(_Min)

				If Max < _Max Then Max = _Max

				Dim Tmp As Long = 0
				Dim Idx As Integer = -1

				Do
					Idx = Idx + 1
					' Worked example: a largest magnitude of 1,500,000 with Base 1024 gives
					' 1,500,000 at step 0, 1,464 at step 1 and 1 at step 2, so 2 is returned. A
					' zero range returns 0 at once.
					Tmp = Max \ Math.Pow(Base, Idx)
				Loop While Not (Tmp < Base Or Idx = 6)

				Return Idx
			Catch ex As Exception
				Return 0
			End Try
		End Function

		''' <summary>
		''' Swaps an inverted range, then clamps Val; for example, Min 5, Max 2, Val 9 becomes Min
		''' 2, Max 5, Val 5.
		''' </summary>
		Private Sub CheckData()
			If _Max < _Min Then
				Dim Tmp As Long = _Max
				_Max = _Min
				_Min = Tmp
			End If

			If _Val < _Min Then
				_Val = _Min
			End If

			If _Val > _Max Then
				_Val = _Max
			End If
		End Sub

		''' <summary>
		''' Finds the smallest exponent Idx from 0 to 3 for which the largest magnitude divided by
		''' Base^Idx fits Int32. Example: 5,000,000,000 with Base 1000 exceeds Int32.MaxValue at Idx
		''' 0 but gives 5,000,000 at Idx 1, so 1 is returned.
		''' </summary>
		Private Function GetFactor(ByVal Base As Integer) As Integer
			Try
				Dim Max As Long = Math.Abs(_Min)

				If Max < _Max Then Max = _Max

				Dim Tmp As Long = 0
				Dim Idx As Integer = -1

				Do
					Idx = Idx + 1
					Tmp = Max \ Math.Pow(Base, Idx)
				Loop While Not (Tmp <= Int32.MaxValue Or Idx = 3)

				Return Idx
			Catch ex As Exception
				Return 0
			End Try
		End Function
	End Structure

	''' <summary>
	''' The wire form is the prefix followed by Base64 of the UTF-8 text "p0;p1;p2;KsDTYPE:type".
	''' Record fields hold only digits, minus signs, commas and Base64 characters, so ';' separates
	''' them without ambiguity.
	''' </summary>
	Public Class KsHttpPrgrChnk
		Public Const cMyType As String = "KsPROGR="
		Private Const cDtaTypTokken As String = "KsDTYPE:"
		Private _Prgs(2) As KsHttpChnkPrgr
		Private _DataType As String = String.Empty

		''' <summary>
		''' Starts all three slots empty, so ToData writes ",,," for any slot never assigned.
		''' </summary>
		Public Sub New()
			_Prgs(0).IsEmpty = True
			_Prgs(1).IsEmpty = True
			_Prgs(2).IsEmpty = True
		End Sub

		''' <summary>
		''' KsHttpChnkPrgr is a structure, so the getter returns a copy; changes take effect only
		''' once the copy is assigned back through the setter. An out-of-range index returns an
		''' empty record on get and is ignored on set.
		''' </summary>
		Default Public Property ProgressItem(ByVal Index As Integer) As KsHttpChnkPrgr
			Get
				Try
					Return _Prgs(Index)
				Catch ex As Exception
					Return New KsHttpChnkPrgr With {.IsEmpty = True}
				End Try

			End Get
			Set(ByVal value As KsHttpChnkPrgr)
				Try
					_Prgs(Index) = value
				Catch ex As Exception

				End Try
			End Set
		End Property

		Public Property DataType() As String
			Get
				Return _DataType
			End Get
			Set(ByVal value As String)
				_DataType = (String.Empty + value).Trim
			End Set
		End Property

		Public Function ToData() As String
			Try
				Dim DatTrg As String = _Prgs(0).ToData + ";" + _Prgs(1).ToData + ";" + _Prgs(2).ToData + ";" + cDtaTypTokken + DataType

				Return cMyType + System.Convert.ToBase64String((New System.Text.UTF8Encoding()).GetBytes(DatTrg))
			Catch ex As Exception
				Return String.Empty
			End Try
		End Function

		''' <summary>
		''' Decoding comes before the reset, so a body that is not Base64 returns False and keeps
		''' the previous state. After decoding, any slot missing from the input stays empty.
		''' </summary>
		Public Function FromData(ByVal Data As String) As Boolean
			Try
				FromData = True

				If String.IsNullOrEmpty(Data) Then
					Return False
				End If

				If Not Data.StartsWith(cMyType) Then
					Return False
				End If

				Data = Data.Substring(cMyType.Length)
				Data = (New System.Text.UTF8Encoding()).GetString(System.Convert.FromBase64String(Data))
				_Prgs(0).IsEmpty = True
				_Prgs(1).IsEmpty = True
				_Prgs(2).IsEmpty = True
				_DataType = String.Empty
				Dim DatArr() As String = Data.Split(New Char() {";"c})

				' Fields map to slots by position. The type token is recognized at any position,
				' but any other field at position 3 or beyond indexes past _Prgs and raises, which
				' ends in False.
				For I As Integer = DatArr.GetLowerBound(0) To DatArr.GetUpperBound(0)
					If DatArr(I).StartsWith(cDtaTypTokken) Then
						Try
							_DataType = DatArr(I).Substring(cDtaTypTokken.Length).Trim
						Catch ex As Exception

						End Try

						Continue For
					End If

					' Calls FromData on the array element itself, so the parsed values land in
					' _Prgs and not in a copy.
					If Not _Prgs(I).FromData(DatArr(I)) Then _Prgs(I).IsEmpty = True
				Next
			Catch ex As Exception
				Return False
			End Try
		End Function
	End Class

	''' <summary>
	''' Holds one name/value pair. Both setters trim and map Nothing to an empty string.
	''' </summary>
	Public Class KsHttpParameter
		Private _Name As String = String.Empty
		Private _Value As String = String.Empty

		Public Sub New()

		End Sub

		Public Sub New(ByVal xNme As String, ByVal xVal As String)
			Name = xNme
			Value = xVal
		End Sub

		Public Property Name() As String
			Get
				Return _Name
			End Get
			Set(ByVal value As String)
				_Name = (String.Empty + value).Trim
			End Set
		End Property

		Public Property Value() As String
			Get
				Return _Value
			End Get
			Set(ByVal value As String)
				_Value = (String.Empty + value).Trim
			End Set
		End Property

		''' <summary>
		''' Splits on the first '=' and URL-decodes both sides; for example, "a%20b= x+y" gives Name
		''' "a b" and Value "x y". With no '=', IndexOf gives -1, Substring raises and the result is
		''' False.
		''' </summary>
		Public Function FromParamString(ByVal Data As String, ByVal IsBase64 As Boolean) As Boolean
			Try
				FromParamString = True

				If String.IsNullOrEmpty(Data) Then
					Return False
				End If

				If IsBase64 Then
					Data = (New System.Text.UTF8Encoding()).GetString(System.Convert.FromBase64String(Data))
				End If

				Dim Nme As String = String.Empty
				Dim Val As String = String.Empty
				Dim Idx As Integer = Data.IndexOf("=")
				Nme = System.Web.HttpUtility.UrlDecode(Data.Substring(0, Idx).Trim)
				Val = System.Web.HttpUtility.UrlDecode(Data.Substring(Idx + 1).TrimStart)

				Value = Val
				Name = Nme
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Splits on the first ':' so values may contain colons; "Range: a:b" gives Name "Range"
		''' and Value "a:b". Idx &lt; 1 rejects lines with no colon or with an empty name.
		''' </summary>
		Public Function FromHaederString(ByVal Data As String) As Boolean
			Try
				FromHaederString = True

				If String.IsNullOrEmpty(Data) Then
					Return False
				End If

				Dim Nme As String = String.Empty
				Dim Val As String = String.Empty
				Dim Idx As Integer = Data.IndexOf(":")

				If Idx < 1 Then
					Return False
				End If

				Nme = Data.Substring(0, Idx)
				Val = Data.Substring(Idx + 1).TrimStart(" "c)
				Value = Val
				Name = Nme
			Catch ex As Exception
				Return False
			End Try
		End Function

		Public Function ToParamString() As String
			' Passing the literal False ByRef makes VB use a temporary, so the success flag is
			' discarded and an empty string is the only failure signal.
			Return ToParamString(False)
		End Function

		Public Function ToParamString(ByRef IsOk As Boolean) As String
			Try
				ToParamString = String.Empty
				IsOk = True

				' Both parts must be non-empty, so a pair with an empty value cannot be
				' serialized.
				If String.IsNullOrEmpty(Name) Or String.IsNullOrEmpty(Value) Then
					IsOk = False

					Return String.Empty
				End If

				' UrlEncode writes spaces as '+', which the UrlDecode in FromParamString reverses.
				Return System.Web.HttpUtility.UrlEncode(Name) + "=" + System.Web.HttpUtility.UrlEncode(Value)
			Catch ex As Exception
				IsOk = False

				Return String.Empty
			End Try
		End Function

		Public Function ToHeaderString() As String
			Return ToHeaderString(False)
		End Function

		Public Function ToHeaderString(ByRef IsOk As Boolean) As String
			Try
				ToHeaderString = String.Empty
				IsOk = True

				If String.IsNullOrEmpty(Name) Or String.IsNullOrEmpty(Value) Then
					IsOk = False

					Return String.Empty
				End If

				' No space is written after the colon; FromHaederString accepts the value with or
				' without one.
				Return Name + ":" + Value
			Catch ex As Exception
				IsOk = False

				Return String.Empty
			End Try
		End Function
	End Class

	''' <summary>
	''' Keys are upper-cased parameter names, so lookups must use upper case, and names that differ
	''' only in case collide.
	''' </summary>
	Public Class KsHttpParamDict
		Inherits Dictionary(Of String, KsHttpParameter)

		Private _AddToMsgEntity As Boolean = False

		Public Property AddToMsgEntity() As Boolean
			Get
				Return _AddToMsgEntity
			End Get
			Set(ByVal value As Boolean)
				_AddToMsgEntity = value
			End Set
		End Property

		''' <summary>
		''' Clears the dictionary first, so any failure leaves only the pairs parsed before it.
		''' Every '&amp;' segment must parse: an empty segment, as in "a=1&amp;&amp;b=2", or a
		''' repeated name (Add raises) returns False.
		''' </summary>
		Public Function FromParamString(ByVal Data As String, ByVal IsBase64 As Boolean) As Boolean
			Try
				FromParamString = True
				Me.Clear()

				If String.IsNullOrEmpty(Data) Then
					Return False
				End If

				If IsBase64 Then
					Data = (New System.Text.UTF8Encoding()).GetString(System.Convert.FromBase64String(Data))
				End If

				Dim DatArr() As String = Data.Split(New Char() {"&"c})
				Dim Param As KsHttpParameter = Nothing

				For Each St As String In DatArr
					Param = New KsHttpParameter

					If Param.FromParamString(St, False) Then
						Me.Add(Param.Name.ToUpper, Param)
					Else
						Return False
					End If
				Next
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Lines that do not parse are skipped instead of failing the call, but a repeated header
		''' name makes Add raise and returns False. The final Nothing from ReadLine goes to
		''' FromHaederString, which rejects it.
		''' </summary>
		Public Function FromHaederString(ByVal Data As String) As Boolean
			Try
				FromHaederString = True
				Me.Clear()

				If String.IsNullOrEmpty(Data) Then
					Return False
				End If

				Dim StrRdr As New StringReader(Data)
				Dim Line As String = Nothing
				Dim Par As KsHttpParameter = Nothing

				Do
					Line = StrRdr.ReadLine
					Par = New KsHttpParameter

					If Par.FromHaederString(Line) Then
						Me.Add(Par.Name.ToUpper, Par)
					End If
				Loop While Not Line Is Nothing
			Catch ex As Exception
				Return False
			End Try
		End Function

		Public Function ToParamString() As String
			Return ToParamString(False)
		End Function

		''' <summary>
		''' Joins pairs with '&amp;' in dictionary enumeration order. One unserializable pair makes
		''' the whole result empty with IsOk False; an empty dictionary returns an empty string with
		''' IsOk True.
		''' </summary>
		Public Function ToParamString(ByRef IsOk As Boolean) As String
			Try
				ToParamString = String.Empty
				IsOk = True
				Dim Tmp As String = String.Empty
				Dim TmpIsOk As Boolean = False
				Dim Hlp As String = String.Empty

				For Each Val As KsHttpParameter In Values
					Hlp = Val.ToParamString(TmpIsOk)

					If TmpIsOk Then
						Tmp = Tmp + Hlp + "&"
					Else
						IsOk = False

						Return String.Empty
					End If
				Next

				' Removes the separator added after the last pair.
				If Tmp.EndsWith("&") Then
					Return Tmp.Substring(0, Tmp.Length - 1)
				Else
					Return Tmp
				End If
			Catch ex As Exception
				IsOk = False

				Return String.Empty
			End Try
		End Function

		Public Function ToHeaderString() As String
			Return ToHeaderString(False)
		End Function

		''' <summary>
		''' Works like ToParamString but joins "Name:Value" lines with CRLF and trims the final
		''' CRLF.
		''' </summary>
		Public Function ToHeaderString(ByRef IsOk As Boolean) As String
			Try
				ToHeaderString = String.Empty
				IsOk = True

				Dim Tmp As String = String.Empty
				Dim TmpIsOk As Boolean = False
				Dim Hlp As String = String.Empty

				For Each Val As KsHttpParameter In Values
					Hlp = Val.ToHeaderString(TmpIsOk)

					If TmpIsOk Then
						Tmp = Tmp + Hlp + vbCrLf
					Else
						IsOk = False

						Return String.Empty
					End If
				Next

				If Tmp.EndsWith(vbCrLf) Then
					Return Tmp.Substring(0, Tmp.Length - vbCrLf.Length)
				Else
					Return Tmp
				End If
			Catch ex As Exception
				IsOk = False

				Return String.Empty
			End Try
		End Function
	End Class


	''' <summary>
	''' Carries one progress record and an optional slot index, which is -1 when none is given. The
	''' string constructors parse the record with FromData and report the outcome through IsValid.
	''' </summary>
	Public Class KsHttpChnkPrgsEventArgs
		Inherits EventArgs

		Private _Prgr As KsHttpChnkPrgr
		Private _Index As Integer = -1
		Private _Valid As Boolean
		Private _Abort As Boolean = False

		Public Sub New(ByVal xPrgr As KsHttpChnkPrgr)
			_Prgr = xPrgr
			_Valid = True
			_Index = -1
		End Sub

		Public Sub New(ByVal Idx As Integer, ByVal xPrgr As KsHttpChnkPrgr)
			_Prgr = xPrgr
			_Valid = True
			_Index = Idx
		End Sub

		Public Sub New(ByVal Data As String)
			' _Prgr is a default structure here, so FromData fills the field in place, and _Index
			' keeps its initializer value of -1.
			_Valid = _Prgr.FromData(Data)
		End Sub

		Public Sub New(ByVal Idx As Integer, ByVal Data As String)
			_Valid = _Prgr.FromData(Data)
			_Index = Idx
		End Sub

		Public ReadOnly Property IsValid() As Boolean
			Get
				Return _Valid
			End Get
		End Property

		Public ReadOnly Property Progress() As KsHttpChnkPrgr
			Get
				Return _Prgr
			End Get
		End Property

		Public ReadOnly Property Index() As Integer
			Get
				Return _Index
			End Get
		End Property

		Public Property Abort() As Boolean
			Get
				Return _Abort
			End Get
			Set(ByVal Value As Boolean)
				_Abort = Value
			End Set
		End Property
	End Class

	''' <summary>
	''' Each constructor copies the payload into a new MemoryStream and rewinds it to 0, so handlers
	''' read from the start, independent of the caller's buffer.
	''' </summary>
	Public Class KsHttpChnkCrntDataEventArgs
		Inherits System.EventArgs

		Private _Abort As Boolean
		Private _DataType As String = String.Empty
		Private _Strm As MemoryStream = Nothing

		Public Sub New(ByVal Data As Byte())
			_Strm = New MemoryStream
			_Strm.Write(Data, 0, Data.Length)
			_Strm.Position = 0

		End Sub

		Public Sub New(ByVal Data As Byte(), ByVal Offset As Integer, ByVal Count As Integer)
			_Strm = New MemoryStream
			_Strm.Write(Data, Offset, Count)
			_Strm.Position = 0

		End Sub

		''' <summary>
		''' Rewinds the source and copies it in 128 KiB blocks, stopping at the first read shorter
		''' than the buffer. An error, such as a source that cannot seek, is swallowed and leaves
		''' whatever was already copied.
		''' </summary>
		Public Sub New(ByVal Data As Stream)
			_Strm = New MemoryStream

			Try
				Dim Buff(131072 - 1) As Byte
				Dim ReadCount As Integer = 0

				Data.Position = 0

				Do
					ReadCount = Data.Read(Buff, 0, Buff.Length)
					_Strm.Write(Buff, 0, ReadCount)
				Loop While Not ReadCount < Buff.Length
			Catch ex As Exception

			End Try

			_Strm.Position = 0
		End Sub

		Public Sub New(ByVal Data As String)
			Dim Buff As Byte() = (New System.Text.UTF8Encoding()).GetBytes(Data)
			_Strm = New MemoryStream
			_Strm.Write(Buff, 0, Buff.Length)
			_Strm.Position = 0

		End Sub

		''' <summary>
		''' A Nothing encoding falls back to UTF-8.
		''' </summary>
		Public Sub New(ByVal Data As String, ByVal Enc As Encoding)
			If Enc Is Nothing Then
				Enc = New System.Text.UTF8Encoding()
			End If

			Dim Buff As Byte() = Enc.GetBytes(Data)
			_Strm = New MemoryStream
			_Strm.Write(Buff, 0, Buff.Length)
			_Strm.Position = 0
		End Sub

		Public Sub New(ByVal Data As Byte(), ByVal xDataType As String)
			_Strm = New MemoryStream
			_Strm.Write(Data, 0, Data.Length)
			_Strm.Position = 0
			' DataType is trimmed, and Nothing becomes an empty string.
			_DataType = (String.Empty + xDataType).Trim
		End Sub

		Public Sub New(ByVal Data As Byte(), ByVal Offset As Integer, ByVal Count As Integer, ByVal xDataType As String)
			_Strm = New MemoryStream
			_Strm.Write(Data, Offset, Count)
			_Strm.Position = 0
			_DataType = (String.Empty + xDataType).Trim
		End Sub

		Public Sub New(ByVal Data As Stream, ByVal xDataType As String)
			_Strm = New MemoryStream

			Try
				Dim Buff(131072 - 1) As Byte
				Dim ReadCount As Integer = 0

				Data.Position = 0

				Do
					ReadCount = Data.Read(Buff, 0, Buff.Length)
					_Strm.Write(Buff, 0, ReadCount)
				Loop While Not ReadCount < Buff.Length
			Catch ex As Exception

			End Try

			_Strm.Position = 0
			_DataType = (String.Empty + xDataType).Trim
		End Sub

		Public Sub New(ByVal Data As String, ByVal xDataType As String)
			Dim Buff As Byte() = (New System.Text.UTF8Encoding()).GetBytes(Data)
			_Strm = New MemoryStream
			_Strm.Write(Buff, 0, Buff.Length)
			_Strm.Position = 0
			_DataType = (String.Empty + xDataType).Trim
		End Sub

		Public Sub New(ByVal Data As String, ByVal Enc As Encoding, ByVal xDataType As String)
			If Enc Is Nothing Then
				Enc = New System.Text.UTF8Encoding()
			End If

			Dim Buff As Byte() = Enc.GetBytes(Data)
			_Strm = New MemoryStream
			_Strm.Write(Buff, 0, Buff.Length)
			_Strm.Position = 0
			_DataType = (String.Empty + xDataType).Trim
		End Sub

		Public ReadOnly Property DataStream() As MemoryStream
			Get
				Return _Strm
			End Get
		End Property

		Public ReadOnly Property DataType() As String
			Get
				Return _DataType
			End Get
		End Property

		''' <summary>
		''' Handlers can set this flag; the class itself only stores it.
		''' </summary>
		Public Property Abort() As Boolean
			Get
				Return _Abort
			End Get
			Set(ByVal value As Boolean)
				_Abort = value
			End Set
		End Property
	End Class
End Namespace
