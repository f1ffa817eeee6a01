' A serializable data row for the "TmxKonzCtrlData" table, holding integer keys, a clamped date
' range, trimmed strings and lock and delete flags. Every property carries a TLV tag and a hash
' handle on its backing field, and GetRowHashCode hashes the item as a whole. Rows come in either
' as a serialized data line or as a KsDataRow. The string overload of FromKsDataRow parses into a
' temporary KsDataRow and hands it to the row overload, which matches fields by name without
' regard to case. Copies and Base64 transport strings come from BinaryFormatter round trips, and
' the public methods catch exceptions and return False, Nothing or an empty string instead.
Imports WelteNor.Common.DataAcc.TlvHandling
Imports WelteNor.Common.DataAcc.General
Imports WelteNor.Common.DataAcc.DataExchange
Imports WelteNor.Common.DataAcc.Tools
Imports ObleZa.Common.Tools.Misc
Imports WelteNor.Common.Tools.Misc
Imports ObleZa.Common.DAP.TlvBinary

Namespace TControling.TmxKdCtrl.DataTransfObj

    ''' <summary>
    ''' Input Data Type for TmxKonzCtrlData
    ''' </summary>
    <Serializable()> _
     <WelteNor.Common.TmxCodeInfoAttribute("Erik Beispiel", "01.09.2010", "0.1.0", LastChangeDesc:="")> _
     <TmxHandleTlvAttribute(65806, KsTlvBinDataTypes.kbt_capsule)> _
    Public Class TmxKonzCtrlItem
        Inherits TmxDbAccBase

        ''' <summary>
        ''' These bounds are used for clamping by the Von and Bis setters and also serve as
        ''' defaults: Von starts at DATEMIN and Bis at DATEMAX, so a new item spans the whole
        ''' allowed range.
        ''' </summary>
        Private Const DATEMAX As Date = #1/1/2100#
        Private Const DATEMIN As Date = #1/1/1900#

        ' *** Private lock object ***
        Dim _thrdObj As Object = New Object()

