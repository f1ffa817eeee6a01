' Keeps an ordered list of TmxVatDataItem records that carry date ranges, and looks up the record,
' or a rate within it, that covers a given date. The collection can be moved in three forms. The
' first is a TLV byte block (ToTlv/FromTlv) that wraps each item's own TLV encoding. The second is
' a TmxParameters string whose keys "1", "2", ... hold each item's transport string. The third is
' BinaryFormatter bytes, read back through a type-restricting binder. FromTlv and
' LoadFromTranspData append to the items already held instead of replacing them.
#Region " Option Statements "

Option Strict On
Option Explicit On
Option Infer Off
#End Region

#Region " Imports "

Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Interfaces
Imports ObleZa.Common.DAP.TlvBinary
Imports System.Runtime.Serialization.Formatters.Binary
#End Region

Namespace Misc


#Region " TmxVatDataItemCol "

    ''' <summary>
    ''' Typed wrapper over CollectionBase, whose items live in an ArrayList; this is why the
    ''' deserialization binder admits that type.
    ''' </summary>
    <Serializable()> Public Class TmxVatDataItemCol
        Inherits CollectionBase
        Implements ITmxTTLVHandler

#Region " Konstanten "

        ''' <summary>
        ''' Label that MakeTransportData writes as the DataType and that LoadFromTranspData
        ''' requires.
        ''' </summary>
        Private Const cDEXTYPE As String = "TmxVatDataItemColTmxTlv"
        Private Const cNUMTAG As Integer = &H32E00

#End Region

#Region " 'TagID'-Konstante "

        ''' <summary>
        ''' Tag written at the start of ToTlv and expected by FromTlv, both for the block itself and
        ''' for each item segment inside it; it has the same value as cNUMTAG.
        ''' </summary>
        Const cTAGID As Integer = &H32E00

#End Region

#Region " Öffentliche Methoden "

        ''' <summary>
        ''' CollectionBase rejects Nothing during validation, so adding Nothing returns False
        ''' instead of throwing.
        ''' </summary>
        Public Function Add(ByVal VatItem As TmxVatDataItem) As Boolean
            Try
                List.Add(DirectCast(VatItem, Object))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Removal by reference goes through CollectionBase, which throws when the item is not
        ''' present; that case, like a null argument, returns False.
        ''' </summary>
        Public Function Remove(ByVal VatItem As TmxVatDataItem) As Boolean
            Try
                List.Remove(DirectCast(VatItem, Object))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' An index outside 0 to Count - 1 makes RemoveAt throw, which is reported as False.
        ''' </summary>
        Public Function Remove(ByVal Index As Integer) As Boolean
            Try
                List.RemoveAt(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Returns 0 in two cases: when no record covers the date (the lookup gives Nothing and the
        ''' access throws), and when VatIdx is outside the record's VatRates.
        ''' </summary>
        Public Function GetVatRateForDate(ByVal VatIdx As Integer, ByVal [Date] As Date) As Decimal
            Try
                Return GetVatItemForDate([Date]).VatRates(VatIdx)
            Catch ex As Exception
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Scans in list order and takes the first record whose From and UpTo bounds both include
        ''' the date, so with overlapping ranges the earlier item wins. Both comparisons are
        ''' inclusive, so a date equal to a record's UpTo still matches that record.
        ''' </summary>
        Public Function GetVatItemForDate([Date] As DateTime) As TmxVatDataItem
            Try
                Dim curRecord As TmxVatDataItem
                Dim retItem As TmxVatDataItem = Nothing
                For Each curRecord In Me
                    If curRecord.From <= [Date] And [Date] <= curRecord.UpTo Then
                        retItem = curRecord
                        Exit For
                    End If
                Next
                If retItem IsNot Nothing Then
                    ' Hands back the record's MyClone result instead of the stored reference;
                    ' returns Nothing when no range matches or on any error.
                    Return retItem.MyClone
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

