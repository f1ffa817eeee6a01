Imports ObleZa.Common20.BinData

Namespace BinData

    ''' <summary>
    ''' Eine Multi-Rowset Collection
    ''' </summary>
    Public Class KaBinDataMultiRowSet
        Inherits System.Collections.CollectionBase
        Implements IKsBinSerial
#Region "Privater Feldbereich"
#Region "Feldbereich: Readonly Felder"
        Private _Enc As New System.Text.UTF8Encoding()
#End Region
#End Region ' Privater Feldbereich
#Region "Öffentliche Objekteigenschaften"
        Public Function Add(RowSet As KsBinDataRowSet) As Boolean
            Try
                Add = True
                If RowSet Is Nothing Then
                    Add = False
                    Exit Function
                End If
                ' Unnamed rowsets are always appended. A named one is refused when an existing
                ' name matches it ignoring case.
                If Not String.IsNullOrEmpty(RowSet.RowSetName) Then
                    If GetIndexOfRowKey(RowSet.RowSetName) > -1 Then
                        Add = False
                        Exit Function
                    Else
                        Me.List.Add(RowSet)
                    End If
                Else
                    Me.List.Add(RowSet)
                End If
            Catch ex As Exception
                Add = False
            End Try
        End Function ' Add(RowSet As KsBinDataRowSet) As Boolean
        Public Function GetIndexOfRowKey(RowSetName As String) As Integer
            Try
                GetIndexOfRowKey = -1
                ' Lowercasing both sides makes the lookup case-insensitive. A Nothing argument
                ' throws here and ends as -1. Stored names are never Nothing, because RowSetName
                ' turns Nothing into an empty string.
                RowSetName = RowSetName.ToLower
                For iTmp As Integer = 0 To Me.List.Count - 1
                    If DirectCast(Me.List.Item(iTmp), KsBinDataRowSet).RowSetName.ToLower = RowSetName Then
                        GetIndexOfRowKey = iTmp
                        Exit Function
                    End If
                Next iTmp
            Catch ex As Exception
                GetIndexOfRowKey = -1
            End Try
        End Function ' GetIndexOfRowKey(RowSetName As String) As Integer
        Public Function ContainsKey(RowSetName As String) As Boolean
            Try
                ContainsKey = False
                ' This uses the same case-insensitive match as GetIndexOfRowKey, and a Nothing
                ' name yields False.
                RowSetName = RowSetName.ToLower
                For i As Integer = 0 To Me.List.Count - 1
                    If DirectCast(Me.List.Item(i), KsBinDataRowSet).RowSetName.ToLower = RowSetName Then
                        ContainsKey = True
                        Exit Function
                    End If
                Next
            Catch ex As Exception
                ContainsKey = False
            End Try
        End Function ' ContainsKey(RowSetName As String) As Boolean
        <Obsolete("Falsche Bezeichnung")>
        Default Public Property Row(RowSetName As String) As KsBinDataRowSet
            Get
                Try
                    If String.IsNullOrEmpty(RowSetName) Then
                        Return Nothing
                    End If
                    Dim iTmp As Integer = GetIndexOfRowKey(RowSetName)
                    If (iTmp < 0) Or (iTmp > (Me.List.Count - 1)) Then
                        Return Nothing
                    Else
                        Return DirectCast(Me.List.Item(iTmp), KsBinDataRowSet)
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(value As KsBinDataRowSet)
                Try
                    Dim iTmp As Integer = GetIndexOfRowKey(RowSetName)
                    If (iTmp > -1) And (iTmp < Me.List.Count) Then
                        If value IsNot Nothing Then
                            Me.List.Item(iTmp) = value
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Set
        End Property ' Row(RowSetName As String) As KsBinDataRowSet
        <Obsolete("Falsche Bezeichnung, Falsche Rückgabetyp")>
        Default Public Property Row(Index As Integer) As KsBinDataRow
            Get
                Try
                    If (Index < 0) Or (Index > (Me.List.Count - 1)) Then
                        Return Nothing
                    Else
                        Return DirectCast(Me.List.Item(Index), KsBinDataRow)
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(value As KsBinDataRow)
                Try
                    If (Index > -1) And (Index < Me.List.Count) Then
                        If value IsNot Nothing Then
                            Me.List.Item(Index) = value
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Set
        End Property ' Row(Index As Integer) As KsBinDataRow
        Public Property RowSet(RowSetName As String) As KsBinDataRowSet
            Get
                Try
                    ' Empty or Nothing names return Nothing, so unnamed rowsets are reachable only
                    ' by index.
                    If String.IsNullOrEmpty(RowSetName) Then
                        Return Nothing
                    End If
                    Dim iTmp As Integer = GetIndexOfRowKey(RowSetName)
                    If (iTmp < 0) Or (iTmp > (Me.List.Count - 1)) Then
                        Return Nothing
                    Else
                        Return DirectCast(Me.List.Item(iTmp), KsBinDataRowSet)
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(value As KsBinDataRowSet)
                Try
                    Dim iTmp As Integer = GetIndexOfRowKey(RowSetName)
                    If (iTmp > -1) And (iTmp < Me.List.Count) Then
                        ' Only an existing entry is replaced. Unknown names and Nothing values
                        ' leave the collection unchanged.
                        If value IsNot Nothing Then
                            Me.List.Item(iTmp) = value
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Set
        End Property ' RowSet(RowSetName As String) As KsBinDataRowSet
        Public Property RowSet(Index As Integer) As KsBinDataRowSet
            Get
                Try
                    If (Index < 0) Or (Index > (Me.List.Count - 1)) Then
                        Return Nothing
                    Else
                        Return DirectCast(Me.List.Item(Index), KsBinDataRowSet)
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(value As KsBinDataRowSet)
                Try
                    If (Index > -1) And (Index < Me.List.Count) Then
                        If value IsNot Nothing Then
                            ' An index outside 0..Count-1 or a Nothing value is ignored, and
                            ' nothing is added.
                            Me.List.Item(Index) = value
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Set
        End Property ' RowSet(Index As Integer) As KsBinDataRowSet
        Public Function Remove(RowSet As KsBinDataRowSet) As Boolean
            Try
                Remove = True
                ' CollectionBase throws when the rowset is Nothing or not in the list, and that
                ' ends as False.
                Me.List.Remove(RowSet)
            Catch ex As Exception
                Remove = False
            End Try
        End Function ' Remove(RowSet As KsBinDataRowSet) As Boolean
        Public Function Remove(RowSetName As String) As Boolean
            Try
                Remove = True
                Dim iTmp As Integer = GetIndexOfRowKey(RowSetName)
                If (iTmp > -1) And (iTmp < Me.List.Count) Then
                    Me.RemoveAt(iTmp)
                Else
                    Remove = False
                End If
            Catch ex As Exception
                Remove = False
            End Try
        End Function ' Remove(RowSetName As String) As Boolean
        Public Function Remove(Index As Integer) As Boolean
            Try
                Remove = True
                ' An index outside 0..Count-1 makes RemoveAt throw, which ends as False.
                Me.RemoveAt(Index)
            Catch ex As Exception
                Remove = False
            End Try
        End Function ' Remove(Index As Integer) As Boolean
#End Region ' Öffentliche Objekteigenschaften
#Region "Öffentliche Funktionen"
        ''' <summary>
        '''
        ''' FromBytes()
        ''' 
        ''' Wandelt das Rowset, beginnend bei Offset, aus dem Puffer in das
        ''' Rowset und gibt True zurück, wenn die Wandlung 
        ''' erfolgreich war.
        ''' 
        ''' </summary>
        ''' <param name="Buffer">Puffer</param>
        ''' <param name="Offset">Start in Byte ab dem Anfang des Pufferbereiches.</param>
        ''' <returns>Gibt TRUE zurück, wenn der Vorgang erfolgreich war, sonst FALSE.</returns>
        Public Function FromBytes(ByRef Buffer As Byte(), Offset As Integer) As Boolean Implements IKsBinSerial.FromBytes
            Try
                FromBytes = True
                ' The window rule is the same as for a rowset: the stored LEN plus the 4-byte
                ' field. A multi set holding one empty rowset named "Abc" stores 19 and spans 23
                ' bytes.
                Dim myLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
                Dim myStream As New System.IO.MemoryStream(Buffer, Offset, myLen)
                myStream.Position = 0
                FromBytes = FromBytes(myStream)
            Catch ex As Exception
                FromBytes = False
            End Try
        End Function ' FromBytes(ByRef Buffer As Byte(), Offset As Integer) As Boolean
        ''' <summary>
        '''
        ''' FromBytes()
        ''' 
        ''' Wandelt das Rowset aus dem Stream in das Rowset und gibt
        ''' True zurück, wenn die Wandlung erfolgreich
        ''' war.
        ''' 
        ''' </summary>
        ''' <param name="Stream">Stream</param>
        ''' <returns>Gibt TRUE zurück, wenn der Vorgang erfolgreich war, sonst FALSE.</returns>
        Public Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.FromBytes
            Try
                FromBytes = True
                ' Clearing first means a failed read leaves only the rowsets read before the
                ' failure.
                Me.Clear()
                Dim myReader As New System.IO.BinaryReader(Stream)
                ' Stream must stand on the LEN field. Rowsets are read until Position reaches
                ' posStart plus this value.
                Dim totalLen As Integer = myReader.ReadInt32 ' Länge der Payload Bytes (Ohne 4 Byte LEN-Feld)
                Dim posStart As Long = Stream.Position
                Dim rowType As Integer = myReader.ReadInt32 ' RowType - Hier 23 (x17) (23 = x0017)
                ' Type 0x17 marks a multi set, and a plain rowset (0x16) is refused here. No name
                ' field follows the type, unlike in a rowset.
                If rowType <> &H17 Then
                    FromBytes = False
                    Exit Function
                End If
                ' Einzelne Zeilen einlesen, bis Totallen erreicht ist
                Dim myBinRowSet As KsBinDataRowSet = Nothing
                Do While Stream.Position < (posStart + totalLen)
                    myBinRowSet = New KsBinDataRowSet
                    If myBinRowSet.FromBytes(Stream) Then
                        If Not Me.Add(myBinRowSet) Then
                            FromBytes = False
                            Exit Function
                        End If
                    Else
                        FromBytes = False
                        Exit Function
                    End If
                Loop
            Catch ex As Exception
                FromBytes = False
            End Try
        End Function ' FromBytes(ByRef Stream As System.IO.Stream) As Boolean
        ''' <summary>
        '''
        ''' GetBytes()
        ''' 
        ''' Wandelt die Daten des Objektes in Daten um und gibt sie zurück.
        ''' Ist die Wandlung fehlgeschlagen, wird ein leeres Array
        ''' zurückgegeben.
        ''' </summary>
        ''' <returns>Byte()</returns>
        Public Function GetBytes() As Byte() Implements IKsBinSerial.GetBytes
            Try
                Dim myStream As New System.IO.MemoryStream
                If GetBytes(myStream) Then
                    ' A multi set always serialises to at least 8 bytes, so an empty array means
                    ' the write failed.
                    GetBytes = myStream.ToArray
                Else
                    GetBytes = New Byte() {}
                End If
                myStream.Dispose()
            Catch ex As Exception
                GetBytes = New Byte() {}
            End Try
        End Function ' GetBytes() As Byte()
        ''' <summary>
        '''
        ''' GetBytes()
        ''' 
        ''' Wandelt die Daten des Objektes in Daten um und schreibt sie in 
        ''' den Stream.
        ''' Ist die Wandlung fehlgeschlagen, wird das Ergebnis auf False gesetzt.
        ''' 
        ''' </summary>
        ''' <param name="Stream">Stream</param>
        ''' <returns>Gibt TRUE zurück, wenn der Vorgang erfolgreich war, sonst FALSE.</returns>
        Public Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean Implements IKsBinSerial.GetBytes
            Try
                GetBytes = True
                ' The writer stays undisposed, since disposing a BinaryWriter closes the stream it
                ' wraps.
                Dim myWriter As New System.IO.BinaryWriter(Stream)
                Dim posStart As Long = Stream.Position
                ' The LEN field is written before any rowset, so GetPayLoadLen must match exactly
                ' the bytes the loop writes.
                Dim totalLen As Integer = GetTotalLen()
                Dim ok As Boolean = True
                myWriter.Write(totalLen)
                ' The type is written as a 4-byte Integer and read back by ReadInt32 in FromBytes.
                myWriter.Write(&H17 ' 23 RowType(17) MultiRowSet
                )
                For Each binRowSet As KsBinDataRowSet In Me
                    ' A failing rowset leaves its partial bytes and the LEN field in Stream.
                    ' GetBytes() without arguments drops them by returning an empty array.
                    If binRowSet.GetBytes(Stream) = False Then
                        GetBytes = False
                        Exit Function
                    End If
                Next
            Catch ex As Exception
                GetBytes = False
            End Try
        End Function ' GetBytes(ByRef Stream As System.IO.Stream) As Boolean
        ''' <summary>
        '''
        ''' GetPayLoadLen()
        ''' 
        ''' Liefert die Payload Länge zurück.
        ''' Der Wert 0, wenn ein Fehler aufgetreten ist.
        ''' 
        ''' </summary>
        ''' <returns>Integer</returns>
        Public Function GetPayLoadLen() As Integer Implements IKsBinSerial.GetPayLoadLen
            Try
                ' Each rowset contributes its total plus its own LEN field, and the type field is
                ' the 4 added in GetTotalLen. One empty rowset named "Abc" totals 11, giving a
                ' payload of 15 and a total of 19, and 23 bytes are written.
                Dim payloadLen As Integer = 0
                For Each itemRowSet As KsBinDataRowSet In Me
                    payloadLen += (itemRowSet.GetTotalLen + 4)
                Next
                Return payloadLen
            Catch ex As Exception
                Return 0
            End Try
        End Function 'GetPayLoadLen() As Integer
        ''' <summary>
        '''
        ''' GetTotalLen()
        ''' 
        ''' Liefert die Gesamtlänge, bestehend aus der
        ''' Payload Länge und dem 4 Byte LEN Feld zurück.
        ''' 
        ''' </summary>
        ''' <returns>Integer</returns>
        ''' <remarks>Entspricht dem Wert des 4 Byte LEN Feldes.</remarks>
        Public Function GetTotalLen() As Integer Implements IKsBinSerial.GetTotalLen
            Return GetPayLoadLen() + 4
        End Function 'GetTotalLen() As Integer
#End Region ' Öffentliche Funktionen

    End Class
End Namespace
