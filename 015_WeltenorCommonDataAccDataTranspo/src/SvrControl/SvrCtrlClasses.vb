' Defines serializable data holders for server-control events and a pipe-separated district
' record. TmxTimCtrlEventData carries one event. TmxTimCtrlEventList keeps events in a bounded
' list that drops its oldest entries and takes its TpID/TpIdNr pair from the first item added to
' an empty list. Two nested comparers order events by EventDate or ReceiveDate for List.Sort. Both
' event types copy, serialize and deserialize themselves through BinaryFormatter as raw bytes,
' Base64 text or ISO-8859-1 text, and report failure by returning Nothing or an empty value
' instead of throwing. TmxMDAData converts itself to and from one pipe-separated line through the
' ITmxDataAccItem members.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text

Namespace SvrControl

#Region "TmxTimCtrlEventData -> Represents one event"
    ''' <summary>
    ''' TimControl -> One event with its dates, turnover and server data
    ''' </summary>
    <Serializable()> _
    Public Class TmxTimCtrlEventData

#Region "privateVars"

        Private _EventDate As DateTime
        Private _ReceiveDate As DateTime
        ''' <summary>
        ''' String fields start empty, and their setters trim and turn Nothing into String.Empty, so
        ''' the getters never return Nothing.
        ''' </summary>
        Private _TpID As String = String.Empty
        ''' <summary>
        ''' -1 marks an unset number; the TpIdNr and SeqNr setters fold every negative value into
        ''' this marker.
        ''' </summary>
        Private _TpIdNr As Integer = -1
        Private _EventTypeID As Integer = -1
        Private _EventType As String = String.Empty
        Private _TurnOver As Decimal
        Private _TurnOverCrypt As Boolean = True
        Private _SeqNr As Integer = -1
        Private _RetCode As Integer = -1
        Private _RetMsg As String = String.Empty
        Private _SvrEndPoint As String = String.Empty
        Private _SvrNme As String = String.Empty
        Private _SvrProt As String = String.Empty

#End Region

#Region "CodeFacade"
        Sub New()
            MyBase.New()
        End Sub

        Public Property EventDate() As DateTime
            Get
                Return _EventDate
            End Get
            Set(ByVal value As DateTime)
                _EventDate = value
            End Set
        End Property

        Public Property ReceiveDate() As DateTime
            Get
                Return _ReceiveDate
            End Get
            Set(ByVal value As DateTime)
                _ReceiveDate = value
            End Set
        End Property

        Public Property TpID() As String
            Get
                Return _TpID
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so assigning Nothing never throws; " ab " is stored as "ab".
                _TpID = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property TpIdNr() As Integer
            Get
                Return _TpIdNr
            End Get
            Set(ByVal value As Integer)
                ' Any negative value, e.g. -5, is stored as -1. Zero is kept, although GetKey
                ' treats zero like an unset number.
                If value < 0 Then
                    _TpIdNr = -1
                Else
                    _TpIdNr = value
                End If
            End Set
        End Property

        Public Property EventTypeID() As Integer
            Get
                Return _EventTypeID
            End Get
            Set(ByVal value As Integer)
                _EventTypeID = value
            End Set
        End Property

        Public Property EventType() As String
            Get
                Return _EventType
            End Get
            Set(ByVal value As String)
                _EventType = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property TurnOver() As Decimal
            Get
                Return _TurnOver
            End Get
            Set(ByVal value As Decimal)
                _TurnOver = value
            End Set
        End Property

        Public Property TurnOverCrypt() As Boolean
            Get
                Return _TurnOverCrypt
            End Get
            Set(ByVal value As Boolean)
                _TurnOverCrypt = value
            End Set
        End Property

        Public Property SeqNr() As Integer
            Get
                Return _SeqNr
            End Get
            Set(ByVal value As Integer)
                ' Same clamping as TpIdNr: every negative sequence number collapses to the -1
                ' marker.
                If value < 0 Then
                    _SeqNr = -1
                Else
                    _SeqNr = value
                End If
            End Set
        End Property

        Public Property ReturnCode() As Integer
            Get
                Return _RetCode
            End Get
            Set(ByVal value As Integer)
                _RetCode = value
            End Set
        End Property

        Public Property ReturnMessage() As String
            Get
                Return _RetMsg
            End Get
            Set(ByVal value As String)
                _RetMsg = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property ServerEndPoint() As String
            Get
                Return _SvrEndPoint
            End Get
            Set(ByVal value As String)
                _SvrEndPoint = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property ServerName() As String
            Get
                Return _SvrNme
            End Get
            Set(ByVal value As String)
                _SvrNme = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property ServerProtocoll() As String
            Get
                Return _SvrProt
            End Get
            Set(ByVal value As String)
                _SvrProt = (String.Empty + value).Trim()
            End Set
        End Property

        Public Function GetKey() As String
            ' Both parts must be set, meaning TpID is non-empty and TpIdNr is above zero. The
            ' number is zero-padded to ten digits and the whole key upper-cased, so TpID "ab" with
            ' TpIdNr 42 gives "AB|0000000042".
            If Not String.IsNullOrEmpty(_TpID) And _TpIdNr > 0 Then
                Return (_TpID + "|" + _TpIdNr.ToString("0000000000")).ToUpper()
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Makes a deep copy by serializing this instance to memory and reading it back, so the
        ''' clone shares no references with the original; any serialization failure yields Nothing.
        ''' </summary>
        Public Function MyClone() As TmxTimCtrlEventData
            Dim RetVal As TmxTimCtrlEventData
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream()
                bf.Serialize(ms, Me)
                ' Rewinds so Deserialize reads from the start of the stream that was just written.
                ms.Position = 0
                RetVal = CType(bf.Deserialize(ms), TmxTimCtrlEventData)
                ms.Dispose()
            Catch ex As Exception
                RetVal = Nothing
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Returns the BinaryFormatter image of this instance. On failure it returns an empty
        ''' array, which Deserial(Byte()) turns into Nothing.
        ''' </summary>
        Public Function Serial() As Byte()
            Dim RetVal As Byte()
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream()
                bf.Serialize(ms, Me)
                ms.Position = 0
                ' ToArray copies the whole buffer regardless of Position.
                RetVal = ms.ToArray()
                ms.Dispose()
            Catch ex As Exception
                RetVal = New Byte() {}
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Text form of the same bytes. Base64 suits text-only transports, and ISO-8859-1 maps each
        ''' byte 0 to 255 to exactly one character, so Deserial can recover the bytes unchanged. The
        ''' caller must pass the same flag to Deserial; failure gives an empty string.
        ''' </summary>
        Public Function Serial(ByVal AsBase64 As Boolean) As String
            Dim RetVal As String
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream()
                bf.Serialize(ms, Me)
                ms.Position = 0
                If AsBase64 Then
                    RetVal = Convert.ToBase64String(ms.ToArray())
                Else
                    RetVal = Encoding.GetEncoding("iso-8859-1").GetString(ms.ToArray())
                End If
                ms.Dispose()
            Catch ex As Exception
                RetVal = String.Empty
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Rebuilds an event from bytes made by Serial(). Null data, empty or corrupt data, or a
        ''' stream holding another type all end in the catch and give Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data As Byte()) As TmxTimCtrlEventData
            Dim RetVal As TmxTimCtrlEventData
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream(Data)
                ms.Position = 0
                RetVal = CType(bf.Deserialize(ms), TmxTimCtrlEventData)
                ms.Dispose()
            Catch ex As Exception
                RetVal = Nothing
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' IsBase64 must match the flag used in Serial(AsBase64). Decoding with the wrong one
        ''' either throws inside the Try or yields bytes the formatter rejects, and both give
        ''' Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data As String, ByVal IsBase64 As Boolean) As TmxTimCtrlEventData
            Dim RetVal As TmxTimCtrlEventData
            Try
                Dim bf As BinaryFormatter
                Dim ms As MemoryStream = Nothing
                bf = New BinaryFormatter()
                If IsBase64 Then
                    ms = New MemoryStream(Convert.FromBase64String(Data))
                Else
                    ' ISO-8859-1 maps each character back to one byte, reversing the non-Base64
                    ' text form of Serial.
                    ms = New MemoryStream(Encoding.GetEncoding("iso-8859-1").GetBytes(Data))
                End If
                ms.Position = 0
                RetVal = CType(bf.Deserialize(ms), TmxTimCtrlEventData)
                ms.Dispose()
            Catch ex As Exception
                RetVal = Nothing
            End Try
            Return RetVal
        End Function
#End Region

    End Class
#End Region

#Region "TmxTimCtrlEventList -> Represents multiple events"
    ''' <summary>
    ''' Bounded list of events for one TpID/TpIdNr pair. The pair is copied from the first item
    ''' added to an empty list and cannot be changed afterwards. Each call to the Add below first
    ''' drops the oldest entries so that Count does not exceed MaxListItems.
    ''' </summary>
    <Serializable()> _
    Public Class TmxTimCtrlEventList
        Inherits List(Of TmxTimCtrlEventData)