#Region " Properties "

        ''' <summary>
        ''' An out-of-range index gives Nothing rather than an exception.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxVatDataItem
            Get
                Try
                    Return DirectCast(List.Item(Index), TmxVatDataItem)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

#End Region

#Region " Öffentliche Methoden: ITmxTTLVHandler - Tlv-Handling "

#Region " Interface: ITmxTTLVHandler "

        ''' <summary>
        ''' Encodes the collection as one TLV block: a 4-byte tag, a 4-byte length, the single
        ''' packing byte &amp;H8F, then each item's TLV bytes in list order. On any exception, IsOk
        ''' is set False and Nothing is returned; the stream is disposed in every case.
        ''' </summary>
        <TmxInternalToTlv()> _
        Private Function ToTlv(ByRef IsOk As Boolean) As Byte()

            Dim MStream As System.IO.MemoryStream = Nothing
            Try
                MStream = New System.IO.MemoryStream()
                IsOk = True

                ' Written as a placeholder and patched once the items are known; it counts only
                ' item bytes, not the 9 header bytes. For example, items of 20 and 30 bytes give a
                ' length of 50 inside an array of 59 bytes.
                Dim totalLen As UInt32 = 0

                MStream.Write(BitConverter.GetBytes(cTAGID), 0, 4) ' Tag
                MStream.Write(BitConverter.GetBytes(totalLen), 0, 4)   ' Länge
                MStream.WriteByte(&H8F) ' Packvorschrift

                Dim CurData As Byte() = Nothing

                ' Items whose TLV encoding comes back Nothing or empty are skipped and add nothing
                ' to the length.
                For Each VatItem As TmxVatDataItem In Me

                    CurData = TmxTlvHandler.ToTlv(VatItem, Nothing)
                    If CurData IsNot Nothing Then
                        If CurData.Length > 0 Then
                            MStream.Write(CurData, 0, CurData.Length)
                            totalLen += CType(CurData.Length, UInt32)
                        End If
                    End If
                Next

                ' Jumps back past the tag to overwrite the placeholder; ToArray returns the whole
                ' buffer whatever the final position is.
                MStream.Position = 4
                MStream.Write(BitConverter.GetBytes(totalLen), 0, 4)   ' Länge

                Return MStream.ToArray

            Catch ex As Exception
                IsOk = False
                Return Nothing
            Finally
                If MStream IsNot Nothing Then
                    MStream.Close()
                    MStream.Dispose()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Reads a block produced by ToTlv. It checks the tag, reads the length and copies that
        ''' many bytes from after the 9-byte header. The TLV factory then splits those bytes into
        ''' segments, and each matching segment becomes a TmxVatDataItem added here. Any error,
        ''' including a wrong tag or short data, returns False, and items added before the failure
        ''' remain.
        ''' </summary>
        <TmxInternalFromTlv()> _
        Private Function FromTlv(ByVal Data() As Byte) As Boolean

            Dim MStream As System.IO.MemoryStream = Nothing
            Const cBuffer As Integer = 4

            Try

                MStream = New System.IO.MemoryStream(Data)
                Dim rdBuf As Byte() = New Byte(cBuffer - 1) {}

                ' TagNr
                MStream.Read(rdBuf, 0, 4)
                Dim tagnr As Integer = BitConverter.ToInt32(rdBuf, 0)
                ' Only the low 24 bits are compared, so the top byte of the stored tag is ignored;
                ' a stored &H01032E00 still matches.
                tagnr = tagnr And &HFFFFFF
                If tagnr <> cTAGID Then
                    Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", tagnr, cTAGID)
                End If

                ' Länge in Bytes
                If MStream.Read(rdBuf, 0, 4) < 4 Then Throw New System.IO.EndOfStreamException()
                Dim seglen As UInt32 = BitConverter.ToUInt32(rdBuf, 0)


                ' Innendaten auslesen
                If seglen > 0 Then

                    ReDim rdBuf(CType(seglen, Integer) - 1)

                    ' Position 9 skips the tag, the length and the packing byte.
                    MStream.Position = 9
                    If MStream.Read(rdBuf, 0, rdBuf.Length) < rdBuf.Length Then Throw New System.IO.EndOfStreamException()
                End If

                Dim bOk As Boolean

                ' AnalyseData reports success through bOk; False is turned into an exception so
                ' that the outer handler returns False.
                Dim SegCol As KsGenericCollection(Of KsTlvBinInfoEx) = New KsTlvBinNativeTypeFactory(rdBuf).AnalyseData(bOk)
                If Not bOk Then _
                    Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")

                For Each SegInfo As KsTlvBinInfoEx In SegCol
                    Select Case SegInfo.TagID
                        ' Only segments carrying the same tag as the block itself are read as
                        ' items; segments with any other tag are passed over.
                        Case cTAGID
                            Dim VatItem As New TmxVatDataItem()
                            Dim VatObj As Object = VatItem
                            TmxTlvHandler.FromTlv(rdBuf, SegInfo, VatObj)
                            ' Appends to whatever the collection already holds; the collection is
                            ' not cleared first.
                            Add(VatItem)
                    End Select
                Next

                Return True

            Catch ex As Exception
                Return False
            Finally
                If MStream IsNot Nothing Then
                    MStream.Close()
                    MStream.Dispose()
                End If
            End Try
        End Function
