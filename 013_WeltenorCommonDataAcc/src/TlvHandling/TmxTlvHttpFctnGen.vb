' Converts DAP client function calls to and from a text form carried in an HTTP request: the URL
' holds the function name and the body holds parameter lines, then base64 function data.
' GetcFunction reads a request: it splits the body, passes the parameter block to GetParamList,
' which calls ParseParameter per line, and passes the data block to GetfData. MakeCFunctionStr
' writes the same layout through MakeParamsStr, MakeParamLine and MakeFDataStr. Each parameter
' line is name|two hex digits of type code|value. Every method catches all exceptions and returns
' Nothing or an empty string instead of throwing.
Imports ObleZa
Imports ObleZa.Common.DAP

Imports Weltenor.Common.DataAccLib

Namespace TlvHandling

	''' <summary>
	''' Holds no state; every member is Shared, so the methods can be called in any order.
	''' </summary>
	Public Class TmxTlvHttpFctnGen


	#Region "External Processing of cFunction from HTTP Reception"

		''' <summary>
		''' Parses one "name|hex type|value" line into a parameter. A missing part, a bad hex code
		''' or a value that does not parse for its type returns Nothing. A type code with no
		''' matching case returns the parameter with no value set.
		''' </summary>
		Public Shared Function ParseParameter(ByVal DataLine As String) As DapBinary.Client.fParameter

			Try

				' Only Parts(2) is read as the value. The split stops at three parts, so a "|" inside the value is kept.
				Dim Parts() As String = DataLine.Split("|".ToCharArray, 3)

				' AllowHexSpecifier reads bare hex digits without a "0x" prefix. More than two
				' significant digits overflow Byte and end in Nothing.
				Dim DataTypeByte As TlvBinary.KsTlvBinDataTypes = CType(Byte.Parse(Parts(1), Globalization.NumberStyles.AllowHexSpecifier), TlvBinary.KsTlvBinDataTypes)

				' The target type is stored with a "0x" prefix, which MakeParamLine requires when
				' it writes the parameter back.
				Dim rVal As New DapBinary.Client.fParameter(Parts(0), "0x" & Parts(1))

				Select Case DataTypeByte
					Case TlvBinary.KsTlvBinDataTypes.Bool : rVal.SetTypeSaveValue(Of Boolean)(Parts(2).Equals("1"))
					Case TlvBinary.KsTlvBinDataTypes.Byte : rVal.SetTypeSaveValue(Of Byte)(Byte.Parse(Parts(2)))
					Case TlvBinary.KsTlvBinDataTypes.Bin : rVal.SetValueAsBinary(Convert.FromBase64String(Parts(2)))
					' The Char code carries a signed byte, so only -128 to 127 parse.
					Case TlvBinary.KsTlvBinDataTypes.Char : rVal.SetTypeSaveValue(Of SByte)(SByte.Parse(Parts(2)))
					' Both date codes are parsed with de-DE, matching the dd.MM.yyyy patterns
					' MakeParamLine writes.
					Case TlvBinary.KsTlvBinDataTypes.DateTime : rVal.SetTypeSaveValue(Of Date)(DateTime.Parse(Parts(2), Globalization.CultureInfo.CreateSpecificCulture("de-DE")))
					Case TlvBinary.KsTlvBinDataTypes.TimeStampLong : rVal.SetTypeSaveValue(Of Date)(DateTime.Parse(Parts(2), Globalization.CultureInfo.CreateSpecificCulture("de-DE")))
					' Decimal, Double and TimeStampEra use the invariant culture, so "." is the
					' decimal separator, as on the writing side.
					Case TlvBinary.KsTlvBinDataTypes.Decimal : rVal.SetTypeSaveValue(Of Decimal)(Decimal.Parse(Parts(2), Globalization.CultureInfo.InvariantCulture))
					Case TlvBinary.KsTlvBinDataTypes.Double : rVal.SetTypeSaveValue(Of Double)(Double.Parse(Parts(2), Globalization.CultureInfo.InvariantCulture))
					Case TlvBinary.KsTlvBinDataTypes.DWord : rVal.SetTypeSaveValue(Of UInteger)(UInteger.Parse(Parts(2)))
					Case TlvBinary.KsTlvBinDataTypes.Int : rVal.SetTypeSaveValue(Of Integer)(Integer.Parse(Parts(2)))
					Case TlvBinary.KsTlvBinDataTypes.GenericString : rVal.SetTypeSaveValue(Of String)(Parts(2))
					Case TlvBinary.KsTlvBinDataTypes.Long : rVal.SetTypeSaveValue(Of ULong)(ULong.Parse(Parts(2)))
					Case TlvBinary.KsTlvBinDataTypes.LongInt : rVal.SetTypeSaveValue(Of Long)(Long.Parse(Parts(2)))
					Case TlvBinary.KsTlvBinDataTypes.Word : rVal.SetTypeSaveValue(Of UShort)(UShort.Parse(Parts(2)))
					Case TlvBinary.KsTlvBinDataTypes.Short : rVal.SetTypeSaveValue(Of Short)(Short.Parse(Parts(2)))
					Case TlvBinary.KsTlvBinDataTypes.TimeStampEra : rVal.SetTypeSaveValue(Of Single)(Single.Parse(Parts(2), Globalization.CultureInfo.InvariantCulture))
					Case TlvBinary.KsTlvBinDataTypes.BinString : rVal.SetTypeSaveValue(Of String)(Parts(2))
					Case TlvBinary.KsTlvBinDataTypes.String : rVal.SetTypeSaveValue(Of String)(Parts(2))
					' UniString, UTF7 and UTF8 values arrive as base64 of the encoded bytes, so
					' their text may hold "|" or line breaks. The plain string codes are taken
					' raw.
					Case TlvBinary.KsTlvBinDataTypes.UniString : rVal.SetTypeSaveValue(Of String)(Text.UnicodeEncoding.Unicode.GetString(Convert.FromBase64String(Parts(2))))
					Case TlvBinary.KsTlvBinDataTypes.UTF7 : rVal.SetTypeSaveValue(Of String)(Text.UTF7Encoding.UTF7.GetString(Convert.FromBase64String(Parts(2))))
					Case TlvBinary.KsTlvBinDataTypes.UTF8 : rVal.SetTypeSaveValue(Of String)(Text.UTF8Encoding.UTF8.GetString(Convert.FromBase64String(Parts(2))))
					Case TlvBinary.KsTlvBinDataTypes.DBDecimal : rVal.SetValueAsBinary(Convert.FromBase64String(Parts(2)))
				End Select

				Return rVal

			Catch ex As Exception
				Return Nothing
			End Try

		End Function


		Public Shared Function GetParamList(ByVal Data As String) As TlvBinary.KsGenericCollection(Of DapBinary.Client.fParameter)

			Try

				Dim Params As New TlvBinary.KsGenericCollection(Of DapBinary.Client.fParameter)

				' CRLF is collapsed to CR so that both CRLF and a lone CR end a line. A lone LF
				' stays inside the line.
				Dim FixedData As String = Data.Replace(Chr(13) & Chr(10), Chr(13))
				Dim Lines() As String = FixedData.Split(vbCr.ToCharArray)

				Dim ParamToAdd As DapBinary.Client.fParameter = Nothing

				For Index As Integer = Lines.GetLowerBound(0) To Lines.GetUpperBound(0)

					ParamToAdd = ParseParameter(Lines(Index))

					' One unparsable line discards the whole list. An empty line counts as
					' unparsable, because ParseParameter finds no type part.
					If Not ParamToAdd Is Nothing Then
						Params.Add(ParamToAdd)
					Else
						Params = Nothing
						Exit For
					End If

				Next

				Return Params

			Catch ex As Exception
				Return Nothing
			End Try

		End Function


		Public Shared Function GetfData(ByVal Data As String) As DapBinary.Client.fData

			Try

				' Line feeds are removed so that base64 wrapped over several lines decodes.
				' Invalid base64 yields Nothing.
				Dim FixedData As String = Data.Replace(Chr(10), "")
				Dim Bytes() As Byte = Convert.FromBase64String(FixedData)

				Return New DapBinary.Client.fData(Bytes)

			Catch ex As Exception
				Return Nothing
			End Try

		End Function


		Public Shared Function GetcFunction(ByVal URL As String, ByVal BodyData As String) As DapBinary.Client.cFunction

			Try

				' Reverses the mapping in MakeCFunctionStr: "/Svc/Get_Item" becomes
				' "\Svc\Get?Item". Any underscore in the URL becomes "?".
				Dim FctnName As String = URL.Replace("/", "\")
				FctnName = FctnName.Replace("_", "?")

				' First we search the separator between parameters and fData
				Dim PosSeparator As Integer = BodyData.IndexOf(Chr(13) & Chr(10) & Chr(13) & Chr(10))

				Dim SParamData As String = String.Empty
				Dim SfData As String = String.Empty

				' If we have found the separator then there is also an fData attachment
				If PosSeparator > -1 Then

					' For the body "a|xx|5" CRLF CRLF "QUJD", PosSeparator is 6, so the parameters
					' are "a|xx|5" and the data starts at index 10. The +4 skips the four
					' separator characters.
					SParamData = BodyData.Substring(0, PosSeparator)
					SfData = BodyData.Substring(PosSeparator + 4, BodyData.Length - (PosSeparator + 4))

				Else

					' There is only plain paramData without fData
					SParamData = BodyData
					' Without parameters MakeCFunctionStr writes only the CRLF before the fData.
					If SParamData.StartsWith(Chr(13) & Chr(10)) Then
						SfData = SParamData.Substring(2)
						SParamData = String.Empty
					End If

				End If


				' The body is having the Params... we handle it first
				Dim Params As TlvBinary.KsGenericCollection(Of DapBinary.Client.fParameter) = Nothing
				' An empty parameter block leaves Params as Nothing, and the function is returned
				' without a parameter list.
				If SParamData.Length > 0 Then

					' If the parameters fail to parse, Params is Nothing and no function is
					' returned.
					Params = GetParamList(SParamData)
					If Params Is Nothing Then Return Nothing

				End If

				' - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - - -

				' Now we handle the fData
				Dim FctnData As DapBinary.Client.fData = Nothing
				' Unlike a parameter failure, data that fails to decode does not stop the call:
				' the function is still returned, only without fctData.
				If SfData.Length > 0 Then

					FctnData = GetfData(SfData)

				End If

				Dim cFctn As New DapBinary.Client.cFunction
				With cFctn
					.CryptType = 0
					.FctName = FctnName

					If Not Params Is Nothing Then .SetParamList(Params)
					If Not FctnData Is Nothing Then .fctData = FctnData

				End With

				Return cFctn

			Catch ex As Exception
				Return Nothing
			End Try

		End Function

	#End Region

	#Region "Writish Procs for generated Error Reports"

		''' <summary>
		''' Builds the "name|hex|value" line that ParseParameter reads back, encoding each type the
		''' way the parser expects.
		''' </summary>
		Public Shared Function MakeParamLine(ByVal Param As DapBinary.Client.fParameter) As String

			Try

				Dim rVal As String = String.Empty
				With Param

					rVal = .pName & "|"

					Dim rDt As TlvBinary.KsTlvBinDataTypes = TlvBinary.KsTlvBinDataTypes.Unknown

					' A TargetType without the "0x" prefix yields an empty line. MakeParamsStr
					' still ends it with CRLF, and that empty line later makes GetParamList return
					' Nothing.
					If .TargetType.StartsWith("0x") Then

						' Only the two hex digits after "0x" are used. The Unknown default is always
						' replaced before the Select.
						rDt = CType(&H0 + Byte.Parse(.TargetType.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier), TlvBinary.KsTlvBinDataTypes)
						rVal &= .TargetType.Substring(2, 2) & "|"

						Select Case rDt

							Case TlvBinary.KsTlvBinDataTypes.Bool
								If Param.GetTypeSaveValue(Of Boolean)() = True Then
									rVal &= "1"
								Else
									rVal &= "0"
								End If

							Case TlvBinary.KsTlvBinDataTypes.Byte : rVal &= Param.GetTypeSaveValue(Of Byte).ToString
							Case TlvBinary.KsTlvBinDataTypes.Bin : rVal &= Convert.ToBase64String(Param.GetValueAsBinary)
							Case TlvBinary.KsTlvBinDataTypes.Char : rVal &= Param.GetTypeSaveValue(Of SByte).ToString
							' DateTime keeps six fraction digits and TimeStampLong keeps three.
							' ParseParameter's de-DE parse reads both.
							Case TlvBinary.KsTlvBinDataTypes.DateTime : rVal &= Param.GetTypeSaveValue(Of Date).ToString("dd.MM.yyyy HH:mm:ss.ffffff", Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
							Case TlvBinary.KsTlvBinDataTypes.TimeStampLong : rVal &= Param.GetTypeSaveValue(Of Date).ToString("dd.MM.yyyy HH:mm:ss.fff", Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
							Case TlvBinary.KsTlvBinDataTypes.Decimal : rVal &= Param.GetTypeSaveValue(Of Decimal).ToString(System.Globalization.CultureInfo.InvariantCulture)
							Case TlvBinary.KsTlvBinDataTypes.Double : rVal &= Param.GetTypeSaveValue(Of Double).ToString(System.Globalization.CultureInfo.InvariantCulture)
							Case TlvBinary.KsTlvBinDataTypes.DWord : rVal &= Param.GetTypeSaveValue(Of UInteger).ToString(System.Globalization.CultureInfo.InvariantCulture)
							Case TlvBinary.KsTlvBinDataTypes.Int : rVal &= Param.GetTypeSaveValue(Of Integer).ToString(System.Globalization.CultureInfo.InvariantCulture)
							Case TlvBinary.KsTlvBinDataTypes.GenericString : rVal &= Param.GetTypeSaveValue(Of String)()
							Case TlvBinary.KsTlvBinDataTypes.Long : rVal &= Param.GetTypeSaveValue(Of ULong).ToString(System.Globalization.CultureInfo.InvariantCulture)
							Case TlvBinary.KsTlvBinDataTypes.LongInt : rVal &= Param.GetTypeSaveValue(Of Long).ToString(System.Globalization.CultureInfo.InvariantCulture)
							Case TlvBinary.KsTlvBinDataTypes.Word : rVal &= Param.GetTypeSaveValue(Of UShort).ToString(System.Globalization.CultureInfo.InvariantCulture)
							Case TlvBinary.KsTlvBinDataTypes.Short : rVal &= Param.GetTypeSaveValue(Of Short).ToString(System.Globalization.CultureInfo.InvariantCulture)
							Case TlvBinary.KsTlvBinDataTypes.TimeStampEra : rVal &= Param.GetTypeSaveValue(Of Single).ToString(System.Globalization.CultureInfo.InvariantCulture)
							' Raw string types are written as they are. A CR in such a value would
							' split the line when GetParamList reads it back.
							Case TlvBinary.KsTlvBinDataTypes.BinString : rVal &= Param.GetTypeSaveValue(Of String)()
							Case TlvBinary.KsTlvBinDataTypes.String : rVal &= Param.GetTypeSaveValue(Of String)()
							' Encoded string types are written as base64 of their bytes, which
							' keeps separators and line breaks out of the line.
							Case TlvBinary.KsTlvBinDataTypes.UniString : rVal &= Convert.ToBase64String(Text.UnicodeEncoding.Unicode.GetBytes(Param.GetTypeSaveValue(Of String)()))
							Case TlvBinary.KsTlvBinDataTypes.UTF7 : rVal &= Convert.ToBase64String(Text.UTF7Encoding.UTF7.GetBytes(Param.GetTypeSaveValue(Of String)()))
							Case TlvBinary.KsTlvBinDataTypes.UTF8 : rVal &= Convert.ToBase64String(Text.UTF8Encoding.UTF8.GetBytes(Param.GetTypeSaveValue(Of String)()))
							Case TlvBinary.KsTlvBinDataTypes.DBDecimal : rVal &= Convert.ToBase64String(Param.GetValueAsBinary)

						End Select

						Return rVal

					Else
						Return String.Empty
					End If

				End With


			Catch ex As Exception
				Return String.Empty
			End Try

		End Function


		''' <summary>
		''' Two parameters give "line1" CRLF "line2" CRLF. A Nothing collection throws in For Each
		''' and returns an empty string.
		''' </summary>
		Public Shared Function MakeParamsStr(ByVal Params As TlvBinary.KsGenericCollection(Of DapBinary.Client.fParameter)) As String

			Try

				Dim rVal As String = String.Empty

				For Each Param As DapBinary.Client.fParameter In Params
					' Every line gets CRLF, the last one too. MakeCFunctionStr relies on this to
					' form the blank-line separator.
					rVal &= MakeParamLine(Param) & Chr(13) & Chr(10)
				Next

				Return rVal

			Catch ex As Exception
				Return String.Empty
			End Try

		End Function


		''' <summary>
		''' A Nothing fData throws in GetTlvBytes and yields an empty string, so the body ends right
		''' after the separator.
		''' </summary>
		Public Shared Function MakeFDataStr(ByVal fData As DapBinary.Client.fData) As String

			Try

				Return Convert.ToBase64String(fData.GetTlvBytes)

			Catch ex As Exception
				Return String.Empty
			End Try

		End Function


		''' <summary>
		''' Returns the body and passes the function name, in URL form, back through the ByRef
		''' FctnURI. If an exception is caught, FctnURI may already hold the URI while the body is
		''' empty.
		''' </summary>
		Public Shared Function MakeCFunctionStr(ByVal cFunction As DapBinary.Client.cFunction, ByRef FctnURI As String) As String

			Try

				With cFunction

					' Inverse of the mapping in GetcFunction: backslashes become "/" and "?"
					' becomes "_".
					FctnURI = .FctName.Replace("\", "/")
					FctnURI = FctnURI.Replace("?", "_")

					Dim Params As String = MakeParamsStr(.GetParamList)
					Dim FDataStr As String = MakeFDataStr(.fctData)

					' The last parameter's CRLF plus this CRLF make the CRLF CRLF separator that
					' GetcFunction searches for. With no parameters, the body starts with a single
					' CRLF, which GetcFunction handles separately.
					Return Params & Chr(13) & Chr(10) & FDataStr

				End With

			Catch ex As Exception
				Return String.Empty
			End Try

		End Function

	#End Region


	End Class

End Namespace
