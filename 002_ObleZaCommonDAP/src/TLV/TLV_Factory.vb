' Turns TLV text into element objects, and every path first reads the 18-character header through
' DAPTlvInfo. GetTLV picks a concrete class from the header's type and lets it parse the whole
' element; the generic GetTLV fills a type the caller chooses instead. The stream functions cut
' one element out of a longer string at a start offset and report where the next one begins.
' GetTLVofStream passes its slice to GetTLV, while GetDATAofStream returns the raw slice for the
' caller's own FromTLV. Failures at each stage are rethrown as DAPTLVDecodeException with the
' original as inner exception.
Imports ObleZa.Common.DAP.Interfaces


Namespace TLV
	Public Class TLV_Factory

#Region "---[Public Functions]------------------------------"

		''' <summary>
		''' Expects Data to be exactly one element, header first. The type field decides the class;
		''' types without a matching case are still decoded, as DAPTLVUniversal.
		''' </summary>
		Public Shared Function GetTLV(ByVal Data As String) As DAP_BASE_TVL
			Dim OutVal As DAP_BASE_TVL = Nothing
			Dim InfData As ObleZa.Common.DAP.TLV.DapTlvDataTypes
			Dim TlvInf As ObleZa.Common.DAP.TLV.DAPTlvInfo = New ObleZa.Common.DAP.TLV.DAPTlvInfo()

			Try

				TlvInf.GetInfos(Data)

			Catch ex As Exception
				Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Can't generate TlvInf-structure", "TLV_Factory.GetTLV", ex)

			End Try

			Try
				' Converts the raw type value to the enumeration so the Select below can compare
				' it with named types.
				InfData = CType(TlvInf.BtType, ObleZa.Common.DAP.TLV.DapTlvDataTypes)

			Catch ex As Exception
				Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Can't convert TlvInf.BtType into DAPTLVDataTypes", "TLV_Factory.GetTLV", ex)

			End Try

			Try

				Select Case InfData

					Case DapTlvDataTypes.AsciiBinary
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiBinary = New ObleZa.Common.DAP.TLV.DAPTLVAsciiBinary
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiDate
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiDate = New ObleZa.Common.DAP.TLV.DAPTLVAsciiDate
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiFloat
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiFloat = New ObleZa.Common.DAP.TLV.DAPTLVAsciiFloat
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiInteger
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiInteger = New ObleZa.Common.DAP.TLV.DAPTLVAsciiInteger
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiIPbyte
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiIPuc = New ObleZa.Common.DAP.TLV.DAPTLVAsciiIPuc
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiIP
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiIP = New ObleZa.Common.DAP.TLV.DAPTLVAsciiIP
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiMD5
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiMD5Hash = New ObleZa.Common.DAP.TLV.DAPTLVAsciiMD5Hash
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiString
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiText = New ObleZa.Common.DAP.TLV.DAPTLVAsciiText
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiUnicode
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiUnicode = New ObleZa.Common.DAP.TLV.DAPTLVAsciiUnicode
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiVersion
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiVersion = New ObleZa.Common.DAP.TLV.DAPTLVAsciiVersion
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiVersionLong
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiVersionLong = New ObleZa.Common.DAP.TLV.DAPTLVAsciiVersionLong
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AsciiVersionShort
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVAsciiVersionShort = New ObleZa.Common.DAP.TLV.DAPTLVAsciiVersionShort
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AscBase64Binary
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVBase64Binary = New ObleZa.Common.DAP.TLV.DAPTLVBase64Binary
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AscBase64IPbyte
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVBase64IPuc = New ObleZa.Common.DAP.TLV.DAPTLVBase64IPuc
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AscBase64IP
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVBase64IP = New ObleZa.Common.DAP.TLV.DAPTLVBase64IP
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AscBase64String
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVBase64String = New ObleZa.Common.DAP.TLV.DAPTLVBase64String
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AscBase64MD5
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVBase64Hash = New ObleZa.Common.DAP.TLV.DAPTLVBase64Hash
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case DapTlvDataTypes.AscBase64Unicode
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode = New ObleZa.Common.DAP.TLV.DAPTLVBase64Unicode
						OutClass.FromTLV(Data)
						OutVal = OutClass

					Case Else
						Dim OutClass As ObleZa.Common.DAP.TLV.DAPTLVUniversal = New ObleZa.Common.DAP.TLV.DAPTLVUniversal
						OutClass.FromTLV(Data)
						OutVal = OutClass

				End Select

			Catch ex As Exception
				' A failure inside the chosen class's FromTLV is reported together with the type
				' name that selected it.
				Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Can't decode values from data-string. Datatype: """ & InfData.ToString() & """", "TLV_Factory.GetTLV", ex)

			End Try

			Return OutVal
		End Function

		''' <summary>
		''' Builds a T no matter which type the header declares, so the caller must know the
		''' element's kind in advance.
		''' </summary>
		Public Shared Function GetTLV(Of T As {IDapTlvBase, New})(ByVal Data As String) As T
			Dim OutVal As T = Nothing
			Dim InfData As ObleZa.Common.DAP.TLV.DapTlvDataTypes
			Dim TlvInf As ObleZa.Common.DAP.TLV.DAPTlvInfo = New ObleZa.Common.DAP.TLV.DAPTlvInfo()

			Try

				TlvInf.GetInfos(Data)

			Catch ex As Exception
                Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Can't generate TlvInf-structure", "TLV_Factory.GetTLV (OF T)", ex)

			End Try

			Try
				InfData = CType(TlvInf.BtType, ObleZa.Common.DAP.TLV.DapTlvDataTypes)

			Catch ex As Exception
                Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Can't convert TlvInf.BtType into DAPTLVDataTypes", "TLV_Factory.GetTLV (OF T)", ex)

			End Try

			Try

				Dim Temp As T = Activator.CreateInstance(Of T)()

				' An exception from FromTLV is wrapped here and then caught again by the outer
				' handler. Callers therefore see the new-instance message, with the extraction
				' error one level deeper in InnerException.
				Try
					Temp.FromTLV(Data)
					OutVal = Temp

				Catch ex As Exception
                    Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Exception while extracting TLV-Data (T is type of: """ & GetType(T).Name & """)", "TLV_Factory.GetTLV (OF T)", ex)

				End Try

			Catch ex As Exception
                Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Can't generate a new instance of ""T"" (T is type of: """ & GetType(T).Name & """)", "TLV_Factory.GetTLV (OF T)", ex)

			End Try

			Return OutVal
		End Function

		''' <summary>
		''' Passes a literal for IsOk, so the flag is lost; a rejected header shows only as a
		''' Nothing result.
		''' </summary>
		Overloads Public Shared Function GetTLVofStream(ByRef Data As String, ByVal Start As Integer, ByRef [Next] As Integer) As DAP_BASE_TVL
			Return GetTLVofStream(Data, Start, [Next], False)
		End Function

		''' <summary>
		''' Reads the header at Start and takes the 18-character header plus LENdec characters of
		''' data as the element. It sets Next to where the following element would begin, or to -1
		''' when no full header fits after it. When GetInfos rejects the header, IsOk becomes False,
		''' Nothing is returned and Next is left as it was.
		''' </summary>
		Overloads Public Shared Function GetTLVofStream(ByRef Data As String, ByVal Start As Integer, ByRef [Next] As Integer, ByRef IsOk As Boolean) As DAP_BASE_TVL
			Dim TlvInf As DAPTlvInfo = New DAPTlvInfo()

			Try

				' Only the 18 header characters decide acceptance here; the data part is checked
				' later by the chosen class.
				If TlvInf.GetInfos(Data.Substring(Start, 18)) Then
					Dim Len As Integer = TlvInf.LENdec + 18

					' Example: Start = 0 and LENdec = 10 give Len = 28 and Next = 28. With 46
					' characters of data, 28 is not above 28, so Next stays 28; with 45 characters
					' it becomes -1.
					[Next] = Start + Len
					' Subtracting 18 means at least 18 characters must follow for another element
					' to be read. A shorter tail is ignored.
					If [Next] > Data.Length - 18 Then
						[Next] = -1
					End If

					IsOk = True
					Return GetTLV(Data.Substring(Start, Len))
				Else
					IsOk = False
					Return Nothing
				End If

			Catch ex As Exception
                ' A header or declared length that runs past the end of Data makes Substring
                ' throw; the exception arrives here and is rethrown with the offset and total
                ' length.
                Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Exception while decoding TLV-data of a data-string " + "(Start = " & Start.ToString() & ", Data-length= " & Data.Length.ToString() & ")", "TLV-Factory.GetTLVofStream", ex)

			End Try

		End Function

		''' <summary>
		''' Same as the untyped overload, discarding IsOK.
		''' </summary>
		Overloads Public Shared Function GetTLVofStream(Of T As {IDapTlvBase, New})(ByRef Data As String, ByVal Start As Integer, ByRef [Next] As Integer) As T
            Return GetTLVofStream(Of T)(Data, Start, [Next], False)
		End Function

        ''' <summary>
        ''' Same slicing and Next rules as the untyped overload, but the slice is parsed into a T
        ''' through the generic GetTLV.
        ''' </summary>
        Overloads Public Shared Function GetTLVofStream(Of T As {IDapTlvBase, New})(ByRef Data As String, ByVal Start As Integer, ByRef [Next] As Integer, ByRef IsOK As Boolean) As T
            Dim TlvInf As DAPTlvInfo = New DAPTlvInfo()

			Try

				If TlvInf.GetInfos(Data.Substring(Start, 18)) Then
					Dim Len As Integer = TlvInf.LENdec + 18

					[Next] = Start + Len
					If [Next] > Data.Length - 18 Then
						[Next] = -1
					End If

					IsOK = True
                    Return GetTLV(Of T)(Data.Substring(Start, Len))
				Else
					IsOK = False
                    Return Nothing
				End If

			Catch ex As Exception
                Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Exception while decoding TLV-data of a data-string " + "(Start = " & Start.ToString() & ", Data-length= " & Data.Length.ToString() & ", ""T"" is type of: """ & GetType(T).Name & """)", "TLV-Factory.GetTLVofStream (OF T)", ex)

			End Try

		End Function

		''' <summary>
		''' Discards IsOK; a rejected header shows only as an empty result.
		''' </summary>
		Overloads Public Shared Function GetDATAofStream(ByRef Data As String, ByVal Start As Integer, ByRef [Next] As Integer) As String
			Return GetDATAofStream(Data, Start, [Next], False)
		End Function


		''' <summary>
		''' Returns the element's raw text, header included, without parsing it, so the caller can
		''' feed it to an existing object's FromTLV. Next and IsOK follow the same rules as
		''' GetTLVofStream, and a rejected header yields an empty string.
		''' </summary>
		Overloads Public Shared Function GetDATAofStream(ByRef Data As String, ByVal Start As Integer, ByRef [Next] As Integer, ByRef IsOK As Boolean) As String
			Dim TlvInf As DAPTlvInfo = New DAPTlvInfo

			Try

				If TlvInf.GetInfos(Data.Substring(Start, 18)) Then
					Dim Len As Integer = TlvInf.LENdec + 18

					[Next] = Start + Len
					If [Next] > Data.Length - 18 Then
						[Next] = -1
					End If

					IsOK = True
					Return Data.Substring(Start, Len)
				Else
					IsOK = False
					Return ""
				End If

			Catch ex As Exception
                Throw New ObleZa.Common.DAP.TLV.DAPTLVDecodeException("Exception while extracting TLV-data of a data-string " + "(Start = " & Start.ToString() & ", Data-length= " & Data.Length.ToString() & ")", "TLV-Factory.GetDATAofStream", ex)

			End Try

		End Function
#End Region

	End Class
End Namespace