#Region "TmxKonzCtrlItem-Props"

        ' *** Public Property "fkClientID" ***
        <TmxGenHashHandle(1)> _
        Private _fkClientID As Integer = 0
        ''' <summary>
        ''' TLV tags on the properties count up from 65537, and the hash handles on the backing
        ''' fields count up from 1. When adding a property, give it a new, unused pair.
        ''' </summary>
        <TmxHandleTlv(65537, KsTlvBinDataTypes.kbt_int32)> _
        Public Property fkClientID() As Integer
            Get
                Return _fkClientID
            End Get
            Set(ByVal value As Integer)
                _fkClientID = value
            End Set
        End Property

        ' *** Public Property "fkTGEb" ***
        <TmxGenHashHandle(2)> _
        Private _fkTGeb As Integer = 0
        <TmxHandleTlv(65538, KsTlvBinDataTypes.kbt_int32)> _
        Public Property fkTGEb() As Integer
            Get
                Return _fkTGeb
            End Get
            Set(ByVal value As Integer)
                _fkTGeb = value
            End Set
        End Property

        ' *** Public Property "Von" ***
        <TmxGenHashHandle(3)> _
        Private _Von As Date = DATEMIN
        <TmxHandleTlv(65539, KsTlvBinDataTypes.kbt_datetime)> _
        Public Property Von() As Date
            Get
                Return _Von
            End Get
            Set(ByVal value As Date)
                ' Example: setting 1/1/1850 stores DATEMIN, and setting 1/1/2100 or any later date
                ' stores exactly DATEMAX because the upper test is >=. Dates in between are stored
                ' unchanged. Von and Bis are clamped independently, and nothing here keeps Von
                ' before Bis.
                If value < DATEMIN Then
                    _Von = DATEMIN
                ElseIf value >= DATEMAX Then
                    _Von = DATEMAX
                Else
                    _Von = value
                End If
            End Set
        End Property

        ' *** Public Property "Bis" ***
        <TmxGenHashHandle(4)> _
        Private _Bis As Date = DATEMAX
        <TmxHandleTlv(65540, KsTlvBinDataTypes.kbt_datetime)> _
        Public Property Bis() As Date
            Get
                Return _Bis
            End Get
            Set(ByVal value As Date)
                ' FromKsDataRow assigns through this setter, so imported dates outside the range
                ' are clamped the same way.
                If value < DATEMIN Then
                    _Bis = DATEMIN
                ElseIf value >= DATEMAX Then
                    _Bis = DATEMAX
                Else
                    _Bis = value
                End If
            End Set
        End Property


        ' *** Public Property "KonzNr" ***
        <TmxGenHashHandle(5)> _
        Private _KonzNr As Integer = 0
        <TmxHandleTlv(65541, KsTlvBinDataTypes.kbt_int32)> _
        Public Property KonzNr() As Integer
            Get
                Return _KonzNr
            End Get
            Set(ByVal value As Integer)
                _KonzNr = value
            End Set
        End Property

        ' *** Public Property "KonzID" ***
        <TmxGenHashHandle(6)> _
        Private _KonzID As String = String.Empty
        <TmxHandleTlv(65542, KsTlvBinDataTypes.kbt_str)> _
        Public Property KonzID() As String
            Get
                Return _KonzID
            End Get
            Set(ByVal value As String)
                ' FromKsDataRow assigns KonzID and VerwBeh through these setters, so imported
                ' values pass through StringTrim with the same limits, 32 here and 64 for VerwBeh.
                _KonzID = TmxTools.StringTrim(value, 32)
            End Set
        End Property

        ' *** Public Property "VerwBeh" ***
        <TmxGenHashHandle(7)> _
        Private _VerwBeh As String = String.Empty
        <TmxHandleTlv(65543, KsTlvBinDataTypes.kbt_str)> _
        Public Property VerwBeh() As String
            Get
                Return _VerwBeh
            End Get
            Set(ByVal value As String)
                _VerwBeh = TmxTools.StringTrim(value, 64)
            End Set
        End Property

        ' *** Public Property "VerwKont" ***
        <TmxGenHashHandle(8)> _
        Private _VerwKont As String = String.Empty
        <TmxHandleTlv(65544, KsTlvBinDataTypes.kbt_str)> _
        Public Property VerwKont() As String
            Get
                Return _VerwKont
            End Get
            Set(ByVal value As String)
                ' Prepending String.Empty turns a Nothing value into "" before Trim, so assigning
                ' Nothing stores an empty string instead of throwing. For example, "  x " is
                ' stored as "x". No length limit is applied here, unlike KonzID and VerwBeh.
                _VerwKont = (String.Empty + value).Trim
            End Set
        End Property

        ' *** Public Property "Bem" ***
        <TmxGenHashHandle(9)> _
        Private _Bem As String = String.Empty
        <TmxHandleTlv(65545, KsTlvBinDataTypes.kbt_str)> _
        Public Property Bem() As String
            Get
                Return _Bem
            End Get
            Set(ByVal value As String)
                ' Bem follows the same rule as VerwKont: Nothing becomes "" and surrounding
                ' whitespace is trimmed, with no length cap.
                _Bem = (String.Empty + value).Trim
            End Set
        End Property

        ' *** Public Property "Locked" ***
        <TmxGenHashHandle(10)> _
        Private _Locked As Boolean = False
        <TmxHandleTlv(65546, KsTlvBinDataTypes.kbt_yesno)> _
        Public Property Locked() As Boolean
            Get
                Return _Locked
            End Get
            Set(ByVal value As Boolean)
                _Locked = value
            End Set
        End Property

        ' *** Public Property "Deleted" ***
        <TmxGenHashHandle(11)> _
        Private _Deleted As Boolean = False
        <TmxHandleTlv(65547, KsTlvBinDataTypes.kbt_yesno)> _
        Public Property Deleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(ByVal value As Boolean)
                _Deleted = value
            End Set
        End Property
