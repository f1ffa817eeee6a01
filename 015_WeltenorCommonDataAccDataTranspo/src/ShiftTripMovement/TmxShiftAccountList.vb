' Holds a list of shift account items and adds lookup by ID, aggregated totals, comparers by start
' date, a TLV byte encoding and copying by serialization. The TmxGet functions only read totals
' cached by the last RecalcShifts call, so that call must come first. ToTlv and FromTlv wrap the
' items in one outer record: a 4-byte tag and a 4-byte length, followed by a flag byte. Each
' item's own encoding is delegated to TmxTlvHandler. The clone and Deserial methods mirror those
' of the item class and report failure as Nothing or an empty string.
Imports System.ComponentModel
Imports Weltenor.Common.DataAcc.TlvHandling
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc

Namespace ShiftTripMovement
<Serializable()> _
Public Class TmxShiftAccountList
    Inherits List(Of TmxShiftAccountItem)

    'TLV-Structure
#Region "TLV Strukturen"

    ''' <summary>
    ''' Outer tag written by ToTlv and required by FromTlv. FromTlv also decodes only those inner
    ''' records that carry this same tag.
    ''' </summary>
    Private Const cTAGID As Int32 = &H31C00

#End Region

    Private _thrdObj As New Object
    ''' <summary>
    ''' Shadows the list indexer. Through this type, an out-of-range index yields Nothing instead of
    ''' throwing, and no setter is exposed.
    ''' </summary>
    Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As TmxShiftAccountItem
        Get
            Try
                Return MyBase.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Linear scan that returns the first item whose IDint32 matches, or Nothing if none does. A
    ''' Nothing entry reached during the scan throws on the property access, which also ends in
    ''' Nothing.
    ''' </summary>
    Public Function FindByID(ByVal ID As Integer) As TmxShiftAccountItem
        Try
            Dim tmpItm As TmxShiftAccountItem = Nothing
            For Each itm In Me
                If itm.IDint32 = ID Then
                    tmpItm = itm
                    Exit For
                End If
            Next
            Return tmpItm
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    Private _DateAsc As Boolean
    Private _Ums(6) As Decimal
    ''' <summary>
    ''' Totals cached by RecalcShifts and returned by the TmxGet functions. They stay zero until the
    ''' first recalculation and do not follow later changes to the items.
    ''' </summary>
    Private _TmpUms As Decimal = 0.0
    Private _TmpCosts As Decimal = 0.0
    Private _tmpComp As Decimal = 0.0
    Private _tmpComp2 As Decimal = 0.0
    Private _tmpPaym As Decimal = 0.0
    Private _TmpSumm As Decimal = 0.0
    Private _TmpSumm2 As Decimal = 0.0

    Public Function TmxGetTotalTurnover() As Decimal
        Return Me._TmpUms
    End Function
    Public Function TmxGetPayment() As Decimal
        Return Me._tmpPaym
    End Function
    Public Function TmxGetCosts() As Decimal
        Return Me._TmpCosts
    End Function
    Public Function TmxGetCompensation() As Decimal
        Return Me._tmpComp
    End Function
    Public Function TmxGetCompensation2() As Decimal
        Return Me._tmpComp2
    End Function
    Public Function TmxGetTotalSum() As Decimal
        Return Me._TmpSumm
    End Function
    Public Function TmxGetTotalSum2() As Decimal
        Return Me._TmpSumm2
    End Function
    ''' <summary>
    ''' Zeroes every cached total before summing, so repeated calls do not accumulate. Each shift is
    ''' recalculated before its values are read. For example, shifts with totals 100.00 and 250.50
    ''' leave TmxGetTotalSum at 350.50.
    ''' </summary>
    Public Sub RecalcShifts()
        Me._TmpCosts = 0.0
        Me._tmpPaym = 0.0
        Me._TmpSumm = 0.0
        Me._TmpSumm2 = 0.0
        Me._TmpUms = 0.0
        Me._tmpComp = 0.0
        Me._tmpComp2 = 0.0
        For Each sht In Me
            sht.RecalcShift()
            Me._TmpUms += sht.GetTotalTurnover()
            Me._tmpPaym += sht.GetPayment()
            Me._TmpCosts += sht.GetCosts
            Me._TmpSumm += sht.GetTotalSum
            Me._TmpSumm2 += sht.GetTotalSum2
            Me._tmpComp += sht.GetCompensation
            Me._tmpComp2 += sht.GetCompensation2
        Next
    End Sub

    'Sortierklassen
    Public Class SortAsc
        Implements IComparer(Of TmxShiftAccountItem)

        ''' <summary>
        ''' Orders by StartDate ascending. Nothing sorts before any item, and two Nothing entries
        ''' compare equal.
        ''' </summary>
        Function Compare(ByVal x As TmxShiftAccountItem, ByVal y As TmxShiftAccountItem) As Integer Implements IComparer(Of TmxShiftAccountItem).Compare
            Dim tmpI = 0
            If x Is Nothing Then
                If y Is Nothing Then
                    tmpI = 0
                Else
                    tmpI = -1
                End If
            Else
                If y Is Nothing Then
                    tmpI = 1
                Else
                    'NachDatum
                    If y.StartDate > x.StartDate Then
                        tmpI = -1
                    ElseIf y.StartDate = x.StartDate Then
                        tmpI = 0
                    ElseIf y.StartDate < x.StartDate Then
                        tmpI = 1
                    End If
                End If
            End If
            Return tmpI
        End Function
    End Class
    Public Class SortDesc
        Implements IComparer(Of TmxShiftAccountItem)

        ''' <summary>
        ''' Negates the ascending result, so dates run newest first and Nothing entries move to the
        ''' end. For example, a Nothing x against an item y gives -1 * -1 = 1.
        ''' </summary>
        Function Compare(ByVal x As TmxShiftAccountItem, ByVal y As TmxShiftAccountItem) As Integer Implements IComparer(Of TmxShiftAccountItem).Compare
            Dim tmpI = 0
            If x Is Nothing Then
                If y Is Nothing Then
                    tmpI = 0
                Else
                    tmpI = -1
                End If
            Else
                If y Is Nothing Then
                    tmpI = 1
                Else
                    'NachDatum
                    If y.StartDate > x.StartDate Then
                        tmpI = -1
                    ElseIf y.StartDate = x.StartDate Then
                        tmpI = 0
                    ElseIf y.StartDate < x.StartDate Then
                        tmpI = 1
                    End If
                End If
            End If
            Return tmpI * -1
        End Function
    End Class


