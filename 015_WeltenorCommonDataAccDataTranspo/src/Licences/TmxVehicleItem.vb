' Holds a record made of three foreign-key IDs, two more IDs each paired with a text field, a
' Kennz string, a Since/UpTo date range, a comment and lock/delete flags, plus a typed collection
' of such records. Each property carries attributes that give it a TLV tag, a database column and
' a hash slot, so that generic handlers can encode, store and hash it. The setters normalise
' input, so those paths see trimmed strings and dates between 1900 and 2100. Both classes copy
' themselves through BinaryFormatter and rebuild from bytes or Base64 through Deserial, which
' resolves types through the nested TmxVehicleBinder. The collection also writes and reads its own
' TLV container and hands each item to TmxTlvHandler.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text

Imports ObleZa.Common.DAP.TlvBinary

Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Tools.Misc

Imports Weltenor.Common.DataAcc.DataTransportClasses.TimTlv

Namespace Licences
    ''' <summary>
    ''' The container tag 201984 sits directly below the property tags, and the 13 properties use
    ''' consecutive tags 201985 through 201997 in declaration order.
    ''' </summary>
    <Serializable> _
    <TmxHandleTlv(201984, KsTlvBinDataTypes.None Or KsTlvBinDataTypes.cContainerIsTagedItems)> _
    <TmxCodeInfo("John Doe", "2010-09-06", "0.2.0", LastChangeDesc:="")> _
    Public Class TmxVehicleItem
        Inherits TmxDbAccBase

        ''' <summary>
        ''' Per-instance lock that only MyClone and MyCloneStrB64 take. As a plain Object it is
        ''' serialized along with the data, which is why TmxVehicleBinder admits System.Object.
        ''' </summary>
        Private _thrdObj As Object = New Object

        ''' <summary>
        ''' These bounds are applied by the Since and UpTo setters. They also serve as the field
        ''' defaults, so a fresh item spans 1/1/1900 to 1/1/2100.
        ''' </summary>
        Private Const DATEMIN As DateTime = #1/1/1900#
        Private Const DATEMAX As DateTime = #1/1/2100#

