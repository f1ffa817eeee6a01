' Holds a binary-serializable collection of trip items and two value classes that flatten trip and
' shift booking figures into single pipe-separated text lines. The collection has two encodings.
' One is a TLV block: a tag, a payload length and each item's own TLV bytes, read back by matching
' sub-tags. The other is BinaryFormatter output, used for deep clones and for Base64 transport
' that Deserial reads back. The two line classes store distances and money as scaled integers, so
' their text and in-memory forms hold no fractional values. Each line class's FromDataLine must
' read fields in the same order its ToDataLine writes them.
Imports Weltenor.Common.DataAcc.DtaDbAcc01Classes
Imports Weltenor.Common.DataAcc.TlvHandling
Imports System.IO
Imports Weltenor.Common.DataAcc
Imports ObleZa.Common.DAP.TlvBinary

Namespace ShiftTripMovement
	''' <summary>
	''' Typed wrapper over CollectionBase for trip items. Every mutator and the indexer turn
	''' exceptions into a False or Nothing result instead of throwing.
	''' </summary>
	<Serializable()> _
	Public Class QuavitoTripCol
		Inherits System.Collections.CollectionBase
		''' <summary>
		''' Tag written as the first four bytes of the TLV block. FromTlv compares only its low 24
		''' bits.
		''' </summary>
		Private Const cTAGID As Int32 = 203264

		''' <summary>
		''' Lock object taken only by the two clone methods. Add and Remove do not take it.
		''' </summary>
		Private _thrdObj As New Object
#Region "Serialisieren"
#Region "Collection Code"
		''' <summary>
		''' Returns False instead of throwing when the underlying list rejects the item.
		''' </summary>
		Public Function Add(ByVal Vehicle As QuavitoTripItem) As Boolean
			Try
				List.Add(Vehicle)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' CollectionBase raises an exception when the item is not in the list, so an absent item
		''' yields False.
		''' </summary>
		Public Function Remove(ByVal Vehicle As QuavitoTripItem) As Boolean
			Try
				List.Remove(Vehicle)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' An index outside 0..Count-1 throws inside RemoveAt and is reported as False.
		''' </summary>
		Public Function Remove(ByVal Index As Integer) As Boolean
			Try
				List.RemoveAt(Index)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' An out-of-range index, or an element that is not a trip item, returns Nothing instead of
		''' throwing.
		''' </summary>
		Default Public ReadOnly Property Item(ByVal Index As Integer) As QuavitoTripItem
			Get
				Try
					Return CType(List(Index), QuavitoTripItem)
				Catch ex As Exception
					Return Nothing
				End Try
			End Get
		End Property
#End Region
		''' <summary>
		''' Builds a 9-byte header: 4 tag bytes, a 4-byte payload length and the marker byte 143.
		''' The encoded items follow it. Returns Nothing with IsOk False on any exception.
		''' </summary>
		<QuavitoInternalToTlv()> _
		Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
			Dim MS As MemoryStream = Nothing

			Try
				MS = New MemoryStream
				' Der übergeordnete Teil schreibt nur die 3Byte-TagAdresse (nicht die Struktur)
				IsOk = True
				' Hier sollen jetzt erst die Enthaltenen Objekte (aber NICHT ROOT) geschrieben werden
				Dim Count As UInt32 = 0
				MS.Write(BitConverter.GetBytes(cTAGID), 0, 4)
				' Zero placeholder. It is overwritten once the payload size is known, because the
				' items are written before their total length exists.
				MS.Write(BitConverter.GetBytes(Count), 0, 4) 'Länge wird unten angepasst
				MS.WriteByte(143)

				Dim dta As Byte()
				dta = Nothing
				' Items whose encoding is Nothing or empty are skipped and add nothing to Count.
				' Example: items of 20 and 30 bytes give Count 50 and a 59-byte array.
				For Each xItem As QuavitoTripItem In Me
					dta = QuavitoTlvHandler.ToTlv(xItem, True)
					If Not dta Is Nothing Then
						If dta.Length > 0 Then
							MS.Write(dta, 0, dta.Length)
							Count += dta.Length
						End If
					End If
				Next
				' Seeks back over the tag to patch the length field in place. MemoryStream.ToArray
				' still returns the whole buffer, whatever the current position.
				MS.Position = 4
				MS.Write(BitConverter.GetBytes(Count), 0, 4)

				Return MS.ToArray
			Catch ex As Exception
				IsOk = False
				Return Nothing
			Finally
				If Not MS Is Nothing Then
					MS.Close()
					MS.Dispose()
				End If
			End Try
		End Function
		''' <summary>
		''' Reverse of ToTlv. Checks the tag, reads the declared payload from offset 9 (past the
		''' marker byte), then rebuilds one trip item for each sub-entry tagged 203008. Items added
		''' before a later failure stay in the collection even though False is returned.
		''' </summary>
		<QuavitoInternalFromTlv()> Private Function FromTlv(ByVal Data As Byte()) As Boolean
			Dim MS As MemoryStream = Nothing
			Try
				' Befehlscode extrahieren
				MS = New MemoryStream(Data)
				Dim ByVar As Byte() = New Byte(3) {}
				MS.Read(ByVar, 0, ByVar.Length)
				' Masks off the top byte so that only the 3-byte tag address is compared.
				Dim CmdCode As Int32 = BitConverter.ToInt32(ByVar, 0) And &HFFFFFF
				If CmdCode <> cTAGID Then
					Throw New QuavitoTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", CmdCode, cTAGID)
				End If
				' A block shorter than 8 bytes cannot hold the length field, so it aborts with
				' False through the catch.
				If MS.Read(ByVar, 0, ByVar.Length) < ByVar.Length Then Throw New EndOfStreamException()
				Dim DtaLen As UInt32 = BitConverter.ToUInt32(ByVar, 0)
				If DtaLen > 0 Then
					ReDim ByVar(CInt(DtaLen) - 1)
					' Position 9 skips the tag, the length and the one marker byte written by
					' ToTlv.
					MS.Position = 9
					If MS.Read(ByVar, 0, ByVar.Length) < ByVar.Length Then Throw New EndOfStreamException()
				End If

				Dim IsAnalyseOk As Boolean
				Dim ATC As KsGenericCollection(Of KsTlvBinInfoEx)
				' Splits the payload into its TLV entries. A failed analysis aborts the whole
				' read.
				ATC = New KsTlvBinNativeTypeFactory(ByVar).AnalyseData(IsAnalyseOk)
				If Not IsAnalyseOk Then
					Throw New QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "QuavitoCommItemCol.FromTLV")
				End If
				Dim CmdCode2 As Int32
				Dim KsTlvSubInfo As KsTlvBinInfoEx
				Dim NI As QuavitoTripItem
				For Each bli2 As KsTlvBinInfoEx In ATC
					' Und mal schauen was es ist...
					KsTlvSubInfo = bli2
					CmdCode2 = KsTlvSubInfo.TagID
					' Sub-entries with any other tag are silently ignored.
					Select Case CmdCode2
						Case 203008
							NI = New QuavitoTripItem
							QuavitoTlvHandler.FromTlv(ByVar, KsTlvSubInfo, NI)
							Me.Add(NI)
					End Select
				Next

				Return True
			Catch ex As Exception
				Return False
			Finally
				If Not MS Is Nothing Then
					MS.Close()
					MS.Dispose()
				End If
			End Try
		End Function
		''' <summary>
		''' Makes a deep copy by serializing this collection into memory and deserializing it again.
		''' Any serialization failure returns Nothing.
		''' </summary>
		Public Function MyClone() As QuavitoTripCol
			SyncLock _thrdObj
				Try
					Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
					Dim ms As New MemoryStream
					bf.Serialize(ms, Me)
					' Und jetzt idiotensicher zurück ...
					ms.Position = 0
					Return CType(bf.Deserialize(ms), QuavitoTripCol)
				Catch ex As Exception
					Return Nothing
				End Try
			End SyncLock
		End Function
		''' <summary>
		''' Same serialization as MyClone, but returns the bytes as Base64 for Deserial(String) to
		''' read. An empty string signals failure.
		''' </summary>
		Public Function MyCloneStrB64() As String
			SyncLock _thrdObj
				Try
					Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
					Dim ms As New MemoryStream
					bf.Serialize(ms, Me)
					' Und jetzt idiotensicher zurück ...
					ms.Position = 0
					Return System.Convert.ToBase64String(ms.ToArray)
				Catch ex As Exception
					Return String.Empty
				End Try
			End SyncLock

		End Function
		''' <summary>
		''' Invalid Base64 and deserialization errors both end as Nothing.
		''' </summary>
		Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoTripCol
			Try
				Return Deserial(New MemoryStream(System.Convert.FromBase64String(DataB64)))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function
		Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoTripCol
			Try
				Return Deserial(New MemoryStream(Data))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function
		''' <summary>
		''' Rewinds the stream first, so a caller may pass a stream already positioned at its end.
		''' The custom binder controls which types the formatter resolves. Returns Nothing if the
		''' stream does not hold this collection type.
		''' </summary>
		Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoTripCol
			Try
				Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
				bf.Binder = New TmxAccountItem.AccountBinder
				' Und jetzt idiotensicher zurück ...
				MS.Position = 0
				Return CType(bf.Deserialize(MS), QuavitoTripCol)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