#Region "TLV-Konvertierung"

    ''' <summary>
    ''' Writes the tag, a length of 0 as a placeholder and the flag byte, then appends each item's
    ''' bytes from TmxTlvHandler. Items that encode to Nothing or to no bytes are skipped. The
    ''' length counts only item bytes, not the 9-byte header, and is written back at offset 4 once
    ''' known. For example, items of 20 and 30 bytes give a length of 50 and a 59-byte array. On
    ''' failure, IsOk is False and the result is Nothing.
    ''' </summary>
    <TmxInternalToTlv()> _
    Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
        Dim retArr() As Byte = Nothing
        Dim tmpMs As IO.MemoryStream = Nothing
        Try
            '<---- Klassendefinition /Schlüssel anpassen
            tmpMs = New IO.MemoryStream
            IsOk = True
            Dim intLeng As UInt32 = 0
            'TLV-Array anlegen <---- TagID anpassen
            tmpMs.Write(BitConverter.GetBytes(cTAGID), 0, 4)
            tmpMs.Write(BitConverter.GetBytes(intLeng), 0, 4)
            tmpMs.WriteByte(143) 'AttributFlags - Essentiell
            Dim tmpArr() As Byte = Nothing
            For Each itm In Me
                tmpArr = TmxTlvHandler.ToTlv(itm, Nothing)
                If Not tmpArr Is Nothing AndAlso tmpArr.Length > 0 Then
                    tmpMs.Write(tmpArr, 0, tmpArr.Length)
                    intLeng += tmpArr.Length
                End If
            Next
            'Länge korrigieren:
            tmpMs.Position = 4
            tmpMs.Write(BitConverter.GetBytes(intLeng), 0, 4)
            retArr = tmpMs.ToArray()
            '---->
        Catch ex As Exception
            IsOk = False
            Return Nothing
        Finally
            If Not tmpMs Is Nothing Then
                tmpMs.Close()
                tmpMs.Dispose()
            End If
        End Try
        Return retArr
    End Function
    ''' <summary>
    ''' Reverses ToTlv. It reads the tag and length, moves to offset 9 past the flag byte, and reads
    ''' exactly the stated number of bytes. KsTlvBinNativeTypeFactory splits that payload into
    ''' records. Each record tagged cTAGID becomes a new item, filled by TmxTlvHandler.FromTlv and
    ''' appended to the list; other tags are ignored. Any error, including a wrong tag or data
    ''' shorter than stated, gives False.
    ''' </summary>
    <TmxInternalFromTlv()> _
    Private Function FromTlv(ByVal Data() As Byte) As Boolean
        Dim Result As Boolean
        Dim tmpMs As IO.MemoryStream = Nothing
        Try
            tmpMs = New IO.MemoryStream(Data)
            'TLV analysieren
            Dim tmpLen As Int32
            Dim tmpArr2(3) As Byte
            tmpMs.Read(tmpArr2, 0, 4)
            Dim tmpID As Int32 = BitConverter.ToInt32(tmpArr2, 0)
            ' Only the low 24 bits are compared with cTAGID, so the top byte of the stored value
            ' is ignored.
            tmpID = tmpID And &HFFFFFF
            If Not tmpID = cTAGID Then
                Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", tmpID, cTAGID)
            End If
            If tmpMs.Read(tmpArr2, 0, 4) < 4 Then Throw New IO.EndOfStreamException()
            Dim intLen As UInt32 = BitConverter.ToUInt32(tmpArr2, 0)
            ' A length of 0 means there are no items, and the call still returns True.
            If intLen > 0 Then
                'Daten lesen
                Dim retArr(intLen - 1) As Byte
                tmpMs.Position = 9
                If tmpMs.Read(retArr, 0, retArr.Length) < retArr.Length Then Throw New IO.EndOfStreamException()
                'TLV-Struktur prüfen und auflisten
                Dim succX As Boolean
                Dim TlvAnalyser As New KsTlvBinNativeTypeFactory(retArr)
                Dim TlvCol As KsGenericCollection(Of KsTlvBinInfoEx) = TlvAnalyser.AnalyseData(succX)
                If Not succX Then
                    Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")
                Else
                    For Each tlvItmX As KsTlvBinInfoEx In TlvCol
                        Select Case tlvItmX.TagID
                            Case cTAGID
                                'Struktur erzeugen
                                'Für alle Felder
                                Dim newItm As New TmxShiftAccountItem()
                                TmxTlvHandler.FromTlv(retArr, tlvItmX, newItm)
                                Me.Add(newItm)
                        End Select
                    Next
                End If
            End If
            Result = True
        Catch ex As Exception
            Result = False
        Finally
            If Not tmpMs Is Nothing Then
                tmpMs.Close()
                tmpMs.Dispose()
            End If
        End Try
        Return Result
    End Function