#Region " 	  -- Properties --"

        ''' <summary>
        ''' TmxGenHashHandle numbers run from 1 to 13 over the backing fields, one per property,
        ''' which ties in with the hashing described on GetRowHashCode.
        ''' </summary>
        <TmxGenHashHandle(1)> _
        Private _fkClientID As Integer
        <TmxHandleTlv(201985, KsTlvBinDataTypes.cType_I32)> _
        <TmxDbData("fkClientID", SqlDbType.Int)> _
        Public Property fkClientID() As Integer
            Get
                Return _fkClientID
            End Get
            Set(ByVal value As Integer)
                _fkClientID = value
            End Set
        End Property

        <TmxGenHashHandle(2)> _
        Private _fkIdTim As Integer
        <TmxHandleTlv(201986, KsTlvBinDataTypes.cType_I32)> _
        <TmxDbData("fkIdTim", SqlDbType.Int)> _
        Public Property fkIdTim() As Integer
            Get
                Return _fkIdTim
            End Get
            Set(ByVal value As Integer)
                _fkIdTim = value
            End Set
        End Property

        <TmxGenHashHandle(3)> _
        Private _fkIdKonz As Integer
        <TmxHandleTlv(201987, KsTlvBinDataTypes.cType_I32)> _
        <TmxDbData("fkIdKonz", SqlDbType.Int)> _
        Public Property fkIdKonz() As Integer
            Get
                Return _fkIdKonz
            End Get
            Set(ByVal value As Integer)
                _fkIdKonz = value
            End Set
        End Property

        <TmxGenHashHandle(4)> _
        Private _Kennz As String = String.Empty
        <TmxHandleTlv(201988, KsTlvBinDataTypes.cType_Chars)> _
        <TmxDbData("Kennz", SqlDbType.NVarChar)> _
        Public Property Kennz() As String
            Get
                Return _Kennz
            End Get
            Set(ByVal value As String)
                ' StringTrim gets the argument 16 here and 64 for Herst and FzgTyp, while Comment
                ' is only trimmed, with no such argument.
                _Kennz = TmxTools.StringTrim(value, 16)
            End Set
        End Property

        ''' <summary>
        ''' fkHerstID and fkTypID start at -1, whereas the other three ID fields start at the
        ''' Integer default of 0.
        ''' </summary>
        <TmxGenHashHandle(5)> _
        Private _fkHerstID As Integer = -1
        <TmxHandleTlv(201989, KsTlvBinDataTypes.cType_I16)> _
        <TmxDbData("fkHerstID", SqlDbType.Int)> _
        Public Property fkHerstID() As Integer
            Get
                Return _fkHerstID
            End Get
            Set(ByVal value As Integer)
                _fkHerstID = value
            End Set
        End Property

        <TmxGenHashHandle(6)> _
        Private _Herst As String = String.Empty
        <TmxHandleTlv(201990, KsTlvBinDataTypes.cType_Chars)> _
        <TmxDbData("Herst", SqlDbType.NVarChar)> _
        Public Property Herst() As String
            Get
                Return _Herst
            End Get
            Set(ByVal value As String)
                _Herst = TmxTools.StringTrim(value, 64)
            End Set
        End Property

        <TmxGenHashHandle(7)> _
        Private _fkTypID As Integer = -1
        <TmxHandleTlv(201991, KsTlvBinDataTypes.cType_I16)> _
        <TmxDbData("fkTypID", SqlDbType.Int)> _
        Public Property fkTypID() As Integer
            Get
                Return _fkTypID
            End Get
            Set(ByVal value As Integer)
                _fkTypID = value
            End Set
        End Property

        <TmxGenHashHandle(8)> _
        Private _FzgTyp As String = String.Empty
        <TmxHandleTlv(201992, KsTlvBinDataTypes.cType_Chars)> _
        <TmxDbData("FzgTyp", SqlDbType.NVarChar)> _
        Public Property FzgTyp() As String
            Get
                Return _FzgTyp
            End Get
            Set(ByVal value As String)
                _FzgTyp = TmxTools.StringTrim(value, 64)
            End Set
        End Property

        <TmxGenHashHandle(9)> _
        Private _Von As DateTime = DATEMIN
        <TmxHandleTlv(201993, KsTlvBinDataTypes.cType_DateTime)> _
        <TmxDbData("Von", SqlDbType.DateTime)> _
        Public Property Since() As DateTime
            Get
                Return _Von
            End Get
            Set(ByVal value As DateTime)
                ' Out-of-range values are clamped rather than rejected. Setting 1/1/1850 stores
                ' 1/1/1900, setting 5/1/2150 stores 1/1/2100, and anything in between is kept
                ' unchanged. Since is never compared with UpTo, so a Since later than UpTo is
                ' accepted.
                If value < DATEMIN Then
                    _Von = DATEMIN
                ElseIf value > DATEMAX Then
                    _Von = DATEMAX
                Else
                    _Von = value
                End If
            End Set
        End Property

        <TmxGenHashHandle(10)> _
        Private _Bis As DateTime = DATEMAX
        <TmxHandleTlv(201994, KsTlvBinDataTypes.cType_DateTime)> _
        <TmxDbData("Bis", SqlDbType.DateTime)> _
        Public Property UpTo() As DateTime
            Get
                Return _Bis
            End Get
            Set(ByVal value As DateTime)
                ' Clamped the same way as Since, to the range 1/1/1900 through 1/1/2100.
                If value < DATEMIN Then
                    _Bis = DATEMIN
                ElseIf value > DATEMAX Then
                    _Bis = DATEMAX
                Else
                    _Bis = value
                End If
            End Set
        End Property

        <TmxGenHashHandle(11)> _
        Private _Bem As String = String.Empty
        <TmxHandleTlv(201995, KsTlvBinDataTypes.cType_Chars)> _
        <TmxDbData("Bem", SqlDbType.NVarChar)> _
        Public Property Comment() As String
            Get
                Return _Bem
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string before Trim,
                ' so assigning Nothing stores an empty string instead of throwing.
                _Bem = (String.Empty & value).Trim
            End Set
        End Property

        <TmxGenHashHandle(12)> _
        Private _Locked As Boolean = False
        <TmxHandleTlv(201996, KsTlvBinDataTypes.cType_Boolean)> _
        <TmxDbData("Locked", SqlDbType.Bit)> _
        Public Property IsLocked() As Boolean
            Get
                Return _Locked
            End Get
            Set(ByVal value As Boolean)
                _Locked = value
            End Set
        End Property

        <TmxGenHashHandle(13)> _
        Private _Deleted As Boolean = False
        <TmxHandleTlv(201997, KsTlvBinDataTypes.cType_Boolean)> _
        <TmxDbData("Deleted", SqlDbType.Bit)> _
        Public Property IsDeleted() As Boolean
            Get
                Return _Deleted
            End Get
            Set(ByVal value As Boolean)
                _Deleted = value
            End Set
        End Property

