' Keeps TmxTimControlItem objects in an untyped list, with Add and Remove that report failure as
' False, a positional indexer and a key-search indexer. The TLV pair writes tag &H31600, a length
' and the list type byte, then each item's TLV bytes, and reads entries tagged &H30800 back into
' new items. The BinaryFormatter members clone the list or turn it into Base64 text. The shared
' Deserial overloads rebuild it from Base64, bytes or a stream using
' TmxTimMonitorItemCol.TimMonitoringColBinder.
Imports System.IO
Imports System.Xml.Schema
Imports System.Xml.Serialization

Imports Weltenor.Common.DataAcc.TlvHandling
Imports ObleZa.Common.DAP.TlvBinary
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text

Namespace TimMonitoring
''' <summary>
''' Simple collection class for TmxTimControlItem Objects.
''' Can also handle sub structures serialization into TLV
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class TmxTimControlItemCol
    Inherits CollectionBase

    ''' <summary>
    ''' Lock object taken only by MyClone and MyCloneStrB64, so those two never serialize one
    ''' instance at the same time; Add and Remove do not take it.
    ''' </summary>
    Dim _thrdObj As Object = New Object()

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Tag of the list block itself; the items inside it carry &amp;H30800.
    ''' </summary>
    Const cTAGID As Int32 = &H31600

    Dim _LastChangeDate As Date

    ''' <summary>
    ''' Any exception from the list becomes False. There is no key check, so two items with the same
    ''' Key can both be stored, and the string indexer then finds the earlier one.
    ''' </summary>
    Public Function Add(ByVal TimItem As TmxTimControlItem) As Boolean
        Try
            Me.List.Add(TimItem)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Remove(ByVal TimItem As TmxTimControlItem) As Boolean
        Try
            Me.List.Remove(TimItem)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An index outside 0 to Count-1 makes RemoveAt throw, which is returned as False.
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
    ''' An out-of-range index gives Nothing instead of an exception.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxTimControlItem
        Get
            Try
                Return DirectCast(List(Index), TmxTimControlItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Liefert den TmxTimControlItem, der auf den Key verweist.
    ''' </summary>
    ''' <remarks></remarks>
    Default Public ReadOnly Property Item(ByVal Key As String) As TmxTimControlItem
        Get
            ' Linear search from the front that returns the first item whose Key equals the
            ' argument. No match gives Nothing, and so does any exception during the walk, such as
            ' one from a stored Nothing.
            Try
                Dim RV As TmxTimControlItem = Nothing
                Dim Loco As TmxTimControlItem = Nothing
                Dim LocoEnum As System.Collections.IEnumerator = Nothing
                Dim fndLoco As Boolean = False

                Try
                    LocoEnum = List.GetEnumerator
                    While LocoEnum.MoveNext
                        Loco = CType(LocoEnum.Current, TmxTimControlItem)
                        fndLoco = Loco.Key.Equals(Key)
                        If fndLoco Then
                            RV = Loco
                            Exit While
                        End If
                    End While
                Finally
                    ' The finally block also runs when a match leaves the loop early, so the
                    ' enumerator is released either way if it is disposable.
                    If TypeOf LocoEnum Is IDisposable Then
                        DirectCast(LocoEnum, IDisposable).Dispose()
                    End If
                End Try
                Return RV
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Public ReadOnly Property LastChangeDate() As Date
        Get
            Return _LastChangeDate
        End Get
    End Property

#Region " TLV - Handling "

    ''' <summary>
    ''' Same 9-byte framing as the other TLV lists, but children that serialize to Nothing or to no
    ''' bytes are left out and not counted. Example: children of 12, 0 and 30 bytes give a length of
    ''' 42 and 51 bytes in all. On failure IsOk is False and Nothing is returned, not an empty
    ''' array.
    ''' </summary>
    <TmxInternalToTlv()> _
    Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
        Dim MS As System.IO.MemoryStream = Nothing
        Try
            'Nach Aufbau vom TecDocument, da mittlerweile gleich
            'Speicher bereit stellen und Startwerte eintragen ###################################

            MS = New MemoryStream
            IsOk = True

            'StartDaten eintragen  (= 4 Byte Tag-ID + 4 Byte Länge + Length[0]
            Dim Len As UInt32 = 0
            MS.Write(BitConverter.GetBytes(cTAGID), 0, 4)
            MS.Write(BitConverter.GetBytes(Len), 0, 4)
            MS.WriteByte(KsTlvBinDataTypes.TlvBinList)

            ' Create a item writer
            Dim ChildData As Byte() = Nothing
            For Each staMsg As TmxTimControlItem In Me
                Dim ChildWriter As TmxTimControlItem = staMsg
                ChildData = TmxTlvHandler.ToTlv(ChildWriter, False)
                If ChildData IsNot Nothing AndAlso ChildData.Length > 0 Then
                    MS.Write(ChildData, 0, ChildData.Length)
                    Len = Len + CType(ChildData.Length, UInt32)
                End If
            Next
            'Die  verwendete Länge protokolieren
            MS.Position = 4
            MS.Write(BitConverter.GetBytes(Len), 0, 4)

            Return MS.ToArray                      'Sammeln der Items 
        Catch ex As Exception
            IsOk = False
            Return Nothing
        Finally
            If MS IsNot Nothing Then MS.Close() : MS.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Adds decoded items to the existing list. The tag check uses only the low 24 bits, the body
    ''' is read from offset 9, and entries tagged other than &amp;H30800 are ignored. Any failure
    ''' returns False and leaves items already added in place.
    ''' </summary>
    <TmxInternalFromTlv()> _
    Private Function FromTlv(ByVal Data As Byte()) As Boolean

        Dim MS As MemoryStream = Nothing
        Try

            'StartDaten einlesen  (= 4 Byte Tag-ID + 4 Byte Länge + Length[0]
            MS = New System.IO.MemoryStream(Data)

            Dim BU(3) As Byte
            MS.Read(BU, 0, 4)

            Dim TagID As Int32 = BitConverter.ToInt32(BU, 0)
            TagID = TagID And &HFFFFFF
            If TagID <> cTAGID Then
                Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TagID, cTAGID)
            End If

            If MS.Read(BU, 0, 4) < 4 Then Throw New EndOfStreamException()
            Dim len As UInt32 = BitConverter.ToUInt32(BU, 0)

            If len > 0 Then
                ReDim BU(len - 1)
                MS.Position = 9
                If MS.Read(BU, 0, BU.Length) < BU.Length Then Throw New EndOfStreamException()
            End If

            Dim ok As Boolean
            Dim baseInfo As KsGenericCollection(Of KsTlvBinInfoEx) = _
                New KsTlvBinNativeTypeFactory(BU).AnalyseData(ok)

            If Not ok Then
                Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")
            End If

            For Each bi As KsTlvBinInfoEx In DirectCast(baseInfo, ICollection)
                Select Case bi.TagID
                    Case &H30800
                        Dim Item As New TmxTimControlItem
                        Dim _Dummy As Object = Item
                        TmxTlvHandler.FromTlv(BU, bi, _Dummy)
                        Me.Add(Item)
                End Select
            Next
            Return True

        Catch ex As Exception
            Return False
        Finally
            If MS IsNot Nothing Then MS.Close() : MS.Dispose()
        End Try

    End Function


