Option Explicit On
Option Strict On

Imports ObleZa.Common.DAP
Imports ObleZa.Common.DAP.TlvBinary

Namespace DataExchange

	<Serializable> _
	<TmxCodeInfo("Jan Beispiel", "2010-01-02", "0.9.2", LastChangeDesc:=	"""ContentType"" hinzugefügt, weitere Konstruktoren. Add-Funktion überarbeitet (erweitert)")> _
	Public Class TmxSelectionItemCollection
		Inherits CollectionBase
		Implements TlvHandling.ITmxTlvHdl

		Private _thrdObj As New Object		'SynchFlag für diese Klasse (keine statischen Eigenschaften/Objekte, nur member!)

#Region "Memberfields / Properties"

		Private Const cTAGID As Integer = 198400
		Private _IntLength As UInt32

		Private mEnmTyp As KsTlvBinDataTypes = KsTlvBinDataTypes.KsTlvBinColection

		Private _ContentDesc As New KsTlvBinUCStr(198401, "")
		Private _ContentID As New KsTlvBinUCStr(198402, "")
		Private _ContentType As New KsTlvBinUCStr(198403, "")

		Public Sub New()
			'Memberfelder sind initialisiert
		End Sub

		Public Sub New(ByVal xContentType As String)
			ContentType = xContentType
		End Sub

		Public Sub New(ByVal xContentDesc As String, ByVal xContentID As String)
			ContentDesc = xContentDesc
			ContendID = xContentID
		End Sub

		Public Sub New(ByVal xContentDesc As String, ByVal xContentID As String, ByVal xContentType As String)
			ContentDesc = xContentDesc
			ContendID = xContentID
			ContentType = xContentType
		End Sub


		Public Function Add(Item As TmxSelectionItem) As Boolean
			Try
				Add = True
				If ContentType.Length = 0 Then			 'no Filtering
					List.Add(Item)
					Exit Function
				Else		'Check TYpe Filter
					If (Item.TypeLabel.Length > 0) Then	 'if set, compatnble must answer true
						If ContentType.Equals(Item.TypeLabel) = True Then
							List.Add(Item)
							Exit Function
						End If
					Else														'compatible to old style: TypeLabel not set. now test the TypeID
						If ContentType.Equals(Item.TypeID.ToString) = True Then
							List.Add(Item)
							Exit Function
						End If
					End If
				End If
				Return False
			Catch ex As Exception
				Return False
			End Try
		End Function


		Public Function Remove(Item As TmxSelectionItem) As Boolean
			Try
				List.Remove(Item)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function


		Public Function RemoveAt(Index As Integer) As Boolean
			Try
				List.RemoveAt(Index)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function


		Default Public ReadOnly Property Item(Index As Integer) As TmxSelectionItem
			Get
				Try
					Return CType(List(Index), TmxSelectionItem)
				Catch ex As Exception
					Return Nothing
				End Try

			End Get
		End Property

		Public Property ContentDesc() As String
			Get
				Return _ContentDesc.value
			End Get
			Set(ByVal value As String)
				_ContentDesc.value = (String.Empty & value).Trim
			End Set
		End Property

		Public Property ContendID() As String
			Get
				Return _ContentID.value
			End Get
			Set(ByVal value As String)
				_ContentID.value = String.Empty & value
			End Set
		End Property


		Public Property ContentType() As String
			Get
				Return _ContentType.value
			End Get
			Set(ByVal value As String)
				_ContentType.value = (String.Empty & value).Trim
			End Set
		End Property


		''' <summary>
		''' Liest die gesamte Klasse einschiesslich ihrer Unterkollektionen aus einem TlvBin-Datenstrom ein.
		''' </summary>
		''' <param name="Data">Länge muß mindestens 8 Byte groß sein</param>
		Public Function FromTlv(Data As Byte()) As Boolean Implements TlvHandling.ITmxTlvHdl.FromTlv
			Dim ms As IO.MemoryStream = Nothing
			Try
				ms = New IO.MemoryStream(Data)
				Dim buffer(3) As Byte							'für IDs und Längeninfo
				Dim mIntTagId As Int32
				Dim mLngValueLen As UInt32

				ms.Read(buffer, 0, 4)
				mIntTagId = BitConverter.ToInt32(buffer, 0)
				mIntTagId = mIntTagId And 16777215				'only the lower 24 Bits represent the real TagID

				If mIntTagId <> cTAGID Then Throw New TlvHandling.QuavitoTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", mIntTagId, cTAGID)
				If ms.Read(buffer, 0, 4) < 4 Then Throw New IO.EndOfStreamException()							'Länge des Laufzeit-Wertes
				mLngValueLen = BitConverter.ToUInt32(buffer, 0) ' Eventuell benötigen wir diese Information noch, um zusätzliche Array-Bytes nach dem eigentlichen _Value
				'In mLngValueLen ist auch noch das für die weitere Analyse völlig irrelevante TypeCode-Byte enthalten (es sei denn es wurden mehrere Values geschrieben)
				If mLngValueLen > 0 Then
					buffer = New Byte(CInt(mLngValueLen) - 1) {}	'Puffer muß Value+TypeCodeByte aufnehmen können
					ms.Position = 9
					If ms.Read(buffer, 0, buffer.Length) < buffer.Length Then Throw New IO.EndOfStreamException()
				End If

				Dim mClsFact As New KsTlvBinNativeTypeFactory(buffer)		'zur interen Datenanalyse nutzen wir einen MemberSatz der TypeFactory
				Dim mBlnRes As Boolean
				Dim mClnSubItems As KsGenericCollection(Of KsTlvBinInfoEx) = mClsFact.AnalyseData(mBlnRes)
				If mBlnRes = False Then Throw New TlvHandling.QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmcConntextionDict.FromTLV")

				For Each mIbi As KsTlvBinInfoEx In mClnSubItems
					Select Case mIbi.TagID								'Für die korrekte Eigenschaften-Zuweisung der KsTlvBin-Strukturen 
						Case 198401
							_ContentDesc = New KsTlvBinUCStr(buffer, mIbi)
						Case 198402
							_ContentID = New KsTlvBinUCStr(buffer, mIbi)
						Case 198403
							_ContentType = New KsTlvBinUCStr(buffer, mIbi)
						Case 198144
							Dim mTSI As New TmxSelectionItem()
							TlvHandling.TmxTlvHandler.FromTlv(buffer, mIbi, CObj(mTSI))
							Me.Add(mTSI)
					End Select
				Next
				Return True

			Catch ex As Exception
				Return False
			Finally
				If Not ms Is Nothing Then
					ms.Close() : ms.Dispose()
				End If
			End Try
		End Function


		Public ReadOnly Property TagID As Integer Implements TlvHandling.ITmxTlvHdl.TagID
			Get
				Return TmxSelectionItemCollection.cTAGID
			End Get
		End Property


		''' <summary>
		''' Läßt die gesamte Klasse einschiesslich ihrer Unterkollektionen  als TlvBin-Datenstrom serialisieren.
		''' </summary>
		Public Function ToTlv(ByRef ResultOK As Boolean) As Byte() Implements TlvHandling.ITmxTlvHdl.ToTlv
			Dim ms As IO.MemoryStream = Nothing
			Try
				ms = New IO.MemoryStream

				Dim mLngValueLen As UInt32			'Datenlänge wird nachträglich eingesetzt
				ms.Write(BitConverter.GetBytes(cTAGID), 0, 4)
				ms.Write(BitConverter.GetBytes(mLngValueLen), 0, 4)
				ms.WriteByte(CByte(mEnmTyp)) ' Daten- bzw. Typencode 

				ms.Write(_ContentDesc.GetTlvBytes, 0, CInt(_ContentDesc.TotalLength)) : mLngValueLen += _ContentDesc.TotalLength
				ms.Write(_ContentID.GetTlvBytes, 0, CInt(_ContentID.TotalLength)) : mLngValueLen += _ContentID.TotalLength
				ms.Write(_ContentType.GetTlvBytes, 0, CInt(_ContentType.TotalLength)) : mLngValueLen += _ContentType.TotalLength

				Dim m_bytes As Byte() = Nothing
				For Each ti As TmxSelectionItem In List
					m_bytes = Nothing
					m_bytes = TlvHandling.TmxTlvHandler.ToTlv(ti)
					mLngValueLen += CUInt(m_bytes.Length)
					ms.Write(m_bytes, 0, m_bytes.Length)
				Next

				ms.Position = 4
				ms.Write(BitConverter.GetBytes(mLngValueLen), 0, 4)

				ms.Flush() : ms.Position = 0
				ToTlv = ms.ToArray
				ResultOK = True
			Catch ex As Exception
				Return Nothing
			Finally
				If Not ms Is Nothing Then
					ms.Close() : ms.Dispose()
				End If
			End Try

		End Function


		Public ReadOnly Property TypeID As KsTlvBinDataTypes Implements TlvHandling.ITmxTlvHdl.TypeID
			Get
				Return Me.mEnmTyp
			End Get
		End Property


		Public Function MyClone() As TmxSelectionItemCollection
			SyncLock _thrdObj
				Try
					Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
					Dim MS As New System.IO.MemoryStream()
					BinForm.Serialize(MS, Me)
					MS.Position = 0
					Return _
						CType(BinForm.Deserialize(MS), TmxSelectionItemCollection)

				Catch ex As Exception
					Return Nothing
				End Try
			End SyncLock
		End Function


		Public Function MyCloneStrB64() As String
			SyncLock _thrdObj
				Try
					Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
					Dim MS As New System.IO.MemoryStream()
					BinForm.Serialize(MS, Me)
					MS.Position = 0
					Return Convert.ToBase64String(MS.ToArray)

				Catch ex As Exception
					Return String.Empty
				End Try
			End SyncLock
		End Function


		Public Shared Function Deserial(DataB64 As String) As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
			Try
				Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function


		Public Shared Function Deserial(Data As Byte()) As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
			Try
				Return Deserial(New System.IO.MemoryStream(Data))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(MS As System.IO.MemoryStream) As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
			Try
				Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
				BinForm.Binder = New TmxHistoDataRowBinary.HistoDataRowBinder()
				MS.Position = 0
				Return CType(BinForm.Deserialize(MS), Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

#End Region

	End Class


	<Serializable> _
	<TmxCodeInfo("Jan Beispiel", "2010-09-04", "0.1.5", LastChangeDesc:="")> _
	Public Class TmxDataCollection
		Inherits CollectionBase
		Implements TlvHandling.ITmxTlvHdl

		Private _thrdObj As New Object		'SynchFlag für diese Klasse (keine statischen Eigenschaften/Objekte, nur member!)

#Region "Memberfields / Properties"


		Private _CollectionTag As Integer = 0
		Private _ItemProtoType As Object = Nothing

#End Region

#Region "Konstruktoren"

		Public Sub New()
			'Memberfelder sind initialisiert
		End Sub

		''' <summary>
		''' Konstruktor für TypeChecked-Collection (kann nur eine bestimmte Itemklasse aufnehmen)
		''' </summary>
		Public Sub New(CollectionTag As Integer, ProtoType As Object)
			_CollectionTag = CollectionTag
			_ItemProtoType = ProtoType
		End Sub

#End Region

#Region "Item-Funktionen"

		''' <summary>
		''' Ein Item in die List-Kollektion aufnnehmen. Entweder vom Typ Prototyp sein, oder vom Base-Typ abgeleitet sein. (Kontrolle)
		''' </summary>
		''' <returns>Erfolg der Operation</returns>
		Public Function Add(Item As Object) As Boolean
			Try
				If TlvHandling.TmxTlvHandler.CanTLV(Item) Then
					If Item.GetType.Equals(Me._ItemProtoType.GetType) Then
						List.Add(Item)
						Return True
					End If
				End If
			Catch ex As Exception
				Return False
			End Try
		End Function

		''' <summary>
		''' Ein noch darzustellendes Item aus der List-Kollektion entfernen.
		''' </summary>
		''' <returns>Erfolg der Operation</returns>
		Public Function Remove(Item As Object) As Boolean
			Try
				List.Remove(Item)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function


		''' <summary>
		''' Ein noch darzustellendes Item aus der List-Kollektion nach Index entfernen.
		''' </summary>
		''' <returns>Erfolg der Operation</returns>
		Public Function RemoveAt(Index As Integer) As Boolean
			Try
				List.RemoveAt(Index)
				Return True
			Catch ex As Exception
				Return False
			End Try
		End Function


		''' <summary>
		''' Liefert über den Index das Item zum List-Index
		''' </summary>
		Default Public ReadOnly Property Item(Index As Integer) As Object
			Get
				Try
					Return List(Index)
				Catch ex As Exception
					Return Nothing
				End Try
			End Get
		End Property

#End Region

#Region "ITmxTlvHandler"

		''' <summary>
		'''  Liest die CollectionInstanz aus einem TLV-Datenstrom ein
		''' </summary>
		Public Function FromTlv(Data As Byte()) As Boolean Implements TlvHandling.ITmxTlvHdl.FromTlv
			Dim ms As IO.MemoryStream = Nothing
			Try
				ms = New IO.MemoryStream(Data)
				Dim buffer(3) As Byte							'für IDs und Längeninfo
				Dim mIntTagId As Int32
				Dim mLngValueLen As UInt32
				Dim mTyp As Type

				ms.Read(buffer, 0, 4)
				mIntTagId = BitConverter.ToInt32(buffer, 0)
				mIntTagId = mIntTagId And 16777215				'only the lower 24 Bits represent the real TagID

				If _CollectionTag <> 0 Then
					If mIntTagId <> _CollectionTag Then Throw New TlvHandling.QuavitoTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", mIntTagId, _CollectionTag)
				End If

				If ms.Read(buffer, 0, 4) < 4 Then Throw New IO.EndOfStreamException()							'Länge des Laufzeit-Wertes
				mLngValueLen = BitConverter.ToUInt32(buffer, 0) ' Eventuell benötigen wir diese Information noch, um zusätzliche Array-Bytes nach dem eigentlichen _Value
				'In mLngValueLen ist auch noch das für die weitere Analyse völlig irrelevante TypeCode-Byte enthalten (es sei denn es wurden mehrere Values geschrieben)
				If mLngValueLen > 0 Then
					buffer = New Byte(CInt(mLngValueLen) - 1) {}	'Puffer muß Value+TypeCodeByte aufnehmen können
					ms.Position = 9
					If ms.Read(buffer, 0, buffer.Length) < buffer.Length Then Throw New IO.EndOfStreamException()
				End If

				Dim mClsFact As New KsTlvBinNativeTypeFactory(buffer)		'zur interen Datenanalyse nutzen wir einen MemberSatz der TypeFactory
				Dim mBlnRes As Boolean
				Dim mClnSubItems As KsGenericCollection(Of KsTlvBinInfoEx) = mClsFact.AnalyseData(mBlnRes)
				If mBlnRes = False Then Throw New TlvHandling.QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxDataCollection.FromTLV")

				mTyp = _ItemProtoType.GetType
				For Each mIbi As KsTlvBinInfoEx In mClnSubItems
					Dim mObj As Object = mTyp.Assembly.CreateInstance(mTyp.FullName)
					TlvHandling.TmxTlvHandler.FromTlv(buffer, mIbi, mObj)
					Me.Add(mObj)
				Next
				Return True

			Catch ex As Exception
				Return False
			Finally
				If Not ms Is Nothing Then
					ms.Close() : ms.Dispose()
				End If
			End Try
		End Function

		Public ReadOnly Property TagID As Integer Implements TlvHandling.ITmxTlvHdl.TagID
			Get
				Return _CollectionTag
			End Get
		End Property


		''' <summary>
		''' Läßt die gesamte Klasse einschiesslich ihrer Unterkollektionen  als TlvBin-Datenstrom serialisieren.
		''' </summary>
		Public Function ToTlv(ByRef ResultOK As Boolean) As Byte() Implements TlvHandling.ITmxTlvHdl.ToTlv
			Dim ms As IO.MemoryStream = Nothing
			Try
				ms = New IO.MemoryStream

				Dim mLngValueLen As UInt32			'Datenlänge wird nachträglich eingesetzt
				ms.Write(BitConverter.GetBytes(_CollectionTag), 0, 4)
				ms.Write(BitConverter.GetBytes(mLngValueLen), 0, 4)
				ms.WriteByte(KsTlvBinDataTypes.TLVstruct) ' Daten- bzw. Typencode 

				Dim m_bytes As Byte() = Nothing
				For Each ti As Object In List
					m_bytes = Nothing
					m_bytes = TlvHandling.TmxTlvHandler.ToTlv(ti)
					mLngValueLen += CUInt(m_bytes.Length)
					ms.Write(m_bytes, 0, m_bytes.Length)
				Next

				ms.Position = 4
				ms.Write(BitConverter.GetBytes(mLngValueLen), 0, 4)

				ms.Flush() : ms.Position = 0
				ToTlv = ms.ToArray
				ResultOK = True
			Catch ex As Exception
				Return Nothing
			Finally
				If Not ms Is Nothing Then
					ms.Close() : ms.Dispose()
				End If
			End Try

		End Function


		Public ReadOnly Property TypeID As KsTlvBinDataTypes Implements TlvHandling.ITmxTlvHdl.TypeID
			Get
				Return KsTlvBinDataTypes.KsTlvBinColection
			End Get
		End Property

		Public Function MyClone() As TmxDataCollection
			SyncLock _thrdObj
				Try
					Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
					Dim MS As New System.IO.MemoryStream()
					BinForm.Serialize(MS, Me)
					MS.Position = 0
					Return _
						CType(BinForm.Deserialize(MS), TmxDataCollection)

				Catch ex As Exception
					Return Nothing
				End Try
			End SyncLock
		End Function


		Public Function MyCloneStrB64() As String
			SyncLock _thrdObj
				Try
					Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
					Dim MS As New System.IO.MemoryStream()
					BinForm.Serialize(MS, Me)
					MS.Position = 0
					Return Convert.ToBase64String(MS.ToArray)

				Catch ex As Exception
					Return String.Empty
				End Try
			End SyncLock
		End Function


		Public Shared Function Deserial(DataB64 As String) As Weltenor.Common.DataAcc.DataExchange.TmxDataCollection
			Try
				Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function


		Public Shared Function Deserial(Data As Byte()) As Weltenor.Common.DataAcc.DataExchange.TmxDataCollection
			Try
				Return Deserial(New System.IO.MemoryStream(Data))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(MS As System.IO.MemoryStream) As Weltenor.Common.DataAcc.DataExchange.TmxDataCollection
			Try
				Dim BinForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
				MS.Position = 0
				Return CType(BinForm.Deserialize(MS), Weltenor.Common.DataAcc.DataExchange.TmxDataCollection)
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

#End Region

	End Class

End Namespace