#End Region

#Region "Clone"
    'Klont das Objekt mittels Seriealisierung
    Public Function MyClone() As TmxShiftAccountList
        ' Deep copy of the list and its items through binary serialization, guarded by this
        ' instance's lock. Any failure gives Nothing.
        SyncLock _thrdObj
            Try
                '<---- Klassendefinition /Schlüssel anpassen
                Dim binFormat As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim mStream As New System.IO.MemoryStream()

                binFormat.Serialize(mStream, Me)
                mStream.Position = 0

                Return DirectCast(binFormat.Deserialize(mStream), TmxShiftAccountList)
                '---->
            Catch ex As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function

    'Konvertierung in Base 64
    Public Function MyCloneStrB64() As String
        SyncLock _thrdObj
            Try
                '<---- Klassendefinition /Schlüssel anpassen
                Dim binFormat As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
                Dim mStream As New System.IO.MemoryStream()

                binFormat.Serialize(mStream, Me)
                mStream.Position = 0

                Return Convert.ToBase64String(mStream.ToArray)
                '---->
            Catch ex As Exception
                Return String.Empty
            End Try
        End SyncLock
    End Function

    Public Shared Function Deserial(ByVal DataB64 As String) As TmxShiftAccountList
        Try
            Return TmxShiftAccountList.Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function Deserial(ByVal Data As Byte()) As TmxShiftAccountList
        Try
            Return TmxShiftAccountList.Deserial(New IO.MemoryStream(Data))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The Base64 and byte-array overloads feed into this one. It reads from the start of the
    ''' stream, using the same AccountBinder as the item class.
    ''' </summary>
    Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxShiftAccountList
        Try
            '<---- Klassendefinition /Schlüssel anpassen
            Dim binForm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            binForm.Binder = New TmxAccountItem.AccountBinder
            MS.Position = 0
            Return DirectCast(binForm.Deserialize(MS), TmxShiftAccountList)
            '---->
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

End Class
End Namespace
