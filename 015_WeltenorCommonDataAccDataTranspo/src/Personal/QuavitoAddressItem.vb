' Holds one address record and moves it between three forms: TLV binary data driven by the
' QuavitoHandleTlv tags on its members, a KsDataRow with named fields, and a BinaryFormatter
' snapshot used for cloning and Base64 transport. Ten free-text address rows and eight boolean
' type flags are kept as TLV element objects whose tags run consecutively from cSTARTROWS and
' cSTARTTYPS. InitValues must fill those arrays before any accessor or serializer touches them,
' and both constructors call it first. The private RowsToTlv and TypesToTlv properties pack each
' array into one byte block and unpack it again. GetRowHashCode hashes the whole object so
' HasDataChanged can compare it with the base RowHash.
Imports ObleZa.Common.Tools
Imports ObleZa.Common.DataAcc
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.Tools.Misc.QuavitoTools
Imports Weltenor.Common.DataAcc.GeneralTlvTools
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.General.QuavitoDataAccHashing
Imports ObleZa.Common.DAP.TlvBinary

Namespace Personal
	<QuavitoCodeInfo("Jan Beispiel", "16.01.2010", "0.1.3", LastChangeDesc:="""IsLocked"" und ""IsDeleted""-Eigenschaften hinzugefügt")> _
	<QuavitoHandleTlv(198656, KsTlvBinDataTypes.Meta)> _
	<Serializable()> _
	Public Class QuavitoAddressItem
		Inherits QuavitoDbAccBase
#Region " Consts and variables "
		''' <summary>
		''' Tag of address row 0; row n gets cSTARTROWS + n, so the rows use 198665 to 198674 and
		''' the packed block uses cSTARTROWS - 1 = 198664.
		''' </summary>
		Private Const cSTARTROWS As Integer = 198665
		''' <summary>
		''' Tag of type flag 0; the flags use 198676 to 198683 and their packed block uses 198675,
		''' so this range sits between the rows and the IsLocked (198684) and IsDeleted (198685)
		''' tags without overlap.
		''' </summary>
		Private Const cSTARTTYPS As Integer = 198676
		''' <summary>
		''' Length limit handed to StringTrim for the name, street, local, country and every address
		''' row.
		''' </summary>
		Private Const cROWFLDLEN As Integer = 64

		''' <summary>
		''' Lock object taken by MyClone and MyCloneStrB64 while they serialize this instance.
		''' </summary>
		Private _thrdObj As New Object

		<QuavitoGenHashHandle(1)> Private _AdrOwner As Integer
		<QuavitoGenHashHandle(2)> Private _AdrName As String = String.Empty
		<QuavitoGenHashHandle(3)> Private _AdrDesc As String = String.Empty
		<QuavitoGenHashHandle(4)> Private _AdrStreet As String = String.Empty
		<QuavitoGenHashHandle(5)> Private _AdrPostCode As String = String.Empty
		<QuavitoGenHashHandle(6)> Private _AdrLocal As String = String.Empty
		<QuavitoGenHashHandle(7)> Private _AdrCountry As String = String.Empty
		''' <summary>
		''' Declared bound 9 gives indexes 0 to 9, ten rows; the slots are Nothing until InitValues
		''' runs, and the RowsToTlv setter may replace individual slots.
		''' </summary>
		<QuavitoGenHashHandle(8)> Private _AdrRows(9) As KsTlvBinUCStr
		''' <summary>
		''' Declared bound 7 gives indexes 0 to 7, eight flags.
		''' </summary>
		<QuavitoGenHashHandle(9)> Private _AdrTypes(7) As KsTlvBinBoolean
		<QuavitoGenHashHandle(10)> Private _IsLocked As Boolean = False
		<QuavitoGenHashHandle(11)> Private _IsDeleted As Boolean = False
#End Region

#Region " Constructor "
		Public Sub New()
			MyBase.New()
			InitValues()
		End Sub

		''' <summary>
		''' The owner is assigned after InitValues, so the row and flag arrays already exist when
		''' the property runs.
		''' </summary>
		Public Sub New(ByVal xAddressOwner As Integer)
			MyBase.New()
			InitValues()
			AddressOwner = xAddressOwner
		End Sub
#End Region

#Region " Properties "
		<QuavitoHandleTlv(198657, KsTlvBinDataTypes.SInt)> _
		Public Property AddressOwner() As Integer
			Get
				Return _AdrOwner
			End Get
			Set(ByVal Value As Integer)
				_AdrOwner = Value
			End Set
		End Property

		<QuavitoHandleTlv(198658, KsTlvBinDataTypes.UcString)> _
		<QuavitoDbData("AdrName", SqlDbType.NVarChar)> _
		Public Property AddressName() As String
			Get
				Return _AdrName
			End Get
			Set(ByVal Value As String)
				_AdrName = StringTrim(Value, cROWFLDLEN)
			End Set
		End Property

		<QuavitoHandleTlv(198659, KsTlvBinDataTypes.UcString)> _
		<QuavitoDbData("AdrDesc", SqlDbType.NVarChar)> _
		Public Property AddressDesc() As String
			Get
				Return _AdrDesc
			End Get
			Set(ByVal Value As String)
				' Concatenating with String.Empty turns Nothing into an empty string before Trim,
				' so a null value does not throw; this field, unlike the others, gets no length
				' limit.
				_AdrDesc = (String.Empty & Value).Trim
			End Set
		End Property

		<QuavitoHandleTlv(198660, KsTlvBinDataTypes.UcString)> _
		<QuavitoDbData("Street", SqlDbType.NVarChar)> _
		Public Property AddressStreet() As String
			Get
				Return _AdrStreet
			End Get
			Set(ByVal Value As String)
				_AdrStreet = StringTrim(Value, cROWFLDLEN)
			End Set
		End Property

		<QuavitoHandleTlv(198661, KsTlvBinDataTypes.UcString)> _
		<QuavitoDbData("PostCode", SqlDbType.NVarChar)> _
		Public Property AddressPostCode() As String
			Get
				Return _AdrPostCode
			End Get
			Set(ByVal Value As String)
				' Post codes get their own limit of 16 instead of cROWFLDLEN.
				_AdrPostCode = StringTrim(Value, 16)
			End Set
		End Property

		<QuavitoHandleTlv(198662, KsTlvBinDataTypes.UcString)> _
		<QuavitoDbData("AdrLocal", SqlDbType.NVarChar)> _
		Public Property AddressLocal() As String
			Get
				Return _AdrCountry
			End Get
			Set(ByVal Value As String)
				_AdrCountry = StringTrim(Value, cROWFLDLEN)
			End Set
		End Property

		<QuavitoHandleTlv(198663, KsTlvBinDataTypes.UcString)> _
		<QuavitoDbData("AdrCounty", SqlDbType.NVarChar)> _
		Public Property AddressCountry() As String
			Get
				Return _AdrLocal
			End Get
			Set(ByVal Value As String)
				_AdrLocal = StringTrim(Value, cROWFLDLEN)
			End Set
		End Property

		''' <summary>
		''' Default property, so item(3) reads row 3 directly; any index outside 0 to 9 reads as an
		''' empty string, and a write to it is dropped silently because the exception is swallowed.
		''' </summary>
		Default Public Property AddressRows(ByVal RowNr As Integer) As String
			Get
				Try
					Return _AdrRows(RowNr).Value
				Catch ex As Exception
					Return String.Empty
				End Try
			End Get
			Set(ByVal Value As String)
				Try
					_AdrRows(RowNr).Value = StringTrim(Value, cROWFLDLEN)
				Catch ex As Exception
				End Try
			End Set
		End Property

		''' <summary>
		''' An out-of-range index reads as False, and a write to it is ignored, in the same way as
		''' AddressRows.
		''' </summary>
		Public Property AddressTypes(ByVal Index As Integer) As Boolean
			Get
				Try
					Return _AdrTypes(Index).Value
				Catch ex As Exception
					Return False
				End Try
			End Get
			Set(ByVal value As Boolean)
				Try
					_AdrTypes(Index).Value = value
				Catch ex As Exception
				End Try
			End Set
		End Property

		<QuavitoHandleTlv(198684, KsTlvBinDataTypes.Boolean)> _
		<QuavitoDbData("Locked", SqlDbType.Bit)> _
		Public Property IsLocked() As Boolean
			Get
				Return _IsLocked
			End Get
			Set(ByVal value As Boolean)
				_IsLocked = value
			End Set
		End Property

		<QuavitoHandleTlv(198685, KsTlvBinDataTypes.Boolean)> _
		<QuavitoDbData("Deleted", SqlDbType.Bit)> _
		Public Property IsDeleted() As Boolean
			Get
				Return _IsDeleted
			End Get
			Set(ByVal value As Boolean)
				_IsDeleted = value
			End Set
		End Property
#End Region

#Region " Private properties "
		''' <summary>
		''' The getter writes each row's complete TLV encoding (its first TotalLength bytes) back to
		''' back in index order; any failure yields an empty array instead of a partial one.
		''' </summary>
		<QuavitoHandleTlv(cSTARTROWS - 1, KsTlvBinDataTypes.ByteArray)> _
		Private Property RowsToTlv() As Byte()
			Get
				Dim xMS As IO.MemoryStream = Nothing

				Try
					xMS = New IO.MemoryStream

					Dim RowNr As Integer
					For RowNr = _AdrRows.GetLowerBound(0) To _AdrRows.GetUpperBound(0)
						xMS.Write(_AdrRows(RowNr).GetTlvBytes, 0, _AdrRows(RowNr).TotalLength)
					Next
					Return xMS.ToArray
				Catch ex As Exception
					Return New Byte() {}
				Finally
					If xMS IsNot Nothing Then
						xMS.Close()
						xMS.Dispose()
					End If
				End Try
			End Get
			Set(ByVal Value As Byte())
				Dim xOK As Boolean
				Try
					' AnalyseData splits the block into element descriptors and reports through
					' the ByRef xOK whether parsing succeeded.
					Dim xList As KsGenericCollection(Of KsTlvBinInfoEx) = New KsTlvBinNativeTypeFactory(Value).AnalyseData(xOK)
					If Not xOK Then
						Throw New QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "QuavitoAddressItem.RowsToTlv")
					End If

					For Each xInfo As KsTlvBinInfoEx In xList
						Select Case xInfo.TagID
							' Only tags inside the row range are taken, e.g. tag 198667 maps to
							' index 198667 - 198665 = 2; other tags are skipped, and rows missing
							' from the block keep their current value.
							Case cSTARTROWS To cSTARTROWS + _AdrRows.Length - 1
								_AdrRows(xInfo.TagID - cSTARTROWS) = New KsTlvBinUCStr(Value, xInfo)

								' Incoming row text is trimmed again here because decoded data
								' bypasses the AddressRows setter and its limit.
								_AdrRows(xInfo.TagID - cSTARTROWS).Value = StringTrim(_AdrRows(xInfo.TagID - cSTARTROWS).Value, cROWFLDLEN)
							Case Else
						End Select
					Next

				Catch ex As Exception
					' On any failure every row is cleared, including rows already replaced earlier
					' in this same loop.
					Dim RowNr As Integer
					For RowNr = _AdrRows.GetLowerBound(0) To _AdrRows.GetUpperBound(0)
						_AdrRows(RowNr).Value = String.Empty
					Next
				End Try

			End Set
		End Property

		''' <summary>
		''' Packs and unpacks the type flags exactly as RowsToTlv does the rows, using cSTARTTYPS -
		''' 1 as the block tag.
		''' </summary>
		<QuavitoHandleTlv(cSTARTTYPS - 1, KsTlvBinDataTypes.ByteArray)> _
		Private Property TypesToTlv() As Byte()
			Get
				Dim xMS As IO.MemoryStream = Nothing

				Try
					xMS = New IO.MemoryStream

					Dim RowNr As Integer
					For RowNr = _AdrTypes.GetLowerBound(0) To _AdrTypes.GetUpperBound(0)
						xMS.Write(_AdrTypes(RowNr).GetTlvBytes, 0, _AdrTypes(RowNr).TotalLength)
					Next
					Return xMS.ToArray
				Catch ex As Exception
					Return New Byte() {}
				Finally
					If xMS IsNot Nothing Then
						xMS.Close()
						xMS.Dispose()
					End If
				End Try
			End Get
			Set(ByVal Value As Byte())
				Dim xOK As Boolean
				Try
					Dim xList As KsGenericCollection(Of KsTlvBinInfoEx) = New KsTlvBinNativeTypeFactory(Value).AnalyseData(xOK)
					If Not xOK Then
						Throw New QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "QuavitoAddressItem.RowsToTlv")
					End If

					For Each xInfo As KsTlvBinInfoEx In xList
						Select Case xInfo.TagID
							' For example tag 198679 maps to flag index 198679 - 198676 = 3.
							Case cSTARTTYPS To cSTARTTYPS + _AdrTypes.Length - 1
								_AdrTypes(xInfo.TagID - cSTARTTYPS) = New KsTlvBinBoolean(Value, xInfo)
							Case Else
						End Select
					Next

				Catch ex As Exception
					' A failed parse resets every flag to False.
					Dim RowNr As Integer
					For RowNr = _AdrTypes.GetLowerBound(0) To _AdrTypes.GetUpperBound(0)
						_AdrTypes(RowNr).Value = False
					Next
				End Try

			End Set
		End Property
#End Region

#Region " Interface "
		Public Overrides Function GetRowHashCode() As String
			' Produces a Base64 SHA1 hash of this object, the value HasDataChanged compares
			' against.
			Return GetQuavitoHashB64(Me, QuavitoHashTypes.SHA1)
		End Function

		Public Overrides Function HasDataChanged() As Boolean
			' Returns True as soon as the current hash differs from RowHash held by the base
			' class.
			Return Not RowHash.Equals(GetRowHashCode)
		End Function

		Public Overrides Function GetKsRowData(ByRef KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean
			Try
				' The base class writes its own fields first; only if that succeeds are the
				' address fields appended. The "$TDID" marker written next is what SetKsRowData
				' checks.
				If MyBase.GetKsRowData(KsRow) Then
					KsRow.AddField("$TDID", "QuavitoAddrCtrlData")
					KsRow.AddField("fkClientID", AddressOwner)
					KsRow.AddField("AdrName", AddressName)
					KsRow.AddField("AdrDesc", AddressDesc)
					KsRow.AddField("Street", AddressStreet)
					KsRow.AddField("PostCode", AddressPostCode)
					KsRow.AddField("AdrLocal", AddressLocal)
					KsRow.AddField("AdrCountry", AddressCountry)
					Dim RowNr As Integer
					' Field names come from ToString("00"), e.g. row 7 becomes "AdrRow07",
					' matching the names SetKsRowData looks for.
					For RowNr = 0 To 9
						KsRow.AddField("AdrRow" & RowNr.ToString("00"), AddressRows(RowNr))
					Next
					For RowNr = 0 To 7
						KsRow.AddField("AdrType" & RowNr.ToString("00"), AddressTypes(RowNr))
					Next
					KsRow.AddField("Locked", IsLocked)
					KsRow.AddField("Deleted", IsDeleted)
					Return True
				End If
			Catch ex As Exception
			End Try
			' Reached when the base call fails or any AddField throws; the row may already hold
			' some fields.
			Return False
		End Function

		Public Overrides Function SetKsRowData(ByVal KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean
			Try
				With KsRow
					' Rows whose "$TDID" is not this record type are refused before anything is
					' changed, compared without regard to case.
					If Not .Field("$TDID").GetString.ToLower = "QuavitoAddrCtrlData".ToLower Then Return False

					If MyBase.SetKsRowData(KsRow) Then
						Dim Idx As Integer
						Dim FldName As String

						' Fields are numbered from 1 to FieldCount and matched by lower-case name,
						' so field order does not matter, unknown fields are skipped and absent
						' fields leave the current value; each value still passes through the
						' property setter and its trimming.
						For Idx = 1 To .FieldCount
							FldName = .Field(Idx).Name.ToLower
							If FldName = "fkClientID".ToLower Then
								AddressOwner = .Field(Idx).GetInt32
							ElseIf FldName = "AdrName".ToLower Then
								AddressName = .Field(Idx).GetString
							ElseIf FldName = "AdrDesc".ToLower Then
								AddressDesc = .Field(Idx).GetString
							ElseIf FldName = "Street".ToLower Then
								AddressStreet = .Field(Idx).GetString
							ElseIf FldName = "PostCode".ToLower Then
								AddressPostCode = .Field(Idx).GetString
							ElseIf FldName = "AdrLocal".ToLower Then
								AddressLocal = .Field(Idx).GetString
							ElseIf FldName = "AdrCountry".ToLower Then
								AddressCountry = .Field(Idx).GetString
							ElseIf FldName = "AdrRow00".ToLower Then
								Me.AddressRows(0) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow01".ToLower Then
								Me.AddressRows(1) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow02".ToLower Then
								Me.AddressRows(2) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow03".ToLower Then
								Me.AddressRows(3) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow04".ToLower Then
								Me.AddressRows(4) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow05".ToLower Then
								Me.AddressRows(5) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow06".ToLower Then
								Me.AddressRows(6) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow07".ToLower Then
								Me.AddressRows(7) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow08".ToLower Then
								Me.AddressRows(8) = .Field(Idx).GetString
							ElseIf FldName = "AdrRow09".ToLower Then
								Me.AddressRows(9) = .Field(Idx).GetString
							ElseIf FldName = "AdrType00".ToLower Then
								Me.AddressTypes(0) = .Field(Idx).GetBoolean
							ElseIf FldName = "AdrType01".ToLower Then
								Me.AddressTypes(1) = .Field(Idx).GetBoolean
							ElseIf FldName = "AdrType02".ToLower Then
								Me.AddressTypes(2) = .Field(Idx).GetBoolean
							ElseIf FldName = "AdrType03".ToLower Then
								Me.AddressTypes(3) = .Field(Idx).GetBoolean
							ElseIf FldName = "AdrType04".ToLower Then
								Me.AddressTypes(4) = .Field(Idx).GetBoolean
							ElseIf FldName = "AdrType05".ToLower Then
								Me.AddressTypes(5) = .Field(Idx).GetBoolean
							ElseIf FldName = "AdrType06".ToLower Then
								Me.AddressTypes(6) = .Field(Idx).GetBoolean
							ElseIf FldName = "AdrType07".ToLower Then
								Me.AddressTypes(7) = .Field(Idx).GetBoolean
							ElseIf FldName = "Locked".ToLower Then
								IsLocked = .Field(Idx).GetBoolean
							ElseIf FldName = "Deleted".ToLower Then
								IsDeleted = .Field(Idx).GetBoolean
							End If
						Next
						Return True
					End If
				End With
			Catch ex As Exception
			End Try
			' Returned when the type check or the base call fails, or a field read throws; fields
			' read before the error stay changed.
			Return False
		End Function

		Public Function MyClone() As QuavitoAddressItem
			SyncLock _thrdObj
				Try
					' Deep copy made by serializing into memory and reading it back; any failure
					' returns Nothing.
					Dim xBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
					Dim ms As New IO.MemoryStream
					xBF.Serialize(ms, Me)
					ms.Position = 0
					Return xBF.Deserialize(ms)
				Catch ex As Exception
					Return Nothing
				End Try
			End SyncLock
		End Function

		Public Function MyCloneStrB64() As String
			SyncLock _thrdObj
				Try
					Dim xBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
					Dim ms As New IO.MemoryStream()
					xBF.Serialize(ms, Me)
					ms.Position = 0
					' ToArray copies the whole buffer no matter where Position is; the resulting
					' text can be turned back into an object with Deserial(String).
					Return System.Convert.ToBase64String(ms.ToArray)
				Catch ex As Exception
					Return String.Empty
				End Try
			End SyncLock
		End Function

		Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoAddressItem
			Try
				' Text that is not valid Base64 throws inside the Try, so the caller gets Nothing.
				Return Deserial(New IO.MemoryStream(System.Convert.FromBase64String(DataB64)))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal Data As Byte()) As QuavitoAddressItem
			Try
				Return Deserial(New IO.MemoryStream(Data))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As QuavitoAddressItem
			Try
				Dim xBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
				' Type lookups during deserialization go through TmxPersonItem.PersonalBinder,
				' which MyClone does not use.
				xBF.Binder = New TmxPersonItem.PersonalBinder
				' Rewinding lets a stream that was just written or partly read be passed in
				' directly.
				MS.Position = 0
				' Deserialize returns Object, which is converted on return; a stream holding
				' another type fails that conversion and yields Nothing.
				Return xBF.Deserialize(MS)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function
#End Region

#Region " Private methods "
		''' <summary>
		''' Creates a fresh element for every array slot with its fixed tag, row n at cSTARTROWS + n
		''' with empty text and flag n at cSTARTTYPS + n set to False; the indexers and both packing
		''' properties rely on these slots being filled.
		''' </summary>
		Private Sub InitValues()
			Dim RowNr As Integer
			For RowNr = _AdrRows.GetLowerBound(0) To _AdrRows.GetUpperBound(0)
				_AdrRows(RowNr) = New KsTlvBinUCStr(cSTARTROWS + RowNr, "")
			Next

			For RowNr = _AdrTypes.GetLowerBound(0) To _AdrTypes.GetUpperBound(0)
				_AdrTypes(RowNr) = New KsTlvBinBoolean(cSTARTTYPS + RowNr, False)
			Next
		End Sub
#End Region


	End Class
End Namespace
