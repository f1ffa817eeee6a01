' Holds vehicle records combining vehicle, Tim and licence fields, and moves single records and
' lists of them between processes in two formats. Each record is a property bag whose setters
' normalise input: strings lose Nothing (and mostly surrounding spaces), and dates pass through
' TmxGlobalConsts.DateConditioning. The list type packs its records into one tag-length-value
' block. The block's header carries the list tag and the total payload length, and TmxTlvHandler
' encodes each record. The list also unpacks such a block back into records. Both types round-trip
' through BinaryFormatter for cloning and Base64 transport, and their Deserial overloads read
' through TmxVehicleInfoBinder, which resolves only a fixed list of type names.
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace Licences
    ''' <summary>
    ''' Marked serializable so the BinaryFormatter clone and Deserial paths work; the tag
    ''' &amp;H32800 given to TmxHandleTlv is the same value TmxVehicleInfoItemCol.FromTlv matches to
    ''' recognise record entries.
    ''' </summary>
    <Serializable()> _
    <TmxCodeInfo("Hans Beispiel", "2010-09-18", "0.2.0", LastChangeDesc:="")> _
    <TmxHandleTlv(&H32800, CType(143, ObleZa.Common.DAP.TlvBinary.KsTlvBinDataTypes))> _
    Public Class TmxVehicleInfoItem
        ''' <summary>
        ''' Lock object for the two clone methods; it only makes concurrent MyClone and
        ''' MyCloneStrB64 calls on the same instance wait for each other, since no property setter
        ''' takes it.
        ''' </summary>
        Private _thrdObj As New Object