#End Region
	End Class

	''' <summary>
	''' Booking add-on data for one trip. Length is kept in thousandths and price in hundredths, and
	''' it converts to and from a prefixed pipe-separated line. A trip ID below zero marks an empty
	''' instance, which ToDataLine turns into an empty string.
	''' </summary>
	<Serializable(), QuavitoCodeInfo("Jan Beispiel", "2010-05-20", "0.1.0", LastChangeDesc:="")> Public Class QuavitoBookItemAddDataRelatedTrip
		''' <summary>
		''' Marks a line as this type so that FromDataLine can pick it out of multi-line text. The
		''' comparison ignores case.
		''' </summary>
		Private Const cPREFIX As String = "BkDtaTrpRel_v01:"
		Private _DbTripID As Int32
		Private _DbShiftID As Int32
		Private _SequenzNr As Int32
		''' <summary>
		''' Stored as distance times 1000, so 12.345 becomes 12345.
		''' </summary>
		Private _Length As Int32
		''' <summary>
		''' Stored as price times 100, so 7.5 becomes 750.
		''' </summary>
		Private _Price As Int32
		Private _StartDate As Date
		Private _Enddate As Date
		Private _ShiftDate As Date
		''' <summary>
		''' Tells a real shift date apart from the default Date value, since the date itself is
		''' always written to the data line.
		''' </summary>
		Private _IsSetShiftDate As Boolean
		Private _ArtIdx As Int32
		Private _BookDataB64 As String
		''' <summary>
		''' Every constructor first sets these same defaults, then fills from its argument. An
		''' instance that fails to fill keeps trip ID -1.
		''' </summary>
		Public Sub New()
			_DbTripID = -1
			_DbShiftID = 0
			_SequenzNr = 0
			_Length = 0
			_Price = 0
			_IsSetShiftDate = False
			_ArtIdx = -1
			_BookDataB64 = String.Empty
		End Sub
		Public Sub New(ByVal Trip As QuavitoTripItem, ByVal Shift As QuavitoShiftAccountItem)
			_DbTripID = -1
			_DbShiftID = 0
			_SequenzNr = 0
			_Length = 0
			_Price = 0
			_IsSetShiftDate = False
			_ArtIdx = -1
			_BookDataB64 = String.Empty
			GetDataFromTrip(Trip, Shift)
		End Sub
		Public Sub New(ByVal Trip As QuavitoTripItem, ByVal Shift As QuavitoShiftItem)
			_DbTripID = -1
			_DbShiftID = 0
			_SequenzNr = 0
			_Length = 0
			_Price = 0
			_IsSetShiftDate = False
			_ArtIdx = -1
			_BookDataB64 = String.Empty
			GetDataFromTrip(Trip, Shift)
		End Sub
		Public Sub New(ByVal Trip As QuavitoTripItem, ByVal xShiftDate As Date)
			_DbTripID = -1
			_DbShiftID = 0
			_SequenzNr = 0
			_Length = 0
			_Price = 0
			_IsSetShiftDate = False
			_ArtIdx = -1
			_BookDataB64 = String.Empty
			GetDataFromTrip(Trip, xShiftDate)
		End Sub
		Public Sub New(ByVal Trip As QuavitoTripItem)
			_DbTripID = -1
			_DbShiftID = 0
			_SequenzNr = 0
			_Length = 0
			_Price = 0
			_IsSetShiftDate = False
			_ArtIdx = -1
			_BookDataB64 = String.Empty
			GetDataFromTrip(Trip)
		End Sub
		Public Sub New(ByVal Data As String)
			_DbTripID = -1
			_DbShiftID = 0
			_SequenzNr = 0
			_Length = 0
			_Price = 0
			_IsSetShiftDate = False
			_ArtIdx = -1
			_BookDataB64 = String.Empty
			FromDataLine(Data)
		End Sub
		Public ReadOnly Property TripID() As Int32
			Get
				Return _DbTripID
			End Get
		End Property
		Public ReadOnly Property ShiftID() As Int32
			Get
				Return _DbShiftID
			End Get
		End Property
		Public ReadOnly Property ArtIDX() As Int32
			Get
				Return _ArtIdx
			End Get
		End Property
		Public ReadOnly Property BookDataB64() As String
			Get
				Return _BookDataB64
			End Get
		End Property
		''' <summary>
		''' Reverses the times-1000 scaling through Double division, so 12345 returns 12.345.
		''' </summary>
		Public ReadOnly Property Length() As Decimal
			Get
				Return New Decimal(_Length / 1000)
			End Get
		End Property
		Public ReadOnly Property Price() As Decimal
			Get
				Return New Decimal(_Price / 100)
			End Get
		End Property
		Public ReadOnly Property StartDate() As Date
			Get
				Return _StartDate
			End Get
		End Property
		Public ReadOnly Property EndDate() As Date
			Get
				Return _Enddate
			End Get
		End Property
		''' <summary>
		''' Returns the default Date (Nothing) when no shift date was recorded, even though
		''' _ShiftDate may hold a value.
		''' </summary>
		Public ReadOnly Property ShiftDate() As Date
			Get
				If _IsSetShiftDate Then
					Return _ShiftDate
				Else
					Return Nothing
				End If
			End Get
		End Property
		Public ReadOnly Property IsShiftDateSet() As Boolean
			Get
				Return _IsSetShiftDate
			End Get
		End Property
		''' <summary>
		''' Keeps the full start timestamp of the shift account. A Nothing shift clears the flag but
		''' still returns True.
		''' </summary>
		Public Function GetDataFromTrip(ByVal Trip As QuavitoTripItem, ByVal Shift As QuavitoShiftAccountItem) As Boolean
			Dim IsOk As Boolean
			IsOk = Me.GetDataFromTrip(Trip)
			If IsOk Then
				_IsSetShiftDate = Not Shift Is Nothing
				If _IsSetShiftDate Then _ShiftDate = Shift.StartDate
				Return True
			Else
				Return False
			End If
		End Function
		''' <summary>
		''' Unlike the account overload, this one truncates the shift start to midnight.
		''' </summary>
		Public Function GetDataFromTrip(ByVal Trip As QuavitoTripItem, ByVal Shift As QuavitoShiftItem) As Boolean
			Dim IsOk As Boolean
			IsOk = Me.GetDataFromTrip(Trip)
			If IsOk Then
				_IsSetShiftDate = Not Shift Is Nothing
				If _IsSetShiftDate Then _ShiftDate = Shift.StartDate.Date
				Return True
			Else
				Return False
			End If
		End Function
		''' <summary>
		''' Marks the shift date as set for any value given, including the default Date.
		''' </summary>
		Public Function GetDataFromTrip(ByVal Trip As QuavitoTripItem, ByVal xShiftDate As Date) As Boolean
			If Me.GetDataFromTrip(Trip) Then
				_IsSetShiftDate = True
				_ShiftDate = xShiftDate
				Return True
			Else
				Return False
			End If
		End Function
		''' <summary>
		''' A Nothing trip returns True and leaves every field unchanged. CInt rounds the scaled
		''' values, so kmOcc 12.3456 stores 12346.
		''' </summary>
		Public Function GetDataFromTrip(ByVal Trip As QuavitoTripItem) As Boolean
			Try
				Dim IsOK As Boolean = True
				If Not Trip Is Nothing Then
					With Trip
						_DbTripID = .IDint32
						_DbShiftID = .fkIdShift
						_Length = CInt(.kmOcc * 1000)
						_Price = CInt(.Price * 100)
						_StartDate = .Start
						_Enddate = .End
					End With
				End If
				Return IsOK
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' Accepts either a bare field list or multi-line text. The first line that starts with the
		''' prefix wins. If no line has it, the whole trimmed input is parsed as one unprefixed
		''' line.
		''' </summary>
		Public Function FromDataLine(ByVal Data As String) As Boolean
			Try
				Dim IsOk As Boolean = True
				Data = (String.Empty & Data).Trim
				Dim SR As New IO.StringReader(Data)
				Dim Line As String = Nothing
				' After the loop, Line is either the matching line or Nothing when the reader ran
				' out.
				Do
					Line = SR.ReadLine
					If Not String.IsNullOrEmpty(Line) Then
						If Line.Trim.ToLower.StartsWith(cPREFIX.ToLower) Then Exit Do
					End If
				Loop Until Line Is Nothing
				If Not String.IsNullOrEmpty(Line) Then
					Data = Line
					If Data.ToLower.StartsWith(cPREFIX.ToLower) Then Data = Data.Substring(cPREFIX.Length, Data.Length - cPREFIX.Length)
				End If

				' Expects nine fields in ToDataLine order: trip, shift, sequence, scaled length,
				' scaled price, three Date.ToBinary values and the "1"/"0" flag.
				Dim Lines() As String = Data.Split("|".ToCharArray)
				_DbTripID = Int32.Parse(Lines(0))
				_DbShiftID = Int32.Parse(Lines(1))
				_SequenzNr = Int32.Parse(Lines(2))
				_Length = Int32.Parse(Lines(3))
				_Price = Int32.Parse(Lines(4))

				' FromBinary reverses ToBinary and restores the ticks together with the
				' DateTimeKind.
				_StartDate = Date.FromBinary(Long.Parse(Lines(5)))
				_Enddate = Date.FromBinary(Long.Parse(Lines(6)))
				_ShiftDate = Date.FromBinary(Long.Parse(Lines(7)))
				_IsSetShiftDate = Lines(8).Equals("1")
				Return IsOk
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' Article index and Base64 booking data are not part of the line. Only the nine fields
		''' that FromDataLine reads are written.
		''' </summary>
		Public Function ToDataLine(ByVal WithPrefix As Boolean) As String
			If _DbTripID < 0 Then Return String.Empty
			Try
				Dim Ret As String
				' Example: trip 17, shift 4, 12.345 km, 7.50 gives "17|4|0|12345|750|…|…|…|1" with
				' the prefix in front when WithPrefix is True.
				Ret = _DbTripID.ToString & "|" & _
				      _DbShiftID.ToString & "|" & _
				      _SequenzNr.ToString & "|" & _
				      _Length.ToString & "|" & _
				      _Price.ToString & "|" & _
				      _StartDate.ToBinary.ToString & "|" & _
				      _Enddate.ToBinary.ToString & "|" & _
				      _ShiftDate.ToBinary.ToString & "|"
				If _IsSetShiftDate Then
					Ret &= "1"
				Else
					Ret &= "0"
				End If

				If WithPrefix Then
					Return cPREFIX & Ret
				Else
					Return Ret
				End If
			Catch ex As Exception
				Return String.Empty
			End Try
		End Function
		Public Shared ReadOnly Property TypePrefix() As String
			Get
				Return cPREFIX
			End Get
		End Property
	End Class

	''' <summary>
	''' Shift totals for booking. Kilometres are kept in thousandths and turnover in hundredths,
	''' with the same line format approach as the trip class but ten fields and no flag.
	''' </summary>
	Public Class QuavitoBookItemAddDataRelatedShift
		Private Const cPREFIX As String = "BkDtaShtRel_v01:"
		Private _DbID As Int32
		Private _SeqID As Int32
		Private _StartDate As Date
		Private _EndDate As Date
		''' <summary>
		''' Km fields default to -1, so an unfilled instance reports -0.001 from KmTotal and KmOcc.
		''' </summary>
		Private _KmTot As Int32
		Private _KmBes As Int32
		Private _UmsTax As Int32
		Private _UmsGes As Int32
		Private _PersIDx As Int32
		Private _FzgIdx As Int32
		''' <summary>
		''' A DbID of -1 makes ToDataLine return an empty string until a constructor or FromDataLine
		''' sets an ID.
		''' </summary>
		Public Sub New()
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
		End Sub
		Public Sub New(ByVal DataLine As String)
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
			FromDataLine(DataLine)
		End Sub
		Public Sub New(ByVal Shift As QuavitoShiftItem)
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
			' Dates are truncated to midnight here, while the Ext01 constructor keeps the full
			' timestamps.
			With Shift
				_DbID = .IDint32
				_SeqID = -1
				_StartDate = .StartDate.Date
				_EndDate = .EndDate.Date
				' Fix truncates toward zero instead of rounding, so 12.3456 km stores 12345.
				_KmTot = Fix(.KmTot.Difference * 1000)
				_KmBes = Fix(.KmBes.Difference * 1000)
				_UmsTax = Fix(.Price.Difference * 100)
				_UmsGes = Fix(.GetTotalTurnover * 100)
				_PersIDx = .fkPersID
				_FzgIdx = .fkTaxiID
			End With
		End Sub
		''' <summary>
		''' Taxable turnover comes from GetTurnOverSum here, while the shift-item constructor uses
		''' the Price difference.
		''' </summary>
		Public Sub New(ByVal Shift As QuavitoShiftAccountItemExt01)
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
			With Shift
				_DbID = .IDint32
				_SeqID = -1
				_StartDate = .StartDate
				_EndDate = .EndDate
				_KmTot = Fix(.ShiftKmTotal * 1000)
				_KmBes = Fix(.ShiftKmOccupied * 1000)
				_UmsTax = Fix(.GetTurnOverSum * 100)
				_UmsGes = Fix(.GetTotalTurnover * 100)
				_PersIDx = .fkPersID
				_FzgIdx = .fkTaxiID
			End With
		End Sub
		Public Sub New(ByVal xDbId As Int32, ByVal xSeqNr As Int32)
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
			_DbID = xDbId
			_SeqID = xSeqNr
		End Sub
		Public Sub New(ByVal xDbId As Int32, ByVal xSeqNr As Int32, ByVal xPersIdx As Int32, ByVal FzgIdx As Int32)
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
			_DbID = xDbId
			_SeqID = xSeqNr
			_PersIDx = xPersIdx
			_FzgIdx = FzgIdx
		End Sub
		Public Sub New(ByVal xDbId As Int32, ByVal xSeqNr As Int32, ByVal xPersIdx As Int32, ByVal FzgIdx As Int32, ByVal StartDate As Date, ByVal EndDate As Date)
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
			_DbID = xDbId
			_SeqID = xSeqNr
			_PersIDx = xPersIdx
			_FzgIdx = FzgIdx
			_StartDate = StartDate
			_EndDate = EndDate
		End Sub
		Public Sub New(ByVal xDbId As Int32, ByVal xSeqNr As Int32, ByVal xPersIdx As Int32, ByVal FzgIdx As Int32, ByVal StartDate As Date, ByVal EndDate As Date, ByVal xKmTot As Decimal, ByVal xKmBes As Decimal)
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
			_DbID = xDbId
			_SeqID = xSeqNr
			_PersIDx = xPersIdx
			_FzgIdx = FzgIdx
			_StartDate = StartDate
			_EndDate = EndDate
			_KmTot = Fix(xKmTot * 1000)
			_KmBes = Fix(xKmBes * 1000)
		End Sub
		''' <summary>
		''' The parameter order is total turnover first, then taxable turnover, matching the field
		''' order of the data line.
		''' </summary>
		Public Sub New(ByVal xDbId As Int32, ByVal xSeqNr As Int32, ByVal xPersIdx As Int32, ByVal FzgIdx As Int32, ByVal StartDate As Date, ByVal EndDate As Date, ByVal xKmTot As Decimal, ByVal xKmBes As Decimal, ByVal xUmsTot As Decimal, ByVal xUmsTax As Decimal)
			_DbID = -1
			_SeqID = -1
			_KmTot = -1
			_KmBes = -1
			_UmsTax = 0
			_UmsGes = 0
			_PersIDx = -1
			_FzgIdx = -1
			_DbID = xDbId
			_SeqID = xSeqNr
			_PersIDx = xPersIdx
			_FzgIdx = FzgIdx
			_StartDate = StartDate
			_EndDate = EndDate
			_KmTot = Fix(xKmTot * 1000)
			_KmBes = Fix(xKmBes * 1000)

			' Truncated to whole hundredths, so 99.999 stores 9999.
			_UmsGes = Fix(xUmsTot * 100)
			_UmsTax = Fix(xUmsTax * 100)

		End Sub
		Public ReadOnly Property DbID() As Int32
			Get
				Return _DbID
			End Get
		End Property
		Public ReadOnly Property SeqID() As Int32
			Get
				Return _SeqID
			End Get
		End Property
		Public ReadOnly Property Start() As Date
			Get
				Return _StartDate
			End Get
		End Property
		Public ReadOnly Property [End]() As Date
			Get
				Return _EndDate
			End Get
		End Property
		''' <summary>
		''' Divides out the times-1000 scaling, so 12345 returns 12.345.
		''' </summary>
		Public ReadOnly Property KmTotal() As Decimal
			Get
				Return New Decimal(_KmTot / 1000)
			End Get
		End Property
		Public ReadOnly Property KmOcc() As Decimal
			Get
				Return New Decimal(_KmBes / 1000)
			End Get
		End Property
		Public ReadOnly Property TurnoverTax() As Decimal
			Get
				Return New Decimal(_UmsTax / 100)
			End Get
		End Property
		Public ReadOnly Property TurnoverTot() As Decimal
			Get
				Return New Decimal(_UmsGes / 100)
			End Get
		End Property
		Public ReadOnly Property PersIDX() As Int32
			Get
				Return _PersIDx
			End Get
		End Property
		Public ReadOnly Property VehicleIDx() As Int32
			Get
				Return _FzgIdx
			End Get
		End Property
		''' <summary>
		''' Uses the same prefix search as the trip class. It then expects ten fields, and a short
		''' or malformed line returns False with the earlier fields already overwritten.
		''' </summary>
		Public Function FromDataLine(ByVal Data As String) As Boolean
			Try
				Dim IsOk As Boolean = True
				Data = (String.Empty & Data).Trim
				Dim SR As New IO.StringReader(Data)
				Dim Line As String = Nothing
				Do
					Line = SR.ReadLine
					If Not String.IsNullOrEmpty(Line) Then
						If Line.Trim.ToLower.StartsWith(cPREFIX.ToLower) Then Exit Do
					End If
				Loop Until Line Is Nothing
				If Not String.IsNullOrEmpty(Line) Then
					Data = Line
					If Data.ToLower.StartsWith(cPREFIX.ToLower) Then Data = Data.Substring(cPREFIX.Length, Data.Length - cPREFIX.Length)
				End If

				Dim Line2() As String = Data.Split("|".ToCharArray)
				_DbID = Int32.Parse(Line2(0))
				_SeqID = Int32.Parse(Line2(1))
				_StartDate = Date.FromBinary(Long.Parse(Line2(2)))
				_EndDate = Date.FromBinary(Long.Parse(Line2(3)))
				_KmTot = Int32.Parse(Line2(4))
				_KmBes = Int32.Parse(Line2(5))
				' Total turnover comes before taxable turnover in the line, the opposite of the
				' field declaration order.
				_UmsGes = Int32.Parse(Line2(6))
				_UmsTax = Int32.Parse(Line2(7))
				_PersIDx = Int32.Parse(Line2(8))
				_FzgIdx = Int32.Parse(Line2(9))
				Return IsOk
			Catch ex As Exception
				Return False
			End Try
		End Function
		''' <summary>
		''' Writes ten fields with no trailing separator, in the exact order that FromDataLine reads
		''' them.
		''' </summary>
		Public Function ToDataLine(ByVal WithPrefix As Boolean) As String
			If _DbID < 0 Then Return String.Empty
			Try
				Dim Ret As String
				Ret = _DbID.ToString & "|" & _
				      _SeqID.ToString & "|" & _
				      _StartDate.ToBinary.ToString & "|" & _
				      _EndDate.ToBinary.ToString & "|" & _
				      _KmTot.ToString & "|" & _
				      _KmBes.ToString & "|" & _
				      _UmsGes.ToString & "|" & _
				      _UmsTax.ToString & "|" & _
				      _PersIDx.ToString & "|" & _
				      _FzgIdx.ToString
				If WithPrefix Then
					Return cPREFIX & Ret
				Else
					Return Ret
				End If
			Catch ex As Exception
				Return String.Empty
			End Try
		End Function
		Public Shared ReadOnly Property TypePrefix() As String
			Get
				Return cPREFIX
			End Get
		End Property

	End Class
End Namespace