#Region "privateVars"

        ''' <summary>
        ''' Capacity used by Add; the constructor and MaxListItems replace values below 1 with this
        ''' default of 10.
        ''' </summary>
        Private _maxItems As Integer = 10
        ''' <summary>
        ''' Lock object taken by the Item getter and by Add.
        ''' </summary>
        Private _thrdObj As Object = New Object
        Private _TpId As String = String.Empty
        Private _TpIdNr As Integer = -1

#End Region

#Region "CodeFacade"
        Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' A MaxItems of 0 or less falls back to 10.
        ''' </summary>
        Sub New(ByVal MaxItems As Integer)
            MyBase.New()
            If MaxItems < 1 Then
                _maxItems = 10
            Else
                _maxItems = MaxItems
            End If
        End Sub

        ''' <summary>
        ''' TableProcessingApp -> Gives synchronized access to list items
        ''' </summary>
        ''' <param name="Index">a valid index</param>
        ''' <value>One of the list items refer to index with embedded synchronizing</value>
        ''' <returns>one list item otherwise null (nothing)</returns>
        ''' <remarks>TableProcessingApp -> Synchronized access</remarks>
        Public Overloads ReadOnly Property Item(ByVal Index As Integer) As TmxTimCtrlEventData
            Get
                ' An index outside 0 to Count-1 throws inside the Try and is reported as Nothing
                ' rather than as an exception.
                Try
                    SyncLock _thrdObj
                        Return MyBase.Item(Index)
                    End SyncLock
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' TableProcessingApp -> TpId to operate
        ''' </summary>
        ''' <remarks>TableProcessingApp -> Set can be called once</remarks>
        Public Property TpID() As String
            Get
                Return _TpId
            End Get
            Set(ByVal value As String)
                ' Takes effect only while the stored TpID is empty, so the first non-empty value
                ' sticks; later assignments, including those made by Add, are ignored.
                If String.IsNullOrEmpty(_TpId) Then _TpId = (String.Empty + value).Trim()
            End Set
        End Property

        ''' <summary>
        ''' TableProcessingApp -> TpIdNr to operate
        ''' </summary>
        Public Property TpIdNr() As Integer
            Get
                Return _TpIdNr
            End Get
            Set(ByVal value As Integer)
                ' Accepts a value only while still unset (-1) and only if it is positive. Setting
                ' 5 then 7 leaves 5, and setting 0 first leaves -1.
                If (_TpIdNr < 0) And (value > 0) Then _TpIdNr = value
            End Set
        End Property

        ''' <summary>
        ''' TableProcessingApp -> Max list items
        ''' </summary>
        Public Property MaxListItems() As Integer
            Get
                Return _maxItems
            End Get
            Set(ByVal value As Integer)
                ' Lowering the limit does not trim the list here; the next Add removes the
                ' surplus.
                If value < 1 Then
                    _maxItems = 10
                Else
                    _maxItems = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' TableProcessingApp -> Add list item with embedded synchronizing, first add imply TpId, TpIdNr to instance, remove items with MaxListItems
        ''' </summary>
        Public Overloads Sub Add(ByVal Item As TmxTimCtrlEventData)
            Try
                SyncLock _thrdObj
                    ' Copies the key from the first item of an empty list. Because the properties
                    ' are set-once, this changes TpID/TpIdNr only while they are still unset, so
                    ' after Clear the old key remains.
                    If Me.Count = 0 Then
                        Me.TpID = Item.TpID
                        Me.TpIdNr = Item.TpIdNr
                    End If
                    ' When the list is full, entries are removed from index 0 until one slot is
                    ' free. With a limit of 10 and 10 items, one is removed. If the limit was
                    ' lowered to 3 while 10 items were held, eight are removed and the new item
                    ' makes three.
                    If Me.Count >= _maxItems Then
                        Do
                            Me.RemoveAt(0)
                        Loop Until Me.Count = _maxItems - 1
                    End If
                    MyBase.Add(Item)
                End SyncLock
            Catch ex As Exception
                ' A Nothing item fails at Item.TpID only when the list is empty; that exception is
                ' swallowed and nothing is added. Into a non-empty list Nothing is appended.
                Return
            End Try
        End Sub

        ''' <summary>
        ''' Same key format as TmxTimCtrlEventData.GetKey, so a list and an event with the same
        ''' TpID/TpIdNr yield the same string.
        ''' </summary>
        Public Function GetKey() As String
            If Not String.IsNullOrEmpty(_TpId) And _TpIdNr > 0 Then
                Return (_TpId + "|" + _TpIdNr.ToString("0000000000")).ToUpper()
            Else
                Return String.Empty
            End If
        End Function

        ''' <summary>
        ''' Deep copy through BinaryFormatter that carries the items together with the list's own
        ''' fields; any failure yields Nothing.
        ''' </summary>
        Public Function MyClone() As TmxTimCtrlEventList
            Dim RetVal As TmxTimCtrlEventList
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream()
                bf.Serialize(ms, Me)
                ms.Position = 0
                RetVal = CType(bf.Deserialize(ms), TmxTimCtrlEventList)
                ms.Dispose()
            Catch ex As Exception
                RetVal = Nothing
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Binary image of the whole list with its items; an empty array on failure.
        ''' </summary>
        Public Function Serial() As Byte()
            Dim RetVal As Byte()
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream()
                bf.Serialize(ms, Me)
                ms.Position = 0
                RetVal = ms.ToArray()
                ms.Dispose()
            Catch ex As Exception
                RetVal = New Byte() {}
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Text form of the list's binary image, Base64 or ISO-8859-1 as in the event class; the
        ''' same flag must be used with Deserial.
        ''' </summary>
        Public Function Serial(ByVal AsBase64 As Boolean) As String
            Dim RetVal As String
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream()
                bf.Serialize(ms, Me)
                ms.Position = 0
                If AsBase64 Then
                    RetVal = Convert.ToBase64String(ms.ToArray())
                Else
                    RetVal = Encoding.GetEncoding("iso-8859-1").GetString(ms.ToArray())
                End If
                ms.Dispose()
            Catch ex As Exception
                RetVal = String.Empty
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Rebuilds a list from Serial() bytes. Nothing results from null, corrupt or foreign-type
        ''' data.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data As Byte()) As TmxTimCtrlEventList
            Dim RetVal As TmxTimCtrlEventList
            Try
                Dim bf As New BinaryFormatter()
                Dim ms As New MemoryStream(Data)
                ms.Position = 0
                RetVal = CType(bf.Deserialize(ms), TmxTimCtrlEventList)
                ms.Dispose()
            Catch ex As Exception
                RetVal = Nothing
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' The decoding flag must match the one used by Serial(AsBase64); a mismatch or bad data
        ''' gives Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data As String, ByVal IsBase64 As Boolean) As TmxTimCtrlEventList
            Dim RetVal As TmxTimCtrlEventList
            Try
                Dim bf As BinaryFormatter
                Dim ms As MemoryStream = Nothing
                bf = New BinaryFormatter()
                If IsBase64 Then
                    ms = New MemoryStream(Convert.FromBase64String(Data))
                Else
                    ms = New MemoryStream(Encoding.GetEncoding("iso-8859-1").GetBytes(Data))
                End If
                ms.Position = 0
                RetVal = CType(bf.Deserialize(ms), TmxTimCtrlEventList)
                ms.Dispose()
            Catch ex As Exception
                RetVal = Nothing
            End Try
            Return RetVal
        End Function
#End Region

#Region "subClasses"
        ''' <summary>
        ''' TimControlEvtDte -> Sort event By ascending EvtDate
        ''' </summary>
        ''' <remarks>TimControlEvtDte -> Sort By EvtDate used in list.sort(iCompare)</remarks>
        Public Class SortEvtDteAsc
            Implements IComparer(Of TmxTimCtrlEventData)

#Region "privVars"
            ''' <summary>
            ''' Multiplier applied to the comparison result: 1 keeps ascending order and -1 reverses
            ''' it.
            ''' </summary>
            Private _SortAsc As Integer = 1
#End Region

#Region "codeFacade"
            ''' <summary>
            ''' TimControlEvtDte -> Default
            ''' </summary>
            Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' TimControlEvtDte -> Give sort direction when calling New
            ''' </summary>
            ''' <param name="AscSort"></param>
            Sub New(ByVal AscSort As Boolean)
                ' False selects descending order by turning the multiplier into -1.
                If AscSort Then
                    _SortAsc = 1
                Else
                    _SortAsc = -1
                End If
            End Sub

            ''' <summary>
            ''' TimControlEvtDte -> Sort function
            ''' </summary>
            ''' <param name="x"></param>
            ''' <param name="y"></param>
            ''' <remarks>Compare x,y by EvtDate -> ascending: Return -1 when x&lt;y, 0 when x=y, 1 when x&gt;y; descending reverses the sign</remarks>
            Public Function Compare(ByVal x As TmxTimCtrlEventData, ByVal y As TmxTimCtrlEventData) As Integer Implements System.Collections.Generic.IComparer(Of TmxTimCtrlEventData).Compare
                Dim RetVal As Integer = 0

                ' Nothing sorts before any event. Because the result is multiplied by _SortAsc, a
                ' descending comparer puts Nothing entries last.
                If x Is Nothing Then
                    If y Is Nothing Then RetVal = 0 Else RetVal = -1
                Else
                    ' If x falls on 1 January and y on 2 January, DateTime.Compare returns a
                    ' negative value, so ascending order puts x first; the -1 multiplier flips
                    ' this for descending order.
                    If y Is Nothing Then RetVal = 1 Else RetVal = DateTime.Compare(x.EventDate, y.EventDate)
                End If


                Return RetVal * _SortAsc
            End Function

