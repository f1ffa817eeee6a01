' Holds TmxCommentItem objects for a single parent ID and converts them to and from a tagged
' binary block, BinaryFormatter bytes or Base64 text. Add refuses items whose ChildOf differs from
' ParentID, and changing ParentID runs ClearForIDs to drop entries that no longer match. FromTlv
' feeds decoded items through Add, so ParentID has to be set before FromTlv runs or the items are
' dropped. ToTlv writes the header layout that FromTlv reads back.
Imports System.IO
Imports System.Text
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace Personal
	<Serializable()> <TmxCodeInfoAttribute("John Doe", "03.01.2010", "0.1.1", LastChangeDesc:="")> _
	Public Class TmxCommentItemCol
		Inherits System.Collections.CollectionBase


		' ReSharper disable InconsistentNaming
		Private Const cTAGID As Integer = &H30D00

		' ReSharper restore InconsistentNaming

		<NonSerialized()> _
		Private _thrdObj As New Object

		<System.Runtime.Serialization.OnDeserialized()> _
		Private Sub OnDeserializedRestoreLock(ByVal context As System.Runtime.Serialization.StreamingContext)
			_thrdObj = New Object
		End Sub

		''' <summary>
		''' Every stored comment must carry this value in ChildOf. With New() it stays 0, so only
		''' items whose ChildOf is 0 are accepted.
		''' </summary>
		Private _ParentID As Integer = 0
		Private _IsDataSet As Boolean

		Public Sub New()
			MyBase.New()
		End Sub ' New

		Public Sub New( _
			ByVal xParentID As Integer)

			MyBase.New()
			ParentID = xParentID

		End Sub ' New

		''' <summary>
		''' Returns False without adding when ChildOf differs from ParentID or when any exception
		''' occurs, such as a Nothing argument.
		''' </summary>
		Public Function Add( _
			ByVal Comment As TmxCommentItem) As Boolean

			Try

				'We can add only comments for our parent
				If Not (Comment.ChildOf = _ParentID) Then
					Return False
				End If

				List.Add(Comment)
				Return True

			Catch ex As Exception
				Return False
			End Try
		End Function

		Public Function Remove( _
			ByVal Comment As TmxCommentItem) As Boolean

			Try
				List.Remove(Comment)
				Return True

			Catch ex As Exception
				Return False
			End Try

		End Function

		Public Function Remove( _
			ByVal Index As Integer) As Boolean

			Try
				List.RemoveAt(Index)
				Return True

			Catch ex As Exception
				Return False
			End Try

		End Function

		''' <summary>
		''' An index outside 0 to Count-1 gives Nothing instead of an exception.
		''' </summary>
		Default Public ReadOnly Property Item( _
			ByVal Index As Integer) As TmxCommentItem

			Get
				Try
					Return CType(List.Item(Index), TmxCommentItem)
				Catch ex As Exception
					Return Nothing
				End Try
			End Get

		End Property

		Public Property ParentID() As Integer
			Get
				Return _ParentID
			End Get
			Set(ByVal value As Integer)

				'We can only accept comments for a specified parent
				If Not value = _ParentID Then
					_ParentID = value
					ClearForIDs()
				Else
					_ParentID = value
				End If

			End Set
		End Property

		Public Property IsDataSet() As Boolean
			Get
				Return _IsDataSet
			End Get
			Set(ByVal value As Boolean)
				_IsDataSet = value
			End Set
		End Property


		''' <summary>
		''' Writes a 4-byte tag, a 4-byte length placeholder of 0 and a single &amp;H8F byte, then
		''' each item's TLV bytes. It then seeks back to offset 4 and patches in the real length.
		''' </summary>
		<TmxInternalToTlvAttribute()> _
		Private Function ToTlv( _
			ByRef IsOk As Boolean) As Byte()

			Dim ms As MemoryStream = Nothing

			Try
				ms = New MemoryStream
				IsOk = True
				Dim nLen As UInteger = 0
				ms.Write(BitConverter.GetBytes(cTAGID), 0, 4)
				ms.Write(BitConverter.GetBytes(nLen), 0, 4)
				ms.WriteByte(&H8F)

				Dim tlvData As Byte() = Nothing
				' ReSharper disable ConditionIsAlwaysTrueOrFalse
				For Each cmi As TmxCommentItem In Me
					' ReSharper restore ConditionIsAlwaysTrueOrFalse
					tlvData = TmxTlvHandler.ToTlv(cmi, False)
					If Not tlvData Is Nothing Then
						If tlvData.Length Then
							ms.Write(tlvData, 0, tlvData.Length)
							' nLen counts payload bytes only, not the 9-byte header. Items of 20
							' and 30 bytes give nLen 50 and a 59-byte result.
							nLen += CType(tlvData.Length, UInt32)
						End If
					End If
				Next

				ms.Position = 4
				ms.Write(BitConverter.GetBytes(nLen), 0, 4)

				Return ms.ToArray

			Catch ex As Exception
				IsOk = False
				Return Nothing

			Finally
				If Not ms Is Nothing Then
					ms.Close()
					ms.Dispose()
				End If
			End Try

		End Function

		''' <summary>
		''' Returns False on any failure, and items added before the failure stay in the collection.
		''' </summary>
		<TmxInternalFromTlvAttribute()> _
		Private Function FromTlv( _
			ByVal Data As Byte()) As Boolean

			Dim ms As MemoryStream = Nothing

			Try
				ms = New MemoryStream(Data)
				Dim tmp() As Byte

				tmp = New Byte() {0, 0, 0, 0}
				ms.Read(tmp, 0, 4)
				' Only the low 24 bits are compared, so the top byte of the stored tag is ignored.
				Dim tagID As Integer = BitConverter.ToInt32(tmp, 0) And &HFFFFFF

				If Not tagID = cTAGID Then
					Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", tagID, cTAGID)
				End If

				If ms.Read(tmp, 0, 4) < 4 Then Throw New EndOfStreamException()
				Dim nLen As UInteger = BitConverter.ToUInt32(tmp, 0)

				If nLen > 0 Then
					ReDim tmp(CInt(nLen) - 1)
					' Offset 9 skips the tag, the length and the marker byte that ToTlv writes.
					ms.Position = 9
					If ms.Read(tmp, 0, tmp.Length) < tmp.Length Then Throw New EndOfStreamException()
				End If

				Dim TypeFact As New ObleZa.Common.DAP.TlvBinary.KsTlvBinNativeTypeFactory(tmp)
				Dim tlvColl As ObleZa.Common.DAP.TlvBinary.KsGenericCollection(Of ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx)

				Dim bAnaOK As Boolean
				tlvColl = TypeFact.AnalyseData(bAnaOK)

				If Not bAnaOK Then
					Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmcConntextionDict.FromTLV")
				End If

				Dim cmi As TmxCommentItem
				Dim o As Object
				Dim tli As ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx
				For Each tli In tlvColl
					Select Case tli.TagID
						' Only entries tagged &H30C00 become comments. Add silently drops any item
						' whose ChildOf differs from ParentID.
						Case &H30C00
							cmi = New TmxCommentItem
							o = cmi
							TmxTlvHandler.FromTlv(tmp, tli, o)
							Me.Add(cmi)
					End Select
				Next

				Return True

			Catch ex As Exception
				Return False

			Finally
				If Not ms Is Nothing Then
					ms.Close()
					ms.Dispose()
				End If
			End Try

		End Function

		''' <summary>
		''' Each pass scans from the end, removes the first mismatch and starts over, until a pass
		''' removes nothing or the list is empty. Example with parent 5 and ChildOf values 5,7,5,8:
		''' pass one removes index 3, pass two removes index 1, and pass three stops. Exceptions are
		''' swallowed, so the list stays as far as the purge got.
		''' </summary>
		Private Sub ClearForIDs()

			Dim nn As Integer
			Dim changeExists As Boolean
			Try
				Do

					changeExists = False

					For nn = Me.Count - 1 To 0 Step -1
						If Not Me.Item(nn).ChildOf = _ParentID Then
							Me.RemoveAt(nn)
							changeExists = True
							Exit For
						End If
					Next

				Loop Until (Not changeExists) Or (Me.Count = 0)

			Catch ex As Exception

			End Try


		End Sub

		''' <summary>
		''' Makes a deep copy through a BinaryFormatter round trip in memory, under the instance
		''' lock. Returns Nothing on any failure.
		''' </summary>
		Public Function MyClone() As TmxCommentItemCol

			' http://www.codeproject.com/KB/dotnet/objectcopy.aspx?display=PrintAll&fid=388816&df=90&mpp=25&noise=3&sort=Position&view=Quick&select=2348918
			' http://www.codeproject.com/KB/dotnet/objectcopy.aspx

			SyncLock _thrdObj
				Try
					Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
					Dim ms As New System.IO.MemoryStream()

					bf.Serialize(ms, Me)
					ms.Position = 0

					Return CType(bf.Deserialize(ms), TmxCommentItemCol)
				Catch ex As Exception
					Return Nothing
				End Try
			End SyncLock
		End Function

		''' <summary>
		''' Deserial(String) can read this text back. Returns String.Empty on failure.
		''' </summary>
		Public Function MyCloneStrB64() As String

			' http://www.codeproject.com/KB/dotnet/objectcopy.aspx?display=PrintAll&fid=388816&df=90&mpp=25&noise=3&sort=Position&view=Quick&select=2348918
			' http://www.codeproject.com/KB/dotnet/objectcopy.aspx

			SyncLock _thrdObj
				Try
					Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
					Dim ms As New System.IO.MemoryStream()

					bf.Serialize(ms, Me)
					ms.Position = 0

					Return Convert.ToBase64String(ms.ToArray)

				Catch ex As Exception
					Return String.Empty
				End Try
			End SyncLock
		End Function

		''' <summary>
		''' Invalid Base64 and any deserialization error both give Nothing.
		''' </summary>
		Public Shared Function Deserial(ByVal DataB64 As String) As TmxCommentItemCol
			Try
				Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal Data As Byte()) As TmxCommentItemCol
			Try
				Return Deserial(New System.IO.MemoryStream(Data))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxCommentItemCol
			Try
				Dim ret As TmxCommentItemCol
				Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
				bf.Binder = New TmxPersonItem.PersonalBinder

				' Rewinding makes the read start at the beginning, whatever position the caller
				' left. PersonalBinder is installed as the formatter's binder, so type resolution
				' goes through it.
				MS.Position = 0
				ret = CType(bf.Deserialize(MS), TmxCommentItemCol)
				Return ret
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

	End Class
End Namespace
