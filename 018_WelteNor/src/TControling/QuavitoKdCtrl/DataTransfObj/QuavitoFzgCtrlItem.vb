' Holds one record with client, Tim and Konz keys, Kennz, Herst, FzgTyp, a Since/UpTo period, a
' comment and lock/delete flags, and moves it between forms. Data comes in through FromKsDataRow
' from a client data line or KsDataRow. Every value goes through the property setters, so trimming
' and date clamping apply. The row hash built from the fields marked with QuavitoGenHashHandle is
' compared with the stored RowHash to find changes. MyClone, MyCloneStrB64 and the Deserial
' overloads copy the object with BinaryFormatter; MyCloneStrB64 output is meant for
' Deserial(String).
Imports Weltenor.Common.QuavitoDbDataAttribute
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Tools.Misc
Imports ObleZa.Common.DAP.TlvBinary
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common

Namespace TControling.QuavitoKdCtrl.DataTransfObj


#Region "QuavitoFzgCtrlItem"
    <Serializable()> _
 <QuavitoHandleTlvAttribute(&H1010F, KsTlvBinDataTypes.TLVstruct)> _
     <QuavitoCodeInfoAttribute("Jan Beispiel", "01.09.2010", "0.1.0", LastChangeDesc:="")> _
 Public Class QuavitoFzgCtrlItem
        Inherits QuavitoDbAccBase


#Region "Property Variables"
        ''' <summary>
        ''' Lock object for each instance, used only by MyClone and MyCloneStrB64. Property setters
        ''' do not take it, so it only makes clone calls on the same instance wait for each other.
        ''' </summary>
        Dim _thrdObj As New Object
#End Region