#End Region



        Public Sub New()
        End Sub

        ''' <summary>
        ''' Goes through the property setter, which stores the value unchanged.
        ''' </summary>
        Public Sub New(ByVal ClientID As Integer)
            fkClientID = ClientID
        End Sub

        ''' <summary>
        ''' Return the Hash (Base64-String) of the Properties marked with the TmxGenHashHandleAttribute
        ''' </summary>
        ''' <returns>String (Base64-Encoded) (use method Convert.FromBase64String(Hash) to get back the bytes form of the hash)</returns>
        Public Overrides Function GetRowHashCode() As String
            ' SHA1 is selected, and the result comes back as Base64 text so that HasDataChanged
            ' can compare it as a string against RowHash.
            Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.SHA1)
        End Function

        Public Overrides Function HasDataChanged() As Boolean
            Dim bRet As Boolean = True

            ' Compares the inherited RowHash with a hash of the current field values. The initial
            ' True is always overwritten, so the result is simply whether the two strings differ.
            bRet = Not RowHash.Equals(GetRowHashCode)

            Return bRet
        End Function


        Public Function MyClone() As TmxVehicleItem
            Dim MyRes As TmxVehicleItem

            ' Serializing and then deserializing in memory gives a deep copy with its own field
            ' values and a new lock object. No binder is set here, unlike in Deserial. Any
            ' exception returns Nothing.
            SyncLock (_thrdObj)
                Try
                    Dim binfor As New BinaryFormatter
                    Dim FStream As New MemoryStream

                    binfor.Serialize(FStream, Me)
                    FStream.Position = 0

                    MyRes = CType(binfor.Deserialize(FStream), TmxVehicleItem)
                Catch ex As Exception
                    MyRes = Nothing
                End Try
            End SyncLock

            Return MyRes
        End Function

        ''' <summary>
        ''' serialize the object (with protected section) and returns the data as an Base64 string
        ''' </summary>
        Public Function MyCloneStrB64() As String
            Dim MyRes As String

            SyncLock (_thrdObj)
                Try
                    Dim binfor As New BinaryFormatter
                    Dim FStream As New MemoryStream

                    binfor.Serialize(FStream, Me)
                    FStream.Position = 0

                    ' ToArray returns the whole stream content regardless of Position, so the
                    ' reset above does not change the result. This output is what Deserial(String)
                    ' accepts. On failure the method returns String.Empty.
                    MyRes = Convert.ToBase64String(FStream.ToArray)
                Catch ex As Exception
                    MyRes = String.Empty
                End Try
            End SyncLock

            Return MyRes
        End Function

        Public Shared Function Deserial(ByVal DataB64 As String) As TmxVehicleItem
            Dim MyRes As TmxVehicleItem

            Try
                ' Invalid Base64 throws inside FromBase64String and is caught here. That gives
                ' Nothing, the same as any deserialization failure.
                MyRes = Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                MyRes = Nothing
            End Try

            Return MyRes
        End Function

        Public Shared Function Deserial(ByVal Data() As Byte) As TmxVehicleItem
            Dim MyRes As TmxVehicleItem

            Try
                ' Wraps the bytes in a stream so that every overload ends in the stream version
                ' and its binder.
                MyRes = Deserial(New MemoryStream(Data))
            Catch ex As Exception
                MyRes = Nothing
            End Try

            Return MyRes
        End Function

        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxVehicleItem
            Dim MyRes As TmxVehicleItem

            Try
                Dim binfor As New BinaryFormatter
                ' The binder limits which types the formatter may create. Any type outside its
                ' list makes Deserialize throw, which is caught and yields Nothing.
                binfor.Binder = New TmxVehicleBinder

                ' Rewinds the stream, so a stream the caller has just written is read from the
                ' start.
                MS.Position = 0

                MyRes = CType(binfor.Deserialize(MS), TmxVehicleItem)
            Catch ex As Exception
                MyRes = Nothing
            End Try

            Return MyRes
        End Function

        ' Also used by TmxVehicleCol.Deserial: the collection's types come from the same two assemblies.
        Friend NotInheritable Class TmxVehicleBinder
            Inherits SerializationBinder

            ''' <summary>
            ''' Maps a serialized assembly and type name to a Type, or throws SerializationException
            ''' when the type is not admitted.
            ''' </summary>
            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                ' System.Object is admitted for the _thrdObj field. ArrayList is admitted for the
                ' list inside CollectionBase that holds the collection's items.
                If typeName = GetType(Object).FullName Then Return GetType(Object)
                If typeName = GetType(ArrayList).FullName Then Return GetType(ArrayList)
                ' Only the simple assembly name is compared, so the version, culture and key token
                ' in the serialized name do not matter.
                Dim asmName As String = New AssemblyName(assemblyName).Name
                ' Only two assemblies are searched: the one holding these classes and the one
                ' holding TmxDbAccBase. The type must match by exact full name inside the matching
                ' assembly.
                For Each asm As Assembly In New Assembly() {GetType(TmxVehicleItem).Assembly, GetType(TmxDbAccBase).Assembly}
                    If asm.GetName().Name = asmName Then
                        Dim t As Type = asm.GetType(typeName, False)
                        If t IsNot Nothing Then Return t
                    End If
                Next
                Throw New SerializationException("Type not permitted: " & typeName)
            End Function
        End Class


    End Class

    <Serializable> _
    Public Class TmxVehicleCol
        Inherits CollectionBase

        ''' <summary>
        ''' ToTlv writes this value as the first four header bytes, and FromTlv requires it after
        ''' masking.
        ''' </summary>
        Private Const cTAGID As Int32 = 202240

        Private _thrdObj As Object = New Object


        ''' <summary>
        ''' Exceptions from the inner list become False, so callers learn of a failure only through
        ''' the return value.
        ''' </summary>
        Public Shadows Function Add(ByVal Vehicle As TmxVehicleItem) As Boolean
            Dim bRet As Boolean = False

            Try
                MyBase.List.Add(Vehicle)
                bRet = True
            Catch ex As Exception
                bRet = False
            End Try

            Return bRet
        End Function

        Public Shadows Function Remove(ByVal Vehicle As TmxVehicleItem) As Boolean
            Dim bRet As Boolean = False

            Try
                MyBase.List.Remove(Vehicle)
                bRet = True
            Catch ex As Exception
                bRet = False
            End Try

            Return bRet
        End Function


        ''' <summary>
        ''' An index outside 0 to Count-1 raises ArgumentOutOfRangeException inside RemoveAt, which
        ''' becomes False.
        ''' </summary>
        Public Shadows Function Remove(ByVal Index As Int32) As Boolean
            Dim bRet As Boolean = False

            Try
                MyBase.List.RemoveAt(Index)
                bRet = True
            Catch ex As Exception
                bRet = False
            End Try

            Return bRet
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Int32) As TmxVehicleItem
            Get
                Dim MyRes As TmxVehicleItem

                Try
                    ' An out-of-range index returns Nothing instead of throwing, so callers must
                    ' check the result for Nothing.
                    MyRes = CType(MyBase.List.Item(Index), TmxVehicleItem)
                Catch ex As Exception
                    MyRes = Nothing
                End Try

                Return MyRes
            End Get
        End Property

        Public Sub New()
        End Sub

        <TmxInternalToTlv()> _
        Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
            Dim MS As MemoryStream = Nothing
            Dim BufferTM As Byte()
            Dim vLen As UInt32

            Try
                MS = New MemoryStream
                IsOk = True
                vLen = 0

                'Tim-Mon-TLV-Head
                MS.Write(BitConverter.GetBytes(cTAGID), 0, 4)
                ' Writes a zero length as a placeholder, which is overwritten at offset 4 once all
                ' items are written.
                MS.Write(BitConverter.GetBytes(vLen), 0, 4)

                'begin container by a tag/type
                MS.WriteByte(KsTlvBinDataTypes.cContainerIsTimMonTlv)

                Dim MyItem As TmxVehicleItem
                Dim ObjByteBuf As Byte() = Nothing

                For Each MyItem In Me
                    ObjByteBuf = TmxTlvHandler.ToTlv(MyItem, False)
                    If Not (ObjByteBuf Is Nothing) AndAlso (ObjByteBuf.Length > 0) Then
                        MS.Write(ObjByteBuf, 0, ObjByteBuf.Length)
                        ' vLen counts only item bytes, not the type byte. Items of 30 and 40 bytes
                        ' give vLen 70 and a 79-byte buffer (4 + 4 + 1 + 70). Items that encode to
                        ' Nothing or to zero bytes are skipped.
                        vLen += ObjByteBuf.Length
                    End If
                Next

                'correct the containersize
                MS.Position = 4
                ' BitConverter uses machine byte order for both tag and length, and FromTlv reads
                ' them back with the same class.
                MS.Write(BitConverter.GetBytes(vLen), 0, 4)

                'return containerdata
                BufferTM = MS.ToArray
            Catch ex As Exception
                IsOk = False
                ' On failure IsOk is False and the method returns Nothing. The Finally block
                ' closes the stream in either case.
                BufferTM = Nothing
            Finally
                If Not (MS Is Nothing) Then
                    MS.Close()
                    MS.Dispose()
                End If
            End Try

            Return BufferTM
        End Function

        <TmxInternalFromTlv()> _
        Private Function FromTlv(ByVal Data() As Byte) As Boolean
            Dim bRet As Boolean
            Dim MS As MemoryStream = Nothing
            Dim vLen As UInt32
            Dim Tag As Int32
            Dim TLVCol As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim BufferTM() As Byte

            Try
                MS = New MemoryStream(Data)
                BufferTM = New Byte(3) {}

                MS.Read(BufferTM, 0, 4)
                Tag = BitConverter.ToInt32(BufferTM, 0)

                ' Only the low 24 bits are compared, so the top byte is ignored. Because 202240
                ' fits in 24 bits, a matching header passes.
                Tag = Tag And &HFFFFFF

                If Tag <> cTAGID Then
                    Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", Tag, cTAGID)
                End If

                ' A header shorter than eight bytes fails here with EndOfStreamException.
                If MS.Read(BufferTM, 0, 4) < 4 Then Throw New EndOfStreamException()

                vLen = BitConverter.ToUInt32(BufferTM, 0)

                'we will process the binary data only if we have some
                If vLen > 0 Then
                    BufferTM = New Byte(vLen - 1) {}

                    ' Skips the 8-byte header and the container-type byte written by ToTlv, then
                    ' reads exactly vLen bytes and fails if the data is shorter.
                    MS.Position = 9
                    If MS.Read(BufferTM, 0, BufferTM.Length) < BufferTM.Length Then Throw New EndOfStreamException()
                End If

                'if we have an tlv-container read all informations about the different objects in the container (data is informated by the analysis in TlvInfo)
                TLVCol = (New KsTlvBinNativeTypeFactory(BufferTM)).AnalyseData(bRet)

                ' AnalyseData sets bRet through its argument. False means the payload could not be
                ' split into TLV entries.
                If bRet = False Then Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")

                Dim ti As KsTlvBinInfoEx

                For Each ti In TLVCol
                    ' Only entries tagged cTagID_VehicleItem become items; entries with other tags
                    ' are skipped silently.
                    Select Case ti.TagID
                        Case TmxTimScadaTagIDs.cTagID_VehicleItem
                            Dim MyItem As TmxVehicleItem
                            Dim MyObj As Object

                            MyItem = New TmxVehicleItem
                            MyObj = MyItem

                            TmxTlvHandler.FromTlv(BufferTM, ti, MyObj)

                            ' Items are appended to whatever the collection already holds, since
                            ' nothing is cleared first. Items added before a later failure stay in
                            ' place.
                            Me.Add(MyItem)
                    End Select
                Next ti

                bRet = True
            Catch ex As Exception
                ' Any failure, including a wrong tag or short data, yields False rather than an
                ' exception.
                bRet = False
            Finally
                If Not (MS Is Nothing) Then
                    MS.Close()
                    MS.Dispose()
                End If
            End Try

            Return bRet
        End Function


        Public Function MyClone() As TmxVehicleCol
            Dim MyRes As TmxVehicleCol

