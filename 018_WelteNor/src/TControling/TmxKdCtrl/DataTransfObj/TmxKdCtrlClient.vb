' Holds one client control record: name, ID, validity range, tax numbers, comment and flags, plus
' child collections of addresses, communication entries, comments, time units, vehicles and
' licences. Attributes map the scalar properties to database columns and TLV tags, and their
' setters normalise input before storing it. GetKsRowData and SetKsRowData copy only the scalar
' values to and from a KsDataRow tagged "TmxClntCtrlData", each calling the base class first; the
' child collections are not part of that row. Whole-object copies go through BinaryFormatter:
' MyClone and MyCloneStrB64 serialize under a lock, and the Deserial overloads rebuild an instance
' from Base64, bytes or a stream, returning Nothing on failure.
Imports System.Data
Imports System.Text
Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.Server.Data

Imports Weltenor.Common
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Weltenor.Common.DataAcc.DataTransportClasses.Licences

Imports Weltenor.Common.Tools.Misc


Namespace TControling.TmxKdCtrl.DataTransfObj
<Serializable, TmxHandleTlv(&H10104, KsTlvBinDataTypes.TLVstruct)>
Public Class TmxKdCtrlClient
	Inherits TmxDbAccBase
	Implements ITmxSvrLstHdlrItemTypes

	''' <summary>
	''' TLV tag given to the time-unit collection, both at field initialisation and when the
	''' TimUnits setter replaces Nothing.
	''' </summary>
	Const TIMUNIT_TAG As Integer = &H1000E

	''' <summary>
	''' Lock object for MyClone and MyCloneStrB64, so only one of them serializes this instance at a
	''' time.
	''' </summary>
	Private _thrdObj As Object = New Object
	<TmxGenHashHandle(1)> Private _ClientName As String = String.Empty
	<TmxGenHashHandle(2)> Private _ClientID As String = String.Empty
	<TmxGenHashHandle(3)> Private _ValidFrom As Date
	<TmxGenHashHandle(4)> Private _ValidUpTo As Date
	<TmxGenHashHandle(5)> Private _StNr As String = String.Empty
	<TmxGenHashHandle(6)> Private _UStID As String = String.Empty
	<TmxGenHashHandle(7)> Private _Comment As String = String.Empty
	<TmxGenHashHandle(8)> Private _Locked As Boolean
	<TmxGenHashHandle(9)> Private _IsToEdit As Boolean = True
	<TmxGenHashHandle(10)> Private _Deleted As Boolean = False
	<TmxGenHashHandle(11)> Private _fkMDA As Integer = 0


	Private _IsDataSet As Boolean = False

	Private _Addresses As New TmxAddressItemCol				' Adressen
	Private _Communication As New TmxCommItemCol			' Kommunikation
	Private _Comments As New TmxCommentItemCol				' Kommentare
	''' <summary>
	''' Built with TIMUNIT_TAG and a new TmxTimControlItem; the TimUnits setter rebuilds it the same
	''' way when given Nothing.
	''' </summary>
	Private _TimUnits As New TmxDataCollection(TIMUNIT_TAG, New TmxTimControlItem)
	Private _Cars As New TmxVehicleCol						' Kraftfahrzeuge
	Private _Licences As New TmxLicenceCol

	Private _IsDataGWItem As Boolean = False

	<TmxDbData("ClientName", SqlDbType.NVarChar), TmxHandleTlv(&H10001, KsTlvBinDataTypes.String)>
	Public Property ClientName As String
		Set(value As String)
			_ClientName = StringTrim(value, 128)
		End Set
		Get
			Return _ClientName
		End Get
	End Property

	<TmxDbData("ClientID", SqlDbType.NVarChar), TmxHandleTlv(&H10002, KsTlvBinDataTypes.String)>
	Public Property ClientID As String
		Set(value As String)
			_ClientID = StringTrim(value, 64)
		End Set
		Get
			Return _ClientID
		End Get
	End Property

	<TmxDbData("ValidFrom", SqlDbType.DateTime), TmxHandleTlv(&H10003, KsTlvBinDataTypes.DateTMX)>
	Public Property ValidFrom As Date
		Set(value As Date)
			' Clamps the date to 1/1/1900 through 12/31/2100. For example, 3/5/1850 is stored as
			' 1/1/1900. The clamp runs only in the setter, so _ValidFrom keeps its default Date
			' until the property is assigned.
			Select Case value
				Case < #1/1/1900#
					value = #1/1/1900#
				Case > #12/31/2100#
					value = #12/31/2100#
			End Select

			_ValidFrom = value
		End Set
		Get
			Return _ValidFrom
		End Get
	End Property

	<TmxDbData("ValidUpTo", SqlDbType.DateTime), TmxHandleTlv(&H10004, KsTlvBinDataTypes.DateTMX)>
	Public Property ValidUpTo As Date
		Set(value As Date)
			' Same clamp as ValidFrom: 6/1/2150 is stored as 12/31/2100.
			Select Case value
				Case < #1/1/1900#
					value = #1/1/1900#
				Case > #12/31/2100#
					value = #12/31/2100#
			End Select

			_ValidUpTo = value
		End Set
		Get
			Return _ValidUpTo
		End Get
	End Property

	<TmxDbData("StNr", SqlDbType.NVarChar), TmxHandleTlv(&H10005, KsTlvBinDataTypes.String)>
	Public Property StNr As String
		Set(value As String)
			_StNr = StringTrim(value, 64)
		End Set
		Get
			Return _StNr
		End Get
	End Property

	<TmxDbData("UStID", SqlDbType.NVarChar), TmxHandleTlv(&H10006, KsTlvBinDataTypes.String)>
	Public Property UStID As String
		Set(value As String)
			_UStID = StringTrim(value, 64)
		End Set
		Get
			Return _UStID
		End Get
	End Property

	<TmxDbData("Comment", SqlDbType.NVarChar), TmxHandleTlv(&H10007, KsTlvBinDataTypes.String)>
	Public Property Comment As String
		Set(value As String)
			' In Visual Basic, concatenating with Nothing gives an empty string, so a Nothing
			' input is stored as "" before trimming.
			_Comment = (String.Empty + value).Trim()
		End Set
		Get
			Return _Comment
		End Get
	End Property

	<TmxDbData("IsToEdit", SqlDbType.Bit), TmxHandleTlv(&H10008, KsTlvBinDataTypes.Bool)>
	Public Property IsToEdit As Boolean
		Set(value As Boolean)
			_IsToEdit = value
		End Set
		Get
			Return _IsToEdit
		End Get
	End Property

	<TmxDbData("Locked", SqlDbType.Bit), TmxHandleTlv(&H10009, KsTlvBinDataTypes.Bool)>
	Public Property Locked As Boolean
		Set(value As Boolean)
			_Locked = value
		End Set
		Get
			Return _Locked
		End Get
	End Property

	''' <summary>
	''' Only Deleted carries a database mapping without a TLV tag.
	''' </summary>
	<TmxDbData("Deleted", SqlDbType.Bit)>
	Public Property Deleted As Boolean
		Set(value As Boolean)
			_Deleted = value
		End Set
		Get
			Return _Deleted
		End Get
	End Property

	Public Property Addresses As TmxAddressItemCol
		Set(value As TmxAddressItemCol)
			' Nothing is replaced by an empty collection. Because the field also starts non-empty,
			' the getter never returns Nothing; the same holds for every collection property
			' below.
			If value Is Nothing Then
				_Addresses = New TmxAddressItemCol
			Else
				_Addresses = value
			End If
		End Set
		Get
			Return _Addresses
		End Get
	End Property

	Public Property Communication As TmxCommItemCol
		Set(value As TmxCommItemCol)
			If value Is Nothing Then
				_Communication = New TmxCommItemCol
			Else
				_Communication = value
			End If
		End Set
		Get
			Return _Communication
		End Get
	End Property

	Public Property Comments As TmxCommentItemCol
		Set(value As TmxCommentItemCol)
			If value Is Nothing Then
				_Comments = New TmxCommentItemCol
			Else
				_Comments = value
			End If
		End Set
		Get
			Return _Comments
		End Get
	End Property

	Public Property TimUnits As TmxDataCollection
		Set(value As TmxDataCollection)
			If value Is Nothing Then
				_TimUnits = New TmxDataCollection(TIMUNIT_TAG, New TmxTimControlItem)
			Else
				_TimUnits = value
			End If
		End Set
		Get
			Return _TimUnits
		End Get
	End Property

	Public Property Vehicles As TmxVehicleCol
		Set(value As TmxVehicleCol)
			If value Is Nothing Then
				_Cars = New TmxVehicleCol
			Else
				_Cars = value
			End If
		End Set
		Get
			Return _Cars
		End Get
	End Property

	Public Property Licences As TmxLicenceCol
		Set(value As TmxLicenceCol)
			If value Is Nothing Then
				_Licences = New TmxLicenceCol
			Else
				_Licences = value
			End If
		End Set
		Get
			Return _Licences
		End Get
	End Property


	Public Property fkMDA As Integer
		Set(value As Integer)
			_fkMDA = value
		End Set
		Get
			Return _fkMDA
		End Get
	End Property

	Public Property IsDataSet As Boolean
		Set(value As Boolean)
			_IsDataSet = value
		End Set
		Get
			Return _IsDataSet
		End Get
	End Property

	Public Property IsDataGWEntry As Boolean
		Set(value As Boolean)
			_IsDataGWItem = value
		End Set
		Get
			Return _IsDataGWItem
		End Get
	End Property

	Public Overrides Function GetRowHashCode() As String
		' The whole object is handed to the hashing helper with ActiveEntries, and the result
		' comes back as a Base64 string.
		Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.ActiveEntries)
	End Function

	Public Overrides Function HasDataChanged() As Boolean
		' Compares the RowHash from the base class with a freshly computed hash. RowHash must
		' already hold a hash taken earlier, or every call reports a change.
		Return Not (RowHash.Equals(GetRowHashCode()))
	End Function

	Public Overrides Function GetKsRowData(ByRef KsRow As KsDataRow) As Boolean
		Try
			' Base fields are written first; if the base call fails, no fields from this class are
			' added and the method returns False.
			If MyBase.GetKsRowData(KsRow) Then
				With KsRow
					' Type marker that SetKsRowData checks before it reads anything.
					.AddField("$TDID", "TmxClntCtrlData")
					' fkMDA is stored under the column name "fkTGebID", and SetKsRowData reads it
					' back under that same name.
					.AddField("fkTGebID", fkMDA)
					.AddField("ClientID", ClientID)
					.AddField("ClientName", ClientName)
					.AddField("ValidFrom", ValidFrom)
					.AddField("ValidUpTo", ValidUpTo)
					.AddField("StNr", StNr)
					.AddField("UstID", UStID)
					.AddField("Comment", Comment)
					.AddField("IsToEdit", IsToEdit)
					.AddField("Locked", Locked)
					.AddField("Deleted", Deleted)
				End With

				Return True
			End If

			Return False
		Catch ex As Exception
			' Any exception turns into False, and fields already added to KsRow stay there.
			Return False
		End Try
	End Function

	Public Overrides Function SetKsRowData(KsRow As KsDataRow) As Boolean
		Try

			With KsRow
				' Case-insensitive check of the type marker. A row from another type is rejected
				' before the base data is touched.
				If Not .Field("$TDID").GetString.ToLower = _
						"TmxClntCtrlData".ToLower Then Return False

				If MyBase.SetKsRowData(KsRow) Then
					Dim cnti As Integer

					' Fields are read by index from 1 to FieldCount.
					For cnti = 1 To .FieldCount
						' Names are matched case-insensitively, so "UstID" in the row reaches the
						' UStID property. Unknown names are ignored, and a missing field leaves
						' that property unchanged.
						Select Case .Field(cnti).Name.ToLower
							Case "fkTGebID".ToLower
								' Values go through the property setters, so the date clamp and
								' string trimming apply on load too.
								fkMDA = .Field(cnti).GetInt32
							Case "ClientID".ToLower
								ClientID = .Field(cnti).GetString
							Case "ClientName".ToLower
								ClientName = .Field(cnti).GetString
							Case "ValidFrom".ToLower
								ValidFrom = .Field(cnti).GetDateTime
							Case "ValidUpTo".ToLower
								ValidUpTo = .Field(cnti).GetDateTime
							Case "StNr".ToLower
								StNr = .Field(cnti).GetString
							Case "UstID".ToLower
								UStID = .Field(cnti).GetString
							Case "Comment".ToLower
								Comment = .Field(cnti).GetString
							Case "IsToEdit".ToLower
								IsToEdit = .Field(cnti).GetBoolean
							Case "Locked".ToLower
								Locked = .Field(cnti).GetBoolean
							Case "Deleted".ToLower
								Deleted = .Field(cnti).GetBoolean
						End Select
					Next

					Return True
				End If
			End With

			Return False
		Catch ex As Exception
			' On an exception, properties already assigned in the loop keep their new values.
			Return False
		End Try
	End Function

	Public Function getKey() As String Implements ITmxSvrLstHdlrItemTypes.getKey
		' Gateway entries are keyed by ClientID; all others use the base IDint32 as text.
		If _IsDataGWItem Then
			Return _ClientID
		Else
			Return IDint32.ToString
		End If
	End Function

	Public Function MyClone() As TmxKdCtrlClient
		' Copies via a BinaryFormatter round trip through a MemoryStream. MS.Position must be
		' reset to 0 before Deserialize reads the stream. Any exception yields Nothing.
		SyncLock _thrdObj
			Try
				Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
				Dim MS As New IO.MemoryStream

				bf.Serialize(MS, Me)
				MS.Position = 0
				Return CType(bf.Deserialize(MS), TmxKdCtrlClient)
			Catch ex As Exception
				Return Nothing
			End Try
		End SyncLock
	End Function

	Public Function MyCloneStrB64() As String
		SyncLock _thrdObj
			Try
				Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
				Dim MS As New IO.MemoryStream

				bf.Serialize(MS, Me)
				MS.Position = 0
				' Returns the serialized bytes as Base64, which Deserial(String) accepts. Any
				' failure returns an empty string.
				Return Convert.ToBase64String(MS.ToArray)
			Catch ex As Exception
				Return String.Empty
			End Try
		End SyncLock
	End Function

	Public Shared Function Deserial(ByVal DataB64 As String) As TmxKdCtrlClient
		Try
			' Malformed Base64 makes FromBase64String throw, and this method then returns Nothing.
			Return Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function Deserial(ByVal Data() As Byte) As TmxKdCtrlClient
		Try
			Return Deserial(New IO.MemoryStream(Data))
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

	Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxKdCtrlClient
		Try
			Dim bf As New Runtime.Serialization.Formatters.Binary.BinaryFormatter

			' The stream is rewound first, so a stream the caller has already read or written
			' still deserializes from the start.
			MS.Position = 0
			' Throws, and so returns Nothing, if the stream holds something other than a
			' TmxKdCtrlClient.
			Return CType(bf.Deserialize(MS), TmxKdCtrlClient)
		Catch ex As Exception
			Return Nothing
		End Try
	End Function

End Class
End Namespace