#End Region


#Region "Serialisierungsverfahren für entfernte Metodenaufrufe"

    Public Function MySerialData(ByVal AsBase64 As Boolean) As String
        Return String.Empty
    End Function

    Public Function MyDeserialData(ByVal Data As String, ByVal AsBase64 As Boolean) As String
        Return String.Empty
    End Function

    ''' <summary>
    ''' Makes a deep copy by serializing the whole collection with BinaryFormatter and reading it
    ''' straight back, so every item must be serializable. Any failure returns Nothing.
    ''' </summary>
    Public Function MyClone() As TmxTimControlItemCol
        SyncLock _thrdObj
            Try
                Dim bF As BinaryFormatter = New BinaryFormatter()
                Dim MS As MemoryStream = New MemoryStream()
                bF.Serialize(MS, Me)
                MS.Position = 0
                Return CType(bF.Deserialize(MS), TmxTimControlItemCol)
            Catch ex As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Produces the same serialized bytes as MyClone, returned as Base64 text that Deserial(String)
    ''' can turn back into a collection. Failure gives an empty string.
    ''' </summary>
    Public Function MyCloneStrB64() As String
        SyncLock _thrdObj
            Try
                Dim bF As BinaryFormatter = New BinaryFormatter()
                Dim MS As MemoryStream = New MemoryStream()
                bF.Serialize(MS, Me)
                MS.Position = 0
                Return Convert.ToBase64String(MS.ToArray)
            Catch ex As Exception
                Return String.Empty
            End Try
        End SyncLock
    End Function


    ''' <summary>
    ''' Invalid Base64 throws FormatException, which is caught and gives Nothing.
    ''' </summary>
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxTimControlItemCol
        Try
            Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Deserial(ByVal Data As Byte()) As TmxTimControlItemCol
        Try
            Return Deserial(New System.IO.MemoryStream(Data))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Rewinds the stream to 0, so the caller's position does not matter, and sets the binder
    ''' before reading. Any failure gives Nothing, including data that decodes to another type and
    ''' fails the cast.
    ''' </summary>
    Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxTimControlItemCol
        Try
            Dim bF As BinaryFormatter = New BinaryFormatter()
            bF.Binder = New TmxTimMonitorItemCol.TimMonitoringColBinder
            MS.Position = 0
            Return CType(bF.Deserialize(MS), TmxTimControlItemCol)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
