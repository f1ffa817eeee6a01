' Holds a list of QuavitoPersonItem and converts it to and from three formats: a tagged binary
' block, a KsDataRowSet, and BinaryFormatter bytes or Base64 text. ToTlv writes a header followed
' by each item's own encoding, and FromTlv reads that header back and rebuilds items from the
' parsed entries. FromKsRowSet and ToKsRowSet copy items row by row through each item's
' SetKsRowData and GetKsRowData. The clone and Deserial methods give deep copies. Failures come
' back as False, Nothing or an empty string instead of exceptions.
#Region " Imports "

Imports System
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO

Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.DataAcc.TlvHandling


#End Region

Namespace Personal

    ''' <summary>
    ''' Collection für Personenklasse
    ''' </summary>
    <Serializable()>
    Public Class QuavitoPersonCol
        Inherits CollectionBase

#Region " Konstante und Variablen "

        ''' <summary>
        ''' Tag written at the start of ToTlv's output; FromTlv rejects data whose low 24 bits of
        ''' the first four bytes differ from it.
        ''' </summary>
        Private Const cTAGID As Integer = &H31800

        ''' <summary>
        ''' Lock object for MyClone and MyCloneStrB64, so concurrent serializations of the same
        ''' instance run one at a time.
        ''' </summary>
        Private _thrdObj As New Object

#End Region

        Public Function Add(ByVal Person As QuavitoPersonItem) As Boolean

            Try

                ' CollectionBase validation or list errors are caught below, so callers get False
                ' instead of an exception.
                List.Add(Person)
                Add = True

            Catch ex As Exception
                Add = False
            End Try

        End Function


        Public Function Remove(ByVal Person As QuavitoPersonItem) As Boolean

            Try

                ' CollectionBase throws when the item is not in the list, so removing an absent
                ' person returns False.
                List.Remove(Person)
                Remove = True

            Catch ex As Exception
                Remove = False
            End Try

        End Function


        Public Function Remove(ByVal Index As Integer) As Boolean

            Try

                ' An index outside 0 to Count-1 throws inside RemoveAt and is reported as False.
                List.RemoveAt(Index)
                Remove = True

            Catch ex As Exception
                Remove = False
            End Try

        End Function

        ' holt einen QuavitoPersonItem 
        Default Public ReadOnly Property Item(ByVal Index As Integer) As QuavitoPersonItem
            Get
                Try

                    ' An out-of-range index or failed cast yields Nothing instead of an exception,
                    ' so callers must check for Nothing.
                    Item = CType(List.Item(Index), QuavitoPersonItem)

                Catch ex As Exception
                    Item = Nothing
                End Try
            End Get
        End Property

#Region " private Parameter ( ÜT )"

        ''' <summary>
        ''' Output layout is a 4-byte tag, a 4-byte length, one fixed byte, then each item's bytes
        ''' back to back. The length counts only the item bytes: two items of 20 and 30 bytes give a
        ''' length of 50 and a 59-byte array.
        ''' </summary>
        <QuavitoInternalToTlvAttribute()> Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
            Dim MS As MemoryStream = Nothing
            Dim ItemData As Byte()
            Dim DataLen As UInteger
            Dim item As QuavitoPersonItem

            Try
                MS = New MemoryStream
                IsOk = True
                DataLen = 0
                MS.Write(BitConverter.GetBytes(cTAGID), 0, 4)
                ' Placeholder length, overwritten once the item bytes are totalled.
                MS.Write(BitConverter.GetBytes(DataLen), 0, 4)
                MS.WriteByte(143)

                ' Items sichern
                ItemData = Nothing
                For Each item In Me

                    ItemData = QuavitoTlvHandler.ToTlv(item, False)
                    ' Items that encode to Nothing or to zero bytes are left out of both the
                    ' stream and the length.
                    If Not ItemData Is Nothing AndAlso ItemData.Length > 0 Then
                        MS.Write(ItemData, 0, ItemData.Length)
                        DataLen += ItemData.Length
                    End If
                Next   'For Each item In Me

                ' zuletzt die Datenlänge eintragen und sichern

                MS.Position = 4
                ' Writing at position 4 replaces the placeholder in place; ToArray still returns
                ' the whole stream, not only the bytes up to the current position.
                MS.Write(BitConverter.GetBytes(DataLen), 0, 4)
                ToTlv = MS.ToArray()

            Catch ex As Exception
                IsOk = False
                ToTlv = Nothing
            Finally
                If Not MS Is Nothing Then
                    MS.Close()
                    MS.Dispose()
                End If
            End Try

        End Function

        ''' <summary>
        ''' Reads the block produced by ToTlv and appends one item for each entry with the
        ''' person-item tag; the collection is not cleared first. Entries with other tags are
        ''' ignored.
        ''' </summary>
        <QuavitoInternalFromTlvAttribute()> Private Function FromTlv(ByVal Data As Byte()) As Boolean
            Dim MS As MemoryStream = Nothing
            Dim DataLen As UInteger
            Dim tlvListe As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim Value() As Byte
            Dim item As QuavitoPersonItem
            Dim obj As Object
            Dim tlvEx As KsTlvBinInfoEx
            Dim TagID As Integer
            Dim IsOk As Boolean

            Try

                MS = New MemoryStream(Data)
                Value = New Byte(3) {}

                ' Tag ID lesen und prüfen
                MS.Read(Value, 0, 4)
                ' Only the low 24 bits of the first four bytes are compared, so the top byte can
                ' be anything.
                TagID = BitConverter.ToInt32(Value, 0) And &HFFFFFF
                If TagID <> cTAGID Then
                    Throw New QuavitoTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TagID, cTAGID)
                End If

                ' Datenlänge feststellen und die Daten lesen
                If MS.Read(Value, 0, 4) < 4 Then Throw New EndOfStreamException()
                DataLen = BitConverter.ToUInt32(Value, 0)
                If DataLen > 0 Then
                    ReDim Value(CInt(DataLen - 1))
                    ' Skips the tag, the length and the single fixed byte, so reading starts at
                    ' the first item byte.
                    MS.Position = 9
                    If MS.Read(Value, 0, Value.Length) < Value.Length Then Throw New EndOfStreamException()
                End If
                ' The factory parses the item bytes into a list of entries; IsOk reports whether
                ' parsing succeeded.
                tlvListe = New KsTlvBinNativeTypeFactory(Value).AnalyseData(IsOk)
                If Not IsOk Then
                    Throw New QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", _
                                                     "QuavitoCommItemCol.FromTLV")
                End If

                ' durchlaufen und die infos sichern 
                For Each tlvEx In tlvListe
                    Select Case tlvEx.TagID

                        Case &H31700
                            item = New QuavitoPersonItem
                            obj = item
                            ' Each item is filled from the same item buffer, using the position
                            ' held in its entry.
                            QuavitoTlvHandler.FromTlv(Value, tlvEx, obj)
                            Add(item)

                    End Select
                Next
                FromTlv = True

            Catch ex As Exception
                FromTlv = False
            Finally
                If Not MS Is Nothing Then
                    MS.Close()
                    MS.Dispose()
                End If
            End Try
        End Function

#End Region ' #Region " private Parameter ( ÜT )"

#Region " Abbild aus einem KS-RowSet erzeugen, bzw. dort einstellen "

        ''' <summary>
        ''' QuavitoPersonItems aus einem KsDataRowSet erzeugen
        ''' </summary>
        ''' <param name="RowSet">Das Abbild</param>
        ''' <returns>true=ok</returns>
        Public Function FromKsRowSet(ByVal RowSet As KsDataRowSet) As Boolean
            Dim ix As Integer
            Dim itm As QuavitoPersonItem

            Try

                ' erst die Daten übernehmen
                Clear()
                itm = Nothing

                ' Rows are addressed from 1 to RowCount.
                For ix = 1 To RowSet.RowCount
                    itm = New QuavitoPersonItem
                    If itm.SetKsRowData(RowSet.Row(ix)) Then
                        Call Add(itm)
                    Else
                        ' The first row an item rejects ends the load with False; the rows already
                        ' added stay in the collection.
                        Return False
                    End If
                Next

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' die einzelnen QuavitoPersonItem in ihrer aktuellen Form
        ''' in das übergebene KsDataRowSet abspeichern
        ''' </summary>
        ''' <param name="RowSet">Das Abbild</param>
        ''' <param name="RowSetName">Name für RowSet</param>
        ''' <returns>true=ok</returns>
        Public Function ToKsRowSet(ByRef RowSet As KsDataRowSet, ByVal RowSetName As String) As Boolean
            Dim itm As QuavitoPersonItem
            Dim dr As KsDataRow

            Try

                ' RowSet is ByRef, so a row set created here is handed back to the caller.
                If RowSet Is Nothing Then RowSet = New KsDataRowSet
                If Not String.IsNullOrEmpty(RowSetName) Then RowSet.RowSetName = RowSetName.Trim()

                dr = Nothing
                For Each itm In Me
                    ' Items whose GetKsRowData returns False are skipped silently; only a failed
                    ' AddRow aborts with False.
                    If itm.GetKsRowData(dr) Then
                        If Not RowSet.AddRow(dr) Then Return False
                    End If
                Next
                ToKsRowSet = True

            Catch ex As Exception
                ToKsRowSet = False
            End Try

        End Function

#End Region

#Region " Klonen "

        ''' <summary>
        ''' Deep copy made by serializing the whole collection and deserializing it again. Returns
        ''' Nothing if either step fails.
        ''' </summary>
        Public Function MyClone() As QuavitoPersonCol
            SyncLock _thrdObj

                Dim formatter As BinaryFormatter
                Dim memStream As MemoryStream

                Try

                    formatter = New BinaryFormatter
                    memStream = New MemoryStream
                    formatter.Serialize(memStream, Me)
                    memStream.Position = 0

                    MyClone = CType(formatter.Deserialize(memStream), QuavitoPersonCol)

                Catch ex As Exception
                    MyClone = Nothing
                End Try

            End SyncLock
        End Function

        ''' <summary>
        ''' erzeugt eine Serialization-String
        ''' </summary>
        ''' <returns>Datenstring</returns>
        ''' <remarks>wird für Deserialize benötigt</remarks>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Dim formatter As BinaryFormatter
                Dim memStream As MemoryStream

                Try
                    formatter = New BinaryFormatter
                    memStream = New MemoryStream
                    formatter.Serialize(memStream, Me)
                    memStream.Position = 0
                    ' ToArray takes the whole buffer regardless of position; Deserial turns this
                    ' text back into a collection.
                    MyCloneStrB64 = Convert.ToBase64String(memStream.ToArray())
                Catch ex As Exception
                    MyCloneStrB64 = String.Empty
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Invalid Base64 also ends up as Nothing, because the decode runs inside the Try.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoPersonCol
            Try
                Deserial = Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Deserial = Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoPersonCol
            Try
                Deserial = Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Deserial = Nothing
            End Try
        End Function

        ''' <summary>
        ''' Every Deserial overload ends here. Position is reset to 0 so the whole stream is read
        ''' whatever the caller left it at, and the formatter uses TmxPersonItem.PersonalBinder.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoPersonCol

            ' deserialisieren 
            Try
                Dim Formatter As New BinaryFormatter
                Formatter.Binder = New TmxPersonItem.PersonalBinder
                MS.Position = 0
                Deserial = CType(Formatter.Deserialize(MS), QuavitoPersonCol)
            Catch ex As Exception
                Deserial = Nothing
            End Try
        End Function

#End Region

    End Class

End Namespace