#End Region
        End Class
        ''' <summary>
        ''' TimControlEvtDte -> Sort event By ascending ReceiveDate
        ''' </summary>
        ''' <remarks>TimControlEvtDte -> Sort By ReceiveDate used in list.sort(iCompare)</remarks>
        Public Class SortRecDteAsc
            Implements IComparer(Of TmxTimCtrlEventData)

#Region "codeFacade"


            ''' <summary>
            ''' TimControlEvtDte -> Compare
            ''' </summary>
            ''' <param name="x">First event</param>
            ''' <param name="y">Second event</param>
            ''' <returns>-1 when x.ReceiveDate &lt; y.ReceiveDate, 0 when equal, +1 when x.ReceiveDate &gt; y.ReceiveDate</returns>
            Public Function Compare(ByVal x As TmxTimCtrlEventData, ByVal y As TmxTimCtrlEventData) As Integer Implements System.Collections.Generic.IComparer(Of TmxTimCtrlEventData).Compare
                ' Always ascending, with no direction option; Nothing sorts before any event.
                Dim RetVal As Integer = 0
                Dim datVal As DateTime
                If x Is Nothing Then
                    If y Is Nothing Then RetVal = 0 Else RetVal = -1
                Else
                    If y Is Nothing Then
                        RetVal = 1
                    Else

                        ' Compares y against x, so the branches read inverted. A y received later
                        ' than x gives -1, placing x first, and an earlier y gives 1.
                        datVal = y.ReceiveDate
                        If datVal > x.ReceiveDate Then
                            RetVal = -1
                        ElseIf datVal = x.ReceiveDate Then
                            RetVal = 0
                        ElseIf datVal < x.ReceiveDate Then
                            RetVal = 1
                        End If

                    End If
                End If


                Return RetVal
            End Function

