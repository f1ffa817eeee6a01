' Holds one user record: client key, login and real name, validity window, password hash, expiry
' settings, and edit, lock and delete flags. GetKsRowData and SetKsRowData map these to a
' KsDataRow tagged with $TDID "TmxUserCtrlData", after the base class handles its own fields.
' GetRowHashCode builds a hash through TmxDataAccHashing, and HasDataChanged compares that hash
' with the inherited RowHash. BinaryFormatter members copy the whole object or rebuild it from
' bytes or Base64.
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.DataExchange
Imports ObleZa.Common.DAP.Client
Imports ObleZa.Common.Server.Data
Imports System.Text
Imports System.Xml.Serialization
Imports Weltenor.Common.Base.TmxSystemHandling
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace Personal


	<Serializable()> <TmxCodeInfoAttribute("John Doe", "2010-09-06", "0.2.0", LastChangeDesc:="")> _
	Public Class TmxDbUserItem
		Inherits TmxDbAccBase

		''' <summary>
		''' Not serialized, so a deserialized copy would hold Nothing here. RestoreThrdObj recreates
		''' it, so SyncLock in the clone methods does not fail on Nothing.
		''' </summary>
		<NonSerialized()> _
		Private _thrdObj As New Object

		<System.Runtime.Serialization.OnDeserialized()> _
		Private Sub RestoreThrdObj(ByVal context As System.Runtime.Serialization.StreamingContext)
			_thrdObj = New Object
		End Sub

		''' <summary>
		''' These are the defaults for ValidFrom, ValidUpTo and PwdLastChange, so a new user spans
		''' 1900 to 2100 until real dates are set.
		''' </summary>
		Private Const DATEMIN As Date = #1/1/1900#

		Private Const DATEMAX As Date = #1/1/2100#

		''' <summary>
		''' Each data field except _UsrPwd carries a TmxGenHashHandle number, 1 to 12, in
		''' declaration order.
		''' </summary>
		<TmxGenHashHandle(1)> _
		Private _fkIdClnt As Integer = 0

		<TmxGenHashHandle(2)> _
		Private _UsrName As String = String.Empty

		<TmxGenHashHandle(3)> _
		Private _RealName As String = String.Empty

		<TmxGenHashHandle(4)> _
		Private _ValidFrom As Date = DATEMIN

		<TmxGenHashHandle(5)> _
		Private _ValidUpTo As Date = DATEMAX

		<TmxGenHashHandle(6)> _
		Private _PwdHsh As String = String.Empty

		''' <summary>
		''' Unlike the other fields, this one has no hash handle, and the row mapping neither writes
		''' nor reads it. As a normal field it is still part of binary clones and Base64 output.
		''' </summary>
		Private _UsrPwd As String = String.Empty

		<TmxGenHashHandle(7)> _
		Private _PwdValidDays As Integer = 0

		<TmxGenHashHandle(8)> _
		Private _PwdLastChange As Date = DATEMIN

		<TmxGenHashHandle(9)> _
		Private _IsToEdit As Boolean = True

		<TmxGenHashHandle(10)> _
		Private _Comment As String = String.Empty

		<TmxGenHashHandle(11)> _
		Private _IsLocked As Boolean = False

		<TmxGenHashHandle(12)> _
		Private _Deleted As Boolean = False

		Public Property fkIdClient() As Integer
			Get
				Return _fkIdClnt
			End Get
			Set(ByVal value As Integer)
				_fkIdClnt = value
			End Set
		End Property

		Public Property UserName() As String
			Get
				Return _UsrName
			End Get
			Set(ByVal value As String)
				' Concatenating with String.Empty turns Nothing into "", so Trim cannot fail. For
				' example, "  abc " is stored as "abc".
				_UsrName = (String.Empty & value).Trim
			End Set
		End Property

		Public Property RealName() As String
			Get
				Return _RealName
			End Get
			Set(ByVal value As String)
				_RealName = (String.Empty & value).Trim
			End Set
		End Property

		Public Property ValidFrom() As Date
			Get
				Return _ValidFrom
			End Get
			Set(ByVal value As Date)
				_ValidFrom = value
			End Set
		End Property

		Public Property ValidUpTo() As Date
			Get
				Return _ValidUpTo
			End Get
			Set(ByVal value As Date)
				_ValidUpTo = value
			End Set
		End Property

		Public Property PwdHash() As String
			Get
				Return _PwdHsh
			End Get
			Set(ByVal value As String)
				_PwdHsh = (String.Empty & value).Trim
			End Set
		End Property

		Public Property UserPwd() As String
			Get
				Return _UsrPwd
			End Get
			Set(ByVal value As String)
				_UsrPwd = (String.Empty & value).Trim
			End Set
		End Property

		Public Property PwdValidDays() As Integer
			Get
				Return _PwdValidDays
			End Get
			Set(ByVal value As Integer)
				_PwdValidDays = value
				' Negative values are clamped, so -5 is stored as 0.
				If _PwdValidDays < 0 Then _PwdValidDays = 0
			End Set
		End Property

		Public Property PwdLastChange() As Date
			Get
				Return _PwdLastChange
			End Get
			Set(ByVal value As Date)
				_PwdLastChange = value
			End Set
		End Property

		Public Property IsToEdit() As Boolean
			Get
				Return _IsToEdit
			End Get
			Set(ByVal value As Boolean)
				_IsToEdit = value
			End Set
		End Property

		Public Property Comment() As String
			Get
				Return _Comment
			End Get
			Set(ByVal value As String)
				_Comment = (String.Empty & value).Trim
			End Set
		End Property

		Public Property IsLocked() As Boolean
			Get
				Return _IsLocked
			End Get
			Set(ByVal value As Boolean)
				_IsLocked = value
			End Set
		End Property

		Public Property IsDeleted() As Boolean
			Get
				Return _Deleted
			End Get
			Set(ByVal value As Boolean)
				_Deleted = value
			End Set
		End Property

		''' <summary>
		''' Computed anew on each call by TmxDataAccHashing.GetTmxHashB64 with TmxHashTypes.SHA1.
		''' </summary>
		Public Overrides Function GetRowHashCode() As String
			Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.SHA1)
		End Function

		Public Overrides Function HasDataChanged() As Boolean
			' Returns True when the freshly computed hash no longer equals RowHash, which is
			' inherited from TmxDbAccBase.
			Return Not Me.RowHash.Equals(GetRowHashCode())
		End Function

		Public Overrides Function GetKsRowData( _
			ByRef KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean

			Try
				' The base fields are added first. If the base fails, nothing is added here and
				' False is returned.
				If MyBase.GetKsRowData(KsRow) Then

					' SetKsRowData rejects rows whose $TDID differs. The names UsrNme, Locked and
					' Deleted differ from the property names and must match the Case labels in
					' SetKsRowData.
					KsRow.AddField("$TDID", "TmxUserCtrlData")
					KsRow.AddField("fkIdClnt", fkIdClient)
					KsRow.AddField("UsrNme", UserName)
					KsRow.AddField("RealName", RealName)
					KsRow.AddField("ValidFrom", ValidFrom)
					KsRow.AddField("ValidUpTo", ValidUpTo)
					KsRow.AddField("PwdHash", PwdHash)
					KsRow.AddField("PwdValidDays", PwdValidDays)
					KsRow.AddField("PwdLastChange", PwdLastChange)
					KsRow.AddField("IsToEdit", IsToEdit)
					KsRow.AddField("Comment", Comment)
					KsRow.AddField("Locked", IsLocked)
					KsRow.AddField("Deleted", IsDeleted)
					Return True

				End If

				Return False

			Catch ex As Exception
				Return False
			End Try

		End Function

		Public Overrides Function SetKsRowData( _
			ByVal KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean

			Try

				With KsRow
					' The type check runs before the base reads anything, so a row of another type
					' leaves this object unchanged. The comparison ignores case.
					If Not .Field("$TDID").GetString.ToLower = "TmxUserCtrlData".ToLower Then
						Return False
					End If

					If MyBase.SetKsRowData(KsRow) Then

						' Walks fields 1 to FieldCount and matches names without regard to case.
						' Unknown names, including $TDID and the base fields, fall through. Values
						' pass through the property setters, so trimming and the PwdValidDays
						' clamp apply.
						For i As Integer = 1 To .FieldCount
							Select Case .Field(i).Name.ToLower
								Case "fkIdClnt".ToLower
									Me.fkIdClient = .Field(i).GetInt32()

								Case "UsrNme".ToLower
									Me.UserName = .Field(i).GetString()

								Case "RealName".ToLower
									Me.RealName = .Field(i).GetString()

								Case "ValidFrom".ToLower
									Me.ValidFrom = .Field(i).GetDateTime()

								Case "ValidUpTo".ToLower
									ValidUpTo = .Field(i).GetDateTime()

								Case "PwdHash".ToLower
									PwdHash = .Field(i).GetString

								Case "PwdValidDays".ToLower
									PwdValidDays = .Field(i).GetInt32

								Case "PwdLastChange".ToLower
									PwdLastChange = .Field(i).GetDateTime()

								Case "IsToEdit".ToLower
									IsToEdit = .Field(i).GetBoolean()

								Case "Comment".ToLower
									Comment = .Field(i).GetString()

								Case "Locked".ToLower
									IsLocked = .Field(i).GetBoolean()

								Case "Deleted".ToLower
									IsDeleted = .Field(i).GetBoolean()

							End Select
						Next

						Return True

					End If

				End With

				Return False

			Catch ex As Exception

				' An exception part way through returns False, but fields assigned before it keep
				' their new values.
				Return False

			End Try

		End Function


		''' <summary>
		''' Makes a deep copy through a BinaryFormatter round trip under the instance lock. Returns
		''' Nothing on failure.
		''' </summary>
		Public Function MyClone() As TmxDbUserItem

			' http://www.codeproject.com/KB/dotnet/objectcopy.aspx?display=PrintAll&fid=388816&df=90&mpp=25&noise=3&sort=Position&view=Quick&select=2348918
			' http://www.codeproject.com/KB/dotnet/objectcopy.aspx

			SyncLock _thrdObj
				Try
					Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
					Dim ms As New System.IO.MemoryStream()

					bf.Serialize(ms, Me)
					ms.Position = 0

					Return CType(bf.Deserialize(ms), TmxDbUserItem)
				Catch ex As Exception
					Return Nothing
				End Try
			End SyncLock
		End Function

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
		''' Invalid Base64 and failed deserialization both give Nothing.
		''' </summary>
		Public Shared Function Deserial(ByVal DataB64 As String) As TmxDbUserItem
			Try
				Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal Data As Byte()) As TmxDbUserItem
			Try
				Return Deserial(New System.IO.MemoryStream(Data))
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

		Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxDbUserItem
			Try
				Dim ret As TmxDbUserItem
				Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
				bf.Binder = New TmxPersonItem.PersonalBinder

				' Rewinds so the whole stream is read, whatever position the caller left. The
				' binder from TmxPersonItem resolves types while reading.
				MS.Position = 0
				ret = CType(bf.Deserialize(MS), TmxDbUserItem)
				Return ret
			Catch ex As Exception
				Return Nothing
			End Try
		End Function

	End Class


End Namespace