#Region " protected by thread "
            ' Uses the same round-trip copy as TmxVehicleItem.MyClone. Each contained item is
            ' copied too, because the formatter serializes the whole object graph.
            SyncLock (_thrdObj)
                Try
                    Dim binfor As New BinaryFormatter
                    Dim FStream As New MemoryStream

                    binfor.Serialize(FStream, Me)
                    FStream.Position = 0

                    MyRes = CType(binfor.Deserialize(FStream), TmxVehicleCol)
                Catch ex As Exception
                    MyRes = Nothing
                End Try
            End SyncLock
#End Region

            Return MyRes
        End Function

        ''' <summary>
        ''' serialize the object (with protected section) and returns the data as an Base64 string
        ''' </summary>
        Public Function MyCloneStrB64() As String
            Dim MyRes As String

#Region " protected by thread "

            SyncLock (_thrdObj)
                Try
                    Dim binfor As New BinaryFormatter
                    Dim FStream As New MemoryStream

                    binfor.Serialize(FStream, Me)
                    FStream.Position = 0

                    ' The result can be passed to Deserial(String) to rebuild the collection.
                    MyRes = Convert.ToBase64String(FStream.ToArray)
                Catch ex As Exception
                    MyRes = String.Empty
                End Try
            End SyncLock

#End Region

            Return MyRes
        End Function

        Public Shared Function Deserial(ByVal DataB64 As String) As TmxVehicleCol
            Dim MyRes As TmxVehicleCol

            Try
                ' Invalid Base64 is caught here and gives Nothing, as in the item's overload.
                MyRes = Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                MyRes = Nothing
            End Try

            Return MyRes
        End Function

        Public Shared Function Deserial(ByVal Data() As Byte) As TmxVehicleCol
            Dim MyRes As TmxVehicleCol

            Try
                MyRes = Deserial(New MemoryStream(Data))
            Catch ex As Exception
                MyRes = Nothing
            End Try

            Return MyRes
        End Function

        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxVehicleCol
            Dim MyRes As TmxVehicleCol

            Try
                Dim binfor As New BinaryFormatter
                ' Reuses the item's binder, whose admitted ArrayList and assembly types cover what
                ' a serialized collection contains.
                binfor.Binder = New TmxVehicleItem.TmxVehicleBinder

                MS.Position = 0

                MyRes = CType(binfor.Deserialize(MS), TmxVehicleCol)
            Catch ex As Exception
                MyRes = Nothing
            End Try

            Return MyRes
        End Function

    End Class

End Namespace