#Region "Constants"
        ''' <summary>
        ''' Upper and lower bounds that the Since and UpTo setters force dates into.
        ''' </summary>
        Private Const DATEMAX As Date = #1/1/2100#
        Private Const DATEMIN As Date = #1/1/1900#
#End Region


        ''' <summary>
        ''' The numbers 1 to 13 in QuavitoGenHashHandle run one per field in declaration order. They
        ''' mark which fields GetRowHashCode feeds into the hash.
        ''' </summary>
        <QuavitoGenHashHandle(1)> _
        Private _fkClientID As Integer
        <QuavitoHandleTlvAttribute(&H10001, KsTlvBinDataTypes.Int32)> _
        <QuavitoDbData("fkClientID", SqlDbType.Int)> _
        Public Property fkClientID() As Integer
            Get
                Return _fkClientID
            End Get
            Set(ByVal value As Integer)
                _fkClientID = value
            End Set
        End Property


        <QuavitoGenHashHandle(2)> _
        Private _fkIdTim As Integer
        <QuavitoHandleTlvAttribute(&H10002, KsTlvBinDataTypes.Int32)> _
        <QuavitoDbData("fkIdTim", SqlDbType.Int)> _
        Public Property fkIdTim() As Integer
            Get
                Return _fkIdTim
            End Get
            Set(ByVal value As Integer)
                _fkIdTim = value
            End Set
        End Property

        <QuavitoGenHashHandle(3)> _
        Private _fkIdKonz As Integer
        <QuavitoHandleTlvAttribute(&H10003, KsTlvBinDataTypes.Int32)> _
        <QuavitoDbData("fkIdKonz", SqlDbType.Int)> _
        Public Property fkIdKonz() As Integer
            Get
                Return _fkIdKonz
            End Get
            Set(ByVal value As Integer)
                _fkIdKonz = value
            End Set
        End Property

        <QuavitoGenHashHandle(4)> _
        Private _Kennz As String = String.Empty
        <QuavitoHandleTlvAttribute(&H10004, KsTlvBinDataTypes.String)> _
        <QuavitoDbData("Kennz", SqlDbType.NVarChar)> _
        Public Property Kennz() As String
            Get
                Return _Kennz
            End Get
            Set(ByVal value As String)
                ' The value is passed through QuavitoTools.StringTrim with 16 before it is stored,
                ' and Herst and FzgTyp use 64 the same way. Whatever that call returns is the
                ' stored value, including for values loaded by FromKsDataRow.
                _Kennz = QuavitoTools.StringTrim(value, 16)
            End Set
        End Property


        <QuavitoGenHashHandle(5)> _
        Private _FkHerstId As Integer
        <QuavitoHandleTlvAttribute(&H10005, KsTlvBinDataTypes.Int32)> _
        <QuavitoDbData("fkHerstID", SqlDbType.Int)> _
        Public Property fkHerstID() As Integer
            Get
                Return _FkHerstId
            End Get
            Set(ByVal value As Integer)
                _FkHerstId = value
            End Set
        End Property

        <QuavitoGenHashHandle(6)> _
        Private _Herst As String = String.Empty
        <QuavitoHandleTlvAttribute(&H10006, KsTlvBinDataTypes.String)> _
        <QuavitoDbData("Herst", SqlDbType.NVarChar)> _
        Public Property Herst() As String
            Get
                Return _Herst
            End Get
            Set(ByVal value As String)
                _Herst = QuavitoTools.StringTrim(value, 64)
            End Set
        End Property

        <QuavitoGenHashHandle(7)> _
       Private _FkTypId As Integer
        <QuavitoHandleTlvAttribute(&H10007, KsTlvBinDataTypes.Int32)> _
        <QuavitoDbData("fkTypId", SqlDbType.Int)> _
        Public Property fkTypID() As Integer
            Get
                Return _FkTypId
            End Get
            Set(ByVal value As Integer)
                _FkTypId = value
            End Set
        End Property

        <QuavitoGenHashHandle(8)> _
        Private _FzgTyp As String = String.Empty
        <QuavitoHandleTlvAttribute(&H10008, KsTlvBinDataTypes.String)> _
        <QuavitoDbData("FzgTyp", SqlDbType.NVarChar)> _
        Public Property FzgTyp() As String
            Get
                Return _FzgTyp
            End Get
            Set(ByVal value As String)
                _FzgTyp = QuavitoTools.StringTrim(value, 64)
            End Set
        End Property


        ''' <summary>
        ''' Starts at DATEMIN and _Bis starts at DATEMAX, so a new item covers the whole allowed
        ''' range until values are set.
        ''' </summary>
        <QuavitoGenHashHandle(9)> _
       Private _Von As Date = DATEMIN
        <QuavitoHandleTlvAttribute(&H10009, KsTlvBinDataTypes.Date)> _
        <QuavitoDbData("Von", SqlDbType.DateTime)> _
        Public Property Since() As DateTime
            Get
                Return _Von
            End Get
            Set(ByVal value As DateTime)
                ' Clamps instead of throwing: a value before DATEMIN is stored as DATEMIN, and one
                ' after DATEMAX as DATEMAX. The setters do not check that Since is on or before
                ' UpTo.
                Select Case value
                    Case Is < DATEMIN
                        _Von = DATEMIN
                    Case Is > DATEMAX
                        _Von = DATEMAX
                    Case Else
                        _Von = value
                End Select
            End Set
        End Property

        <QuavitoGenHashHandle(10)> _
       Private _Bis As Date = DATEMAX
        <QuavitoHandleTlvAttribute(&H1000A, KsTlvBinDataTypes.Date)> _
        <QuavitoDbData("Bis", SqlDbType.DateTime)> _
        Public Property UpTo() As DateTime
            Get
                Return _Bis
            End Get
            Set(ByVal value As DateTime)
                Select Case value
                    Case Is < DATEMIN
                        _Bis = DATEMIN
                    Case Is > DATEMAX
                        _Bis = DATEMAX
                    Case Else
                        _Bis = value
                End Select
            End Set
        End Property

        <QuavitoGenHashHandle(11)> _
       Private _Bem As String = String.Empty
        <QuavitoHandleTlvAttribute(&H1000B, KsTlvBinDataTypes.String)> _
        <QuavitoDbData("Bem", SqlDbType.NVarChar)> _
        Public Property Comment() As String
            Get
                Return _Bem
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so assigning Nothing stores "" and does not throw.
                _Bem = (String.Empty + value).Trim
            End Set
        End Property

        <QuavitoGenHashHandle(12)> _
       Private _Locked As Boolean = False
        <QuavitoHandleTlvAttribute(&H1000C, KsTlvBinDataTypes.Boolean)> _
        <QuavitoDbData("Locked", SqlDbType.Bit)> _
        Public Property IsLocked() As Boolean
            Get
                Return _Locked
            End Get
            Set(ByVal value As Boolean)
                _Locked = value
            End Set
        End Property

        <QuavitoGenHashHandle(13)> _
       Private _Deleted As Boolean = False
        <QuavitoHandleTlvAttribute(&H1000D, KsTlvBinDataTypes.Boolean)> _
        <QuavitoDbData("Deleted", SqlDbType.Bit)> _
        Public Property IsDeleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(ByVal value As Boolean)
                _Deleted = value
            End Set
        End Property

#Region "Row-Hash"
        ''' <summary>
        ''' The hash is computed over the current field values each time it is called, never cached.
        ''' Calling it right after a load and storing the result in RowHash sets the baseline that
        ''' HasDataChanged checks against.
        ''' </summary>
        Public Overrides Function GetRowHashCode() As String
            Return QuavitoDataAccHashing.GetQuavitoHashB64(Me, QuavitoHashTypes.GenHash)
        End Function


        ''' <summary>
        ''' True when any hashed field differs from the state RowHash was computed for. RowHash can
        ''' be loaded by FromKsDataRow or set from GetRowHashCode.
        ''' </summary>
        Public Overrides Function HasDataChanged() As Boolean
            Return Not Me.RowHash.Equals(Me.GetRowHashCode)
        End Function
