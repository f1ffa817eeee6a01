' Holds TmxCommItem objects in a typed list and converts the whole collection to and from two
' formats. ToTlv writes a 4-byte tag, a 4-byte length and one marker byte, then each item's own
' TLV bytes. FromTlv reads that layout back and rebuilds the items through TmxTlvHandler. The
' binary-formatter form backs MyClone, MyCloneStrB64 and the shared Deserial overloads, which all
' end in the MemoryStream overload. Public members catch exceptions and report failure as False,
' Nothing or an empty string.
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Weltenor.Common.DataAcc.DataTransportClasses.Shared

Imports Weltenor.Common.DataAcc.TlvHandling

Namespace Personal
<Serializable()> _
Public Class TmxCommItemCol
    Inherits CollectionBase

    ''' <summary>
    ''' Tag written at the start of the TLV form and expected by FromTlv; only its low 24 bits are
    ''' compared on read.
    ''' </summary>
    Private Const cTAGID As Integer = &H30B00
    ''' <summary>
    ''' Lock object taken only by the two clone methods, so concurrent clones of one instance run
    ''' one at a time; Add and Remove do not take it.
    ''' </summary>
    Private _thrdObj As New Object

    ''' <summary>
    ''' Returns False instead of raising when the underlying list rejects the item.
    ''' </summary>
    Public Function Add(CommItem As TmxCommItem) As Boolean
        Try
            MyBase.List.Add(CommItem)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Remove(CommItem As TmxCommItem) As Boolean
        Try
            MyBase.List.Remove(CommItem)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An out-of-range index makes RemoveAt throw, and that is turned into False.
    ''' </summary>
    Public Function Remove(Index As Integer) As Boolean
        Try
            MyBase.List.RemoveAt(Index)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An invalid index yields Nothing rather than an exception, so callers must check the result
    ''' for Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(Index As Integer) As TmxCommItem
        Get
            Try
                Return CType(MyBase.List.Item(Index), TmxCommItem)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    <TmxInternalToTlv()> _
     Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
        Dim liData As System.IO.MemoryStream = Nothing
        Try
            liData = New System.IO.MemoryStream
            IsOk = True

            ' The header is the tag, a zero length placeholder and marker byte 143, nine bytes in
            ' all, so item data starts at offset 9.
            Dim luiCount As UInt32 = 0
            liData.Write(BitConverter.GetBytes(cTAGID), 0, 4)
            liData.Write(BitConverter.GetBytes(luiCount), 0, 4)
            liData.WriteByte(143)

            Dim myData As Byte() = Nothing
            For Each lobj As Object In Me
                Dim myItem As TmxCommItem = CType(lobj, TmxCommItem)
                myData = TmxTlvHandler.ToTlv(myItem, False)
                If myData IsNot Nothing Then
                    If myData.Length > 0 Then
                        liData.Write(myData, 0, myData.Length)
                        ' The length sums only item bytes, not the nine header bytes. Items whose
                        ' TLV is Nothing or empty are skipped and not counted.
                        luiCount += CType(myData.Length, UInt32)
                    End If
                End If
            Next

            ' Seeks back to the placeholder and overwrites it with the real length. Example: items
            ' of 10 and 12 bytes give a length of 22 and a 31-byte result.
            liData.Position = 4
            liData.Write(BitConverter.GetBytes(luiCount), 0, 4)

            Return liData.ToArray

        Catch ex As Exception
            ' IsOk is set True at the start and only changed here, so callers read it together
            ' with the Nothing return.
            IsOk = False
            Return Nothing
        Finally
            If liData IsNot Nothing Then
                liData.Close()
                liData.Dispose()
            End If
        End Try

    End Function

    <TmxInternalFromTlv()> _
     Private Function FromTlv(ByVal Data() As Byte) As Boolean
        'Stream füllen
        Dim loData As System.IO.MemoryStream = Nothing
        Dim luiValue As UInt32
        Dim lInt As Integer

        Try
            loData = New System.IO.MemoryStream(Data)

            'Tag lesen
            Dim lb(3) As Byte
            loData.Read(lb, 0, 4)
            ' The mask drops the high byte, so only the low 24 bits must equal cTAGID.
            lInt = BitConverter.ToInt32(lb, 0) And &HFFFFFF
            If (lInt <> cTAGID) Then Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", lInt, cTAGID)
            'Länge lesen
            If loData.Read(lb, 0, 4) < 4 Then Throw New System.IO.EndOfStreamException()
            luiValue = BitConverter.ToUInt32(lb, 0)

            If (luiValue > 0) Then
                ' Reads the item block from offset 9, skipping the marker byte, and throws if
                ' fewer bytes than the stored length remain.
                ReDim lb(CType(luiValue - 1, Int32))
                loData.Position = 9
                If loData.Read(lb, 0, lb.Length) < lb.Length Then Throw New System.IO.EndOfStreamException()
            End If

            Dim lIsOk As Boolean
            ' The factory parses the item block into a list of TLV entries, each carrying a tag
            ' and its position within lb.
            Dim loTlvNativeTypeFactory As New ObleZa.Common.DAP.TlvBinary.KsTlvBinNativeTypeFactory(lb)
            Dim loTlvCollection As ObleZa.Common.DAP.TlvBinary.KsGenericCollection(Of ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx) = loTlvNativeTypeFactory.AnalyseData(lIsOk)
            If lIsOk = False Then Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")

            For Each lTlvBinInfoEx As ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx In loTlvCollection
                ' Only entries with tag &H30A00 become TmxCommItem objects, and other tags are
                ' ignored. Items are appended to the current contents, which are not cleared
                ' first.
                Select Case lTlvBinInfoEx.TagID
                    Case &H30A00
                        Dim loCommItem As New TmxCommItem
                        Dim loObj As Object = loCommItem
                        ' The item is passed as Object so the handler can fill it by reference.
                        TmxTlvHandler.FromTlv(lb, lTlvBinInfoEx, loObj)
                        Add(loCommItem)
                End Select
            Next

            Return True
        Catch e As Exception
            'Verarbeitungsfehler
            Return False
        Finally
            If loData IsNot Nothing Then
                loData.Close()
                loData.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Makes a deep copy through a binary-formatter round trip in memory, and returns Nothing if
    ''' serialization fails, for example when an item is not serializable.
    ''' </summary>
    Public Function MyClone() As TmxCommItemCol
        SyncLock _thrdObj
            Try
                Dim fmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim ms As New System.IO.MemoryStream
                fmt.Serialize(ms, Me)
                ms.Position = 0
                Return CType(fmt.Deserialize(ms), TmxCommItemCol)
            Catch e As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Uses the same serialization as MyClone but returns the bytes as Base64, which
    ''' Deserial(String) reads back; failure gives String.Empty.
    ''' </summary>
    Public Function MyCloneStrB64() As String
        SyncLock _thrdObj
            Try
                Dim fmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                Dim ms As New System.IO.MemoryStream
                fmt.Serialize(ms, Me)
                ms.Position = 0
                Return Convert.ToBase64String(ms.ToArray)
            Catch e As Exception
                Return String.Empty
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Invalid Base64 throws in Convert.FromBase64String and is caught here, giving Nothing.
    ''' </summary>
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxCommItemCol
        Try
            Return TmxCommItemCol.Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Deserial(ByVal Data() As Byte) As TmxCommItemCol
        Try
            Return TmxCommItemCol.Deserial(New System.IO.MemoryStream(Data))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Every Deserial overload ends here. Position is reset to 0 so the whole stream is read
    ''' wherever the caller left it, and the binder from TmxPersonItem controls type resolution
    ''' during deserialization.
    ''' </summary>
    Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxCommItemCol
        Try
            Dim fmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            fmt.Binder = New TmxPersonItem.PersonalBinder
            MS.Position = 0
            Return CType(fmt.Deserialize(MS), TmxCommItemCol)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
End Namespace