#End Region

#End Region

        ''' <summary>
        ''' Independent copy made by a BinaryFormatter round trip under the instance lock, without
        ''' the binder that Deserial uses; returns Nothing on failure.
        ''' </summary>
        Public Function MyClone() As TmxVatDataItemCol
            SyncLock _thrdObj
                Try
                    Dim bFormatter As New BinaryFormatter()
                    Dim MS As New System.IO.MemoryStream
                    bFormatter.Serialize(MS, Me)
                    MS.Position = 0
                    Return DirectCast(bFormatter.Deserialize(MS), TmxVatDataItemCol)
                Catch ex As Exception
                    Return Nothing
                End Try
            End SyncLock
        End Function

#Region " Öffentliche Methoden: ITmxTTLVHandler - TrDataString-Handling "

        ''' <summary>
        ''' Base64 of the same BinaryFormatter bytes, which Deserial(String) reads back; returns
        ''' String.Empty on failure.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    Dim bFormatter As New BinaryFormatter()
                    Dim MS As New System.IO.MemoryStream

                    bFormatter.Serialize(MS, Me)
                    MS.Position = 0
                    Return System.Convert.ToBase64String(MS.ToArray)
                Catch ex As Exception
                    Return String.Empty
                End Try
            End SyncLock
        End Function
        ''' <summary>
        ''' Base64 text and byte arrays are wrapped in a stream and passed to the stream overload;
        ''' bad input gives Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxVatDataItemCol
            Try
                Dim MS As New System.IO.MemoryStream(System.Convert.FromBase64String(DataB64))
                Return Deserial(MS)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        Public Shared Function Deserial(ByVal Data As Byte()) As TmxVatDataItemCol
            Try
                Dim MS As New System.IO.MemoryStream(Data)
                Return Deserial(MS)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Resets the stream to its start and deserializes through VatColBinder, so only types that
        ''' binder admits can appear in the data. A refused type, or a root object of another class,
        ''' returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxVatDataItemCol
            Try
                Dim bFormatter As New BinaryFormatter()
                bFormatter.Binder = New VatColBinder()
                MS.Position = 0
                Return DirectCast(bFormatter.Deserialize(MS), TmxVatDataItemCol)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
