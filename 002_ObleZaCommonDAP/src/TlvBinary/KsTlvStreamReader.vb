Option Explicit On
Option Infer Off

Imports System.IO
Imports ObleZa.Common.DAP.TlvBinary

Namespace TlvBinary
	''' <summary>
	''' streamreader für TLV-Objekte
	''' </summary>
	<Serializable()> Public Class KsTlvStreamReader

		''' <summary>
		''' Close closes this stream even when it was supplied by the caller.
		''' </summary>
		Private MyStream As Stream
		Private InfoCol As KsGenericCollection(Of KsTlvBinInfoEx)

		''' <summary>
		''' Starts empty; AnalyseStream finds no records in it.
		''' </summary>
		Public Sub New()
			Me.MyStream = New MemoryStream
		End Sub
		Public Sub New(ByVal TlvStream As Stream)
			Me.MyStream = TlvStream
		End Sub
		''' <summary>
		''' Unlike the writer, this constructor never creates a file. A missing file throws
		''' FileNotFoundException.
		''' </summary>
		Public Sub New(ByVal FileName As String)
			Dim fi As New FileInfo(FileName)
			Dim tmpFs As FileStream
			If fi.Exists Then
				tmpFs = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
			Else
				Throw New FileNotFoundException("Fehler beim Erstellen ein TlvStreamReader", FileName)
			End If
			Me.MyStream = tmpFs
		End Sub

		Public Sub Close()
			Me.MyStream.Close()
		End Sub

		Public ReadOnly Property Position As Long
			Get
				Return Me.MyStream.Position
			End Get
		End Property
		Public ReadOnly Property TlvInfosOfStream As KsGenericCollection(Of KsTlvBinInfoEx)
			Get
				' Nothing until AnalyseStream has run; after a failed run it holds the records
				' found so far.
				Return InfoCol
			End Get
		End Property

		''' <summary>
		''' Analyse des Streams
		''' </summary>
		Public Function AnalyseStream() As Boolean
			Dim tmpPos As Long
			Try
				Dim tmpData As Byte()
				Dim tmpTlvInfo As KsTlvBinInfoEx
				' Sets the return value, so leaving the loop normally returns True.
				AnalyseStream = True

				' The caller's position is saved and restored in Finally, so analysing does not
				' move the read position.
				tmpPos = Me.MyStream.Position
				Me.MyStream.Position = 0

				Me.InfoCol = New KsGenericCollection(Of KsTlvBinInfoEx)

				Dim num As Integer = 0
				' A stream of 0 or 1 bytes yields no records (e.g. Length 1: 0 < 0 is False).
				While (num < (Me.MyStream.Length - 1))
					' A fresh 9-byte buffer is used per header.
					tmpData = New Byte(8) {}
					Me.MyStream.Position = num
					If Me.MyStream.Read(tmpData, 0, 9) < 9 Then Throw New EndOfStreamException()
					tmpTlvInfo = New KsTlvBinInfoEx(num, tmpData)
					' Add returning False stops the analysis with False; InfoCol keeps the earlier
					' records.
					If Me.InfoCol.Add(tmpTlvInfo) Then
						' The next header starts at Start + TotLength; e.g. records of 20 and 15
						' bytes start at 0, 20 and 35.
						num += tmpTlvInfo.TotLength
					Else
						Return False
					End If
				End While
			Catch ex As Exception
				Return False
			Finally
				' Runs even after Return False or an exception.
				Me.MyStream.Position = tmpPos
			End Try
		End Function

		''' <summary>
		''' Zusammenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>TlvNew(of TlvType)</returns>
		Public Function ReadTLV(Of TlvType As New)(ByVal Info As KsTlvBinInfoEx) As TlvType
			Try
				' Builds a TlvType and fills it as a KsTlvBinBase. A TlvType that is not a
				' KsTlvBinBase fails inside the Try, and the default of TlvType (Nothing) is returned.
				Dim tmpResult As New TlvType
				Dim tmpTlv As KsTlvBinBase = CType(CObj(tmpResult), KsTlvBinBase)
				Dim tmpData(Info.TotLength - 1) As Byte
				' Reads the whole record, header included, and leaves the stream position right
				' after it.
				Me.MyStream.Position = Info.Start
				If Me.MyStream.Read(tmpData, 0, tmpData.Length) < tmpData.Length Then Throw New EndOfStreamException()
				tmpTlv.FromTlvBytes(tmpData)
				Return tmpResult
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinArray</returns>
		Public Function ReadByteArray(ByVal Info As KsTlvBinInfoEx) As KsTlvBinArray
			' Exact type test: only a plain MemoryStream takes the first branch. Any other stream,
			' including a MemoryStream subclass, is cast to FileStream and throws
			' InvalidCastException if it is not one. The same rule holds for every Read method
			' below.
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinArray(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinArray(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinInt16</returns>
		Public Function ReadInt16(ByVal Info As KsTlvBinInfoEx) As KsTlvBinInt16
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinInt16(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinInt16(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function
		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinUInt16</returns>
		Public Function ReadUInt16(ByVal Info As KsTlvBinInfoEx) As KsTlvBinUInt16
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinUInt16(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinUInt16(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinInt32</returns>
		Public Function ReadInt32(ByVal Info As KsTlvBinInfoEx) As KsTlvBinInt32
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinInt32(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinInt32(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function
		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinUInt32</returns>
		Public Function ReadUInt32(ByVal Info As KsTlvBinInfoEx) As KsTlvBinUInt32
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinUInt32(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinUInt32(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinInt64</returns>
		Public Function ReadInt64(ByVal Info As KsTlvBinInfoEx) As KsTlvBinInt64
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinInt64(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinInt64(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function
		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinUInt64</returns>
		Public Function ReadUInt64(ByVal Info As KsTlvBinInfoEx) As KsTlvBinUInt64
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinUInt64(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinUInt64(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinSingle</returns>
		Public Function ReadSingle(ByVal Info As KsTlvBinInfoEx) As KsTlvBinSingle
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinSingle(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinSingle(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinDouble</returns>
		Public Function ReadDouble(ByVal Info As KsTlvBinInfoEx) As KsTlvBinDouble
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinDouble(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinDouble(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinDecimal</returns>
		Public Function ReadDecimal(ByVal Info As KsTlvBinInfoEx) As KsTlvBinDecimal
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinDecimal(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinDecimal(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinBoolean</returns>
		Public Function ReadBoolean(ByVal Info As KsTlvBinInfoEx) As KsTlvBinBoolean
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinBoolean(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinBoolean(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinGuid</returns>
		Public Function ReadGuid(ByVal Info As KsTlvBinInfoEx) As KsTlvBinGuid
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinGuid(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinGuid(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinString</returns>
		Public Function ReadBinString(ByVal Info As KsTlvBinInfoEx) As KsTlvBinString
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinString(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinString(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function
		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinUCStr</returns>
		Public Function ReadUCString(ByVal Info As KsTlvBinInfoEx) As KsTlvBinUCStr
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinUCStr(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinUCStr(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function
		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinAsciiStr</returns>
		Public Function ReadAsciiStr(ByVal Info As KsTlvBinInfoEx) As KsTlvBinAsciiStr
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinAsciiStr(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinAsciiStr(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinB64ByteA</returns>
		Public Function ReadB64ByteA(ByVal Info As KsTlvBinInfoEx) As KsTlvBinB64ByteA
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinB64ByteA(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinB64ByteA(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinUTF7Str</returns>
		Public Function ReadUTF7Str(ByVal Info As KsTlvBinInfoEx) As KsTlvBinUTF7Str
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinUTF7Str(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinUTF7Str(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function
		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinUTF8Str</returns>
		Public Function ReadUTF8Str(ByVal Info As KsTlvBinInfoEx) As KsTlvBinUTF8Str
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinUTF8Str(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinUTF8Str(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinDateTmx</returns>
		Public Function ReadTmxDate(ByVal Info As KsTlvBinInfoEx) As KsTlvBinDateTmx
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinDateTmx(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinDateTmx(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinINETadr</returns>
		Public Function ReadIpAdr(ByVal Info As KsTlvBinInfoEx) As KsTlvBinINETadr
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinINETadr(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinINETadr(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinObjCont fo type Typ</returns>
		Public Function ReadObjCont(Of Typ)(ByVal Info As KsTlvBinInfoEx) As KsTlvBinObjCont(Of Typ)
			' The generic argument only selects the container type; stream dispatch follows the
			' same rule as above.
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinObjCont(Of Typ)(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinObjCont(Of Typ)(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines Native-TLV's als TLV <paramref name="Info"/> aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinNative</returns>
		Public Function ReadNative(Of NT)(ByVal Info As KsTlvBinInfoEx) As KsTlvBinNative(Of NT)
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvBinNative(Of NT)(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvBinNative(Of NT)(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream
		''' </summary>
		''' <returns>new KsTlvBinNamedObj</returns>
		Public Function ReadNamedObj(Of OT)(ByVal Info As KsTlvBinInfoEx) As KsTlvNamedBinObjCont(Of OT)
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New KsTlvNamedBinObjCont(Of OT)(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New KsTlvNamedBinObjCont(Of OT)(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines LogEntry's aus dem Stream
		''' </summary>
		''' <returns>new LogEntry</returns>
		Public Function ReadLogEntry(ByVal Info As KsTlvBinInfoEx) As Logging.AppLogEntry
			' Builds the same entry types LogReader creates, so a log record can be read here
			' without a LogReader.
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New Logging.AppLogEntry(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New Logging.AppLogEntry(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function
		''' <summary>
		''' Zusamenbau eines LogEntry's aus dem Stream
		''' </summary>
		''' <returns>new LogEntry</returns>
		Public Function ReadLogTrace(ByVal Info As KsTlvBinInfoEx) As Logging.AppLogTraceEntry
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New Logging.AppLogTraceEntry(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New Logging.AppLogTraceEntry(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function
		''' <summary>
		''' Zusamenbau eines Logentry's aus dem Stream
		''' </summary>
		''' <returns>new LogEntry</returns>
		Public Function ReadLogExcept(ByVal Info As KsTlvBinInfoEx) As Logging.AppLogExceptEntry
			If Me.MyStream.GetType Is GetType(MemoryStream) Then
				Return New Logging.AppLogExceptEntry(DirectCast(Me.MyStream, MemoryStream), Info)
			Else
				Return New Logging.AppLogExceptEntry(DirectCast(Me.MyStream, FileStream), Info)
			End If
		End Function

		''' <summary>
		''' Zusamenbau eines TLV's aus dem Stream mit Hilfe eines Item-Extenders
		''' </summary>
		Public Function ReadExtendedTLV(Of ExtTlvType)(ByVal Info As KsTlvBinInfoEx, ByVal Extender As ITlvBinTlvExtender) As ExtTlvType
			' MyStream is typed Stream, so the extender's Stream overload is always the one
			' called. There is no Try here: a Nothing extender or a result not castable to
			' ExtTlvType throws to the caller.
			Return CType(CObj(Extender.GetExtItem(MyStream, Info)), ExtTlvType)
		End Function

	End Class
End Namespace