#Region " Class public Member "

        Public Property ID() As Integer
            Get
                Return _fID
            End Get
            Set(ByVal value As Integer)
                _fID = value
            End Set
        End Property
        Private _fID As Integer

        Public Property ClientID() As Integer
            Get
                Return _fCltID
            End Get
            Set(ByVal value As Integer)
                _fCltID = value
            End Set
        End Property
        Private _fCltID As Integer

        Public Property Kennz() As String
            Get
                Return _Kennz
            End Get
            Set(ByVal value As String)
                ' Concatenating onto String.Empty turns Nothing into an empty string before Trim,
                ' so this setter never stores Nothing; "  AB 12 " is stored as "AB 12". The other
                ' trimmed string setters follow the same pattern.
                _Kennz = (String.Empty & value).Trim
            End Set
        End Property
        Private _Kennz As String = String.Empty

        Public Property Herst() As String
            Get
                Return _Herst
            End Get
            Set(ByVal value As String)
                _Herst = (String.Empty & value).Trim
            End Set
        End Property
        Private _Herst As String = String.Empty

        Public Property FzgTyp() As String
            Get
                Return _FzgTyp
            End Get
            Set(ByVal value As String)
                _FzgTyp = (String.Empty & value).Trim
            End Set
        End Property
        Private _FzgTyp As String = String.Empty

        Public Property Von() As DateTime
            Get
                Return _fVon
            End Get
            Set(ByVal value As DateTime)
                ' The stored value is whatever TmxGlobalConsts.DateConditioning returns for the
                ' argument, not the raw argument; every date property in this class does the same.
                _fVon = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property
        ''' <summary>
        ''' Early default for the start of the range, paired with the late default on _fBis; the Tim
        ''' and licence from/up-to pairs start with the same two values until a setter runs.
        ''' </summary>
        Private _fVon As DateTime = New Date(1900, 1, 1)

        Public Property Bis() As DateTime
            Get
                Return _fBis
            End Get
            Set(ByVal value As DateTime)
                _fBis = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property
        Private _fBis As DateTime = New Date(2100, 1, 1)

        Public Property Locked() As Boolean
            Get
                Return _fLocked
            End Get
            Set(ByVal value As Boolean)
                _fLocked = value
            End Set
        End Property
        Private _fLocked As Boolean

        Public Property Deleted() As Boolean
            Get
                Return _fDeleted
            End Get
            Set(ByVal value As Boolean)
                _fDeleted = value
            End Set
        End Property
        Private _fDeleted As Boolean

        Public Property TimID() As Integer
            Get
                Return _TimID
            End Get
            Set(ByVal value As Integer)
                _TimID = value
            End Set
        End Property
        ''' <summary>
        ''' Starts at -1 rather than 0 until assigned; the field behind LicenceID does the same.
        ''' </summary>
        Private _TimID As Integer = -1

        Public Property TimSerNr() As String
            Get
                Return _TimSerNr
            End Get
            Set(ByVal value As String)
                _TimSerNr = (String.Empty & value).Trim
            End Set
        End Property
        Private _TimSerNr As String = String.Empty

        Public Property TimTpID() As String
            Get
                Return _TimTpID
            End Get
            Set(ByVal value As String)
                ' Unlike the other string setters this one does not trim, so leading and trailing
                ' spaces are kept; only Nothing is turned into an empty string.
                _TimTpID = String.Empty & value
            End Set
        End Property
        Private _TimTpID As String = String.Empty

        Public Property TimTpIDNr() As Integer
            Get
                Return _TimTpIdNr
            End Get
            Set(ByVal value As Integer)
                _TimTpIdNr = value
            End Set
        End Property
        Private _TimTpIdNr As Integer

        Public Property TimFrom() As DateTime
            Get
                Return _TimFrom
            End Get
            Set(ByVal value As DateTime)
                _TimFrom = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property
        Private _TimFrom As New Date(1900, 1, 1)

        Public Property TimUpTo() As DateTime
            Get
                Return _TimUpTo
            End Get
            Set(ByVal value As DateTime)
                _TimUpTo = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property
        Private _TimUpTo As New Date(2100, 1, 1)

        Public Property TimCertUpTo() As DateTime
            Get
                Return _TimCertUpTo
            End Get
            Set(ByVal value As DateTime)
                _TimCertUpTo = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property
        Private _TimCertUpTo As New Date(2100, 1, 1)

        Public Property TimCertLocked() As Boolean
            Get
                Return _TimCertLocked
            End Get
            Set(ByVal value As Boolean)
                _TimCertLocked = value
            End Set
        End Property
        Private _TimCertLocked As Boolean

        Public Property TimLocked() As Boolean
            Get
                Return _TimLocked
            End Get
            Set(ByVal value As Boolean)
                _TimLocked = value
            End Set
        End Property
        Private _TimLocked As Boolean

        Public Property TimTmxLocked() As Boolean
            Get
                Return _TimTmxLocked
            End Get
            Set(ByVal value As Boolean)
                _TimTmxLocked = value
            End Set
        End Property
        Private _TimTmxLocked As Boolean

        Public Property TimDeleted() As Boolean
            Get
                Return _TimDeleted
            End Get
            Set(ByVal value As Boolean)
                _TimDeleted = value
            End Set
        End Property
        Private _TimDeleted As Boolean

        Public Property LicenceID() As Integer
            Get
                ' LicenceID is stored in _KonzID; every Licence property uses a field with the
                ' Konz prefix, and TarifDistrict uses _KontTGeb.
                Return _KonzID
            End Get
            Set(ByVal value As Integer)
                _KonzID = value
            End Set
        End Property
        Private _KonzID As Integer = -1

        Public Property LicenceFrom() As DateTime
            Get
                Return _KonzVon
            End Get
            Set(ByVal value As DateTime)
                _KonzVon = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property
        Private _KonzVon As New Date(1900, 1, 1)

        Public Property LicenceUpTo() As DateTime
            Get
                Return _KonzBis
            End Get
            Set(ByVal value As DateTime)
                _KonzBis = TmxGlobalConsts.DateConditioning(value)
            End Set
        End Property
        Private _KonzBis As New Date(2100, 1, 1)

        Public Property LicenceAuthority() As String
            Get
                Return _KonzBeh
            End Get
            Set(ByVal value As String)
                _KonzBeh = (String.Empty & value).Trim
            End Set
        End Property
        Private _KonzBeh As String = String.Empty

        Public Property LicenceNr() As Integer
            Get
                Return _KonzNr
            End Get
            Set(ByVal value As Integer)
                _KonzNr = value
            End Set
        End Property
        Private _KonzNr As Integer

        Public Property LicenceLable() As String
            Get
                Return _KonzKonzID
            End Get
            Set(ByVal value As String)
                _KonzKonzID = (String.Empty & value).Trim
            End Set
        End Property
        Private _KonzKonzID As String = String.Empty

        Public Property TarifDistrict() As String
            Get
                Return _KontTGeb
            End Get
            Set(ByVal value As String)
                _KontTGeb = (String.Empty & value).Trim
            End Set
        End Property
        Private _KontTGeb As String = String.Empty

#End Region


#Region " public Member "


        ''' <summary>
        ''' Makes a deep copy by serializing this record into a memory stream with BinaryFormatter
        ''' and reading it straight back; any failure yields Nothing instead of an exception. No
        ''' binder is set here, unlike in Deserial.
        ''' </summary>
        Public Function MyClone() As TmxVehicleInfoItem
            SyncLock _thrdObj
                Try
                    Dim myBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                    Dim mystream As New IO.MemoryStream
                    myBF.Serialize(mystream, Me)
                    ' Rewinding is needed because Serialize leaves the position at the end, where
                    ' Deserialize would find no data.
                    mystream.Position = 0
                    Return myBF.Deserialize(mystream)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Same serialized bytes as MyClone, returned Base64 encoded so Deserial(String) can
        ''' rebuild the record; on failure the result is an empty string.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim myBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                    Dim mystream As New IO.MemoryStream
                    myBF.Serialize(mystream, Me)
                    mystream.Position = 0
                    Return Convert.ToBase64String(mystream.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Decodes Base64 and delegates to the stream overload; Nothing or malformed text makes
        ''' FromBase64String throw, which is caught and gives Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxVehicleInfoItem
            Try
                Return Deserial(New IO.MemoryStream((Convert.FromBase64String(DataB64))))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Wraps the bytes for the stream overload; a Nothing array fails in the MemoryStream
        ''' constructor and returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data() As Byte) As TmxVehicleInfoItem
            Try
                Return Deserial(New IO.MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Rewinds the stream itself, so callers may pass it at any position. The binder limits
        ''' which type names the formatter resolves; a rejected type, corrupt data or a root object
        ''' that is not a TmxVehicleInfoItem all end up as Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxVehicleInfoItem
            Try
                Dim myBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                myBF.Binder = New TmxVehicleInfoBinder()
                MS.Position = 0
                Return myBF.Deserialize(MS)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Typed list of TmxVehicleInfoItem built on CollectionBase; its members report failure with
    ''' False or Nothing rather than exceptions.
    ''' </summary>
    <Serializable()> _
    Public Class TmxVehicleInfoItemCol
        Inherits Collections.CollectionBase
        ''' <summary>
        ''' Tag written at the head of ToTlv's output and required, in its low 24 bits, by FromTlv.
        ''' </summary>
        Private Const cTAGID As Integer = &H32C00

        Private _thrdObj As New Object

        ''' <summary>
        ''' CollectionBase rejects Nothing with an ArgumentNullException, so adding Nothing returns
        ''' False; adding the same instance twice is accepted.
        ''' </summary>
        Public Function Add(ByVal Vehicle As TmxVehicleInfoItem) As Boolean
            Try
                MyBase.List.Add(Vehicle)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Removes the first entry equal to Vehicle; TmxVehicleInfoItem does not override Equals,
        ''' so this matches by reference. An item not in the list makes CollectionBase throw, giving
        ''' False.
        ''' </summary>
        Public Function Remove(ByVal Vehicle As TmxVehicleInfoItem) As Boolean
            Try
                MyBase.List.Remove(Vehicle)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' An index outside 0 to Count-1 throws inside RemoveAt and is reported as False.
        ''' </summary>
        Public Function Remove(ByVal Index As Int32) As Boolean
            Try
                MyBase.List.RemoveAt(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' An out-of-range index returns Nothing instead of throwing, so callers must check the
        ''' result.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxVehicleInfoItem
            Get
                Try
                    Return DirectCast(MyBase.List.Item(Index), TmxVehicleInfoItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

#Region " Serialisation "


        ''' <summary>
        ''' Output is a 9-byte header (4-byte tag, 4-byte length, 1 type byte from TypeToType7)
        ''' followed by each record's own TLV from TmxTlvHandler. The length is patched afterwards
        ''' to the payload size, which excludes the header. IsOk reports whether an exception
        ''' occurred.
        ''' </summary>
        <TmxInternalToTlv()> _
        Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
            Dim myStream As IO.MemoryStream = Nothing
            Try
                myStream = New IO.MemoryStream
                IsOk = True
                Dim ItemLen As UInteger = 0
                myStream.Write(BitConverter.GetBytes(cTAGID), 0, 4)
                ' Placeholder zero length, overwritten at offset 4 once all records are written
                ' and the total is known.
                myStream.Write(BitConverter.GetBytes(ItemLen), 0, 4)
                myStream.WriteByte(Weltenor.Common.DataAcc.TlvHandling.TmxTlvHandler.TypeToType7(cTAGID))
                Dim ItemData() As Byte = Nothing

                For Each myItem As TmxVehicleInfoItem In Me
                    ItemData = Weltenor.Common.DataAcc.TlvHandling.TmxTlvHandler.ToTlv(myItem, False)
                    ' Records that encode to Nothing or zero bytes are skipped and add nothing to
                    ' the length.
                    If ItemData IsNot Nothing AndAlso ItemData.Length > 0 Then
                        myStream.Write(ItemData, 0, ItemData.Length)
                        ' Worked example: records of 20 and 30 bytes give ItemLen 50 and a 59-byte
                        ' result.
                        ItemLen += ItemData.Length
                    End If
                Next
                ' Offset 4 lands exactly on the placeholder; ToArray returns the whole stream
                ' regardless of the position left afterwards.
                myStream.Position = 4
                myStream.Write(BitConverter.GetBytes(ItemLen), 0, 4)
                Return myStream.ToArray
            Catch ex As Exception
                IsOk = False
                Return Nothing
            Finally
                If Not myStream Is Nothing Then
                    myStream.Close()
                    myStream.Dispose()
                End If
            End Try
        End Function
        ''' <summary>
        ''' Reverses ToTlv by checking the header, reading the payload that follows the 9-byte
        ''' header and letting KsTlvBinNativeTypeFactory split it into entries. Each entry with the
        ''' record tag becomes a new item. Records are appended to whatever the collection already
        ''' holds, and items added before a later failure remain.
        ''' </summary>
        <TmxInternalFromTlv()> _
        Private Function FromTlv(ByVal Data() As Byte) As Boolean
            Dim myStream As IO.MemoryStream = Nothing
            Dim IsOk As Boolean
            Try
                myStream = New IO.MemoryStream(Data)
                Dim BytBuffer(3) As Byte
                myStream.Read(BytBuffer, 0, 4)
                Dim TagID As Integer = Convert.ToInt32(BitConverter.ToInt32(BytBuffer, 0))
                ' Only the low 24 bits are compared, so the top byte of the stored tag does not
                ' affect the check; a mismatch throws and ends as False.
                TagID = TagID And &HFFFFFF
                If TagID <> cTAGID Then
                    Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TagID, cTAGID)
                End If

                If myStream.Read(BytBuffer, 0, 4) < 4 Then Throw New IO.EndOfStreamException()
                Dim ItemLen As UInteger = BitConverter.ToUInt32(BytBuffer, 0)
                ' Worked example: a header length of 50 needs at least 59 bytes of input; reading
                ' starts at offset 9 to skip the tag, length and type byte, and shorter input
                ' raises EndOfStreamException and returns False.
                If ItemLen > 0 Then
                    ReDim BytBuffer(ItemLen - 1)
                    myStream.Position = 9
                    If myStream.Read(BytBuffer, 0, BytBuffer.Length) < BytBuffer.Length Then Throw New IO.EndOfStreamException()
                End If
                Dim myHandler As New ObleZa.Common.DAP.TlvBinary.KsTlvBinNativeTypeFactory(BytBuffer)
                Dim myCol As ObleZa.Common.DAP.TlvBinary.KsGenericCollection(Of ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx) = myHandler.AnalyseData(IsOk)
                ' AnalyseData sets IsOk ByRef; a parse failure is turned into an exception so it
                ' takes the common False path.
                If Not IsOk Then
                    Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")
                End If
                For Each iCommItem As ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx In myCol
                    ' Only entries tagged &H32800, the tag on TmxVehicleInfoItem's TmxHandleTlv
                    ' attribute, become records, and other tags are ignored. TmxTlvHandler.FromTlv
                    ' decodes each entry from the shared payload buffer.
                    Select Case iCommItem.TagID
                        Case &H32800
                            Dim myInfoItem As New TmxVehicleInfoItem
                            Weltenor.Common.DataAcc.TlvHandling.TmxTlvHandler.FromTlv(BytBuffer, iCommItem, myInfoItem)
                            Me.Add(myInfoItem)
                    End Select
                Next

                Return True
            Catch ex As Exception
                Return False
            Finally
                If Not myStream Is Nothing Then
                    myStream.Close()
                    myStream.Dispose()
                End If
            End Try

        End Function
#End Region

#Region " public Member "


        ''' <summary>
        ''' Deep copy of the whole list, records included, by a BinaryFormatter round trip; returns
        ''' Nothing on any failure.
        ''' </summary>
        Public Function MyClone() As TmxVehicleInfoItemCol
            SyncLock _thrdObj
                Try
                    Dim myBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                    Dim mystream As New IO.MemoryStream
                    myBF.Serialize(mystream, Me)
                    mystream.Position = 0
                    Return myBF.Deserialize(mystream)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Base64 form of the serialized list, readable by Deserial(String); an empty string on
        ''' failure.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim myBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()

                    Dim mystream As New IO.MemoryStream
                    myBF.Serialize(mystream, Me)
                    mystream.Position = 0
                    Return Convert.ToBase64String(mystream.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxVehicleInfoItemCol
            Try
                Return Deserial(New IO.MemoryStream((Convert.FromBase64String(DataB64))))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Function Deserial(ByVal Data() As Byte) As TmxVehicleInfoItemCol
            Try
                Return Deserial(New IO.MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Same as the record overload but expects a TmxVehicleInfoItemCol at the root; a
        ''' serialized single record here fails the conversion and returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxVehicleInfoItemCol
            Try
                Dim myBF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                myBF.Binder = New TmxVehicleInfoBinder()
                MS.Position = 0
                Return myBF.Deserialize(MS)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Restricts BinaryFormatter deserialization in the Deserial overloads to a fixed set of types.
    ''' </summary>
    Friend NotInheritable Class TmxVehicleInfoBinder
        Inherits Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' CollectionBase keeps its items in an ArrayList whose contents sit in an Object array, so
        ''' these types appear in a serialized list alongside the two Tmx types.
        ''' </summary>
        Private Shared ReadOnly _allowedTypes() As Type = {GetType(TmxVehicleInfoItem), GetType(TmxVehicleInfoItemCol), GetType(Collections.ArrayList), GetType(Object), GetType(Object())}

        ''' <summary>
        ''' Matches on the full type name only and ignores assemblyName, so a listed name from any
        ''' assembly resolves to the local type. Any other name throws SerializationException, which
        ''' Deserial turns into Nothing.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            For Each allowedType As Type In _allowedTypes
                If allowedType.FullName = typeName Then
                    Return allowedType
                End If
            Next
            Throw New Runtime.Serialization.SerializationException("Type not allowed: " & typeName)
        End Function
    End Class
End Namespace