#End Region

#Region "TmxDataRow-Interface-Functions"

        ''' <summary>
        ''' Returns a CRC32 hash of the item as Base64 text. HasDataChanged compares this value
        ''' against RowHash.
        ''' </summary>
        Public Overrides Function GetRowHashCode() As String
            Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.TmxHtCrc32)
        End Function

        Public Overrides Function HasDataChanged() As Boolean
            ' RowHash holds the hash read in through FromKsDataRow's "RowHash" field. If any
            ' hashed value has changed since then, the recomputed hash differs and this returns
            ' True.
            Return Not Me.RowHash.Equals(Me.GetRowHashCode())
        End Function

#End Region


#Region "KsDataRow-Interface-Functions"

        ''' <summary>
        ''' Reads TmxKonzCtrlItem Fields from the string-array data-line "| tablename | field1 | field2 | ... |".
        ''' </summary>
        ''' <param name="DataLine">Table data in format "| tablename | field1 | field2 | ... |"</param>
        ''' <param name="IsBase64">Determines if the data line is in Base64-format.</param>
        ''' <param name="HasError">Determines if an error occured from a caller-function.</param>
        ''' <returns>True if successfull.</returns>
        Public Function FromKsDataRow(ByVal DataLine As String, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As Boolean
            ' HasError is passed ByRef to FromDataLine, so the caller sees whatever that call
            ' sets. Exceptions are caught, and the result becomes False.
            Try
                ' *** Create temp KsDataRow for reading data-line ***
                Dim kdrTmp As ObleZa.Common.Server.Data.KsDataRow = New ObleZa.Common.Server.Data.KsDataRow()
                ' *** Deserialize kdrTmp from Transfer-Array ***
                If kdrTmp.FromDataLine(DataLine, IsBase64, HasError) Then
                    ' *** Get Fields into Class-Data ***
                    Return Me.FromKsDataRow(kdrTmp)
                End If
            Catch ex As Exception

            End Try
            ' Reached when FromDataLine returns False or when any exception was caught above.
            Return False
        End Function

        ''' <summary>
        ''' Reads TmxKonzCtrlItem Fields from the KsDataRow.
        ''' </summary>
        ''' <param name="KsRow">Table data as KsDataRow</param>
        ''' <returns>True if successfull.</returns>
        Public Function FromKsDataRow(ByVal KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean
            Try
                ' *** Process kdrTmp-Fields depending on Table ***
                With KsRow
                    ' *** Verify Table-Identification tid == "TmxKonzCtrlData" ***
                    If .Field("$TDID").GetString.ToLower <> "TmxKonzCtrlData".ToLower Then
                        Return False
                    End If
                    ' *** Process Fields ***
                    For ixField As Integer = 1 To .FieldCount
                        ' Both sides are lowercased, so "KONZNR" and "KonzNr" both match. Fields
                        ' are indexed 1 through FieldCount. Unknown names are skipped, and if a
                        ' name appears twice the later field's value wins.
                        Select Case .Field(ixField).Name.ToLower
                            Case "Id".ToLower
                                ' IDint32 and the Row and Data members below are inherited from
                                ' TmxDbAccBase. Only the properties declared in this class apply
                                ' the clamping and trimming rules.
                                Me.IDint32 = .Field(ixField).GetInt32
                            Case "fkClientID".ToLower
                                Me.fkClientID = .Field(ixField).GetInt32
                            Case "fkTGeb".ToLower
                                Me.fkTGEb = .Field(ixField).GetInt32
                            Case "von".ToLower
                                ' Dates from the row pass through the Von and Bis setters. For
                                ' example, a stored 1/1/1800 becomes DATEMIN here.
                                Me.Von = .Field(ixField).GetDateTime
                            Case "bis".ToLower
                                Me.Bis = .Field(ixField).GetDateTime
                            Case "KonzNr".ToLower
                                Me.KonzNr = .Field(ixField).GetInt32
                            Case "KonzID".ToLower
                                Me.KonzID = .Field(ixField).GetString
                            Case "VerwBeh".ToLower
                                Me.VerwBeh = .Field(ixField).GetString
                            Case "VerwKont".ToLower
                                Me.VerwKont = .Field(ixField).GetString
                            Case "Bem".ToLower
                                Me.Bem = .Field(ixField).GetString
                            Case "Locked".ToLower
                                Me.Locked = .Field(ixField).GetBoolean
                            Case "Deleted".ToLower
                                Me.Deleted = .Field(ixField).GetBoolean
                                ' *** "TmxDataRow-Fields: ***
                            Case "RowHash".ToLower
                                Me.RowHash = .Field(ixField).GetString
                            Case "RowState".ToLower
                                Me.RowState = .Field(ixField).GetInt32
                            Case "RowUser".ToLower
                                Me.RowUser = .Field(ixField).GetInt32
                            Case "RowComp".ToLower
                                Me.RowComp = .Field(ixField).GetString
                            Case "RowProg".ToLower
                                Me.RowProg = .Field(ixField).GetString
                            Case "RowTime".ToLower
                                Me.RowTime = .Field(ixField).GetDateTime
                            Case "DataUser".ToLower
                                Me.DataUser = .Field(ixField).GetInt32
                            Case "DataComp".ToLower
                                Me.DataComp = .Field(ixField).GetString
                            Case "DataProg".ToLower
                                Me.DataProg = .Field(ixField).GetString
                            Case "DataTime".ToLower
                                Me.DataTime = .Field(ixField).GetDateTime
                            ' "ResState" is recognized but assigns nothing, so the field is
                            ' consumed with no effect on the item.
                            Case "ResState".ToLower
                        End Select
                    Next ixField
                End With
                ' True means only that the table matched and no read threw. Fields missing from
                ' the row keep their previous values.
                Return True
            Catch ex As Exception
                ' A failure partway through the loop leaves the earlier fields already assigned,
                ' so the item may be partly updated when False is returned.
                Return False
            End Try
        End Function

#End Region

#Region "Binary cloning, serialization and deserialization"

        Public Function MyClone() As TmxKonzCtrlItem
            ' The per-instance lock makes concurrent MyClone and MyCloneStrB64 calls on the same
            ' item run one at a time. The property setters do not take this lock.
            SyncLock _thrdObj
                Try
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    Dim ms As New System.IO.MemoryStream()

                    ' The round trip through serialization yields a separate deep copy that
                    ' includes the base-class state. The stream must be rewound after Serialize,
                    ' because Deserialize reads from the current position, which is the end.
                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    Return CType(bf.Deserialize(ms), TmxKonzCtrlItem)
                Catch ex As Exception
                    ' Callers receive Nothing whenever serialization fails, so the result must be
                    ' checked before use.
                    Return Nothing
                End Try
            End SyncLock
        End Function

        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                    Dim ms As New System.IO.MemoryStream()

                    bf.Serialize(ms, Me)
                    ms.Position = 0
                    ' ToArray returns the whole buffer regardless of Position, and the resulting
                    ' text is the format Deserial(String) accepts.
                    Return Convert.ToBase64String(ms.ToArray())
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function

        Public Shared Function Deserial(ByVal DataB64 As String) As TmxKonzCtrlItem
            Try
                ' Invalid Base64 or a Nothing argument throws inside the Try, so the caller gets
                ' Nothing instead of an exception.
                Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Wraps the bytes in a MemoryStream and delegates to the stream overload, so all three
        ''' overloads share the same decoding and cast.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data() As Byte) As TmxKonzCtrlItem
            Try
                Return Deserial(New System.IO.MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxKonzCtrlItem
            Try
                Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                ' Rewinding lets a stream that was just written or partly read be decoded from its
                ' start. If the payload is a different type, CType throws, and that is caught and
                ' returned as Nothing.
                MS.Position = 0
                Return CType(bf.Deserialize(MS), TmxKonzCtrlItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

    End Class

End Namespace
