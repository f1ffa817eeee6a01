Imports ObleZa.Common20.BinData
Imports System.Data.Common
Imports System.Data.SqlClient

Namespace BinData

    Public Class KsBinDataRowSet
        Inherits System.Collections.CollectionBase
        Implements IKsBinSerial
        Implements IKsSqlReader
        Implements IKsDataReader

#Region "Feldbereich: Readonly Felder"
        Private _Enc As New System.Text.UTF8Encoding()
#End Region
#Region "Privater Feldbereich"
        Private _MyName As String = String.Empty
#End Region
#Region "Öffentliche Objekteigenschaften"
        Public Function Add(Row As KsBinDataRow) As Boolean
            Try
                Add = True
                If Row Is Nothing Then
                    Add = False
                    Exit Function
                End If
                ' Unkeyed rows are always appended. A keyed row is refused when its key is already
                ' present, so keys stay unique within the set.
                If Not String.IsNullOrEmpty(Row.RowKey) Then
                    If GetIndexOfRowKey(Row.RowKey) > -1 Then
                        Add = False
                        Exit Function
                    Else
                        Me.List.Add(Row)
                    End If
                Else
                    Me.List.Add(Row)
                End If
            Catch ex As Exception
                Add = False
            End Try
        End Function ' Add(Row As KsBinDataRow) As Boolean
        Public Function GetIndexOfRowKey(RowKey As String) As Integer
            Try
                GetIndexOfRowKey = -1
                For iTmp As Integer = 0 To Me.List.Count - 1
                    ' Returns the first match. VB string comparison treats Nothing like an empty
                    ' string, so an empty key finds the first unkeyed row.
                    If DirectCast(Me.List.Item(iTmp), KsBinDataRow).RowKey = RowKey Then
                        GetIndexOfRowKey = iTmp
                        Exit Function
                    End If
                Next iTmp
            Catch ex As Exception
                GetIndexOfRowKey = -1
            End Try
        End Function ' GetIndexOfRowKey(RowKey As String) As Integer
        Public Function ContainsKey(RowKey As String) As Boolean
            Try
                ContainsKey = False
                For i As Integer = 0 To Me.List.Count - 1
                    If DirectCast(Me.List.Item(i), KsBinDataRow).RowKey = RowKey Then
                        ContainsKey = True
                        Exit Function
                    End If
                Next
            Catch ex As Exception
                ContainsKey = False
            End Try
        End Function ' ContainsKey(RowKey As String) As Boolean
        Default Public Property Row(Key As String) As KsBinDataRow
            Get
                Try
                    ' An empty key returns Nothing, even when unkeyed rows exist. Those rows are
                    ' reachable only by index.
                    If String.IsNullOrEmpty(Key) Then
                        Return Nothing
                    End If
                    Dim iTmp As Integer = GetIndexOfRowKey(Key)
                    If (iTmp < 0) Or (iTmp > (Me.List.Count - 1)) Then
                        Return Nothing
                    Else
                        Return DirectCast(Me.List.Item(iTmp), KsBinDataRow)
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
            Set(value As KsBinDataRow)
                Try
                    Dim iTmp As Integer = GetIndexOfRowKey(Key)
                    If (iTmp > -1) And (iTmp < Me.List.Count) Then
                        ' The setter only replaces an existing row. An unknown key or a Nothing
                        ' value leaves the set unchanged and never adds a row.
                        If value IsNot Nothing Then
                            Me.List.Item(iTmp) = value
                        End If
                    End If
                Catch ex As Exception
                End Try
            End Set
        End Property ' Row(Key As String) As KsBinDataRow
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
        Public Function Remove(Row As KsBinDataRow) As Boolean
            Try
                Remove = True
                ' CollectionBase throws when the row is Nothing or not in the list, and that ends
                ' as False.
                Me.List.Remove(Row)
            Catch ex As Exception
                Remove = False
            End Try
        End Function ' Remove(Row As KsBinDataRow) As Boolean
        Public Function Remove(RowKey As String) As Boolean
            Try
                Remove = True
                Dim iTmp As Integer = GetIndexOfRowKey(RowKey)
                If (iTmp > -1) And (iTmp < Me.List.Count) Then
                    Me.RemoveAt(iTmp)
                Else
                    Remove = False
                End If
            Catch ex As Exception
                Remove = False
            End Try
        End Function ' Remove(RowKey As String) As Boolean
        Public Function Remove(Index As Integer) As Boolean
            Try
                Remove = True
                ' An index outside 0..Count-1 makes RemoveAt throw, which ends as False.
                Me.RemoveAt(Index)
            Catch ex As Exception
                Remove = False
            End Try
        End Function ' Remove(Index As Integer) As Boolean
        ''' <summary>
        ''' Der Name des Rows.
        ''' </summary>
        Public Property RowSetName As String
            Get
                Return _MyName
            End Get
            Set(value As String)
                ' Concatenating with String.Empty turns Nothing into an empty name, so the name is
                ' never Nothing.
                _MyName = (String.Empty & value).Trim
            End Set
        End Property ' RowSetName As String
#End Region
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
                ' The stored LEN counts only the bytes after the 4-byte LEN field, so 4 is added
                ' to bring the field itself into the window. A rowset whose LEN holds 11 spans 15
                ' bytes from Offset.
                Dim myLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4
                ' The stream sees only this window and starts at its own position 0, which is the
                ' LEN field. The Stream overload expects to start there.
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
                ' The set is cleared and renamed before anything is read. A failed read therefore
                ' leaves a partial or empty set, never the previous contents.
                Me.Clear()
                Me.RowSetName = String.Empty
                ' The reader is left undisposed because disposing a BinaryReader closes the stream
                ' it wraps.
                Dim myReader As New System.IO.BinaryReader(Stream)
                ' Stream must stand on this rowset's LEN field. Rows are read until Position
                ' reaches posStart plus this value, so a wrong LEN misplaces every following read.
                Dim totalLen As Integer = myReader.ReadInt32 ' Länge der Payload Bytes (Ohne 4 Byte LEN-Feld)
                Dim posStart As Long = Stream.Position
                Dim rowType As Integer = myReader.ReadInt32 ' RowType - Hier 22 (x16) (22 = x0016)
                ' Only type 0x16 marks a rowset. Any other value fails the read before the name or
                ' any row is touched.
                If rowType <> &H16 Then
                    FromBytes = False
                    Exit Function
                End If
                Dim lenRowSetName As Integer = myReader.ReadInt32
                ' The name is taken as stored, without the trim the RowSetName setter applies. A
                ' length of 0 gives an empty name.
                _MyName = String.Empty & _Enc.GetString(myReader.Readbytes(lenRowSetName))
                ' Einzelne Zeilen einlesen, bis Totallen erreicht ist
                Dim myBinRow As KsBinDataRow = Nothing
                Do While Stream.Position < (posStart + totalLen)
                    myBinRow = New KsBinDataRow()
                    If myBinRow.FromBytes(Stream) Then
                        Me.Add(myBinRow)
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
                    ' A failed write yields an empty array. A rowset always serialises to at least
                    ' 12 bytes, so an empty result means failure.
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
                ' The writer stays undisposed so that Stream remains open for the caller.
                Dim myWriter As New System.IO.BinaryWriter(Stream)
                Dim posStart As Long = Stream.Position
                ' The LEN field is written before any row, from the computed length. GetPayLoadLen
                ' must therefore account for exactly the bytes written below, and any layout
                ' change here needs the same change there.
                Dim totalLen As Integer = GetTotalLen()
                Dim ok As Boolean = True
                myWriter.Write(totalLen)
                ' The literal is an Integer, so the type takes 4 bytes, which matches the
                ' ReadInt32 in FromBytes.
                myWriter.Write(&H16 ' 22 RowType(16) RowSet
                )
                myWriter.Write(_Enc.GetByteCount(_MyName))
                myWriter.Write(_Enc.GetBytes(_MyName))
                For Each binRow As KsBinDataRow In Me
                    ' On failure, the bytes written so far stay in Stream, including the LEN
                    ' field. Callers must discard that stream content.
                    If binRow.GetBytes(Stream) = False Then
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
                ' Together with the 4 added in GetTotalLen, this covers the type and name-length
                ' fields. Each row adds its own total plus its own LEN field. For the name "Abc"
                ' and no rows, this gives 4 + 3 = 7 and a total of 11, and GetBytes writes 4 + 11
                ' = 15 bytes.
                Dim payloadLen As Integer = 4 + _Enc.GetByteCount(_MyName)
                For Each itemRow As KsBinDataRow In Me
                    payloadLen += (itemRow.GetTotalLen + 4)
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
        ''' <summary>
        ''' Setzt die Objekteigenschaften mit den Werten des SqlReaders.
        ''' </summary>
        ''' <param name="Reader">SqlDataReader</param>
        ''' <param name="IdFldName">Name des ID-Feldes</param>
        ''' <returns>Bool</returns>
        Public Function FromSqlReader(ByRef Reader As SqlDataReader, IdFldName As String) As Boolean Implements IKsSqlReader.FromSqlReader
            Try
                Dim bIdExists As Boolean
                Dim myRow As KsBinDataRow
                ' The set is cleared before the reader is checked, so a Nothing reader also
                ' empties it.
                Me.Clear()
                If Reader Is Nothing Then
                    FromSqlReader = False
                    Exit Function
                End If

                ' A result without rows counts as success and leaves an empty set.
                If Not Reader.HasRows Then
                    FromSqlReader = True
                    Exit Function
                End If

                ' The id field name is trimmed and lowercased once, before it is handed to every
                ' row.
                IdFldName = (String.Empty & IdFldName).Trim.ToLower
                bIdExists = False
                With Reader
                    Do While .Read
                        myRow = New KsBinDataRow
                        If myRow.FromSqlReader(Reader, IdFldName) Then
                            ' A failed row or a duplicate key stops the load with False. Rows read
                            ' before it stay in the set, and the reader stays on the failing
                            ' record.
                            If Not Me.Add(myRow) Then
                                FromSqlReader = False
                                Exit Function
                            End If
                        Else
                            FromSqlReader = False
                            Exit Function
                        End If
                    Loop
                End With 'Reader
                FromSqlReader = bIdExists = False
            Catch ex As Exception
                FromSqlReader = False
            End Try
        End Function ' FromSqlReader(ByRef Reader As SqlDataReader, IdFldName As String) As Boolean
        ''' <summary> 
        ''' Sci 14: Für neuen SQL-Provider
        ''' Setzt die Objekteigenschaften mit den Werten des DataReaders.
        ''' </summary>
        ''' <param name="Reader">DbDataReader</param>
        ''' <param name="IdFldName">Name des ID-Feldes</param>
        ''' <returns>Bool</returns>
        Public Function FromDataReader(ByRef Reader As DbDataReader, IdFldName As String) As Boolean Implements IKsDataReader.FromDataReader
            Return Me.FromDataReader(Reader, IdFldName, False)
        End Function 'FromDataReader(ByRef Reader As DbDataReader, IdFldName As String) As Boolean
        ''' <summary> 
        ''' Sci 14: Für neuen SQL-Provider
        ''' Setzt die Objekteigenschaften mit den Werten des DataReaders.
        ''' </summary>
        ''' <param name="Reader">DbDataReader</param>
        ''' <param name="IdFldName">Name des ID-Feldes</param>
        ''' <returns>Bool</returns>
        Public Function FromDataReader(ByRef Reader As DbDataReader, IdFldName As String, ByVal Add As Boolean) As Boolean Implements IKsDataReader.FromDataReader
            Try
                Dim bIdExists As Boolean
                Dim myRow As KsBinDataRow

                ' With Add set, existing rows are kept. A newly read key that matches one of them
                ' stops the load with False.
                If Not Add Then
                    Me.Clear()
                End If

                If Reader Is Nothing Then
                    FromDataReader = False
                    Exit Function
                End If

                If Not Reader.HasRows Then
                    FromDataReader = True
                    Exit Function
                End If

                IdFldName = (String.Empty & IdFldName).Trim.ToLower
                bIdExists = False
                With Reader
                    Do While .Read
                        myRow = New KsBinDataRow
                        If myRow.FromDataReader(Reader, IdFldName) Then
                            If Not Me.Add(myRow) Then
                                FromDataReader = False
                                Exit Function
                            End If
                        Else
                            FromDataReader = False
                            Exit Function
                        End If
                    Loop
                End With 'Reader
                FromDataReader = bIdExists = False
            Catch ex As Exception
                FromDataReader = False
            End Try
        End Function ' FromDataReader(ByRef Reader As DbDataReader, IdFldName As String, ByVal Add As Boolean) As Boolean
#End Region ' Öffentliche Funktionen

    End Class
End Namespace