#End Region

#Region "Deserialisierung von Client-Strings"

        ''' <summary>
        ''' Parses a client data line, which may be Base64, into a KsDataRow and then fills this
        ''' item from it. HasError is passed on to KsDataRow.FromDataLine to report on. An
        ''' exception, or a failed parse, returns False.
        ''' </summary>
        Public Function FromKsDataRow(ByVal DataLine As String, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As Boolean
            Try
                Dim RowData As New KsDataRow

                ' Only a successfully parsed row is applied; otherwise no property of this item is
                ' touched.
                If RowData.FromDataLine(DataLine, IsBase64, HasError) Then
                    Return FromKsDataRow(RowData)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Copies matching fields of a KsDataRow into this item's properties and base members.
        ''' Fields missing from the row keep their current values. Names not listed in the Select
        ''' are ignored. If a getter throws partway through, the fields already assigned stay
        ''' changed and the function returns False.
        ''' </summary>
        Public Function FromKsDataRow(ByVal KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean
            Try
                With KsRow
                    ' Rejects rows whose $TDID field is not QuavitoVhclCtrlData, compared ignoring
                    ' case, before any value is assigned.
                    If (.Field("$TDID").GetString.ToLower <> "QuavitoVhclCtrlData".ToLower) Then
                        Return False
                    End If
                    ' Field indexes run from 1 to FieldCount inclusive. Names are lowercased on
                    ' both sides, so for example a field named "VON" still reaches the Since
                    ' setter and gets its clamping.
                    For i = 1 To .FieldCount
                        Select Case .Field(i).Name.ToLower
                            Case "Id".ToLower
                                Me.IDint32 = .Field(i).GetInt32
                            Case "fkClientID".ToLower
                                Me.fkClientID = .Field(i).GetInt32
                            Case "fkIdTim".ToLower
                                Me.fkIdTim = .Field(i).GetInt32
                            Case "fkIdKonz".ToLower
                                Me.fkIdKonz = .Field(i).GetInt32
                            Case "Kennz".ToLower
                                Me.Kennz = .Field(i).GetString
                            Case "fkHerstID".ToLower
                                Me.fkHerstID = .Field(i).GetInt32
                            Case "Herst".ToLower
                                Me.Herst = .Field(i).GetString
                            Case "fzgTyp".ToLower
                                Me.FzgTyp = .Field(i).GetString
                            Case "fkTypID".ToLower
                                Me.fkTypID = .Field(i).GetInt32
                            Case "von".ToLower
                                Me.Since = .Field(i).GetDateTime
                            Case "bis".ToLower
                                Me.UpTo = .Field(i).GetDateTime
                            Case "Bem".ToLower
                                Me.Comment = .Field(i).GetString
                            Case "Locked".ToLower
                                Me.IsLocked = .Field(i).GetBoolean
                            Case "Deleted".ToLower
                                Me.IsDeleted = .Field(i).GetBoolean
                            ' Loading RowHash together with the data lets HasDataChanged later
                            ' tell whether the client sent values that differ from the hash stored
                            ' with them.
                            Case "RowHash".ToLower
                                Me.RowHash = .Field(i).GetString
                            Case "RowState".ToLower
                                Me.RowState = .Field(i).GetInt32
                            Case "RowUser".ToLower
                                Me.RowUser = .Field(i).GetInt32
                            Case "RowComp".ToLower
                                Me.RowComp = .Field(i).GetString
                            Case "RowProg".ToLower
                                Me.RowProg = .Field(i).GetString
                            Case "RowTime".ToLower
                                Me.RowTime = .Field(i).GetDateTime
                            Case "DataUser".ToLower
                                Me.DataUser = .Field(i).GetInt32
                            Case "DataComp".ToLower
                                Me.DataComp = .Field(i).GetString
                            Case "DataProg".ToLower
                                Me.DataProg = .Field(i).GetString
                            Case "DataTime".ToLower
                                Me.DataTime = .Field(i).GetDateTime
                            Case "ResState".ToLower
                        End Select
                    Next
                End With
                ' True means the $TDID matched and every field was read without an exception. It
                ' does not mean every expected field was present.
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region "Deep Cloning"
        ''' <summary>
        ''' Makes a deep copy by serializing the whole object graph into memory and deserializing it
        ''' again. The copy shares no references with this instance. Any serialization failure
        ''' returns Nothing, so callers must check the result.
        ''' </summary>
        Public Function MyClone() As QuavitoFzgCtrlItem
            Dim thisBinaryFormatter As BinaryFormatter
            Dim thisMemoryStream As MemoryStream
            SyncLock _thrdObj
                Try
                    thisBinaryFormatter = New BinaryFormatter
                    thisMemoryStream = New MemoryStream
                    thisBinaryFormatter.Serialize(thisMemoryStream, Me)
                    ' Serialize leaves the stream positioned at its end, so it is rewound before
                    ' Deserialize reads from the start.
                    thisMemoryStream.Position = 0
                    Return CType(thisBinaryFormatter.Deserialize(thisMemoryStream), QuavitoFzgCtrlItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock

        End Function
        ''' <summary>
        ''' Same serialization as MyClone, but returns the bytes as a Base64 string for transport.
        ''' Failure gives an empty string instead of Nothing, and Deserial(String) turns that back
        ''' into an object.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            Dim thisBinaryFormatter As BinaryFormatter
            Dim thisMemoryStream As MemoryStream
            SyncLock _thrdObj
                Try
                    thisBinaryFormatter = New BinaryFormatter
                    thisMemoryStream = New MemoryStream
                    thisBinaryFormatter.Serialize(thisMemoryStream, Me)
                    thisMemoryStream.Position = 0
                    ' ToArray returns the whole buffer regardless of Position, so the string holds
                    ' the complete serialized object.
                    Return Convert.ToBase64String(thisMemoryStream.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock

        End Function
        ''' <summary>
        ''' Reverses MyCloneStrB64. Text that is not valid Base64 makes FromBase64String throw, and
        ''' the caller gets Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoFzgCtrlItem
            Try
                Return Deserial(New MemoryStream(System.Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Wraps the bytes in a MemoryStream and hands them to the stream overload. A Nothing array
        ''' makes the MemoryStream constructor throw, which also yields Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoFzgCtrlItem
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' All Deserial overloads end here. Content that is not a serialized QuavitoFzgCtrlItem
        ''' fails in Deserialize or CType and returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoFzgCtrlItem
            Try
                Dim thisBinaryFormatter As BinaryFormatter

                thisBinaryFormatter = New BinaryFormatter
                ' Rewinds the stream so the caller's current position does not matter.
                ' Deserialization always starts at byte 0.
                MS.Position = 0
                Return CType(thisBinaryFormatter.Deserialize(MS), QuavitoFzgCtrlItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
#End Region

    End Class
#End Region

End Namespace
