' Holds an ordered list of TmxTimMonitorItem objects and converts it to and from three forms: a
' binary tag-length-value block (ToTlv and FromTlv, marked by attributes for the TLV handler), a
' keyed parameter string (MakeTransportData and LoadFromTranspData, with items numbered from 1),
' and a BinaryFormatter image used for deep copies and Base64 transport. Reading a BinaryFormatter
' image through Deserial goes through the nested binder, which admits only a fixed list of types.
' TmxTimControlItem, a record of vehicle, licence and server state, reuses that binder and the
' same clone pattern. The loading paths append to the current contents and never clear the list
' first.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.FktHdl

Namespace TimMonitoring

    ''' <summary>
    ''' Serializable so BinaryFormatter can copy it; the ArrayList that CollectionBase keeps
    ''' internally is written along with it, which is why the binder below must admit ArrayList.
    ''' </summary>
    <Serializable()>
    Public Class TmxTimMonitorItemCol
        Inherits CollectionBase
        Implements ITmxTTLVHandler

        ''' <summary>
        ''' Type marker that MakeTransportData writes into the parameter string and
        ''' LoadFromTranspData requires before reading anything; also returned by DexDataType.
        ''' </summary>
        Private Const cDEXTYPE As String = "TmxTimMonitorItemColTmxTLV"
        ''' <summary>
        ''' Tag that FromTlv looks for on each inner TLV entry to recognise a monitor item; it has
        ''' the same value as cTAGID.
        ''' </summary>
        Private Const cNUMTAG As Int32 = &H33300
        ''' <summary>
        ''' Header tag written as the first four bytes of the ToTlv block and compared, on its low
        ''' 24 bits, by FromTlv; also returned by TagNumeric.
        ''' </summary>
        Private Const cTAGID As Int32 = &H33300

        ''' <summary>
        ''' Lock held only by MyClone and MyCloneStrB64, so two clones of the same instance are
        ''' serialized one after the other; Add and Remove do not take it.
        ''' </summary>
        Private _thrdObj As New Object

        Public Sub New()

            MyBase.New()

        End Sub

        ''' <summary>
        ''' Fills the new collection from a parameter string; the Boolean result of the load is
        ''' discarded, so bad input just leaves the collection empty or partly filled.
        ''' </summary>
        Public Sub New(ByVal TmxTlvDataString As String)

            MyBase.New()

            Me.LoadFromTranspData(TmxTlvDataString)

        End Sub


        ''' <summary>
        ''' Returns False instead of throwing on failure; there is no duplicate check, so the same
        ''' item can be added twice and will then be written twice by every export.
        ''' </summary>
        Public Function Add(ByVal TimMonitor As TmxTimMonitorItem) As Boolean

            Try
                MyBase.List.Add(value:=TimMonitor)
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function


        ''' <summary>
        ''' Removes the first entry equal to the argument; CollectionBase throws when the item is
        ''' not in the list or is Nothing, and that is caught here, so False means nothing was
        ''' removed.
        ''' </summary>
        Public Function Remove(ByVal TimMonitor As TmxTimMonitorItem) As Boolean

            Try
                MyBase.List.Remove(value:=TimMonitor)
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' An index below zero or not less than Count throws inside RemoveAt and is reported as
        ''' False.
        ''' </summary>
        Public Function Remove(ByVal Index As Integer) As Boolean

            Try
                MyBase.List.RemoveAt(index:=Index)
                Return True
            Catch ex As Exception
                Return False
            End Try

        End Function


        ''' <summary>
        ''' A bad index or an entry that is not a TmxTimMonitorItem yields Nothing rather than an
        ''' exception, so callers must check for Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxTimMonitorItem

            Get

                Try
                    Return CType(MyBase.List.Item(index:=Index), TmxTimMonitorItem)
                Catch ex As Exception
                    Return Nothing
                End Try

            End Get
        End Property


        ''' <summary>
        ''' Block layout: 4-byte tag, 4-byte length, one fixed byte, then each item's TLV bytes back
        ''' to back, with integers in machine byte order from BitConverter. The length counts only
        ''' the item bytes, not the 9-byte header: two items of 20 and 30 bytes give a length of 50
        ''' and an array of 59 bytes. IsOk reports success; on failure the result is Nothing.
        ''' </summary>
        <TmxInternalToTlv()>
        Private Function ToTlv(ByRef IsOk As Boolean) As Byte()

            Dim MyData As MemoryStream = Nothing
            Dim ReturnData As Byte()

            Try

                MyData = New MemoryStream
                IsOk = True
                ' Zero is written as a placeholder and patched once all items are known.
                Dim dataLength As UInt32 = 0

                MyData.Write(BitConverter.GetBytes(cTAGID), 0, 4)
                MyData.Write(BitConverter.GetBytes(dataLength), 0, 4)
                MyData.WriteByte(value:=&H8F)

                Dim tlvResult As Byte() = Nothing

                ' Items whose conversion returns Nothing or an empty array are skipped silently,
                ' so the block can hold fewer items than the collection.
                For Each ITMD As TmxTimMonitorItem In Me
                    tlvResult = TmxTlvHandler.ToTlv(ITMD, Nothing)
                    If (Not tlvResult Is Nothing) Then
                        If (tlvResult.Length > 0) Then
                            MyData.Write(tlvResult, 0, tlvResult.Length)
                            dataLength += CType(tlvResult.Length, UInt32)
                        End If
                    End If
                Next

                ' Seeks back to the length field; writing four bytes there overwrites the
                ' placeholder without changing the stream length.
                MyData.Position = 4
                MyData.Write(BitConverter.GetBytes(dataLength), 0, 4)
                ' ToArray returns the whole stream regardless of the current Position, so the seek
                ' above does not truncate the result.
                ReturnData = MyData.ToArray

            Catch ex As Exception
                IsOk = False
                ReturnData = Nothing
            Finally
                If (MyData Is Nothing = False) Then
                    With MyData
                        .Close()
                        .Dispose()
                    End With
                End If
            End Try

            Return ReturnData

        End Function


        ''' <summary>
        ''' Reads the layout ToTlv writes: checks the tag, reads the length, skips the fixed byte,
        ''' takes exactly that many bytes and lets the TLV factory split them into entries; each
        ''' entry tagged cNUMTAG becomes a new item appended to this collection, other tags are
        ''' ignored. Returns False on any error.
        ''' </summary>
        <TmxInternalFromTlv()>
        Private Function FromTlv(ByVal Data As Byte()) As Boolean

            Dim MyData As MemoryStream = Nothing
            Dim MyDataLength As UInt32
            Dim MyValue As Int32
            Dim myIsOk As Boolean
            Dim myKSList As KsGenericCollection(Of ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx)
            Dim GlobalCopyData As Byte()
            Dim myVal As TmxTimMonitorItem
            Dim myItem As Object
            Dim myInfoItem As KsTlvBinInfoEx

            Try

                MyData = New MemoryStream(Data)
                ' Four-byte scratch buffer reused for the tag and the length before it is replaced
                ' by the payload buffer.
                GlobalCopyData = New Byte(3) {}

                'Create data package and check package tagid and length
                MyData.Read(GlobalCopyData, 0, 4)
                MyValue = BitConverter.ToInt32(GlobalCopyData, 0)
                ' Only the low 24 bits are compared, so the top byte of the tag field is ignored:
                ' &H01033300 masks to &H33300 and is accepted.
                MyValue = MyValue And &HFFFFFF
                If MyValue <> cTAGID Then Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", MyValue, cTAGID)

                'Read data length
                If MyData.Read(GlobalCopyData, 0, 4) < 4 Then Throw New EndOfStreamException()
                MyDataLength = BitConverter.ToUInt32(GlobalCopyData, 0)

                If MyDataLength > 0 Then
                    ' A length above Int32.MaxValue makes the conversion overflow, which ends in
                    ' the Catch and a False result.
                    GlobalCopyData = New Byte(CType(MyDataLength, Int32) - 1) {}
                    ' Position 9 skips the 4-byte tag, the 4-byte length and the single fixed byte
                    ' that ToTlv writes before the items.
                    MyData.Position = 9
                    If MyData.Read(GlobalCopyData, 0, GlobalCopyData.Length) < GlobalCopyData.Length Then Throw New EndOfStreamException()
                End If

                'INFO-Daten und DATA-Daten in TlvBlock eintragen und Analysieren
                myKSList = New KsTlvBinNativeTypeFactory(GlobalCopyData).AnalyseData(myIsOk)
                If myIsOk = False Then Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")


                'Datenobjekt anlegen und Daten aus TLV-Block übertragen
                For Each myInfoItem In myKSList
                    If myInfoItem.TagID = cNUMTAG Then
                        myVal = New TmxTimMonitorItem
                        myItem = myVal
                        ' myVal keeps the typed reference that gets added, while myItem is the
                        ' Object-typed view handed to the handler together with the whole payload
                        ' and the entry's position information.
                        TmxTlvHandler.FromTlv(GlobalCopyData, myInfoItem, myItem)
                        Me.Add(TimMonitor:=myVal)
                    End If
                Next



                ' Reached only when every entry was processed without an exception.
                Return True


            Catch ex As Exception
                ' Items added before the error stay in the collection, so a failed load can leave
                ' it partly filled.
                Return False
            Finally
                If (MyData Is Nothing = False) Then
                    With MyData
                        .Close()
                        .Dispose()
                    End With
                End If
            End Try

        End Function

        ''' <summary>
        ''' Deep copy by serializing to memory and reading the image straight back; this path does
        ''' not set the restricting binder that Deserial uses. Returns Nothing if any part of the
        ''' graph cannot be serialized.
        ''' </summary>
        Public Function MyClone() As TmxTimMonitorItemCol

            Dim BinForm As BinaryFormatter
            Dim MS As MemoryStream

            SyncLock (_thrdObj)

                Try
                    BinForm = New BinaryFormatter
                    MS = New MemoryStream

                    BinForm.Serialize(serializationStream:=MS, graph:=Me)
                    MS.Position = 0
                    Return CType(BinForm.Deserialize(serializationStream:=MS), TmxTimMonitorItemCol)

                Catch ex As Exception
                    Return Nothing
                End Try

            End SyncLock

        End Function

        ''' <summary>
        ''' Produces the same image as MyClone, encoded as Base64 so it can travel as text;
        ''' Deserial(String) turns it back into a collection. Returns an empty string on failure.
        ''' </summary>
        Public Function MyCloneStrB64() As String

            Dim BinForm As BinaryFormatter
            Dim MS As MemoryStream

            SyncLock (_thrdObj)

                Try
                    BinForm = New BinaryFormatter
                    MS = New MemoryStream

                    BinForm.Serialize(serializationStream:=MS, graph:=Me)
                    MS.Position = 0
                    Return Convert.ToBase64String(MS.ToArray)

                Catch ex As Exception
                    Return String.Empty
                End Try

            End SyncLock

        End Function


        ''' <summary>
        ''' Invalid Base64 throws a FormatException here, which is caught and reported as Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxTimMonitorItemCol
            Try
                Return Deserial(MS:=New MemoryStream(buffer:=Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        Public Shared Function Deserial(ByVal Data As Byte()) As TmxTimMonitorItemCol
            Try
                Return Deserial(MS:=New MemoryStream(buffer:=Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads the stream from its start whatever its current position, through the binder that
        ''' admits only the listed types. An image of another admitted type, such as a
        ''' TmxTimControlItem, passes the binder but fails the cast and also yields Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxTimMonitorItemCol

            Try
                Dim bf As New BinaryFormatter
                bf.Binder = New TimMonitoringColBinder
                MS.Position = 0
                Return CType(bf.Deserialize(serializationStream:=MS), TmxTimMonitorItemCol)

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

        Public ReadOnly Property DexDataType As String Implements ITmxTTLVHandler.DexDataType
            Get
                Return cDEXTYPE
            End Get
        End Property

        ''' <summary>
        ''' Requires the parameter string to carry cDEXTYPE, otherwise returns False and adds
        ''' nothing. Items are read from keys "1", "2", ... until the first missing number, so with
        ''' keys 1, 2 and 4 only two items are read. Entries whose loaded type marker is not the
        ''' item's are skipped but counting goes on, and the result is still True.
        ''' </summary>
        Public Function LoadFromTranspData(ByVal Data As String) As Boolean Implements ITmxTTLVHandler.LoadFromTranspData

            Dim myparams As TmxParameters
            Dim myitem As TmxTimMonitorItem
            Dim myIndex As Int32

            Try

                ' Assigning the function name sets the result up front, so the loop's normal end
                ' returns True unless a later path sets False.
                LoadFromTranspData = True
                myparams = New TmxParameters(Data)
                If myparams.DataType <> cDEXTYPE Then
                    LoadFromTranspData = False
                    Exit Function
                End If

                myIndex = 1
                Do While myparams.ContainsKey(myIndex.ToString)
                    myitem = New TmxTimMonitorItem
                    myitem.LoadFromTranspData(myparams.ParamByName(myIndex.ToString).StringUTF8)
                    If myitem.DexDataType = "TmxTimMonitorItemTmxTLV" Then Add(TimMonitor:=myitem)
                    myIndex += 1
                Loop

            Catch ex As Exception
                LoadFromTranspData = False
            End Try

        End Function

        ''' <summary>
        ''' Writes cDEXTYPE as the data type and each item's own transport string as a UTF-8
        ''' parameter keyed by its 1-based position, the form LoadFromTranspData reads. An empty
        ''' collection gives a string with only the data type; any failure gives an empty string.
        ''' </summary>
        Public Function MakeTransportData() As String Implements ITmxTTLVHandler.MakeTransportData

            Dim myparams As TmxParameters
            Dim myIndex As Int32
            Dim myTmItem As TmxTimMonitorItem

            Try

                myparams = New TmxParameters
                myparams.DataType = cDEXTYPE
                ' Incremented before use, so the first key is "1", which is where
                ' LoadFromTranspData starts counting.
                myIndex = 0
                For Each myTmItem In Me
                    myIndex += 1
                    myparams.Add(New TmxParamItem(myIndex.ToString,
                                                  myTmItem.MakeTransportData,
                                                  TmxParamDataTypes.STRING_AS_UTF8))
                Next

                Return myparams.ToString

            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

        Public ReadOnly Property TagNumeric As Integer Implements ITmxTTLVHandler.TagNumeric
            Get
                Return cTAGID
            End Get
        End Property

        ''' <summary>
        ''' Used by the Deserial of both TimMonitoring collections and of TmxTimControlItem: only
        ''' their collection and item types, the ArrayList inside CollectionBase and System.Object
        ''' may be read.
        ''' </summary>
        Friend NotInheritable Class TimMonitoringColBinder
            Inherits SerializationBinder

            ''' <summary>
            ''' Matches on the full type name only and ignores assemblyName, so a listed name from
            ''' any assembly maps to the local type. Any other name throws a SerializationException,
            ''' which the calling Deserial turns into Nothing.
            ''' </summary>
            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                For Each T As Type In New Type() {GetType(TmxTimMonitorItemCol), GetType(TmxTimMonitorItem), GetType(TmxTimControlItemCol), GetType(TmxTimControlItem), GetType(ArrayList), GetType(Object)}
                    If typeName = T.FullName Then Return T
                Next
                Throw New SerializationException(typeName)
            End Function
        End Class
    End Class


    ''' <summary>
    ''' Serializable record of vehicle, licence and server state for one entry, keyed by its TimTpID
    ''' and TimTpIdNr; it is copied and read back through BinaryFormatter like the collection above.
    ''' </summary>
    <Serializable()>
    Public Class TmxTimControlItem
        Implements ITmxSvrLstHdlrItemTypes

        Private _thrdObj As New Object

        ''' <summary>
        ''' Strings start empty rather than Nothing so Key and the getters never return Nothing; _ID
        ''' and the Date fields are not set and keep their type defaults.
        ''' </summary>
        Public Sub New()

            MyBase.New()
            _TimTpID = String.Empty
            _TimTpIdNr = 0
            _ClientIdx = 0
            _ClientID = String.Empty
            _ClientName = String.Empty
            _VehIdent = String.Empty
            _VehLock = Nothing
            _VehDel = Nothing
            _LicenceNr = String.Empty
            _LicenceID = String.Empty
            _LicenceArea = String.Empty
            _SvrLastAction = String.Empty
            _SvrLastResult = 0
            _SvrLastMsg = String.Empty
            _SvrID = String.Empty
            _SvrAddData = String.Empty
            _SvrAddDataType = String.Empty

        End Sub

        ''' <summary>
        ''' Sets the same defaults as the parameterless constructor, which must be kept in step with
        ''' it, then passes the string to MyDeserialData with AsBase64 True and ignores its return
        ''' value.
        ''' </summary>
        Public Sub New(ByVal ParamDataB64 As String)

            MyBase.New()
            _TimTpID = String.Empty
            _TimTpIdNr = 0
            _ClientIdx = 0
            _ClientID = String.Empty
            _ClientName = String.Empty
            _VehIdent = String.Empty
            _VehLock = Nothing
            _VehDel = Nothing
            _LicenceNr = String.Empty
            _LicenceID = String.Empty
            _LicenceArea = String.Empty
            _SvrLastAction = String.Empty
            _SvrLastResult = 0
            _SvrLastMsg = String.Empty
            _SvrID = String.Empty
            _SvrAddData = String.Empty
            _SvrAddDataType = String.Empty

            Me.MyDeserialData(Data:=ParamDataB64, AsBase64:=True)

        End Sub


        ''' <summary>
        ''' Combines the trimmed id and the number: TimTpID " AB " with TimTpIdNr -3 is stored as
        ''' "AB" and 0, giving "AB/0".
        ''' </summary>
        Public ReadOnly Property Key() As String
            Get
                Return _TimTpID & "/" & _TimTpIdNr.ToString
            End Get
        End Property

        Private _ID As Int32
        Public Property ID() As Int32

            Set(ByVal value As Integer)
                _ID = value
            End Set

            Get
                Return _ID
            End Get
        End Property

        Private _TimTpID As String
        Public Property TimTpID() As String
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so assigning Nothing does not throw; the other trimming setters rely on the same
                ' step.
                _TimTpID = (String.Empty & value).Trim
            End Set
            Get
                Return _TimTpID
            End Get
        End Property


        Private _TimTpIdNr As Int32
        Public Property TimTpIdNr() As Integer
            Set(ByVal value As Integer)
                ' Negative numbers are stored as 0, so the number part of Key is never negative.
                If value < 0 Then value = 0
                _TimTpIdNr = value
            End Set
            Get
                Return _TimTpIdNr
            End Get
        End Property

        Private _TimLastChange As Date
        Public Property TimLastChange() As Date
            Set(ByVal value As Date)
                ' Dates pass through TmxGlobalConsts.DateConditioning before storage; LicenceStart
                ' and LicenceEnd do the same, while ServerLastActionTime is stored as given.
                _TimLastChange = TmxGlobalConsts.DateConditioning(value)
            End Set
            Get
                Return _TimLastChange
            End Get
        End Property

        Private _ClientIdx As Int32
        Public Property ClientIdx() As Integer
            Set(ByVal value As Integer)
                _ClientIdx = value
            End Set
            Get
                Return _ClientIdx
            End Get
        End Property

        Private _ClientID As String
        Public Property ClientID() As String
            Set(ByVal value As String)
                _ClientID = (String.Empty & value).Trim
            End Set
            Get
                Return _ClientID
            End Get
        End Property

        Private _ClientName As String
        Public Property ClientName() As String
            Set(ByVal value As String)
                _ClientName = (String.Empty & value).Trim
            End Set
            Get
                Return _ClientName
            End Get
        End Property

        Private _VehIdent As String
        Public Property VehicleIdent() As String
            Set(ByVal value As String)
                _VehIdent = (String.Empty & value).Trim
            End Set
            Get
                Return _VehIdent
            End Get
        End Property

        Private _VehLock As Boolean
        Public Property VehicleLocked() As Boolean
            Set(ByVal value As Boolean)
                _VehLock = value
            End Set
            Get
                Return _VehLock
            End Get
        End Property

        Private _VehDel As Boolean
        Public Property VehicleDeleted() As Boolean
            Set(ByVal value As Boolean)
                _VehDel = value
            End Set
            Get
                Return _VehDel
            End Get
        End Property

        Private _LicenceNr As String
        Public Property LicenceNr() As String
            Set(ByVal value As String)
                ' Unlike most string setters, LicenceNr and LicenceID are not trimmed; only
                ' Nothing is turned into an empty string.
                _LicenceNr = String.Empty & value
            End Set
            Get
                Return _LicenceNr
            End Get
        End Property

        Private _LicenceID As String
        Public Property LicenceID() As String
            Set(ByVal value As String)
                _LicenceID = String.Empty & value
            End Set
            Get
                Return _LicenceID
            End Get
        End Property

        Private _LicenceStart As Date
        Public Property LicenceStart() As Date
            Set(ByVal value As Date)
                _LicenceStart = TmxGlobalConsts.DateConditioning(value)
            End Set
            Get
                Return _LicenceStart
            End Get
        End Property

        Private _LicenceEnd As Date
        Public Property LicenceEnd() As Date
            Set(ByVal value As Date)
                _LicenceEnd = TmxGlobalConsts.DateConditioning(value)
            End Set
            Get
                Return _LicenceEnd
            End Get
        End Property

        Private _LicenceArea As String
        Public Property LicenceArea() As String
            Set(ByVal value As String)
                _LicenceArea = (String.Empty & value).Trim
            End Set
            Get
                Return _LicenceArea
            End Get
        End Property

        Private _SvrLastAction As String
        Public Property ServerLastAction() As String
            Set(ByVal value As String)
                _SvrLastAction = (String.Empty & value).Trim
            End Set
            Get
                Return _SvrLastAction
            End Get
        End Property

        Private _SvrLastActionTime As Date
        Public Property ServerLastActionTime() As Date
            Set(ByVal value As Date)
                ' Stored exactly as given, without the date conditioning the other Date properties
                ' apply.
                _SvrLastActionTime = value
            End Set
            Get
                Return _SvrLastActionTime
            End Get
        End Property

        Private _SvrLastResult As Integer
        Public Property ServerLastResult() As Integer
            Set(ByVal value As Integer)
                _SvrLastResult = value
            End Set
            Get
                Return _SvrLastResult
            End Get
        End Property

        Private _SvrLastMsg As String
        Public Property ServerLastMessage() As String
            Set(ByVal value As String)
                _SvrLastMsg = (String.Empty & value).Trim
            End Set
            Get
                Return _SvrLastMsg
            End Get
        End Property

        Private _SvrID As String
        Public Property ServerID() As String
            Set(ByVal value As String)
                _SvrID = (String.Empty & value).Trim
            End Set
            Get
                Return _SvrID
            End Get
        End Property

        Private _SvrAddData As String
        Public Property ServerAddData() As String
            Set(ByVal value As String)
                _SvrAddData = (String.Empty & value).Trim
            End Set
            Get
                Return _SvrAddData
            End Get
        End Property


        Private _SvrAddDataType As String
        Public Property ServerAddDataType() As String
            Set(ByVal value As String)
                _SvrAddDataType = (String.Empty & value).Trim
            End Set
            Get
                Return _SvrAddDataType
            End Get
        End Property


        Public Function MySerialData(ByVal AsBase64 As Boolean) As String
            Return String.Empty
        End Function

        Public Function MyDeserialData(ByVal Data As String, ByVal AsBase64 As Boolean) As String
            Return String.Empty
        End Function


        ''' <summary>
        ''' Deep copy by serializing to memory and reading the image back; Nothing if serialization
        ''' fails. Like the collection's MyClone it sets no binder.
        ''' </summary>
        Public Function MyClone() As TmxTimControlItem

            Dim BinForm As BinaryFormatter
            Dim MS As MemoryStream

            SyncLock (_thrdObj)

                Try
                    BinForm = New BinaryFormatter
                    MS = New MemoryStream

                    BinForm.Serialize(serializationStream:=MS, graph:=Me)
                    MS.Position = 0
                    Return CType(BinForm.Deserialize(serializationStream:=MS), TmxTimControlItem)

                Catch ex As Exception
                    Return Nothing
                End Try

            End SyncLock

        End Function

        ''' <summary>
        ''' Base64 text of the same serialized image, read back by Deserial(String); returns an
        ''' empty string on failure.
        ''' </summary>
        Public Function MyCloneStrB64() As String

            Dim BinForm As BinaryFormatter
            Dim MS As MemoryStream

            SyncLock (_thrdObj)

                Try
                    BinForm = New BinaryFormatter
                    MS = New MemoryStream

                    BinForm.Serialize(serializationStream:=MS, graph:=Me)
                    MS.Position = 0
                    Return Convert.ToBase64String(MS.ToArray)

                Catch ex As Exception
                    Return String.Empty
                End Try

            End SyncLock

        End Function


        ''' <summary>
        ''' Same text as the Key property, exposed for the server list handler interface.
        ''' </summary>
        Public Function getKey() As String Implements ITmxSvrLstHdlrItemTypes.getKey
            Return _TimTpID & "/" & _TimTpIdNr.ToString
        End Function

        ''' <summary>
        ''' Invalid Base64 throws a FormatException here, which is caught and reported as Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxTimControlItem
            Try
                Return Deserial(MS:=New MemoryStream(buffer:=Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function


        Public Shared Function Deserial(ByVal Data As Byte()) As TmxTimControlItem
            Try
                Return Deserial(MS:=New MemoryStream(buffer:=Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reuses the collection's binder, whose list includes this type; a stream holding a
        ''' collection passes the binder but fails the cast and yields Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxTimControlItem

            Try
                Dim bf As New BinaryFormatter
                bf.Binder = New TmxTimMonitorItemCol.TimMonitoringColBinder
                MS.Position = 0
                Return CType(bf.Deserialize(serializationStream:=MS), TmxTimControlItem)

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

    End Class

End Namespace
