' Holds a list of TmxAddressItem objects on top of CollectionBase and moves the list to and from
' two binary forms. ToTlv writes a 9-byte header followed by each item's own TLV block. FromTlv
' checks the tag, cuts out the payload and rebuilds one item for each inner entry tagged &H30800.
' MyClone, MyCloneStrB64 and Deserial use BinaryFormatter instead; the byte-array and Base64
' overloads of Deserial all lead into the MemoryStream overload, which installs
' TmxPersonItem.PersonalBinder. Failures come back as False, Nothing or an empty string.
Imports System.IO
Imports ObleZa.Common.DAP
Imports Weltenor.Common.Tools
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace Personal
    <Serializable()> Public Class TmxAddressItemCol
        Inherits CollectionBase

        ''' <summary>
        ''' ToTlv writes this tag as its first four bytes, and FromTlv requires it there after
        ''' masking the read value to its low 24 bits.
        ''' </summary>
        Private Const cTAGID As Integer = &H30900
        ''' <summary>
        ''' MyClone and MyCloneStrB64 hold this lock, so only one thread at a time serializes this
        ''' instance through them.
        ''' </summary>
        Private _thrdObj As New Object
        Private _IsDataSet As Boolean = False

        ''' <summary>
        ''' Any exception from the underlying list, including CollectionBase validation, is caught
        ''' and reported as False.
        ''' </summary>
        Public Function Add(ByVal Address As TmxAddressItem) As Boolean
            Try
                Me.List.Add(Address)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function Remove(ByVal Address As TmxAddressItem) As Boolean
            Try
                Me.List.Remove(Address)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' An index outside 0 to Count-1 makes RemoveAt throw, and that is returned as False.
        ''' </summary>
        Public Function Remove(ByVal Index As Integer) As Boolean
            Try
                Me.List.RemoveAt(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' An out-of-range index yields Nothing instead of throwing, so callers must check the
        ''' result.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxAddressItem
            Get
                Try
                    Return CType(Me.List.Item(Index), TmxAddressItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public Property IsDataSet() As Boolean
            Get
                Return _IsDataSet
            End Get
            Set(ByVal Value As Boolean)
                _IsDataSet = Value
            End Set
        End Property

#Region "TLV handling"

        ''' <summary>
        ''' The layout is a 4-byte tag, a 4-byte payload length, one marker byte &amp;H8F, then each
        ''' item's TLV bytes, all written in BitConverter's platform byte order. The length counts
        ''' only item bytes, not the 9 header bytes: items of 20 and 30 bytes give length 50 and a
        ''' 59-byte array. Items whose TLV is Nothing or empty are skipped. IsOk is set True before
        ''' writing and False on any exception.
        ''' </summary>
        <TmxInternalToTlvAttribute()> _
        Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
            Dim MS As System.IO.MemoryStream = Nothing
            Try
                MS = New System.IO.MemoryStream
                IsOk = True
                Dim mDataLength As UInt32 = 0
                MS.Write(BitConverter.GetBytes(cTAGID), 0, 4)
                MS.Write(BitConverter.GetBytes(mDataLength), 0, 4)
                MS.WriteByte(&H8F)
                Dim bv As Byte() = Nothing
                For Each item As TmxAddressItem In Me
                    With item
                        bv = TmxTlvHandler.ToTlv(item, Nothing)
                        If Not bv Is Nothing AndAlso bv.Length > 0 Then
                            MS.Write(bv, 0, bv.Length)
                            mDataLength += CType(bv.Length, UInt32)
                        End If
                    End With
                Next item
                ' The length is first written as a zero placeholder, so the stream goes back to
                ' offset 4 and overwrites it with the summed item length.
                MS.Position = 4
                MS.Write(BitConverter.GetBytes(mDataLength), 0, 4)
                Return MS.ToArray
            Catch ex As Exception
                IsOk = False
                Return Nothing
            Finally
                If Not MS Is Nothing Then
                    MS.Close()
                    MS.Dispose()
                End If
            End Try
        End Function

        ''' <summary>
        ''' This reverses ToTlv. The length comes from bytes 4 to 7, and the payload is read from
        ''' offset 9, past the marker byte. Entries with other tags are ignored. The list is not
        ''' cleared first, so loading twice appends the items again, and items added before a
        ''' failure stay in the list.
        ''' </summary>
        <TmxInternalFromTlvAttribute()> _
        Private Function FromTlv(ByVal Data As Byte()) As Boolean
            Dim MS As System.IO.MemoryStream = Nothing
            Dim mIsOk As Boolean
            Try
                MS = New System.IO.MemoryStream(Data)
                Dim TagIDArr(3) As Byte
                MS.Read(TagIDArr, 0, 4)
                Dim mTagID As Integer = BitConverter.ToInt32(TagIDArr, 0) And &HFFFFFF
                If mTagID <> cTAGID Then Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", mTagID, cTAGID)
                ' Unlike the tag read, this read must deliver all four bytes.
                If MS.Read(TagIDArr, 0, 4) < 4 Then Throw New EndOfStreamException()
                Dim mDataLength As UInt32 = BitConverter.ToUInt32(TagIDArr, 0)
                If mDataLength > 0 Then
                    ReDim TagIDArr(CInt(mDataLength) - 1)
                    MS.Position = 9
                    If MS.Read(TagIDArr, 0, TagIDArr.Length) < TagIDArr.Length Then Throw New EndOfStreamException()
                End If
                Dim _TStru As TlvBinary.KsGenericCollection(Of TlvBinary.KsTlvBinInfoEx) = (New TlvBinary.KsTlvBinNativeTypeFactory(TagIDArr)).AnalyseData(mIsOk)
                If Not mIsOk Then Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmcConntextionDict.FromTLV")
                For Each _KsTlv As TlvBinary.KsTlvBinInfoEx In _TStru
                    Select Case _KsTlv.TagID
                        Case &H30800
                            Dim _MyAddress As New TmxAddressItem
                            ' The handler receives the whole payload together with the parsed
                            ' entry, not a slice of the payload.
                            TmxTlvHandler.FromTlv(TagIDArr, _KsTlv, _MyAddress)
                            Me.Add(_MyAddress)
                    End Select
                Next _KsTlv
                Return True
            Catch ex As Exception
                Return False
            Finally
                If Not MS Is Nothing Then
                    MS.Close()
                    MS.Dispose()
                End If
            End Try
        End Function

#End Region

#Region "COMMON: Clone, serialize, ToString() "

        ''' <summary>
        ''' Makes a deep copy by a BinaryFormatter round trip under _thrdObj; any serialization
        ''' error returns Nothing.
        ''' </summary>
        Public Function MyClone() As TmxAddressItemCol
            Dim mMS As MemoryStream
            SyncLock _thrdObj
                Try
                    Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    mMS = New MemoryStream
                    BF.Serialize(mMS, Me)
                    mMS.Position = 0
                    Return CType(BF.Deserialize(mMS), TmxAddressItemCol)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Uses the same serialization as MyClone and returns the bytes as Base64 for
        ''' Deserial(String); a failure gives an empty string.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            Dim mMS As MemoryStream
            SyncLock _thrdObj
                Try
                    Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    mMS = New MemoryStream
                    BF.Serialize(mMS, Me)
                    mMS.Position = 0
                    Return System.Convert.ToBase64String(mMS.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Bad Base64 and a failed deserialization both return Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxAddressItemCol
            Try
                Return Deserial(New MemoryStream(System.Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal Data As Byte()) As TmxAddressItemCol
            Try
                Return Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' The stream is always rewound to 0, so the caller's read position is ignored.
        ''' PersonalBinder resolves the types. A payload whose root object is not a
        ''' TmxAddressItemCol fails the cast, and that also returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxAddressItemCol
            Try
                Dim BF As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                BF.Binder = New TmxPersonItem.PersonalBinder
                MS.Position = 0
                Return CType(BF.Deserialize(MS), TmxAddressItemCol)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

    End Class

End Namespace
