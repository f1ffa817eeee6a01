' Holds user rights keyed by right name, and user groups keyed by client index plus long group
' name, and converts each list to and from a TLV byte block. Both classes write the same 9-byte
' header (tag, length placeholder, list type byte), then each item's own TLV bytes, and patch in
' the length at the end. Reading goes the other way: check the tag, copy the body that starts at
' offset 9 and hand it to KsTlvBinNativeTypeFactory. Entries carrying the item tag are then
' decoded through TmxTlvHandler into new items. The group list assumes all entries share one
' client index, because its lookups build keys from the first entry's index.
Imports System.IO
Imports System.Xml.Schema
Imports System.Xml.Serialization

Imports ObleZa.Common.DAP.TlvBinary

Imports Weltenor.Common.DataAcc.TlvHandling

Namespace RightManagement

''' <summary>
''' Sorted by right name, so ToTlv emits items in key order and Item(Index) counts in that order.
''' The list tag and the per-item tag are both &amp;H30100.
''' </summary>
<Serializable()> _
<TmxCodeInfo("Alex Sample", "15.12.2009", "0.1.0", LastChangeDesc:="")> _
Public Class TmxDtcInfoUserRights
    Inherits System.Collections.Generic.SortedList(Of String, TmxDtcInfoUsrRightItem)
    Implements Weltenor.Common.DataAcc.TlvHandling.ITmxTlvHdl

    ''' <summary>
    ''' Appends to the current contents without clearing them and returns False on any exception.
    ''' Items decoded before a failing one stay in the list; for example, a repeated right name
    ''' rejected by the sorted list ends the loop.
    ''' </summary>
    Public Function FromTlv(ByVal Data() As Byte) As Boolean Implements Weltenor.Common.DataAcc.TlvHandling.ITmxTlvHdl.FromTlv
        Dim MS As MemoryStream = Nothing
        Try
            'StartDaten einlesen  (= 4 Byte Tag-ID + 4 Byte Länge + 1 Byte Typ)
            MS = New System.IO.MemoryStream(Data)

            Dim BU(3) As Byte
            MS.Read(BU, 0, 4)
            Dim TagID As Int32 = BitConverter.ToInt32(BU, 0)
            ' Only the low 24 bits are compared. On a little-endian machine the header bytes 00 01
            ' 03 7F read as &H7F030100, which masks to &H30100 and still matches.
            TagID = TagID And &HFFFFFF
            If TagID <> cTAGID Then
                Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TagID, cTAGID)
            End If

            If MS.Read(BU, 0, 4) < 4 Then Throw New EndOfStreamException()
            Dim Len As UInt32 = BitConverter.ToUInt32(BU, 0)

            If Len > 0 Then
                ReDim BU(Len - 1)
                ' The body starts after the 4-byte tag, 4-byte length and 1-byte type; the type
                ' byte is skipped unread. A header claiming 100 bytes on a 60-byte block ends in
                ' EndOfStreamException and a False result.
                MS.Position = 9
                If MS.Read(BU, 0, BU.Length) < BU.Length Then Throw New EndOfStreamException()
            End If

            Dim ok As Boolean
            Dim baseInfo As KsGenericCollection(Of KsTlvBinInfoEx) = _
                New KsTlvBinNativeTypeFactory(BU).AnalyseData(ok)

            If Not ok Then
                Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmcConntextionDict.FromTLV")
            End If

            Dim Item As TmxDtcInfoUsrRightItem = Nothing
            Dim _Dummy As Object = Nothing

            ' Entries with any other tag are skipped. The item goes through an Object variable
            ' because that is the parameter type TmxTlvHandler.FromTlv fills; the filled item is
            ' then keyed by its RightName.
            For Each bi As KsTlvBinInfoEx In DirectCast(baseInfo, ICollection)
                Select Case bi.TagID
                    Case &H30100
                        Item = New TmxDtcInfoUsrRightItem
                        _Dummy = Item
                        TmxTlvHandler.FromTlv(BU, bi, _Dummy)
                        MyBase.Add(Item.RightName, Item)
                End Select
            Next
            Return True

        Catch ex As Exception
            Return False
        Finally
            If MS IsNot Nothing Then MS.Close() : MS.Dispose()
        End Try
    End Function

    Const cTAGID = &H30100         'Siehe TLV-Typen

    Public ReadOnly Property TagID() As Integer Implements Weltenor.Common.DataAcc.TlvHandling.ITmxTlvHdl.TagID
        Get
            Return cTAGID
        End Get
    End Property

    ''' <summary>
    ''' Builds the block in one memory stream: a header with a zero length placeholder, then each
    ''' item's TLV bytes, then the real length written at offset 4. Example: items of 20 and 30
    ''' bytes give a length field of 50 and a 59-byte result, since the 9 header bytes are not
    ''' counted. Any exception gives ResultOK False and an empty array.
    ''' </summary>
    Public Function ToTlv(ByRef ResultOK As Boolean) As Byte() Implements Weltenor.Common.DataAcc.TlvHandling.ITmxTlvHdl.ToTlv
        Dim FullData As MemoryStream = Nothing
        ResultOK = True
        Try
            '1. Zwischenspeicher für array of Byte nach Tmc....ToTlv
            Dim LenFl As UInt32 = 0
            FullData = New MemoryStream

            'StartDaten eintragen  (= 4 Byte Tag-ID + 4 Byte Länge + 1 Byte Typ)
            FullData.Write(BitConverter.GetBytes(TagID), 0, 4)
            FullData.Write(BitConverter.GetBytes(LenFl), 0, 4)
            FullData.WriteByte(TypeID)           'Data-Type = &H8f = TlvBinList


            Dim tDataX() As Byte = Nothing

            For Each obj As TmxDtcInfoUsrRightItem In Me.Values
                tDataX = TmxTlvHandler.ToTlv(obj, False)
                FullData.Write(tDataX, 0, tDataX.Length)
                LenFl = LenFl + CType(tDataX.Length, UInt32)
            Next

            'Länge stimmt (inkl. irgend welchem Padding etc.) jetzt nochmal 
            'einknallen  (Start hinter Tag-ID und Length-Feld
            FullData.Position = 4
            FullData.Write(BitConverter.GetBytes(LenFl), 0, 4)

            Return FullData.ToArray
        Catch ex As Exception
            ResultOK = False
            Return New Byte() {}
        Finally
            If FullData IsNot Nothing Then
                FullData.Close()
                FullData.Dispose()
            End If
        End Try
    End Function

    Public ReadOnly Property TypeID() As ObleZa.Common.DAP.TlvBinary.KsTlvBinDataTypes Implements Weltenor.Common.DataAcc.TlvHandling.ITmxTlvHdl.TypeID
        Get
            Return KsTlvBinDataTypes.TlvBinList            '0x8f = 143
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Returns False instead of throwing when the base add fails, for a RightName that is already
    ''' present or is Nothing.
    ''' </summary>
    Public Function Add(ByVal Item As TmxDtcInfoUsrRightItem) As Boolean
        Dim RV As Boolean = True
        Try
            MyBase.Add(Item.RightName, Item)
        Catch ex As Exception
            RV = False
        End Try
        Return RV
    End Function

    ''' <summary>
    ''' An empty list gives Nothing for any name, but a non-empty list throws KeyNotFoundException
    ''' for an unknown name, so check ContainsKey first.
    ''' </summary>
    Public Overloads Default ReadOnly Property Item(ByVal RightName As String) As TmxDtcInfoUsrRightItem
        Get
            If Me.Count = 0 Then
                Return Nothing
            Else
                Return MyBase.Item(RightName)
            End If
        End Get
    End Property

    ''' <summary>
    ''' The index follows sorted key order; on a non-empty list an index outside 0 to Count-1 makes
    ''' ElementAt throw.
    ''' </summary>
    Public Overloads Default ReadOnly Property Item(ByVal Index As Integer) As TmxDtcInfoUsrRightItem
        Get
            If Me.Count = 0 Then
                Return Nothing
            Else
                Return Me.ElementAt(Index).Value
            End If
        End Get
    End Property
End Class

''' <summary>
''' Same TLV layout as the rights list, but the list tag is &amp;H30000 and member items carry
''' &amp;H30400. Keys are the client index text followed by the long group name: client 7 and group
''' "Admins" give "7Admins".
''' </summary>
<Serializable()> _
<TmxCodeInfo("Alex Sample", "15.12.2009", "0.1.0", LastChangeDesc:="")> _
Public Class TmxDtcInfoUserGroups
    Inherits System.Collections.Generic.SortedList(Of String, TmxDtcInfoUsrGrpItem)
    Implements Weltenor.Common.DataAcc.TlvHandling.ITmxTlvHdl

    ''' <summary>
    ''' Decoding uses MyBase.Add, so unlike Add it accepts entries with differing client indexes. A
    ''' repeated key ends the loop and returns False, keeping what was added before.
    ''' </summary>
    Public Function FromTlv(ByVal Data() As Byte) As Boolean Implements ITmxTlvHdl.FromTlv
        Dim MS As MemoryStream = Nothing
        Try
            'StartDaten einlesen  (= 4 Byte Tag-ID + 4 Byte Länge + 1 Byte Typ)
            MS = New System.IO.MemoryStream(Data)

            Dim BU(3) As Byte
            MS.Read(BU, 0, 4)
            Dim TagID As Int32 = BitConverter.ToInt32(BU, 0)
            TagID = TagID And &HFFFFFF
            If TagID <> cTAGID Then
                Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TagID, cTAGID)
            End If

            If MS.Read(BU, 0, 4) < 4 Then Throw New EndOfStreamException()
            Dim Len As UInt32 = BitConverter.ToUInt32(BU, 0)

            If Len > 0 Then
                ReDim BU(Len - 1)
                MS.Position = 9
                If MS.Read(BU, 0, BU.Length) < BU.Length Then Throw New EndOfStreamException()
            End If

            Dim ok As Boolean
            Dim baseInfo As KsGenericCollection(Of KsTlvBinInfoEx) = _
                New KsTlvBinNativeTypeFactory(BU).AnalyseData(ok)

            If Not ok Then
                Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmcConntextionDict.FromTLV")
            End If

            Dim Item As TmxDtcInfoUsrGrpItem = Nothing
            Dim _Dummy As Object = Nothing

            For Each bi As KsTlvBinInfoEx In DirectCast(baseInfo, ICollection)
                Select Case bi.TagID
                    Case &H30400
                        Item = New TmxDtcInfoUsrGrpItem
                        _Dummy = Item
                        TmxTlvHandler.FromTlv(BU, bi, _Dummy)
                        MyBase.Add(Item.ClientIDx.ToString + Item.LongGroupName, Item)
                End Select
            Next
            Return True

        Catch ex As Exception
            Return False
        Finally
            If MS IsNot Nothing Then MS.Close() : MS.Dispose()
        End Try
    End Function

    Const cTAGID = &H30000         'Siehe TLV-Typen

    Public ReadOnly Property TagID() As Integer Implements ITmxTlvHdl.TagID
        Get
            Return cTAGID
        End Get
    End Property

    ''' <summary>
    ''' Same framing as the rights list: a 9-byte header, item bytes in key order, and a length that
    ''' counts only the item bytes.
    ''' </summary>
    Public Function ToTlv(ByRef ResultOK As Boolean) As Byte() Implements ITmxTlvHdl.ToTlv
        Dim FullData As MemoryStream = Nothing
        ResultOK = True
        Try
            '1. Zwischenspeicher für array of Byte nach Tmc....ToTlv
            Dim LenFl As UInt32 = 0
            FullData = New MemoryStream

            'StartDaten eintragen  (= 4 Byte Tag-ID + 4 Byte Länge + 1 Byte Typ)
            FullData.Write(BitConverter.GetBytes(TagID), 0, 4)
            FullData.Write(BitConverter.GetBytes(LenFl), 0, 4)
            FullData.WriteByte(TypeID)           'Data-Type = &H8f = TlvBinList


            Dim tDataX() As Byte = Nothing

            For Each obj As TmxDtcInfoUsrGrpItem In Me.Values
                tDataX = TmxTlvHandler.ToTlv(obj, False)
                FullData.Write(tDataX, 0, tDataX.Length)
                LenFl = LenFl + CType(tDataX.Length, UInt32)
            Next

            'Länge stimmt (inkl. irgend welchem Padding etc.) jetzt nochmal 
            'einknallen  (Start hinter Tag-ID und Length-Feld
            FullData.Position = 4
            FullData.Write(BitConverter.GetBytes(LenFl), 0, 4)

            Return FullData.ToArray
        Catch ex As Exception
            ResultOK = False
            Return New Byte() {}
        Finally
            If FullData IsNot Nothing Then
                FullData.Close()
                FullData.Dispose()
            End If
        End Try
    End Function

    Public ReadOnly Property TypeID() As ObleZa.Common.DAP.TlvBinary.KsTlvBinDataTypes Implements ITmxTlvHdl.TypeID
        Get
            Return KsTlvBinDataTypes.TlvBinList            '0x8f = 143
        End Get
    End Property

    Public Sub New()
    End Sub

    ''' <summary>
    ''' The first item added to an empty list fixes the client index. Later items are accepted only
    ''' if their ClientIDx equals that of the first entry in sort order; a mismatch returns False
    ''' without adding, and a duplicate key also gives False.
    ''' </summary>
    Public Function Add(ByVal Item As TmxDtcInfoUsrGrpItem) As Boolean
        Dim RV As Boolean = True
        Try
            If Me.Count > 0 Then
                Dim ItemX As System.Collections.Generic.KeyValuePair(Of String, TmxDtcInfoUsrGrpItem) = Me.ElementAt(0)
                Dim ClIdx As Integer = ItemX.Value.ClientIDx
                If Not Item.ClientIDx = ClIdx Then
                    RV = False
                Else
                    MyBase.Add(Item.ClientIDx.ToString + Item.LongGroupName, Item)
                End If
            Else
                MyBase.Add(Item.ClientIDx.ToString + Item.LongGroupName, Item)
            End If
        Catch ex As Exception
            RV = False
        End Try
        Return RV
    End Function

    ''' <summary>
    ''' Rebuilds the key from the first entry's client index, so it finds only groups of that
    ''' client. An empty list always answers False.
    ''' </summary>
    Public Function ContainsGroup(ByVal GroupName As String) As Boolean
        If Me.Count = 0 Then
            Return False
        Else
            Dim ItemX As System.Collections.Generic.KeyValuePair(Of String, TmxDtcInfoUsrGrpItem) = Me.ElementAt(0)
            Dim ClIdx As Integer = ItemX.Value.ClientIDx
            Return ContainsKey(ClIdx.ToString + GroupName)
        End If
    End Function

    ''' <summary>
    ''' Builds the key the same way as ContainsGroup. A missing group on a non-empty list throws
    ''' KeyNotFoundException, while an empty list returns Nothing.
    ''' </summary>
    Public Overloads Default ReadOnly Property Item(ByVal GroupName As String) As TmxDtcInfoUsrGrpItem
        Get
            If Me.Count = 0 Then
                Return Nothing
            Else
                Dim ItemX As System.Collections.Generic.KeyValuePair(Of String, TmxDtcInfoUsrGrpItem) = Me.ElementAt(0)
                Dim ClIdx As Integer = ItemX.Value.ClientIDx
                Return MyBase.Item(ClIdx.ToString + GroupName)
            End If

        End Get
    End Property

    ''' <summary>
    ''' Positional access in sorted key text order, so groups with the same client prefix follow
    ''' each other by group name.
    ''' </summary>
    Public Overloads Default ReadOnly Property Item(ByVal Index As Integer) As TmxDtcInfoUsrGrpItem
        Get
            If Me.Count = 0 Then
                Return Nothing
            Else
                Return Me.ElementAt(Index).Value
            End If
        End Get
    End Property
End Class

End Namespace