#End Region
        End Class

#End Region

    End Class
#End Region

End Namespace

Namespace Misc

#Region "GlobalMDAData"
    ''' <summary>
    ''' MDA -> One district record, exchanged as a pipe separated data line
    ''' </summary>
    Public Class TmxMDAData
        Implements ITmxDataAccItem

#Region "privateVars"

        ''' <summary>
        ''' ID is 0 until set. The text fields start empty, and their setters trim and map Nothing
        ''' to empty.
        ''' </summary>
        Private _ID As Integer = 0
        Private _TGeb As String = String.Empty
        Private _TGebKnz As String = String.Empty
        Private _Kommune As String = String.Empty
        Private _BLand As String = String.Empty
        Private _IsDel As Boolean = False

#End Region

#Region "CodeFacade"
        Sub New()
            MyBase.New()
        End Sub

        Public Property ID() As Integer
            Get
                Return _ID
            End Get
            Set(ByVal value As Integer)
                _ID = value
            End Set
        End Property

        Public Property TGeb() As String
            Get
                Return _TGeb
            End Get
            Set(ByVal value As String)
                _TGeb = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property TGebKnz() As String
            Get
                Return _TGebKnz
            End Get
            Set(ByVal value As String)
                _TGebKnz = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property Kommune() As String
            Get
                Return _Kommune
            End Get
            Set(ByVal value As String)
                _Kommune = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property BLand() As String
            Get
                Return _BLand
            End Get
            Set(ByVal value As String)
                _BLand = (String.Empty + value).Trim()
            End Set
        End Property

        Public Property IsDel() As Boolean
            Get
                Return _IsDel
            End Get
            Set(ByVal value As Boolean)
                _IsDel = value
            End Set
        End Property

        ''' <summary>
        ''' Fields are positional: ID|TGeb|TGebKnz|Kommune|BLand|IsDel, so "7|North|N1|Town|BL|1"
        ''' sets ID 7 and IsDel True. Parts beyond the sixth are ignored, and missing trailing parts
        ''' leave those properties unchanged.
        ''' </summary>
        Public Function FromDataLine(ByVal DataLine As String) As Boolean Implements ITmxDataAccItem.FromDataLine
            Dim RetVal As Boolean
            Dim parts As String()
            Dim idx As Integer
            Try
                RetVal = True
                parts = DataLine.Split("|".ToCharArray())
                For idx = 0 To parts.GetUpperBound(0)
                    Select Case idx
                        Case 0
                            ' A non-numeric ID throws into the catch before any other field is
                            ' set, so the result is False and the record is unchanged. A null
                            ' DataLine also ends there, at Split.
                            ID = Integer.Parse(parts(idx))
                        Case 1
                            TGeb = parts(idx)
                        Case 2
                            TGebKnz = parts(idx)
                        Case 3
                            Kommune = parts(idx)
                        Case 4
                            BLand = parts(idx)
                        Case 5
                            ' Only the exact text "1" means deleted; "0", "true" or " 1" all give
                            ' False.
                            IsDel = parts(idx).Equals("1")
                    End Select
                Next
            Catch ex As Exception
                RetVal = False
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Factory for callers working through ITmxDataAccItem that need a fresh, empty record of
        ''' this type.
        ''' </summary>
        Public Function GetNewInstance() As ITmxDataAccItem Implements ITmxDataAccItem.GetNewInstance
            Return New TmxMDAData()
        End Function

        Public Function ToDataLine() As String Implements ITmxDataAccItem.ToDataLine
            ' Passes a throwaway flag, so callers of this overload cannot see whether the
            ' conversion succeeded.
            Return Me.ToDataLine(False)
        End Function

        Public Function ToDataLine(ByRef IsOk As Boolean) As String Implements ITmxDataAccItem.ToDataLine
            Dim RetVal As String
            Dim line As String
            Try
                IsOk = True
                ' Pipes inside text fields become dots, so FromDataLine always splits the line
                ' into exactly six parts. Such values therefore come back with dots instead of
                ' pipes.
                line = _ID.ToString() & "|" & _TGeb.Replace("|", ".") & "|" & _TGebKnz.Replace("|", ".") & "|" & _Kommune.Replace("|", ".") & "|" & _BLand.Replace("|", ".") & "|"
                ' IsDel is written as 1 or 0, which matches the "1" test in FromDataLine.
                If _IsDel Then
                    line &= "1"
                Else
                    line &= "0"
                End If
                RetVal = line
            Catch ex As Exception
                IsOk = False
                RetVal = String.Empty
            End Try
            Return RetVal
        End Function
#End Region

    End Class
#End Region

End Namespace