#Region " Interface: ITmxTTLVHandler "

        ReadOnly Property DexDataType() As String Implements ITmxTTLVHandler.DexDataType
            Get
                Return cDEXTYPE
            End Get
        End Property

        ''' <summary>
        ''' Returns False unless the DataType label equals cDEXTYPE. Items are then read from keys
        ''' "1", "2", ... until the first missing number, so a gap stops reading. Each value is
        ''' loaded as a UTF-8 string into a new item, which is appended only if it reports the
        ''' DexDataType "TmxVatDataItemTmxTlv".
        ''' </summary>
        Public Function LoadFromTranspData(ByVal Data As String) As Boolean Implements ITmxTTLVHandler.LoadFromTranspData
            Try
                LoadFromTranspData = True
                Dim tParams As New Common.FktHdl.TmxParameters(Data)
                If tParams.DataType <> cDEXTYPE Then
                    Return False
                End If
                Dim idx As Integer = 1
                Dim CurVat As TmxVatDataItem
                While tParams.ContainsKey(idx.ToString())
                    CurVat = New TmxVatDataItem
                    CurVat.LoadFromTranspData(tParams.ParamByName(idx.ToString()).StringUTF8)
                    If CurVat.DexDataType = "TmxVatDataItemTmxTlv" Then
                        Add(CurVat)
                    End If
                    idx += 1
                End While
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Counterpart of LoadFromTranspData: sets DataType to cDEXTYPE and adds one UTF-8 string
        ''' parameter per item, numbered from 1 in list order, so three items give keys "1", "2" and
        ''' "3".
        ''' </summary>
        Public Function MakeTransportData() As String Implements ITmxTTLVHandler.MakeTransportData
            Try
                Dim tParams As New Common.FktHdl.TmxParameters
                tParams.DataType = cDEXTYPE
                Dim idx As Integer = 0
                Dim CurVat As TmxVatDataItem
                For Each CurVat In Me
                    idx += 1
                    tParams.Add(New Common.FktHdl.QuavitoParamItem(idx.ToString(), CurVat.MakeTransportData(), Common.FktHdl.QuavitoParamDataTypes.tStringUTF8))
                Next
                Return tParams.ToString()
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ReadOnly Property TagNumeric() As Integer Implements ITmxTTLVHandler.TagNumeric
            Get
                Return cNUMTAG
            End Get
        End Property

#End Region


#End Region

#Region " Konstruktoren "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Unlike the string constructor of TmxDbAccResult, a failed load here throws
        ''' ArgumentException.
        ''' </summary>
        Public Sub New(ByVal TmxTlvDataString As String)
            MyBase.new()
            If Not LoadFromTranspData(TmxTlvDataString) Then
                Throw New ArgumentException("Transportdaten konnten nicht geladen werden", "TmxTlvDataString")
            End If
        End Sub

#End Region

#Region " Locals/Constants "

        ''' <summary>
        ''' Lock taken by MyClone and MyCloneStrB64; as an instance field it is serialized with the
        ''' collection, which is one reason the binder admits Object.
        ''' </summary>
        Private _thrdObj As New Object

        ''' <summary>
        ''' Resolves each type from its name and assembly and allows it only if IsAllowed accepts
        ''' it; a name that Type.GetType cannot resolve yields Nothing and is refused the same way.
        ''' </summary>
        Private NotInheritable Class VatColBinder
            Inherits System.Runtime.Serialization.SerializationBinder

            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                Dim t As Type = Type.GetType(typeName & ", " & assemblyName, False)
                If t IsNot Nothing AndAlso IsAllowed(t) Then Return t
                Throw New System.Runtime.Serialization.SerializationException("Type not permitted: " & typeName)
            End Function

            Private Shared Function IsAllowed(ByVal t As Type) As Boolean
                ' An array is judged by its element type, recursively, so a jagged array is
                ' checked down to its innermost element type.
                If t.IsArray Then Return IsAllowed(t.GetElementType())
                If t.Assembly Is GetType(TmxVatDataItemCol).Assembly OrElse t.Assembly Is GetType(TmxVatDataItem).Assembly Then Return True
                ' Anything else must be a primitive, an enum or one of the listed framework types;
                ' ArrayList covers the list inside CollectionBase, and Object covers the lock
                ' field.
                Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(String) OrElse t Is GetType(Decimal) OrElse t Is GetType(DateTime) OrElse t Is GetType(Object) OrElse t Is GetType(System.Collections.ArrayList)
            End Function
        End Class

#End Region


    End Class

#End Region

End Namespace
